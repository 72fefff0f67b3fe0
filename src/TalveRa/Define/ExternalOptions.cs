/*
 * String keys for named options, each value being its field name with an "OPT." prefix. Code that
 * exchanges options must match on the string value, not on the field name.
 */
namespace TalveRa.Define
{
    public class ExternalOptions
    {
        /// <summary>
        /// Empty; every member is static, so an instance holds no state.
        /// </summary>
        public ExternalOptions()
        {
        }

        /// <summary>
        /// These fields are static but neither const nor readonly, so any code can reassign a key
        /// at run time, and every later reader sees the new string.
        /// </summary>
        public static string OVERWRITE = "OPT.OVERWRITE";
        public static string UNIQUENAME = "OPT.UNIQUENAME";
        public static string NEWVERSION = "OPT.NEWVERSION";   
        public static string REMOVE_NON_ALLOWED_CATEGORIES = "OPT.REMOVE_NON_ALLOWED_CATEGORIES";
        public static string MULTILEVEL_FOLDER_RESTRICTION = "OPT.MULTILEVEL_FOLDER_RESTRICTION";
        public static string FOLDER_RESTRICT_TO_DOMAIN = "OPT.FOLDER_RESTRICT_TO_DOMAIN";
        public static string SEARCH_LANGUAGE = "OPT.SEARCH_LANGUAGE";
        public static string SEARCH_FOR_DOCUMENTS = "OPT.SEARCH_FOR_DOCUMENTS";
        public static string SEARCH_FOR_FOLDERS = "OPT.SEARCH_FOR_FOLDERS";
        public static string SEARCH_VERSION_HISTORY = "OPT.SEARCH_VERSION_HISTORY";
        public static string SEARCH_RECORDS = "OPT.SEARCH_RECORDS";
        public static string SEARCH_RECORDS_CLASSNAME = "OPT.SEARCH_RECORDS_CLASSNAME";
        public static string SEARCH_ARCHIVE_FOR_WORKSPACE = "OPT.SEARCH_ARCHIVE_FOR_WORKSPACE";
        public static string SEARCH_ARCHIVE_DELETED_RANGE = "OPT.SEARCH_ARCHIVE_DELETED_RANGE";
        public static string RETURN_FROM = "OPT.RETURN_FROM";
        public static string RETURN_COUNT = "OPT.RETURN_COUNT";
    }
}
