/*
 * Works out category facts through the common manager. It builds the slash-separated qualified
 * name of a category class by walking its superclass chain, cuts the parent path from such a name,
 * and finds which categories on a document still lack a value for a required attribute. The two
 * missing-attribute checks fetch the document once with a nested attribute request: document to
 * categories, to category class, to that class's attribute definitions. They then compare each
 * required attribute name against the category's own custom values.
 */
using System;
using System.Collections;

using TalveRa.Define;
using TalveRa.DataStructures;
using GarsaVik.Helper;
using GarsaVik.WebserviceWrappers;
using GarsaVik.Webservices;

namespace GarsaVik.DataProvider.Utils
{
	/// <summary>
	/// Summary description for CategoryUtils.
	/// </summary>
	class CategoryUtils
	{
        /// <summary>
        /// Only the two attributes the qualified-name walk needs are fetched for each class.
        /// </summary>
        private static AttributeRequest[] CLASS_ATTRIBUTES_REQ = new AttributeRequest[]{
			new AttributeRequest(Attributes.DISPLAY_NAME),
			new AttributeRequest(Attributes.SUPERCLASS)
		};

		/// <summary>
		/// Recurses up the superclass chain with one getItem call per level and puts each
		/// ancestor's name in front. A class Invoice whose superclass Finance has no superclass
		/// gives /Finance/Invoice.
		/// </summary>
		public static string getQualifiedName(ref CommonManagerServiceWrapper commonManager, long categoryClassId)
		{
			Item itemCatClass = commonManager.getItem(categoryClassId, CLASS_ATTRIBUTES_REQ);
			string displayName = (string)(itemCatClass.attributesMap()[Attributes.DISPLAY_NAME]);

			Item itemSuperClass = (Item)(itemCatClass.attributesMap()[Attributes.SUPERCLASS]);

			if(itemSuperClass == null)
				return "/"+displayName;
			else
				return getQualifiedName(ref commonManager, itemSuperClass.getId())+"/"+displayName;

		}

		/// <summary>
		/// Strips the last segment from a qualified name: /Finance/Invoice gives /Finance, and
		/// /Finance (slash at index 0) gives /. A name without any slash, the empty string
		/// included, is returned as is.
		/// </summary>
		public static string getCategoryPath(string qualifiedName)
		{
			int idx = qualifiedName.LastIndexOf('/');

			if(idx == 0)
				return qualifiedName.Substring(0, 1);
			else if(idx > 0)
				return qualifiedName.Substring(0, idx);
			else
                return qualifiedName;
		}

        /// <summary>
        /// Returns the id of the document's category of the given class
        /// that has a required attribute without a value, or null.
        /// </summary>
        public static object getCategoryWithMissingAttribute(ref CommonManagerServiceWrapper cm, long docId, long catClassId)
        {
            // Attribute requests for required attributes
            AttributeRequest[] attributeRequest;
            attributeRequest = new AttributeRequest[]{
                                                          new AttributeRequest(Attributes.ATTRIBUTE_NAME),
                                                          new AttributeRequest(Attributes.DISPLAY_NAME),
                                                          new AttributeRequest(Attributes.ATTRIBUTE_REQUIRED)
                                                      };
            // Attribute request for class object
            AttributeRequest[] classRequest;
            classRequest = new AttributeRequest[]{
                                                     new AttributeRequest(Attributes.METADATA_ATTRIBUTES, attributeRequest)
                                                 };
            // Attribute request for categories
            AttributeRequest[] catRequest;
            catRequest = new AttributeRequest[]{
                                                   new AttributeRequest(Attributes.CUSTOM_ALL),
                                                   new AttributeRequest(Attributes.CATEGORY_CLASS_OBJECT, classRequest)
                                               };
            // Because of the nesting, one getItem call brings back every category on the document
            // together with its class and that class's attribute definitions.
            AttributeRequest[] attributeList = new AttributeRequest[]{
                                                                         new AttributeRequest(Attributes.CATEGORIES, catRequest)
                                                                     };

            Item document = cm.getItem(docId, attributeList);

            IDictionary docAttrs = document.attributesMap();
            // A document with no CATEGORIES attribute yields null, the same answer as a document
            // whose categories are all complete.
            if(docAttrs == null || !docAttrs.Contains(Attributes.CATEGORIES))
                return null;
            Item[] cats = (Item[])docAttrs[Attributes.CATEGORIES];
            for(int i=0; ((cats!=null) && (i<cats.Length)); i++)
            {
                // Get list of objects from CATEGORY_CLASS_OBJECT.METADATA_ATTRIBUTES
                Item catClass = (Item)cats[i].attributesMap()[Attributes.CATEGORY_CLASS_OBJECT];
                if(catClass.getId() == catClassId)
                {
                    // Get the attribute lists from CATEGORIES.CUSTOM_ALL
                    IDictionary catProps = ClientUtils.namedValuesToMap((NamedValue[])cats[i].attributesMap()[Attributes.CUSTOM_ALL]);
                    // catProps maps this category's custom attribute names to values, and catAttrs
                    // lists the class's attribute definitions; both must be present for the check
                    // to run.
                    Item[] catAttrs = (Item[])catClass.attributesMap()[Attributes.METADATA_ATTRIBUTES];

                    if(catProps != null && catAttrs != null)
                    {
                        for(int j=0; j<catAttrs.Length; j++)
                        {
                            IDictionary attrMap = catAttrs[j].attributesMap();

                            string attrName = (string)attrMap[Attributes.ATTRIBUTE_NAME];
                            bool required = (bool)attrMap[Attributes.ATTRIBUTE_REQUIRED];

                            // A required attribute counts as missing when the category holds no
                            // entry for its name or the entry is null. The first such hit returns
                            // the category's id boxed as object.
                            if(required && (catProps[attrName] == null))
                            {
                                return cats[i].getId();
                            }
                        }
                    }                                
                } // if
            } // for
            return null;
        }     

        /// <summary>
        /// Returns those of the given category classes for which the document has no complete
        /// category. A class with no category on the document stays in the list, and so does one
        /// whose first checked category lacks a required value. For classes A and B, where the
        /// document carries a complete A category and no B category, the result holds only B. Each
        /// item in itemCatClass must already carry METADATA_ATTRIBUTES with name and required flag,
        /// because those definitions, not the fetched ones, drive the check.
        /// </summary>
        public static ArrayList getCategoriesWithMissingAttribute(ref CContext cContext, long docId, Item[] itemCatClass)
        {
            ArrayList categoriesWithMissingAttribute = new ArrayList();
            AttributeRequest[] attributeRequest;
            attributeRequest = new AttributeRequest[]{
                                                          new AttributeRequest(Attributes.ATTRIBUTE_NAME),
                                                          new AttributeRequest(Attributes.DISPLAY_NAME),
                                                          new AttributeRequest(Attributes.ATTRIBUTE_REQUIRED)
                                                      };
            // Attribute request for class object
            AttributeRequest[] classRequest;
            classRequest = new AttributeRequest[]{
                                                     new AttributeRequest(Attributes.METADATA_ATTRIBUTES, attributeRequest)
                                                 };
            // Attribute request for categories
            AttributeRequest[] catRequest;
            catRequest = new AttributeRequest[]{
                                                   new AttributeRequest(Attributes.CUSTOM_ALL),
                                                   new AttributeRequest(Attributes.CATEGORY_CLASS_OBJECT, classRequest)
                                               };
            AttributeRequest[] attributeList = new AttributeRequest[]{
                                                                         new AttributeRequest(Attributes.CATEGORIES, catRequest)
                                                                     };

            Item document = WSManager.GetCommonManager(ref cContext).getItem(docId, attributeList);

            IDictionary docAttrs = document.attributesMap();
            if(docAttrs == null || !docAttrs.Contains(Attributes.CATEGORIES))
                return null;
            Item[] cats = (Item[])docAttrs[Attributes.CATEGORIES];

            for(int j=0; j<itemCatClass.Length; j++)
            {
                // Every class starts out as missing and is removed only once a matching category
                // proves complete.
                categoriesWithMissingAttribute.Add(itemCatClass[j]);

                for(int i=0; ((cats!=null) && (i<cats.Length)); i++)
                {
                    // Get list of objects from CATEGORY_CLASS_OBJECT.METADATA_ATTRIBUTES
                    Item catClass = (Item)cats[i].attributesMap()[Attributes.CATEGORY_CLASS_OBJECT];
                    // Matching compares the id field of the passed class item with the id of the
                    // category's fetched class.
                    if(catClass.getId() == itemCatClass[j].id)
                    {
                        bool found = true;
                        // Get the attribute lists from CATEGORIES.CUSTOM_ALL
                        IDictionary catProps = ClientUtils.namedValuesToMap((NamedValue[])cats[i].attributesMap()[Attributes.CUSTOM_ALL]);
                        Item[] catAttrs = (Item[])catClass.attributesMap()[Attributes.METADATA_ATTRIBUTES];

                        // If either map is null the loop goes on to the next category of the
                        // document, so the class stays listed unless a later category settles it.
                        if(catProps != null && catAttrs != null)
                        {
                            // Loops over the definitions carried by the passed class item;
                            // catAttrs is only checked for null above.
                            for(int k=0; k<((Item[])itemCatClass[j].attributesMap()[Attributes.METADATA_ATTRIBUTES]).Length; k++)
                            {
                                Item catAttr = ((Item[])itemCatClass[j].attributesMap()[Attributes.METADATA_ATTRIBUTES])[k];

                                IDictionary attrMap = catAttr.attributesMap();

                                string attrName = (string)attrMap[Attributes.ATTRIBUTE_NAME];
                                bool required = (bool)attrMap[Attributes.ATTRIBUTE_REQUIRED];

                                if(required && (catProps[attrName] == null))
                                {
                                    found = false;
                                    break;
                                }
                            }
                            // Whatever the outcome, only the first category of this class with
                            // both maps present is examined, and then the search moves to the next
                            // class.
                            if(!found)
                            {
                                break;
                            }
                            else
                            {
                                categoriesWithMissingAttribute.Remove(itemCatClass[j]);
                                break;
                            }
                        }
                    } // if
                } // for
            }
            return categoriesWithMissingAttribute;
        }     
	}
}
