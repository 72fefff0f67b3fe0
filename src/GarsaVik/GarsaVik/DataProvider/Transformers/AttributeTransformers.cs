/*
 * Converts attribute values read from the webservice into the values the ODUI expects, through
 * shared static transformer instances. Each transformer pairs the webservice attribute name it
 * reads with the UI attribute name it fills, and its transform method maps one value at a time.
 * The null-to-false transformers put false in place of a missing value and pass any other value on
 * unchanged. The type-check transformers answer whether the item's TYPE value equals one fixed
 * item type.
 */
using System;

using TalveRa.Define;
using GarsaVik.Webservices;

namespace GarsaVik.DataProvider.Transformers
{
	/// <summary>
	/// Summary description for AttributeTransformers.
	/// </summary>
	class AttributeTransformers
	{
        /// <summary>
        /// Built with the one-argument constructor, so getUIAttributeName returns null for this
        /// transformer.
        /// </summary>
        public static AttributeTransformer IS_VERSION_CONTROLLED = new NullBooleanTransformer(Attributes.IS_VERSION_CONTROLLED);
        /// <summary>
        /// Reads CHECKED_OUT_BY, and a non-null value comes back as itself rather than as true, so
        /// the UI gets false or whatever that attribute holds.
        /// </summary>
        public static AttributeTransformer IS_CHECKED_OUT = new NullBooleanTransformer(Attributes.CHECKED_OUT_BY, "IS_CHECKED_OUT");
        public static AttributeTransformer IS_RECORD = new NullBooleanTransformer(Attributes.IS_RECORD, "IS_RECORD");
        public static AttributeTransformer IS_LINK_BROKEN = new NullBooleanTransformer(Attributes.LINK_IS_BROKEN, "IS_LINK_BROKEN");
        public static AttributeTransformer HAS_LOCKS = new NullBooleanTransformer(Attributes.LOCKS, "HAS_LOCKS");
        public static AttributeTransformer HAS_RECORD_BEHAVIOR = new NullBooleanTransformer(Attributes.HAS_RECORD_BEHAVIOR, "HAS_RECORD_BEHAVIOR");

        /// <summary>
        /// Each type check below reads the same TYPE attribute and differs only in the item type it
        /// compares and the UI name it fills.
        /// </summary>
        public static AttributeTransformer IS_DOCUMENT = new ItemTypeCheckTransformer(Attributes.TYPE, "DOCUMENT", "isDocument");
        public static AttributeTransformer IS_FOLDER = new ItemTypeCheckTransformer(Attributes.TYPE, ItemTypes.FOLDER, "isFolder");
        public static AttributeTransformer IS_WORKSPACE = new ItemTypeCheckTransformer(Attributes.TYPE, ItemTypes.WORKSPACE, "isWorkspace");
        public static AttributeTransformer IS_DOMAIN = new ItemTypeCheckTransformer(Attributes.TYPE, ItemTypes.DOMAIN, "isDomain");
        public static AttributeTransformer IS_CONTAINER = new ItemTypeCheckTransformer(Attributes.TYPE, ItemTypes.CONTAINER, "isContainer");
        public static AttributeTransformer IS_LINK = new ItemTypeCheckTransformer(Attributes.TYPE, ItemTypes.LINK, "isLink");
        public static AttributeTransformer IS_FOLDERLINK = new ItemTypeCheckTransformer(Attributes.TYPE, ItemTypes.FOLDERLINK, "isFolderLink");
        public static AttributeTransformer IS_USER = new ItemTypeCheckTransformer(Attributes.TYPE, ItemTypes.USER, "isUser");
        public static AttributeTransformer IS_GROUP = new ItemTypeCheckTransformer(Attributes.TYPE, ItemTypes.GROUP, "isGroup");
        public static AttributeTransformer TYPE_TO_ICON = null; 
    }

    /// <summary>
    /// Base for all transformers: it holds the two names set at construction, which no method
    /// changes afterwards, and subclasses supply only transform.
    /// </summary>
    abstract class AttributeTransformer
    {
        private string m_AttributeName;
        private string m_UIAttributeName;

        public AttributeTransformer(string attributeName, string uiAttributeName)
        {
            m_AttributeName = attributeName;
            m_UIAttributeName = uiAttributeName;
        }

        // Used to transform webservice attributes into values expected by the
        // ODUI
        public abstract object transform(object attributeValue);

        // Getters 
        public string getAttributeName()
        {
            return m_AttributeName;
        }

        public string getUIAttributeName()
        {
            return m_UIAttributeName;
        }
    }

    // Transforms a null value to false, non-null values are
    // passed through.
    class NullBooleanTransformer : AttributeTransformer
    {

        public NullBooleanTransformer(string attributeName)
            : base(attributeName, null)
        {
        }

        public NullBooleanTransformer(string attributeName, string uiAttributeName)
            : base(attributeName, uiAttributeName)
        {
        }

        // Checks if an object is null, returns false if it is,
        // returns the value if it is not
        public override object transform(object attributeValue)
        {
            // Null is the only value replaced; false, zero or an empty string pass through
            // unchanged.
            if (attributeValue == null)
            {
                return false;
            }
            else
            {
                return attributeValue;
            }
        }
    }

    // Transforms a specific item type to a boolean
    // E.g. does a 'documents' respond true to isDocument()
    class ItemTypeCheckTransformer : AttributeTransformer
    {
        /// <summary>
        /// Fixed item type this instance answers for, compared against each incoming value.
        /// </summary>
        private string m_ItemType;

        public ItemTypeCheckTransformer(string attributeName, string itemType, string uiAttributeName)
            : base(attributeName, uiAttributeName)
        {
            m_ItemType = itemType;
        }


        public override object transform(object attributeValue)
        {
            // string.Equals(object) is true only for a string with the same characters, compared
            // ordinally and case-sensitively. So null, non-string values and "document" against
            // "DOCUMENT" all give false, and m_ItemType itself must not be null.
            if (m_ItemType.Equals(attributeValue))
            {
                return true;
            }
            else
            {
                return false;
            }
        }
    }
}
