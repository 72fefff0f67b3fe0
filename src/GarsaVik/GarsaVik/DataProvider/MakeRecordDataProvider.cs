using System;
using System.Collections;

using System.Collections.Specialized;

using GarsaVik.Helper;
using GarsaVik.WebserviceWrappers;

using TalveRa.DataStructures;

using CATTR = TalveRa.Define.Attributes;
using COPTION = TalveRa.Define.Options;

using GarsaVik.Webservices;

using GarsaVik.WSException;

using GarsaVik.DataProvider.Data;

namespace GarsaVik.DataProvider
{
    /// <summary>
    /// Holds the file plan list under FILE_PLAN and offers static lookups of record series,
    /// categories and folders below a parent id.
    /// </summary>
    internal sealed class MakeRecordDataProvider : EcmDataProvider
    {
        public static String RECORD_CATEGORIES_EXIST = "recordCategoriesExist";
        public static String RECORD_CATEGORY_PATH = "recordCategoryPath";
        public static String HAS_REQUIRED_RECORD_CATEGORY = "hasRequiredRecordCategory";
        public static String FILE_PLAN = "FilePlan";
        
        private static String REQUIRED_RECORD_PATH = CATTR.RECORD_CONFIGURATION + TalveRa.Define.FdkConstants.SEPARATOR +
                                       CATTR.REQUIRED_RECORD_CATEGORY +   TalveRa.Define.FdkConstants.SEPARATOR +
                                       CATTR.QUALIFIED_NAME;

        private static AttributeRequest[] REQUIRED_RECORD_REQ =  { new AttributeRequest(REQUIRED_RECORD_PATH) };


        /// <summary>
        /// conflict and ctx are not read here, and only the file plan list is loaded. Always
        /// returns PS_OK; service errors surface as exceptions.
        /// </summary>
        public override int initialize(ref CContext cContext, FdkExceptionEntry conflict, SessionCtx ctx)
        {
            Init();
            //load up the filePlan/RecordSeries/RecordCategory info
            RecordsManagerServiceWrapper recordsManager = WSManager.GetRecordsManager(ref cContext);

            Add(FILE_PLAN, recordsManager.listFilePlans(null, null));
         
            return (int)DataProvider.Define.CDataProvider.PS_OK;
       }

        public void reset()
        {
            // Re-creating the dictionary discards the loaded file plans, so initialize must run
            // again before GetFilePlan.
            Init();
        }

        public static RecordDataObject getSelectedCategory(ref CContext cContext, SessionCtx ctx, long classId)
        {
            CommonManagerServiceWrapper cmnManagerWrapper = WSManager.GetCommonManager(ref cContext);
            // The new record is created under the current selection with the given category id.
            return RecordDataObject.newRecord(ref cmnManagerWrapper, ctx.SELECTIONID, classId);
        }
        
        public Item[] GetFilePlan()
        {
            // Null before initialize has run.
            return (Item[]) this[FILE_PLAN];
        }
        
        /// <summary>
        /// Get a list of recordseries for a given iParentBoId
        /// </summary>
        /// <param name="cContext"></param>
        /// <param name="iParent"></param>
        /// <returns> list of recordseries</returns>   
        public static Item[] GetRecordSeries(ref CContext cContext, long iParent)
        {
            return (WSManager.GetRecordsManager(ref cContext).listRecordSeries(iParent, null, null));
        }

        /// <summary>
        /// Get a list of record categories for a given iParentBoId
        /// </summary>
        /// <param name="iParent"></param>
        /// <returns> list of record categories</returns>   
        public static Item[] GetRecordCategories(ref CContext cContext, long iParent)
        {
            return (WSManager.GetRecordsManager(ref cContext).listRecordCategories(iParent, null, null));
        }


        /// <summary>
        /// Get a list of record folders for a given iParentBoId
        /// </summary>
        /// <param name="iParent"></param>
        /// <returns> list of record folders</returns>   
        public static Item[] GetRecordFolders(ref CContext cContext, long iParent)
        {
            return (WSManager.GetRecordsManager(ref cContext).listRecordFolders(iParent, null, null));
        }

        
        /// <summary>
        /// Prepares a record definition without a dialog, from the first record category of the
        /// first file plan. On return val is a Param over a Hashtable with "NV" (definition
        /// attributes) and "PARENTID" (category id), and the result is always 0.
        /// </summary>
        public static int GetUserOption(ref CContext cContext, ref SessionCtx ctx, ref object val)
        {
            CommonManagerServiceWrapper wrapper = WSManager.GetCommonManager(ref cContext);

            MakeRecordDataProvider provider = new MakeRecordDataProvider();

            //Load up all required DocProviderData
            provider.initialize(ref cContext, (FdkExceptionEntry) val, ctx);            

            //Get the filePlan Id;
            Item[] filePlans = provider.GetFilePlan();

            //for now grab the first filePlan we come accross - we will ignore any other defined.
            Item[] recordCategories = GetRecordCategories(ref cContext, filePlans[0].getId());
            
            // filePlans[0] and recordCategories[0] assume at least one of each, so an empty list
            // throws IndexOutOfRangeException.
            RecordDataObject record = getSelectedCategory(ref cContext, ctx, recordCategories[0].getId());

            HybridDictionary recordOptions = ClientUtils.namedValuesToMap((NamedValue [])record.getRecordDef().getValue());

            // An unboxing cast: the id must arrive as a long or InvalidCastException is thrown.
            long parentId = (long)recordOptions[TalveRa.Define.Options.RECORD_CATEGORY_ID];
            NamedValue[] nv = (NamedValue [])recordOptions[TalveRa.Define.Options.RECORD_DEFINITION_ATTRIBUTES];

            //pass result back to caller 
            Hashtable recordParams = new Hashtable();

            recordParams["NV"] = nv;
                recordParams["PARENTID"] = parentId;

            val = new Param(recordParams, null);

            return TalveRa.Define.ErrorCode.NOERROR;
        }
    }
}
