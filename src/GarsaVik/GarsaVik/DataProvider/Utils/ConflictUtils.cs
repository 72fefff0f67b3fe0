/*
 * Supports conflict handling for item operations. It names the resolution choices as string
 * constants, tells which operation names need a destination, and turns a conflict exception entry
 * into the items of the metadata classes it reports as missing required values. The two metadata
 * methods read the same info map keys in the same order and hand the resulting ids to the common
 * manager.
 */
using System;
using System.Collections.Specialized;

using TalveRa.Define;
using TalveRa.DataStructures;
using TalveRa.WSException;
using GarsaVik.WebserviceWrappers;
using GarsaVik.Webservices;

namespace GarsaVik.DataProvider.Utils
{
	/// <summary>
	/// Summary description for ConflictUtils.
	/// </summary>
	class ConflictUtils {


		public static String CONTINUE = "continue";
		public static String SKIP = "skip";
		public static String SKIP_ALL = "skipAll";
		public static String OVERWRITE = "overwrite";
		public static String OVERWRITE_ALL = "overwriteAll";
		public static String VERSION = "version";
		public static String VERSION_ALL = "versionAll";
		public static String UNIQUENAME = "uniqueName";
		public static String UNIQUENAME_ALL = "uniqueNameAll";
        public static String APPLY = "apply";
        public static String APPLY_ALL = "applyAll";
		/// <summary>
		/// Lists eight of the resolution names; SKIP_ALL, APPLY and APPLY_ALL are not among them.
		/// </summary>
		public static String[] KNOWN_RES = {SKIP, CONTINUE, OVERWRITE, OVERWRITE_ALL, VERSION, VERSION_ALL, UNIQUENAME, UNIQUENAME_ALL};

		/// <summary>
		/// Matches the operation name exactly and case-sensitively against seven names; any other
		/// name, null included, gives false.
		/// </summary>
		public static bool requiresDestination(String operation)
		{
			bool dependsOnDestn = false;
			if("copy".Equals(operation)
				|| "move".Equals(operation)
				|| "cut".Equals(operation)
				|| "upload".Equals(operation)
				|| "pasteLink".Equals(operation)
				|| "copyVersion".Equals(operation)
				|| "pasteVersionLink".Equals(operation))	{
				dependsOnDestn = true;
			}
			return dependsOnDestn;
		}

        public static Item[] getNextRequiredMetadata(ref CommonManagerServiceWrapper cm, FdkExceptionEntry conflict)
        {
            long[] metaClassIds = null;
            // The info map is tried first for a flat array of class ids.
            metaClassIds = (long[])conflict.infoMap()[FdkConstants.EXCEPTION_INFO_MISSING_REQUIRED_METADATA_IDS];

            if(metaClassIds == null)
            {
                // Without the per-attribute list either, the ids stay null for the fallback below.
                long[][] metaAttributeClassIds = (long[][])conflict.infoMap()[FdkConstants.EXCEPTION_INFO_MISSING_REQUIRED_METADATA_ATTRIBUTE_IDS];
                metaClassIds = metaAttributeClassIds == null ? null : new long[metaAttributeClassIds.Length];
                for(int i=0; metaClassIds != null && i<metaAttributeClassIds.Length; i++)
                {
                    // Each inner array's first element is taken as the class id, so per-attribute
                    // ids {{12,5},{20,7}} become class ids {12,20}.
                    metaClassIds[i] = metaAttributeClassIds[i][0];
                }
            }

            if(metaClassIds == null)
            {
                metaClassIds = getMissingMetaDataAttributesClass(conflict.infoMap());
            }

            return cm.getItems(metaClassIds, null);
        }

        /// <summary>
        /// Follows the same key order and fallbacks as getNextRequiredMetadata.
        /// </summary>
        public static Item[] getRequiredMetadata(ref CommonManagerServiceWrapper cm, FdkExceptionEntry conflict)
		{
            long[] metaClassIds = null;
            metaClassIds = (long[])conflict.infoMap()[FdkConstants.EXCEPTION_INFO_MISSING_REQUIRED_METADATA_IDS];

            if(metaClassIds == null)
            {
                long[][] metaAttributeClassIds = (long[][])conflict.infoMap()[FdkConstants.EXCEPTION_INFO_MISSING_REQUIRED_METADATA_ATTRIBUTE_IDS];
                metaClassIds = metaAttributeClassIds == null ? null : new long[metaAttributeClassIds.Length];
                for(int i=0; metaClassIds != null && i<metaAttributeClassIds.Length; i++)
                {
                    metaClassIds[i] = metaAttributeClassIds[i][0];
                }
            }

            if(metaClassIds == null)
            {
                metaClassIds = getMissingMetaDataAttributesClass(conflict.infoMap());
            }

            return cm.getItems(metaClassIds, null);
        }

        public static long[] getMissingMetaDataAttributesClass(HybridDictionary infoMap)
        {
            const string info_key = "ECM.EXCEPTIONINFO.MissingMetaDataAttributes";

            long[][] categoryClassIds = (long[][])infoMap[info_key];
            return null;
        }
    }
}
