/*
 * Turns server items for categories and category classes into dictionary-backed
 * CategoryDataObjects, and turns edited ones back into NamedValue definitions. The static loaders
 * make batched web-service requests through the CommonManagerServiceWrapper: category items, their
 * class definitions, and the context's attribute overrides. They then build one
 * AttributeDataObject per class attribute and store everything under the MetadataDataObject keys.
 * Categories built from a class alone get negative pseudo ids from the shared s_PseudoIdGenerator
 * counter, and a class is dropped when none of its attributes needs user input. getCategoryDef and
 * getCategoryUpdateDef serialize the loaded objects for create and update calls.
 */
using System;

using System.Collections;
using System.Collections.Specialized;

using GarsaVik.WebserviceWrappers;

using GarsaVik.DataProvider.Utils;
using GarsaVik.DataProvider.Transformers;

using GarsaVik.Helper;

using TalveRa;

using NamedValue = GarsaVik.Webservices.NamedValue;
using Item = GarsaVik.Webservices.Item;
using AttributeRequest = GarsaVik.Webservices.AttributeRequest;

namespace GarsaVik.DataProvider.Data
{
	using Define = TalveRa.Define;
	public class CategoryDataObject : MetadataDataObject
	{
		/// <summary>
		/// Extra dictionary keys stored next to the MetadataDataObject keys; the loaders fill them
		/// from the class item and CategoryUtils.
		/// </summary>
		public static string QUALIFIED_NAME = Define.Attributes.QUALIFIED_NAME;
		public static string CATEGORY_PARENT = "CATEGORY_PARENT";
		public static string CATEGORY_PATH = "CATEGORY_PATH";
		public static string CLASS_HIDDEN = Define.Attributes.CLASS_HIDDEN;
		/// <summary>
		/// Nested attribute path (superclass, separator, display name) that asks the server for the
		/// parent class's display name instead of its id.
		/// </summary>
		static private string SUPERCLASS_NAME = Define.Attributes.SUPERCLASS + Define.FdkConstants.SEPARATOR + Define.Attributes.DISPLAY_NAME;

		/// <summary>
		/// Request for a class item: display name, hidden flag, parent display name, and its
		/// metadata attributes with per-attribute details nested inside.
		/// </summary>
		public static AttributeRequest[] CLASS_ATTRIBUTES_REQ = { 
			new AttributeRequest(Define.Attributes.DISPLAY_NAME),
			new AttributeRequest(Define.Attributes.CLASS_HIDDEN),
			new AttributeRequest(SUPERCLASS_NAME),
			new AttributeRequest(Define.Attributes.METADATA_ATTRIBUTES, AttributeDataObject.ATTRIBUTE_DETAILS_REQ)
		};
		/// <summary>
		/// Request for a category item: all stored custom values plus its class object expanded
		/// with CLASS_ATTRIBUTES_REQ, so one call returns both the values and their definitions.
		/// </summary>
		private static AttributeRequest[] CATEGORY_ATTRIBUTES_REQ = { 
			new AttributeRequest(Define.Attributes.CUSTOM_ALL),
			new AttributeRequest(Define.Attributes.CATEGORY_CLASS_OBJECT, CLASS_ATTRIBUTES_REQ)
		};
		/// <summary>
		/// Path to the attribute overrides kept on the context item's category configuration; also
		/// used as the key to read them back from attributesMap.
		/// </summary>
		static string CATEGORY_ATTRIBUTE_OVERRIDES = 
				Define.Attributes.CATEGORY_CONFIGURATION + Define.FdkConstants.SEPARATOR + Define.Attributes.ATTRIBUTE_OVERRIDES;
		private static AttributeRequest[] ATTRIBUTE_OVERRIDES_REQ = {
			new AttributeRequest(CATEGORY_ATTRIBUTE_OVERRIDES, AttributeDataObject.ATTRIBUTE_OVERRIDE_REQ)
		};

		/// <summary>
		/// The base constructor runs setAttributes at once, so data must already contain ID as a
		/// long and ATTRIBUTES as an ArrayList of AttributeDataObject.
		/// </summary>
		public CategoryDataObject(HybridDictionary data, long classId) : base(data, classId)
		{
		}

		/// <summary>
		/// Builds a create request: CATEGORY_DEFINITION holding the class id (not the object id) as
		/// CATEGORY_ID and the current value of each attribute that is not read-only, whether or
		/// not it changed. For example, three attributes with one read-only yield two NamedValues.
		/// </summary>
		public NamedValue getCategoryDef()
		{
			ArrayList attributes = (ArrayList)this.get(ATTRIBUTES);
			ArrayList updatedAttrList = new ArrayList();
			IEnumerator attrsEnum = attributes.GetEnumerator();
			while (attrsEnum.MoveNext())
			{
				AttributeDataObject attrDo = (AttributeDataObject)attrsEnum.Current;
				String name = attrDo.getAttributeName();
				Object value = attrDo.getAttributeValue();
				if (!attrDo.isReadOnly())
				{
					updatedAttrList.Add(new NamedValue(name,value));
				}
			}

			// The typed ToArray yields a NamedValue[]; with no writable attributes this is an
			// empty array, not null.
			NamedValue[] attrDefs = (NamedValue[]) updatedAttrList.ToArray(typeof(NamedValue));

			NamedValue[] defNV = {
			   new NamedValue(Define.Options.CATEGORY_ID, this.getClassId()),
			   new NamedValue(Define.Options.CATEGORY_DEFINITION_ATTRIBUTES,attrDefs)
			};

			return (new NamedValue(Define.Options.CATEGORY_DEFINITION, defNV));
		}

		/// <summary>
		/// Builds an update request keyed by the object's own id, carrying only the attributes
		/// whose value changed, under the same CATEGORY_DEFINITION name as getCategoryDef.
		/// </summary>
		public NamedValue getCategoryUpdateDef()
		{
			NamedValue[] catNv = new NamedValue[2];
			catNv[0] = new NamedValue(Define.Options.UPDATE_CATEGORY_ID, this.getId());
			catNv[1] = new NamedValue(Define.Options.CATEGORY_DEFINITION_ATTRIBUTES, this.getAttributeUpdates());

			return (new NamedValue(Define.Options.CATEGORY_DEFINITION, catNv));
		}

		/// <summary>
		/// Overload that loads the category editable (readOnly false).
		/// </summary>
		static public CategoryDataObject getCategory(ref CommonManagerServiceWrapper cm, long contextId, long catId)
		{
			return getCategory(ref cm, contextId, catId, false);
		}

		static public CategoryDataObject[] getCategories(ref CommonManagerServiceWrapper cm, long contextId, long[] catIds)
		{
			return getCategories(ref cm, contextId, catIds, false);
		}

		/// <summary>
		/// Loads several existing categories with one batched getItems call and one overrides
		/// lookup on contextId. Item i is paired with catIds[i], so the method relies on getItems
		/// returning one item per id in the same order.
		/// </summary>
		static public CategoryDataObject[] getCategories(ref CommonManagerServiceWrapper cm, long contextId, long[] catIds, Boolean readOnly)
		{
			Item[] catItems = cm.getItems(catIds, CATEGORY_ATTRIBUTES_REQ);

			CategoryDataObject[] catDosArr = new CategoryDataObject[catItems.Length];

			// The context's overrides are fetched once and shared by every category in the batch.
			Item[] overriddenAttributes = (Item[])cm.getItem(contextId, ATTRIBUTE_OVERRIDES_REQ).
				attributesMap()[CATEGORY_ATTRIBUTE_OVERRIDES];

			for (int doIndex = 0; doIndex < catItems.Length; doIndex++)
			{
				Item item = catItems[doIndex];
				// Converts the category's stored values into a name-to-value map; a category with
				// none gets an empty map, so getAttributeValue always receives a map here.
				HybridDictionary customAll = ClientUtils.namedValuesToMap((NamedValue[])(item.attributesMap()
							                                                              [Define.Attributes.CUSTOM_ALL]));
				if (customAll == null)
				{
					customAll = new HybridDictionary();
				}
				Item catClass = (Item)(item.attributesMap()[Define.Attributes.CATEGORY_CLASS_OBJECT]);
				long classId = catClass.getId();
				String displayName = (String)(catClass.attributesMap()[Define.Attributes.DISPLAY_NAME]);
				Boolean classHidden = (Boolean)(catClass.attributesMap()[Define.Attributes.CLASS_HIDDEN]);
				String parentClassName = (String)(catClass.attributesMap()[SUPERCLASS_NAME]);
				// A class without a superclass gets an empty parent name, so CATEGORY_PARENT is
				// never null.
				if (parentClassName == null)
				{
					parentClassName = "";
				}
				// The qualified name is looked up separately for each category, and the category
				// path is derived from it.
				string qName = CategoryUtils.getQualifiedName(ref cm, catIds[doIndex]);
				String categoryPath = CategoryUtils.getCategoryPath(qName);

				Item[] classAttributes = (Item[])(catClass.attributesMap()[Define.Attributes.METADATA_ATTRIBUTES]);
				ArrayList attributes = new ArrayList();
				// The null check in the loop condition makes a class with no metadata attributes
				// produce an empty attribute list.
				for (int attrIndex = 0; classAttributes != null && attrIndex < classAttributes.Length; attrIndex++)
				{
					Item classAttribute = classAttributes[attrIndex];
					AttributeDataObject attrDo = AttributeDataObject.
						  getAttributeValue(classId, classAttribute, overriddenAttributes, customAll, readOnly);
					attributes.Add(attrDo);
				}
				HybridDictionary hashMapData = new HybridDictionary();

				// UNIQUE_KEY holds the id as a string, e.g. 1234 becomes "1234".
				hashMapData.Add(UNIQUE_KEY, "" + catIds[doIndex]);	        
				hashMapData.Add(ID, catIds[doIndex]);
				hashMapData.Add(NAME, displayName);
				hashMapData.Add(ATTRIBUTES, attributes);
				hashMapData.Add(QUALIFIED_NAME, qName);
				hashMapData.Add(CATEGORY_PARENT, parentClassName);
				hashMapData.Add(CATEGORY_PATH, categoryPath);
				hashMapData.Add(CLASS_HIDDEN, classHidden);

				// The class id goes to the constructor separately, where it is kept in m_ClassId
				// and later used as CATEGORY_ID by getCategoryDef.
				catDosArr[doIndex] = new CategoryDataObject(hashMapData, classId);
			}
			return catDosArr;
		}

		/// <summary>
		/// Single-category version of getCategories: one getItem for the category and one for the
		/// context's overrides, with the same mapping of values onto class attributes.
		/// </summary>
		static public CategoryDataObject getCategory(ref CommonManagerServiceWrapper cm, long contextId, long catId, Boolean readOnly)
		{
			Item catItem = cm.getItem(catId, CATEGORY_ATTRIBUTES_REQ);

			HybridDictionary customAll = ClientUtils.namedValuesToMap((NamedValue[])(catItem.attributesMap()
						                                                              [Define.Attributes.CUSTOM_ALL]));
			if (customAll == null)
			{
				customAll = new HybridDictionary();
			}
			Item catClass = (Item)(catItem.attributesMap()[Define.Attributes.CATEGORY_CLASS_OBJECT]);
			long classId = catClass.getId();
			String displayName = (String)(catClass.attributesMap()[Define.Attributes.DISPLAY_NAME]);
			Boolean classHidden = (Boolean)(catClass.attributesMap()[Define.Attributes.CLASS_HIDDEN]);
			String parentClassName = (String)(catClass.attributesMap()[SUPERCLASS_NAME]);
			if (parentClassName == null)
			{
				parentClassName = "";
			}
			string qName = CategoryUtils.getQualifiedName(ref cm, catId);
			String categoryPath = CategoryUtils.getCategoryPath(qName);

			Item[] classAttributes = (Item[])(catClass.attributesMap()[Define.Attributes.METADATA_ATTRIBUTES]);
			Item[] overriddenAttributes = (Item[])cm.getItem(contextId, ATTRIBUTE_OVERRIDES_REQ).
				attributesMap()[CATEGORY_ATTRIBUTE_OVERRIDES];
			ArrayList attributes = new ArrayList();
			for (int attrIndex = 0; classAttributes != null && attrIndex < classAttributes.Length; attrIndex++)
			{
				Item classAttribute = classAttributes[attrIndex];
				AttributeDataObject attrDo = AttributeDataObject.
					  getAttributeValue(classId, classAttribute, overriddenAttributes, customAll, readOnly);
				attributes.Add(attrDo);
			}
			HybridDictionary hashMapData = new HybridDictionary();

			hashMapData.Add(UNIQUE_KEY, "" + catId);	        
			hashMapData.Add(ID, catId);
			hashMapData.Add(NAME, displayName);
			hashMapData.Add(ATTRIBUTES, attributes);
			hashMapData.Add(QUALIFIED_NAME, qName);
			hashMapData.Add(CATEGORY_PARENT, parentClassName);
			hashMapData.Add(CATEGORY_PATH, categoryPath);
			hashMapData.Add(CLASS_HIDDEN, classHidden);

			return new CategoryDataObject(hashMapData, classId);
		}

		/// <summary>
		/// Builds an unsaved category straight from a class: no stored values (null customAll) and
		/// editable attributes. Returns null when no attribute is effectively required or prompted,
		/// so callers must handle null.
		/// </summary>
		static public CategoryDataObject newCategory(ref CommonManagerServiceWrapper cm, long contextId, long classId)
		{
			//assign static id
			long catId = s_PseudoIdGenerator;
			// Counts down, so successive new categories get -1, -2, and so on; the id is used up
			// even when the method later returns null.
			s_PseudoIdGenerator = s_PseudoIdGenerator - 1;

			Item catClass = cm.getItem(classId, CLASS_ATTRIBUTES_REQ);

			String displayName = (String)(catClass.attributesMap()[Define.Attributes.DISPLAY_NAME]);
			Boolean classHidden = (Boolean)(catClass.attributesMap()[Define.Attributes.CLASS_HIDDEN]);
			String parentClassName = (String)(catClass.attributesMap()[SUPERCLASS_NAME]);
			if (parentClassName == null)
			{
				parentClassName = "";
			}
			// The qualified name is resolved from the class id here, since no category item exists
			// yet.
			string qName = CategoryUtils.getQualifiedName(ref cm, classId);
			String categoryPath = CategoryUtils.getCategoryPath(qName);

			Item[] classAttributes = (Item[])(catClass.attributesMap()[Define.Attributes.METADATA_ATTRIBUTES]);
			Item[] overriddenAttributes = (Item[])cm.getItem(contextId, ATTRIBUTE_OVERRIDES_REQ).
				attributesMap()[CATEGORY_ATTRIBUTE_OVERRIDES];
			bool categoryHasVisibleAttributes = false;
			ArrayList attributes = new ArrayList();
			for (int attrIndex = 0; classAttributes != null && attrIndex < classAttributes.Length; attrIndex++)
			{
				Item classAttribute = classAttributes[attrIndex];
				AttributeDataObject attrDo = AttributeDataObject.
					  getAttributeValue(classId, classAttribute, overriddenAttributes, null, false);
				// Any effectively required attribute counts as visible here, even one with a
				// default; newCategories applies a stricter test.
				if (attrDo.isEffectiveRequired() || attrDo.isEffectivePrompt())
				{
					categoryHasVisibleAttributes = true;
				}
				attributes.Add(attrDo);
			}

			if (categoryHasVisibleAttributes)
			{
				HybridDictionary hashMapData = new HybridDictionary();

				hashMapData.Add(UNIQUE_KEY, "" + catId);	        
				hashMapData.Add(ID, catId);
				hashMapData.Add(NAME, displayName);
				hashMapData.Add(ATTRIBUTES, attributes);
				hashMapData.Add(QUALIFIED_NAME, qName);
				hashMapData.Add(CATEGORY_PARENT, parentClassName);
				hashMapData.Add(CATEGORY_PATH, categoryPath);
				hashMapData.Add(CLASS_HIDDEN, classHidden);

				return new CategoryDataObject(hashMapData, classId);
			}
			return null;
		}

		/// <summary>
		/// Batch form: fetches all class items in one call and hands them to the Item[] overload.
		/// </summary>
		static public CategoryDataObject[] newCategories(ref CommonManagerServiceWrapper cm, long contextId, long[] classIds)
		{
			Item[] catClasses = cm.getItems(classIds, CLASS_ATTRIBUTES_REQ);
			return newCategories(ref cm, contextId, catClasses);
		}

		/// <summary>
		/// Builds unsaved categories for already-fetched class items, sharing one overrides lookup
		/// on contextId.
		/// </summary>
		static public CategoryDataObject[] newCategories(ref CommonManagerServiceWrapper cm, long contextId, Item[] categoryClasses)
		{
			// Pseudo ids are reserved for every class up front, so a class that is later skipped
			// still uses up its id.
			long[] catIds = new long[categoryClasses.Length];
			for (int i = 0; i < categoryClasses.Length; i++)
			{
				catIds[i] = s_PseudoIdGenerator;
				s_PseudoIdGenerator = s_PseudoIdGenerator - 1;
			}

			ArrayList createdCategories = new ArrayList();
			Item[] overriddenAttributes = (Item[])cm.getItem(contextId, ATTRIBUTE_OVERRIDES_REQ).
				attributesMap()[CATEGORY_ATTRIBUTE_OVERRIDES];
			for (int clsIndex = 0; clsIndex < categoryClasses.Length; clsIndex++)
			{
				Item item = categoryClasses[clsIndex];
				String displayName = (String)(item.attributesMap()[Define.Attributes.DISPLAY_NAME]);
				Boolean classHidden = (Boolean)(item.attributesMap()[Define.Attributes.CLASS_HIDDEN]);
				String parentClassName = (String)(item.attributesMap()[SUPERCLASS_NAME]);
				if (parentClassName == null)
				{
					parentClassName = "";
				}

				Item[] classAttributes = (Item[])(item.attributesMap()[Define.Attributes.METADATA_ATTRIBUTES]);
				bool categoryHasVisibleAttributes = false;
				ArrayList attributes = new ArrayList();
				for (int attrIndex = 0; classAttributes != null && attrIndex < classAttributes.Length; attrIndex++)
				{
					Item classAttribute = classAttributes[attrIndex];
					AttributeDataObject attrDo = AttributeDataObject.
						  getAttributeValue(item.id, classAttribute, overriddenAttributes, null, false);
					// A required attribute only counts as visible when it has no effective
					// default. For example, a required, non-prompt attribute with default "x" does
					// not keep the category.
					if ((attrDo.isEffectiveRequired() && attrDo.getAttributeEffectiveDefault() == null) ||
						  attrDo.isEffectivePrompt())
					{
						categoryHasVisibleAttributes = true;
					}
					attributes.Add(attrDo);
				}
				if (categoryHasVisibleAttributes)
				{
					HybridDictionary hashMapData = new HybridDictionary();

					hashMapData.Add(UNIQUE_KEY, "" + catIds[clsIndex]);	        
					hashMapData.Add(ID, catIds[clsIndex]);
					hashMapData.Add(NAME, displayName);
					hashMapData.Add(ATTRIBUTES, attributes);
					// These objects get no QUALIFIED_NAME or CATEGORY_PATH entries, so get returns
					// null for those keys.
					hashMapData.Add(CATEGORY_PARENT, parentClassName);
					hashMapData.Add(CLASS_HIDDEN, classHidden);

					createdCategories.Add(new CategoryDataObject(hashMapData, item.id));
				}
			}
			// Only classes that passed the check are returned, so the result can be shorter than
			// categoryClasses and its indices need not match it.
			return (CategoryDataObject[]) createdCategories.ToArray(typeof(CategoryDataObject));
		}
	}
}
