using System;
using System.Collections;
using System.Collections.Generic;

using TalveRa.DataStructures;

using GarsaVik.Helper;
using GarsaVik.WebserviceWrappers;

using GarsaVik.DataProvider.Data;

using Talvato;
using GarsaVik.DataProvider.Utils;

using GarsaVik.Webservices;
using TalveRa.Define;

using ATTRS = TalveRa.Define.Attributes;



namespace GarsaVik.DataProvider
{
    /// <summary>
    /// Gathers the category and record metadata objects the user must fill in, either from a server
    /// conflict or from the required settings of the context item. They are stored as one
    /// MetadataDataObject array under CATEGORY, category objects first.
    /// </summary>
    internal sealed class RequiredMetadataDataProvider : EcmDataProvider
    {
        public static string DOCUMENT = "DOCUMENT";
        public static string CATEGORY = "CATEGORY";
        public static string MULTI_SELECT = "MULTI_SELECT";
        public static string EMPTY_DESCRIPTION = "EMPTY_DESCRIPTION";

        /// <summary>
        /// Appends in order; arr must not be null.
        /// </summary>
        private static void AddtoArrayList(ref System.Collections.ArrayList list, Array arr)
        {
            for (int i = 0; i < arr.Length; i++)
            {
                list.Add(arr.GetValue(i));
            }
        }

        /// <summary>
        /// Always returns PS_OK; service errors propagate as exceptions.
        /// </summary>
        public override int initialize(ref CContext cContext, FdkExceptionEntry conflict, SessionCtx ctx)
        {
            CommonManagerServiceWrapper wrapper = WSManager.GetCommonManager(ref cContext);
            Init();

            bool mustHaveDestination = ConflictUtils.requiresDestination(ctx.OPERATION);
            long contextId = -1;
            /*
             * At this point we decide where the data object we are interested in will come from.
             *  1. destination parameater
             *  2. create a new destination 
             *  3. existing meta object
             */

            System.Collections.ArrayList specSets = new System.Collections.ArrayList();

            AttributeRequest[] attrReq = { new AttributeRequest(ATTRS.DESCRIPTION), new AttributeRequest(ATTRS.MIME_TYPE) };
            // Operations that need a destination use the selection as context, and all others use
            // the item named in the conflict.
            if (mustHaveDestination)
                contextId = ctx.SELECTIONID;
            else
                contextId = wrapper.getItem(conflict.getId(), attrReq).getId();

            // Without a conflict, the required lists come from the context item itself: category
            // configuration first, then record configuration.
            if (conflict == null)
            {
                //assume that no context was passed in we will attempt to get the ClassConfigurationMetadata on the selection 
                AttributeRequest[] classReq = { new AttributeRequest(ATTRS.CATEGORY_CONFIGURATION, new AttributeRequest[] { new AttributeRequest(ATTRS.REQUIRED_CATEGORIES, CategoryDataObject.CLASS_ATTRIBUTES_REQ) }) };

                Item item = wrapper.getItem(contextId, classReq);
                IDictionary input;
                MetadataDataObject[] res;

                // do only check for required categories when asked. if no filter is set NUll value is retrieved.
                if (item != null)
                {
                    //tackle the RequiredCateogries
                    input = ((Item)item.attributesMap()[ATTRS.CATEGORY_CONFIGURATION]).attributesMap();

                    if (input != null && input.Contains(ATTRS.REQUIRED_CATEGORIES))
                    {                       
                        ArrayList missingReqCategories = null;
                        Item[] missingItemsArray = (Item[])input[ATTRS.REQUIRED_CATEGORIES];
                        

                        //If Document is NOT NEW, then the Required Categories verification must NOT be done for this document.
                        //Otherwise the RequiredMetadataDataProvider would incorrectly give a new instance of REQUIRED CATEGORY, even
                        //if this document already possessed this REQ_CATEGORY
                        if (ctx.FILEID != -1)
                        {
                          // For an existing file (FILEID not -1), narrows the list to the required
                          // categories that still lack attributes.
                          missingReqCategories  = CategoryUtils.getCategoriesWithMissingAttribute(ref cContext, ctx.FILEID, missingItemsArray);
                        }
                        
                        //if the function call above did not result in a null list, it must be populated, or should be converted
                        //to an array and the CategoryDataObject.newCategories must be called with the populated list as a parameter array.
                        if ((null != missingReqCategories) && (missingReqCategories.Count > 0))  
                        {
                            // A null or empty filter result leaves the full required list in
                            // place, so every required category is still offered.
                            missingItemsArray = (Item[])missingReqCategories.ToArray(typeof(Item));
                        }
                        
                        //This code only gets executed if need to add new CATEGORIES.
                        if (missingItemsArray != null && missingItemsArray.Length > 0)
                        {
                            res = CategoryDataObject.newCategories(ref wrapper, contextId, missingItemsArray);
                            AddtoArrayList(ref specSets, res);                            
                        }                        
                    }
                } //END if (item != null)
          
                //now the spectial cases
                item =  wrapper.getItem(contextId, RecordDataObject.RECORD_REQ_CATEGORY_ATTRIBUTES);
                // The record configuration is read separately, and its required categories become
                // record objects placed after the category objects.
                if (item != null)
                {
                    IDictionary recDictionary = ((Item)item.attributesMap()[ATTRS.RECORD_CONFIGURATION]).attributesMap();
                    if (recDictionary != null && recDictionary.Contains(ATTRS.REQUIRED_CATEGORIES))
                    {
                        Item[] required = (Item[])recDictionary[ATTRS.REQUIRED_CATEGORIES];
                        
                        if (required != null && required.Length > 0)
                        {
                            res = RecordDataObject.newRecords(ref wrapper, contextId, required);
                            AddtoArrayList(ref specSets, res);
                        }
                    }
                }
            }
            else // we have a conflict so lets grab the MetaDataObjects
            {
                //we have a conflict - lets get it processed
                IEnumerator enumerator = ConflictUtils.getRequiredMetadata(ref wrapper, conflict).GetEnumerator();
                
                // Conflict items are split by type: CATEGORY_CLASS ids go to catList and every
                // other type goes to recList.
                ArrayList catList = new ArrayList(), recList = new ArrayList();
                while (enumerator.MoveNext())
                {
                    Item item = (Item)enumerator.Current;

                    if (item.getType() == "CATEGORY_CLASS")
                    {
                        if (!catList.Contains(item.getId()))
                            catList.Add(item.getId());
                    }
                    else 
                    {
                        if (!recList.Contains(item.getId()))
                            recList.Add(item.getId());
                    }
                }

                if (catList.Count > 0)
                { 
                    ArrayList missingReqCategories = null;
                    Item[] catClasses = wrapper.getItems((long[])catList.ToArray(typeof(long)), CategoryDataObject.CLASS_ATTRIBUTES_REQ);

                    //If Document is NOT NEW, then the Required Categories verification must NOT be done for this document.
                    //Otherwise the RequiredMetadataDataProvider would incorrectly give a new instance of REQUIRED CATEGORY, even
                    //if this document already possessed this REQ_CATEGORY
                    if (ctx.FILEID != -1)
                    {
                        missingReqCategories = CategoryUtils.getCategoriesWithMissingAttribute(ref cContext, ctx.FILEID, catClasses);
                    }
                    
                    if (null != missingReqCategories && missingReqCategories.Count > 0)
                    {
                        // As in the no-conflict branch, a null or empty filter result keeps the
                        // full list of classes.
                        catClasses = (Item[])missingReqCategories.ToArray(typeof(Item));
                    }
                    
                    if (catClasses != null && catClasses.Length > 0)
                    {
                        MetadataDataObject[] res = CategoryDataObject.newCategories(ref wrapper, contextId, catClasses);
                        AddtoArrayList(ref specSets, res);
                    }                      
                }
                
                // Record objects are appended after category objects, keeping the same order as
                // the no-conflict branch.
                if (recList.Count > 0)
                {
                    MetadataDataObject[] res = RecordDataObject.newRecords(ref wrapper, contextId, (long[]) recList.ToArray(typeof(long)));
                    AddtoArrayList(ref specSets, res);
                }
            }

            // Stored even when nothing is missing, so getCategory then returns a zero-length array
            // rather than null.
            Add(CATEGORY, specSets.ToArray(typeof(MetadataDataObject)));

            return (int)DataProvider.Define.CDataProvider.PS_OK;
        }

        public MetadataDataObject[] getCategory()
        {
            return (MetadataDataObject[])this[CATEGORY];
        }

        private bool isWhiteSpace(string str)
        {
            // True for null, empty or whitespace-only strings.
            bool result = true;

            if (str != null)
            {
                if (!str.Trim().Equals(""))
                {
                    result = false;
                }
            }
            return result;
        }
        
        // Display a dialog. This is only called if required metadata is missing
        public static int GetUserOption(ref CContext cContext, ref SessionCtx ctx, ref object val)
        {
            // Opens the category dialog for the missing metadata. Unless the user cancels, val
            // becomes a Param holding one definition per object, in the same order as hmCat. On
            // cancel, val keeps the conflict entry.
            int result = (int)DataProvider.Define.CDataProvider.PS_OK;
            if (ctx.WINDOW == null)
            {
                // A window is created only when the context does not already carry one.
                ctx.WINDOW = new CTalvato(null, (int)ConflictType.CONFLICT_METADATA, ref cContext, ref ctx);
            }

            CommonManagerServiceWrapper wrapper = WSManager.GetCommonManager(ref cContext);

            RequiredMetadataDataProvider provider = new RequiredMetadataDataProvider();
            //Load up all required DocProviderData
            provider.initialize(ref cContext, (FdkExceptionEntry)val, ctx);

            MetadataDataObject[] hmCat = provider.getCategory();
            result = ((CTalvato)ctx.WINDOW).SetCategoryConflictData(ref hmCat);
            // Cleared after use so the next call builds a fresh window.
            ctx.WINDOW = null;
            if (result != (int)DataProvider.Define.CDataProvider.PS_CANCEL)
            {
                NamedValue[] nv = new NamedValue[hmCat.Length];

                for (int i = 0; i < hmCat.Length; i++)
                {
                    // An exact type check: every object that is not exactly a CategoryDataObject
                    // is cast to RecordDataObject.
                    if (hmCat[i].GetType() == typeof(CategoryDataObject))
                    {
                        nv[i] = ((CategoryDataObject)hmCat[i]).getCategoryDef();
                    }
                    else
                    {
                        nv[i] = ((RecordDataObject)hmCat[i]).getRecordDef();
                    }
                }
                val = new Param(nv, null);
            }
            return result;
        }
    }
}
