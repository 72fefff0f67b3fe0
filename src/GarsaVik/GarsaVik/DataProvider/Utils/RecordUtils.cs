/*
 * Reads the records-management hierarchy of file plans, record series, record categories and
 * record folders through the records manager wrapper that WSManager returns for the given context.
 * getRecordCategories flattens the categories and folders under a starting point into one array,
 * and resolveFilePlanPath walks a slash-separated path one level at a time. recordCategoriesExist
 * answers whether any category exists at all. getRecordCategoryParent instead goes through the
 * common manager and reads the records-management parent attribute of a single item. Each list or
 * get call is a separate webservice request, so the nested loops issue one call per node visited.
 */
using System;
using System.Collections;

using TalveRa.Define;
using TalveRa.DataStructures;
using TalveRa.WSException;
using GarsaVik.Webservices;
using GarsaVik.WebserviceWrappers;

using GarsaVik.Helper;

namespace GarsaVik.DataProvider.Utils
{
	/// <summary>
	/// Summary description for RecordUtils.
	/// </summary>
	public class RecordUtils
	{
        public RecordUtils()
		{
		}

        /// <summary>
        /// Collects categories and folders in depth-first order, with each category added and then
        /// followed by its folders. With a null parent the search covers every file plan: first the
        /// categories directly under each plan, then those under each of its series. A null array
        /// from any list call counts as empty, and an empty result is an empty array, never null.
        /// </summary>
        public static Item[] getRecordCategories(ref CContext cContext, Item parent)
        {
            RecordsManagerServiceWrapper recordManager = WSManager.GetRecordsManager(ref cContext);
            Item[] filePlans;
            Item[] recordSeries;
            Item[] recordCategories;
            Item[] recordFolders;

            ArrayList categories = new ArrayList();

            if(parent == null)
            {
                filePlans = recordManager.listFilePlans(null, null);

                for(int i=0; (filePlans != null) && i<filePlans.Length; i++)
                {
                    recordCategories = recordManager.listRecordCategories(filePlans[i].getId(), null, null);
                    for(int j=0; (recordCategories != null) && j<recordCategories.Length; j++)
                    {
                        categories.Add(recordCategories[j]);

                        recordFolders = recordManager.listRecordFolders(recordCategories[j].getId(), null, null);
                        for(int k=0; (recordFolders != null) && k<recordFolders.Length; k++)
                        {
                            categories.Add(recordFolders[k]);
                        }
                    }

                    // Categories can sit directly under a file plan or under a record series in
                    // it, so both places are searched.
                    recordSeries = recordManager.listRecordSeries(filePlans[i].getId(), null, null);
                    for(int j=0; (recordSeries != null) && j<recordSeries.Length; j++)
                    {
                        recordCategories = recordManager.listRecordCategories(recordSeries[j].getId(), null, null);
                        for(int k=0; (recordCategories != null) && k<recordCategories.Length; k++)
                        {
                            categories.Add(recordCategories[k]);

                            recordFolders = recordManager.listRecordFolders(recordCategories[k].getId(), null, null);
                            for(int l=0; (recordFolders != null) && l<recordFolders.Length; l++)
                            {
                                categories.Add(recordFolders[l]);
                            }
                        }
                    }
                }
            }
            else if(parent.GetType().Equals(ItemTypes.FILE_PLAN))
            {
                // Same walk as for each file plan above, starting from parent's id.
                recordCategories = recordManager.listRecordCategories(parent.getId(), null, null);
                for(int j=0; (recordCategories != null) && j<recordCategories.Length; j++)
                {
                    categories.Add(recordCategories[j]);

                    recordFolders = recordManager.listRecordFolders(recordCategories[j].getId(), null, null);
                    for(int k=0; (recordFolders != null) && k<recordFolders.Length; k++)
                    {
                        categories.Add(recordFolders[k]);
                    }
                }

                recordSeries = recordManager.listRecordSeries(parent.getId(), null, null);
                for(int j=0; (recordSeries != null) && j<recordSeries.Length; j++)
                {
                    recordCategories = recordManager.listRecordCategories(recordSeries[j].getId(), null, null);
                    for(int k=0; (recordCategories != null) && k<recordCategories.Length; k++)
                    {
                        categories.Add(recordCategories[k]);

                        recordFolders = recordManager.listRecordFolders(recordCategories[k].getId(), null, null);
                        for(int l=0; (recordFolders != null) && l<recordFolders.Length; l++)
                        {
                            categories.Add(recordFolders[l]);
                        }
                    }
                }
            }
            else if(parent.GetType().Equals(ItemTypes.RECORD_SERIES))
            {
                // Lists the categories under parent's id, each followed by its folders.
                recordCategories = recordManager.listRecordCategories(parent.getId(), null, null);
                for(int k=0; (recordCategories != null) && k<recordCategories.Length; k++)
                {
                    categories.Add(recordCategories[k]);

                    recordFolders = recordManager.listRecordFolders(recordCategories[k].getId(), null, null);
                    for(int l=0; (recordFolders != null) && l<recordFolders.Length; l++)
                    {
                        categories.Add(recordFolders[l]);
                    }
                }
            }
            else if(parent.GetType().Equals(ItemTypes.RECORD_CATEGORY))
            {
                // Folders directly under parent's id are added; a parent that matches none of the
                // branches yields an empty array.
                recordFolders = recordManager.listRecordFolders(parent.getId(), null, null);
                for(int l=0; (recordFolders != null) && l<recordFolders.Length; l++)
                {
                    categories.Add(recordFolders[l]);
                }
            }

            return (Item[])categories.ToArray(typeof(Item));
        }

        /// <summary>
        /// Resolves a path such as /Plan/Series/Category/Folder with one lookup per segment, each
        /// under the item found for the previous segment. Null, empty or / after trimming give
        /// null. A path without a leading slash throws item-not-found, and so does any segment that
        /// no lookup finds.
        /// </summary>
        public static Item resolveFilePlanPath(ref CContext cContext, string path)
        {
            RecordsManagerServiceWrapper rm = WSManager.GetRecordsManager(ref cContext);

            if(path == null) return null;
            path = path.Trim();
            if(path.Equals("") || path.Equals("/")) return null;

            if(!path.StartsWith("/"))
            {
                throw new WSFrameworkException(FdkErrorCodes.ORACLE_FDK_ITEM_NOT_FOUND, "");
            }

            // Splitting /Plan/Series gives an empty first element, hence the loop starts at 1; a
            // trailing slash adds an empty last segment that is still looked up.
            string[] pathelements = path.Split("/".ToCharArray());
            Item parent = null;
            for(int i = 1; i<pathelements.Length; i++)
            {
                Item _current = null;
                if(parent == null)
                {
                    // The first segment is always looked up as a file plan name.
                    _current = rm.getFilePlan(pathelements[i], null);
                }
                else if(parent.GetType().Equals(ItemTypes.FILE_PLAN))
                {
                    // Under a file plan a series of that name is preferred, and a category is
                    // tried only when no series matches.
                    _current = rm.getRecordSeries(parent.getId(), pathelements[i], null);
                    if(_current == null)
                    {
                        _current = rm.getRecordCategory(parent.getId(), pathelements[i], null);
                    }
                }
                else if(parent.GetType().Equals(ItemTypes.RECORD_SERIES))
                {
                    _current = rm.getRecordCategory(parent.getId(), pathelements[i], null);
                }
                else if(parent.GetType().Equals(ItemTypes.RECORD_CATEGORY))
                {
                    _current = rm.getRecordFolder(parent.getId(), pathelements[i], null);
                }
                // Also reached when parent fits none of the branches above, since _current then
                // stays null.
                if(_current == null)
                {
                    throw new WSFrameworkException(FdkErrorCodes.ORACLE_FDK_ITEM_NOT_FOUND, "");
                }
                parent = _current;
            }

            return parent;
        }

        /// <summary>
        /// Stops at the first non-empty category list, looking directly under each file plan and
        /// then under each of its series. Record folders are never listed, and no file plans gives
        /// false.
        /// </summary>
        public static bool recordCategoriesExist(ref CContext cContext)
        {
            RecordsManagerServiceWrapper recordManager = WSManager.GetRecordsManager(ref cContext);

            Item[] filePlans;
            Item[] recordSeries;
            Item[] recordCategories;

            filePlans = recordManager.listFilePlans(null, null);
                
            for(int i=0; (filePlans != null) && i<filePlans.Length; i++)
            {
                recordCategories = recordManager.listRecordCategories(filePlans[i].getId(), null, null);
                if(recordCategories != null && recordCategories.Length != 0)
                {
                    return true;
                }
                recordSeries = recordManager.listRecordSeries(filePlans[i].getId(), null, null);

                for(int j=0; (recordSeries != null) && j<recordSeries.Length; j++)
                {
                    recordCategories = recordManager.listRecordCategories(recordSeries[j].getId(), null, null);
                    if(recordCategories != null && recordCategories.Length != 0)
                    {
                        return true;
                    }
                }
            }  

            return false;
        }

        /// <summary>
        /// Fetches the child with only RECORDS_MANAGEMENT_PARENT requested and returns that
        /// attribute cast to Item.
        /// </summary>
        public static Item getRecordCategoryParent(ref CContext cContext, long childId)
        {
            CommonManagerServiceWrapper cm = WSManager.GetCommonManager(ref cContext);

            AttributeRequest[] attr = new AttributeRequest[1];
            attr[0] = new AttributeRequest(Attributes.RECORDS_MANAGEMENT_PARENT);

            Item child = cm.getItem(childId, attr);

            IDictionary attrMap = child.attributesMap();

            return (Item)attrMap[Attributes.RECORDS_MANAGEMENT_PARENT];
        }
    }
}
