using System;
using TalveRa.DataStructures;
using System.Web.Services.Protocols;

namespace GarsaVik.WSOperationMgr
{
    public sealed class WSFileOpsUtility
    {

        /// <summary>
        /// Totals the sizes of the items found under the folder at path and counts them. size is in
        /// kilobytes and is written even when a call fails, so it holds whatever was summed before
        /// the failure, which is then returned as E_CALCULATE_SIZE_FAILED. doccount starts at 0.
        /// </summary>
        public static int CalculateSizeOnURL(ref CContext cContext, string path, ref float  size,ref int doccount )
        {
            long totalsize = 0;
            doccount = 0;
            try
            {
                //Get filemanager and search manager
                GarsaVik.WebserviceWrappers.FileManagerServiceWrapper fileManager = GarsaVik.Helper.WSManager.GetFileManager(ref cContext);
                GarsaVik.Webservices.Search.SearchManagerService searchManager = GarsaVik.Helper.WSManager.GetSearchManager(ref cContext);

                //Preparing theattribute array and resolving the path to the Item object
                GarsaVik.Webservices.Search.AttributeRequest[] requestAttributes = new GarsaVik.Webservices.Search.AttributeRequest[1];
                requestAttributes[0] = new GarsaVik.Webservices.Search.AttributeRequest();
                requestAttributes[0].attributeName = "SIZE";

                // resolvePath is given forward slashes, so a path like \Docs\Reports is sent as
                // /Docs/Reports.
                string strFolderUNCPath = path.Replace("\\", "/");
                GarsaVik.Webservices.Item folderItem = fileManager.resolvePath(strFolderUNCPath, null);

                long[] restrictionids = new long[1];
                // A null result from resolvePath throws NullReferenceException here. The catch
                // below handles it, leaving size and doccount at 0 and returning the failure.
                restrictionids[0] = folderItem.id;

                // Preparing the search expression. Checking for any name under the folder 
                GarsaVik.Webservices.Search.SearchExpression expression = new GarsaVik.Webservices.Search.SearchExpression();
                expression.leftOperand = "NAME";
                expression.@operator = "EQUAL";
                expression.rightOperand = "*.*";

                //Preparing search options
                GarsaVik.Webservices.Search.NamedValue[] searchOptions = new GarsaVik.Webservices.Search.NamedValue[2];
                GarsaVik.Webservices.Search.NamedValue nvMultiFolderRestriction = new GarsaVik.Webservices.Search.NamedValue();
                nvMultiFolderRestriction.name = "OPT.MULTILEVEL_FOLDER_RESTRICTION";
                nvMultiFolderRestriction.value = "TRUE";
                searchOptions[0] = nvMultiFolderRestriction;

                GarsaVik.Webservices.Search.NamedValue nvFolderRestrictions = new GarsaVik.Webservices.Search.NamedValue();
                nvFolderRestrictions.name = "OPT.FOLDER_RESTRICTION";
                // This option's value is a long array of folder ids, not a string. Only the
                // resolved folder is listed.
                nvFolderRestrictions.value = restrictionids;
                searchOptions[1] = nvFolderRestrictions;

                //Calling the search method
                GarsaVik.Webservices.Search.NamedValue[] returnValue = searchManager.search(expression, searchOptions, requestAttributes);

                for (int i = 0; i < returnValue.Length; i++)
                {
                    // Only the entry named SEARCH_RESULTS is read. Any other returned entries are
                    // ignored.
                    if (returnValue[i].name.Equals("SEARCH_RESULTS"))
                    {
                        // If value is not a Search.Item array this cast throws
                        // InvalidCastException, which the catch below returns as the failure.
                        GarsaVik.Webservices.Search.Item[] items = (GarsaVik.Webservices.Search.Item[])returnValue[i].value;
                        if (items != null)
                        {
                            for (int j = 0; j < items.Length; j++)
                            {
                                // Every returned attribute is added. Only SIZE is requested, so
                                // this is one value per item.
                                foreach (GarsaVik.Webservices.Search.NamedValue val in items[j].requestedAttributes)
                                {
                                    // Sizes are summed in bytes and turned into kilobytes once, at
                                    // the end: 1500 and 1000 bytes give 2500/1024 KB.
                                    totalsize = totalsize + Convert.ToInt64(val.value);
                                }
                            }
                            // Counts the items returned, whether or not they carried a size.
                            doccount = items.Length;
                        }
                    }
                }
            }
            catch (SoapException ex)
            {
                ex.ToString();
                return (int)GarsaVik.WSOperationMgr.WSCalcSizeAndDocCountOpResult.E_CALCULATE_SIZE_FAILED;
            }
            catch (Exception ex)
            {
                ex.ToString();
                return (int)GarsaVik.WSOperationMgr.WSCalcSizeAndDocCountOpResult.E_CALCULATE_SIZE_FAILED;
            }
            finally
            {
                // Runs on every path, so the caller always receives the sum reached so far.
                size = totalsize / 1024f;
            }
            return (int)GarsaVik.WSOperationMgr.WSCalcSizeAndDocCountOpResult.E_CALCULATE_SIZE_SUCCESSFULL;

        }
    }

    /// <summary>
    /// Result of CalculateSizeOnURL, in the framework's codes.
    /// </summary>
    public enum WSCalcSizeAndDocCountOpResult
    {
        E_CALCULATE_SIZE_SUCCESSFULL = TalveRa.Define.ErrorCode.WSF_SUCCESS,
        E_CALCULATE_SIZE_FAILED = TalveRa.Define.ErrorCode.WSF_FAILURE
    }
}
