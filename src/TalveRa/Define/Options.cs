using System;
using System.Linq;

namespace TalveRa.Define
{
    /// <summary> 
    /// A <see cref="TalveRa.Define.Options"/> class which defines all the options used by Desktop and web services.
    /// </summary>	
    public class Options
    {
        #region constructor
        /// <summary> 
        ///<see cref="TalveRa.Define.Options"/> The constructor of class
        /// </summary>
        private Options()
        {
        }
        #endregion constructor

        #region public Fields
        /// <summary>
        /// Defines the option key to specify run asychronousely
        /// </summary>
        public static string RUN_ASYNC = "OPT.RUN_ASYNC";
        /// <summary> Defines the option key to specify the stream of the content passed</summary>
		public static string CONTENTSTREAM = "OPT.CONTENTSTREAM";
        /// <summary> Defines the option key to specify destination folder path </summary>
		public static string DESTFOLDER = "OPT.DESTFOLDER";
        /// <summary> Defines the option key to specify the default file name </summary>
		public static string USE_DEFAULT_NAME = "OPT.USE_DEFAULT_NAME";
        /// <summary> Defines the option key to specify to respect resource locks </summary>
		public static string RESPECT_NULL_RESOURCE_LOCKS = "OPT.RESPECT_NULL_RESOURCE_LOCKS ";
        /// <summary> Defines the option key to specify to use saved definition </summary>
		public static string USE_SAVED_DEFINITION = "OPT.USE_SAVED_DEFINITION";
        /// <summary> Defines the option key to specify the latest version </summary>
		public static string LINK_TO_LATEST = "OPT.LINK_TO_LATEST";
        /// <summary> Defines the option key to specify the name of the copied ocument </summary>
		public static string COPY_TARGET_NAME = "OPT.COPY_TARGET_NAME";
        /// <summary> Defines the option key to specify the workflow configuration </summary>
		public static string WORKFLOW_CONFIGURATION_DEFINITION = "OPT.WORKFLOW_CONFIGURATION_DEFINITION";
        /// <summary> Defines the options keyword to specify record definition </summary>
        public static string RECORD_DEFINITION = "OPT.RECORD_DEFINITION";
        /// <summary> Defines the option key to specify record definition attributes </summary>
		public static string RECORD_DEFINITION_ATTRIBUTES = "OPT.RECORD_DEFINITION_ATTRIBUTES";
        /// <summary> Defines the option key to specify record category ID</summary>
		public static string RECORD_CATEGORY_ID = "OPT.RECORD_CATEGORY_ID";
        /// <summary> Defines the option key to specify external record definition </summary>
		public static string EXTERNAL_RECORD_DEFINITION = "OPT.EXTERNAL_RECORD_DEFINITION";
        /// <summary> Defines the option key to specify the category ID to update </summary>
		public static string UPDATE_CATEGORY_ID = "OPT.UPDATE_CATEGORY_ID";
        /// <summary> Defines the option key to specify the category class ID</summary>
		public static string CATEGORY_CLASS_ID = "OPT.CATEGORY_CLASS_ID";
        /// <summary> Defines the option key to specify the category definition </summary>
		public static string CATEGORY_DEFINITION = "OPT.CATEGORY_DEFINITION";
        /// <summary> Defines the option key to specify the category ID </summary>
		public static string CATEGORY_ID = "OPT.CATEGORY_ID";
        /// <summary> Defines the option key to specify the category definition attributes</summary>
		public static string CATEGORY_DEFINITION_ATTRIBUTES = "OPT.CATEGORY_DEFINITION_ATTRIBUTES";
        /// <summary> Defines the option key to specify the category ID to remove</summary>
		public static string REMOVE_CATEGORY_ID = "OPT.REMOVE_CATEGORY_ID";
        /// <summary> Defines the option key to specify the directory attribute distinguished name </summary>
		public static string USER_ATTRIBUTE_DISTINGUISHEDNAME = "OPT.USER_ATTRIBUTE_DISTINGUISHEDNAME";
        /// <summary> Defines the option key to specify the user attribute realm </summary>
		public static string USER_ATTRIBUTE_REALM = "OPT.USER_ATTRIBUTE_REALM";
        /// <summary> Defines the option key to specify return time</summary>
		public static string RETURN_TIME = "OPT.RETURN_TIME";
        /// <summary> Defines the option key to specify the table name </summary>
		public static string TABLE_NAME = "OPT.TABLE_NAME";
        /// <summary> Defines the option key to specify the primary sort attribute </summary>
		public static string PRIMARY_SORT_ATTRIBUTE = "OPT.PRIMARY_SORT_ATTRIBUTE";
        /// <summary> Defines the option key to specify the secondary sort attribute </summary>
		public static string SECONDARY_SORT_ATTRIBUTE = "OPT.SECONDARY_SORT_ATTRIBUTE";
        /// <summary> Defines the option key to specify the primary sortint direction</summary>
		public static string PRIMARY_SORT_DIRECTION = "OPT.PRIMARY_SORT_DIRECTION";
        /// <summary> Defines the option key to specify the secondary sorting direction </summary>
		public static string SECONDARY_SORT_DIRECTION = "OPT.SECONDARY_SORT_DIRECTION";
        /// <summary> Defines the option key to specify the paging list</summary>
		public static string PAGING_LIST = "OPT.PAGING_LIST";
        /// <summary> Defines the option key to specify the starting index of the list page</summary>
        public static string STARTING_INDEX = "OPT.STARTING_INDEX";
        /// <summary> Defines the option key to specify the size of the list page</summary>
		public static string PAGE_SIZE = "OPT.PAGE_SIZE";
        /// <summary> Defines the option key to specify this group has a member </summary>
		public static string HAS_MEMBER = "OPT.HAS_MEMBER";
        /// <summary> Defines the option key to specify this group has a manager </summary>
		public static string HAS_MANAGER = "OPT.HAS_MANAGER";
        /// <summary> Defines the option key to specify the subject </summary>
		public static string SUBJECT = "OPT.SUBJECT";
        /// <summary> Defines the option key to specify the body </summary>
		public static string BODY = "OPT.BODY";
        /// <summary> Defines the option key to specify the deleted date </summary>
		public static string DELETED_DATE = "OPT.DELETED_DATE";
        /// <summary> Defines the option key to specify the user who deleted one item </summary>
		public static string DELETED_BY = "OPT.DELETED_BY";
        /// <summary> Defines the option key to specify the original location of one item </summary>
		public static string ORIGINAL_LOCATION = "OPT.ORIGINAL_LOCATION";
        /// <summary> Defines the option key to specify a restore location </summary>
		public static string RESTORE_LOCATION = "OPT.RESTORE_LOCATION";
        /// <summary> Defines the option key to specify a RESOLVE_OBJECTS option used for share leading OD Web Service to lose editing control </summary>
		public static string RESOLVE_OBJECTS = "OPT.RESOLVE_OBJECTS";
        /// <summary> Defines the option key to specify a workflow or share start date</summary>
		public static string START_DATE = "OPT.START_DATE";
        /// <summary> Defines the option key to specify a workflow or share end date</summary>
		public static string END_DATE = "OPT.END_DATE";
        /// <summary> Defines the option key to specify a request justification</summary>
		public static string REQUEST_JUSTIFICATION = "OPT.REQUEST_JUSTIFICATION";
        /// <summary> Defines the option key to specify a condition for 'created date comparison'</summary>
		public static string REQUEST_CREATED_COMPARISON_OPERATOR = "OPT.REQUEST_CREATED_COMPARISON_OPERATOR";
        /// <summary> Defines the option key to specify the name of new document to be created.</summary>
		public static string REQUEST_DEFINITION_DOCUMENT_NAME = "IFS.ATTRIBUTES.NAME";
        /// <summary> Defines the option key to specify the description of new document to be created.</summary>
		public static string REQUEST_DEFINITION_DOCUMENT_DESCRIPTION = "IFS.ATTRIBUTES.DESCRIPTION";
        /// <summary> Defines the option key to specify the name of the Content Object Definition fro new document to be created.</summary>
		public static string REQUEST_DEFINITION_DOCUMENT_DEFINITION_NAME = "IFS.DEFINITIONS.IFS.DocumentDefinition.ContentObjectDef";
        /// <summary> Defines the option key to specify the name of the Content Definition for new content to be created.</summary>
		public static string REQUEST_DEFINITION_CONTENT_DEFINITION_NAME = "IFS.CONTENTSPECS.IFS.ContentObjectDefinition.Content";
        /// <summary> Defines the option key to specify a folder restriction</summary>
		public static string FOLDER_RESTRICTION = "OPT.FOLDER_RESTRICTION";
        /// <summary> Defines the option key to specify an overwrite content define</summary>
		public static string OVERWRITE = ExternalOptions.OVERWRITE;
        /// <summary> Defines the option key to specify a unique name define </summary>
		public static string UNIQUENAME = ExternalOptions.UNIQUENAME;
        /// <summary> Defines the option key to specify a new version define</summary>
		public static string NEWVERSION = ExternalOptions.NEWVERSION;
        /// <summary> Defines the option key to specify a operation type</summary>
		public static string OPERATION = "OPT.OPERATION";
        /// <summary> Defines the option key to specify to remove non-allowed categories</summary>
		public static string REMOVE_NON_ALLOWED_CATEGORIES = ExternalOptions.REMOVE_NON_ALLOWED_CATEGORIES;
        /// <summary> Defines the option key to specify a multilevel folder restriction </summary>
		public static string MULTILEVEL_FOLDER_RESTRICTION = ExternalOptions.MULTILEVEL_FOLDER_RESTRICTION;
        /// <summary> Defines the option key to specify the search come from which folder</summary>
		public static string FOLDER_RESTRICT_TO_DOMAIN = ExternalOptions.FOLDER_RESTRICT_TO_DOMAIN;
        /// <summary> Defines the option key to specify the language of the search result</summary>
		public static string SEARCH_LANGUAGE = ExternalOptions.SEARCH_LANGUAGE;
        /// <summary> Defines the option key to specify the search for documents?</summary>
		public static string SEARCH_FOR_DOCUMENTS = ExternalOptions.SEARCH_FOR_DOCUMENTS;
        /// <summary> Defines the option key to specify the search for folders?</summary>
		public static string SEARCH_FOR_FOLDERS = ExternalOptions.SEARCH_FOR_FOLDERS;
        /// <summary> Defines the option key to specify the search for version history?</summary>
		public static string SEARCH_VERSION_HISTORY = ExternalOptions.SEARCH_VERSION_HISTORY;
        /// <summary> Defines the option key to specify the search for records?</summary>
		public static string SEARCH_RECORDS = ExternalOptions.SEARCH_RECORDS;
        /// <summary> Defines the option key to specify the classes of records go to be searched</summary>
		public static string SEARCH_RECORDS_CLASSNAME = ExternalOptions.SEARCH_RECORDS_CLASSNAME;
        /// <summary> Defines the option key to specify whether the search come from only archive</summary>
		public static string SEARCH_ARCHIVE_FOR_WORKSPACE = ExternalOptions.SEARCH_ARCHIVE_FOR_WORKSPACE;
        /// <summary> Defines the option key to specify the search deleted range(in hours)</summary>
		public static string SEARCH_ARCHIVE_DELETED_RANGE = ExternalOptions.SEARCH_ARCHIVE_DELETED_RANGE;
        /// <summary> Defines the option key to specify the start index of search result</summary>
		public static string RETURN_FROM = ExternalOptions.RETURN_FROM;
        /// <summary> Defines the option key to specify the number of searching results will be returned</summary>
		public static string RETURN_COUNT = ExternalOptions.RETURN_COUNT;
        /// <summary>
        /// Defines the option key to specify the Search Property name
        /// </summary>
        public static string SEARCH_PROPERTY_NAME = @"SEARCH_PROPERTY_NAME";
        /// <summary>
        /// Defines the option key to specify the Search Property Display Name
        /// </summary>
        public static string SEARCH_PROPERTY_DISPLAY_NAME = @"SEARCH_PROPERTY_DISPLAY_NAME";
        /// <summary>
        /// Defines the option key to specify the Search Property Type
        /// </summary>
        public static string SEARCH_PROPERTY_TYPE = @"SEARCH_PROPERTY_TYPE";
        /// <summary>
        /// Defines the option key to specify the Search Property Searchable flag
        /// </summary>
        public static string SEARCH_PROPERTY_SEARCHABLE = @"SEARCH_PROPERTY_SEARCHABLE";
        /// <summary>
        /// Defines the option key to specify the Search Property Selectable flag
        /// </summary>
        public static string SEARCH_PROPERTY_SELECTABLE = @"SEARCH_PROPERTY_SELECTABLE";
        /// <summary>
        /// Defines the option key to specify the Search Property Sortable flag
        /// </summary>
        public static string SEARCH_PROPERTY_SORTABLE = @"SEARCH_PROPERTY_SORTABLE";
        /// <summary>
        /// Defines the option key to specify the Search Property LOV values
        /// </summary>
        public static string SEARCH_PROPERTY_LOV = @"SEARCH_PROPERTY_LOV";
        /// <summary>
        /// Defines the option key to retrieve the Search Results
        /// </summary>
        public static string SEARCH_RESULTS = @"SEARCH_RESULTS";
        /// <summary>
        /// Defines the option key to retrieve the Search Result Count
        /// </summary>
        public static string SEARCH_RESULT_COUNT = @"SEARCH_RESULT_COUNT";
        /// <summary>
        /// Defines the option key to retrieve the quota increment
        /// </summary>
        public static string QUOTA_INCREMENT = @"QUOTA_INCREMENT";
        /// <summary>
        /// Defines the option key to specify the responder comments for a quota request
        /// </summary>
        public static string RESPONDER_COMMENT = @"RESPONDER_COMMENT";
        /// <summary>
        /// Defines the option key to specify the timespan to cache the definition.
        /// Time span is in specified in seconds.
        /// </summary>
        public static string DEFINITION_EXPIRATION_TIME = @"DEFINITION_EXPIRATION_TIME";
        #endregion public Fields
    }
}
