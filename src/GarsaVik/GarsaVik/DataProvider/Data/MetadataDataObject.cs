/*
 * Base for category-style objects whose ATTRIBUTES entry is a list of AttributeDataObject. On
 * construction all values land in the read layer. setAttributes then derives the
 * VISIBLE_ATTRIBUTES and PROMPT_ATTRIBUTES lists, where ids of 0 or below mark unsaved objects.
 * The remaining methods walk the attribute list to reset values, detect changes, check required
 * values and collect changed values as NamedValue pairs. It also owns the shared counter that
 * hands out those non-positive pseudo ids.
 */
using System;

using System.Collections;
using System.Collections.Specialized;

using TalveRa;

using NamedValue = GarsaVik.Webservices.NamedValue;

namespace GarsaVik.DataProvider.Data
{
	using Define = TalveRa.Define;
	public class MetadataDataObject : DataObject
	{
		public static string UNIQUE_KEY = Define.Attributes.UNIQUE_KEY;
		public static string ID = Define.Attributes.ID;
		public static string NAME = Define.Attributes.NAME;
		public static string ATTRIBUTES = "ATTRIBUTES";
		public static string ATTRIBUTES_DATA = "ATTRIBUTES_DATA";
		public static string VISIBLE_ATTRIBUTES = "VISIBLE_ATTRIBUTES";
		public static string VISIBLE_ATTRIBUTES_DATA = "VISIBLE_ATTRIBUTES_DATA";
		public static string PROMPT_ATTRIBUTES = "PROMPT_ATTRIBUTES";
		public static string PROMPT_ATTRIBUTES_DATA = "PROMPT_ATTRIBUTES_DATA";
		/// <summary>
		/// Attribute types: the first six are the server's ATTRIBUTE_TYPE_* codes; the dialogs'
		/// CAttributeData.SEAB_GVT_CVT_META_TYPES use the same numbers (FILENAME is the path type,
		/// HOURS the time period type).
		/// </summary>
		public const int ATTR_DATE_TYPE = 1;
		public const int ATTR_STRING_TYPE = 2;
		public const int ATTR_DECIMAL_TYPE = 3;
		public const int ATTR_INT_TYPE = 4;
		public const int ATTR_BOOLEAN_TYPE = 5;
		public const int ATTR_USER_TYPE = 6;
		public const int ATTR_FILE_TYPE = 9;
		public const int ATTR_FOLDER_TYPE = 10;
		public const int ATTR_TIMEPERIOD_TYPE = 11;
		public const int ATTR_PATH_WITH_VALIDATION_TYPE = 13;
		/// <summary>
		/// Shared countdown for unsaved objects' ids; it starts at -1 and only decreases, and
		/// setAttributes treats getId() &lt;= 0 as "not yet on the server".
		/// </summary>
		protected static long s_PseudoIdGenerator = -1;

		/// <summary>
		/// The class the object is an instance of, kept apart from the dictionary so it does not
		/// take part in the value layers.
		/// </summary>
		private long m_ClassId;

		public MetadataDataObject(HybridDictionary data, long classId) : base(data, null, null)
		{
			m_ClassId = classId;
			//Populates Visible attributes and prompt attributes.
			// Re-adding ATTRIBUTES stores the list as uiData; the visible and prompt lists are new
			// keys and land in readWrite.
			setAttributes(this.getAttributes ());
		}

		/// <summary>
		/// Delegates to each attribute's own reset; ATTRIBUTES must hold an ArrayList.
		/// </summary>
		public void reset()
		{
			IEnumerator attrs = ((ArrayList)this.get(ATTRIBUTES)).GetEnumerator();
			while (attrs.MoveNext()) 
			{
				((AttributeDataObject)attrs.Current).reset();
			}
		}

		/// <summary>
		/// True as soon as any attribute reports a changed ATTRIBUTE_VALUE; the scan stops at the
		/// first one.
		/// </summary>
		public Boolean hasChanged()
		{
			IEnumerator attrs = ((ArrayList)this.get(ATTRIBUTES)).GetEnumerator();
			while (attrs.MoveNext()) 
			{
				if (((AttributeDataObject)attrs.Current).hasChanged(AttributeDataObject.ATTRIBUTE_VALUE))
				{
					return true;
				}
			}
			return false;
		}

		/// <summary>
		/// False if any effectively required attribute still has a null value; an empty list
		/// passes.
		/// </summary>
		public Boolean checkRequiredAttributes ()
		{
			IEnumerator attrsEnum = getAttributes ().GetEnumerator ();
			while (attrsEnum.MoveNext ()) 
			{
				AttributeDataObject attrDo = (AttributeDataObject) attrsEnum.Current;
				if (attrDo.isEffectiveRequired () && attrDo.getAttributeValue() == null)
				{
					return false;
				}
			}
			return true; 
		}

		/// <summary>
		/// Collects name and value pairs only for changed attributes; returns an empty array when
		/// nothing changed.
		/// </summary>
		public NamedValue[] getAttributeUpdates()
		{
			ArrayList updatedAttrsList = new ArrayList();

			IEnumerator attrsEnum = ((ArrayList)this.get(ATTRIBUTES)).GetEnumerator();
			while (attrsEnum.MoveNext()) 
			{
				AttributeDataObject attrDo = (AttributeDataObject)attrsEnum.Current;
				if (attrDo.hasChanged(AttributeDataObject.ATTRIBUTE_VALUE))
				{
					updatedAttrsList.Add(new NamedValue(attrDo.getAttributeName(), attrDo.getAttributeValue()));
				}
			}

			return (NamedValue[]) updatedAttrsList.ToArray(typeof(NamedValue));
		}

		/// <summary>
		/// Unboxes the ID entry, so it must hold a boxed long; CategoryDataObject stores its id
		/// that way.
		/// </summary>
		public long getId ()
		{
			return (long) this.get(ID);
		}

		public long getClassId ()
		{
			return m_ClassId;
		}

		public String getName ()
		{
			return (String) this.get (NAME);
		}

		/// <summary>
		/// Goes through Add, so on an object loaded with a NAME the new name is kept as uiData and
		/// read returns it.
		/// </summary>
		public void setName (String name)
		{
			this.Add (NAME, name);
		}

		public ArrayList getAttributes ()
		{
			return (ArrayList) this.get (ATTRIBUTES);
		}
		
		/// <summary>
		/// Visible: every non-hidden attribute, plus hidden ones that are effectively required and
		/// still lack a value. Prompt: every effectively prompted attribute, plus effectively
		/// required ones that still lack a value. "Lacking a value" means no effective default for
		/// an unsaved object (id of 0 or below) and a null current value for a saved one.
		/// </summary>
		public void setAttributes (ArrayList attrs)
		{
			ArrayList visibleAttrsList = new ArrayList();
			ArrayList promptAttrs = new ArrayList();

			IEnumerator attrsEnum = attrs.GetEnumerator();
			while (attrsEnum.MoveNext()) 
			{
				AttributeDataObject attrDo = (AttributeDataObject)attrsEnum.Current;

				if (!attrDo.isHidden())
				{
					visibleAttrsList.Add(attrDo);
				}
				else if (attrDo.isEffectiveRequired())
				{
					// For example, a hidden required attribute with default "x" on an object with
					// id -1 is left out, while on an object with id 5 and a null value it is
					// shown.
					if ((getId() <= 0 && attrDo.getAttributeEffectiveDefault() == null) ||
						  (getId() > 0 && attrDo.getAttributeValue() == null))
					{
						visibleAttrsList.Add(attrDo);
					}
				}

				if (attrDo.isEffectivePrompt())
				{
					promptAttrs.Add(attrDo);
				}
				else if (attrDo.isEffectiveRequired())
				{
					if ((getId() <= 0 && attrDo.getAttributeEffectiveDefault() == null) ||
						  (getId() > 0 && attrDo.getAttributeValue() == null))
					{
						promptAttrs.Add(attrDo);
					}
				}
			}

			// The full list is stored back as well, so ATTRIBUTES and the two derived lists are
			// set together.
			this.Add (ATTRIBUTES, attrs);
			this.Add (VISIBLE_ATTRIBUTES, visibleAttrsList);
			this.Add (PROMPT_ATTRIBUTES, promptAttrs);
		}
	}

}
