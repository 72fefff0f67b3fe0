/*
 * Collects the shared constants that other code compares against or passes along: exception-info
 * keys, user-preference keys, role keys, request status and lock codes, capability bit flags,
 * labeling, attribute and viewability codes, search operator names, and request, workflow and
 * operation tags. Nothing here computes anything; every member is a static field or const read
 * through the class name. String values are matched by exact text, so == or string.Equals is
 * ordinal and case-sensitive, and numeric codes must match exactly.
 */
namespace TalveRa.Define
{	
	/// <summary>
	/// Has no instance state, so callers never need an instance; every value is reached as
	/// ExternalConstants.NAME.
	/// </summary>
	public class ExternalConstants
	{
		/// <summary>
		/// Does nothing, because every member is static or const.
		/// </summary>
		public ExternalConstants() {}

		/// <summary>
		/// Keys under the shared "ECM.EXCEPTIONINFO." prefix, each naming one entry of exception
		/// detail.
		/// </summary>
		public static string EXCEPTION_INFO_CONFLICTING_OBJECT_ID = "ECM.EXCEPTIONINFO.ConflictingObjectId";
		public static string EXCEPTION_INFO_OBJECT_ID = "ECM.EXCEPTIONINFO.ObjectId";
		public static string EXCEPTION_INFO_MISSING_REQUIRED_METADATA_ATTRIBUTE_IDS = "ECM.EXCEPTIONINFO.MissingMetaDataAttributes";
		public static string EXCEPTION_INFO_MISSING_REQUIRED_METADATA_IDS = "ECM.EXCEPTIONINFO.MissingMetaData";
		public static string EXCEPTION_INFO_NON_ALLOWED_METADATA_IDS = "ECM.EXCEPTIONINFO.NonAllowedMetaData";
		public static string EXCEPTION_INFO_CONFLICT_RESOLUTION_OPTIONS = "ECM.EXCEPTIONINFO.ConflictResolutionOptions";

		/// <summary>
		/// Preference keys are built as "ECM.USERPREFERENCE.", then a group name in capitals, then
		/// a dotted setting name.
		/// </summary>
		public static string USERPREFERENCE_GENERAL_ITEMSPERPAGE = "ECM.USERPREFERENCE.GENERAL.ItemsPerPage";
		public static string USERPREFERENCE_SECURITY_PERSISTENTCOOKIETIMEOUT = "ECM.USERPREFERENCE.SECURITY.PersistentCookieTimeout";
		public static string USERPREFERENCE_MOSTRECENTDOCS_MAXITEMS = "ECM.USERPREFERENCE.MOSTRECENTDOCS.MaxItems";
		public static string USERPREFERENCE_MOSTRECENTDOCS_EXCEPTEDEXTENSIONS = "ECM.USERPREFERENCE.MOSTRECENTDOCS.ExceptedExtensions";
		public static string USERPREFERENCE_WEBDAV_OSCHARENCODING = "ECM.USERPREFERENCE.WEBDAV.OsCharEncoding";
		public static string USERPREFERENCE_WEBDAV_SENDRAWBYTES = "ECM.USERPREFERENCE.WEBDAV.SendRawBytes";
		public static string USERPREFERENCE_UIPROPERTIES_USESSCREENREADER = "ECM.USERPREFERENCE.UIPROPERTIES.UsesScreenReader";
		public static string USERPREFERENCE_UIPROPERTIES_VIEWEDFIRSTLOGIN = "ECM.USERPREFERENCE.UIPROPERTIES.ViewedFirstLogin";
		public static string USERPREFERENCE_UIPROPERTIES_LASTVIEW = "ECM.USERPREFERENCE.UIPROPERTIES.LastView";
		/// <summary>
		/// Unlike its neighbours, this setting name starts with a lower-case letter; with
		/// exact-text matching, changing the case would give a different key.
		/// </summary>
		public static string USERPREFERENCE_UIPROPERTIES_FOLDERTREESTATE = "ECM.USERPREFERENCE.UIPROPERTIES.folderTreeState";
		public static string USERPREFERENCE_UIPROPERTIES_LASTFOLDER = "ECM.USERPREFERENCE.UIPROPERTIES.LastFolder";
		public static string USERPREFERENCE_UIPROPERTIES_PROMPTFORVERSIONINFO = "ECM.USERPREFERENCE.UIPROPERTIES.PromptForVersionInfo";

		/// <summary>
		/// Ends in a dot and names no setting of its own; the table-name values after it carry no
		/// "ECM." prefix.
		/// </summary>
		public static string USERPREFERENCE_SORTING_PREFIX = "ECM.USERPREFERENCE.SORTING.";
		public static string USERPREFERENCE_SORTING_TABLENAME_FILELISTING             = "fileListingTable";
		public static string USERPREFERENCE_SORTING_TABLENAME_VERSIONHISTORY          = "versionHistoryTable";
		public static string USERPREFERENCE_SORTING_TABLENAME_SECURITYCONFIG          = "securityConfigTable";
		public static string USERPREFERENCE_SORTING_TABLENAME_MEMBERLISTING           = "memberListingTable";
		public static string USERPREFERENCE_SORTING_TABLENAME_ROLES                   = "rolesTable";
		public static string USERPREFERENCE_SORTING_TABLENAME_USERSORGROUPSRESULTS    = "usersOrGroupsResultsTable";
		public static string USERPREFERENCE_SORTING_TABLENAME_SELECTEDUSERSORGROUPS   = "selectedUsersOrGroupsTable";
		public static string USERPREFERENCE_SORTING_TABLENAME_JOINABLEWORKSPACES      = "joinableWorkspacesTable";
		public static string USERPREFERENCE_SORTING_TABLENAME_USERSEARCHRESULTS       = "userSearchResultsTable";
		public static string USERPREFERENCE_SORTING_TABLENAME_VIRUSNAMES              = "virusNamesTable";
		public static string USERPREFERENCE_SORTING_TABLENAME_RECENTFILES             = "recentFilesTable";
		public static string USERPREFERENCE_SORTING_TABLENAME_LOCKEDFILES             = "lockedFilesTable";
		public static string USERPREFERENCE_SORTING_TABLENAME_CHECKEDOUTFILES         = "checkedOutFilesTable";
		public static string USERPREFERENCE_SORTING_TABLENAME_WORKFLOWREPORT          = "workflowReportTable";
		public static string USERPREFERENCE_SORTING_TABLENAME_SEARCHRESULTS           = "searchResultsTable";
		/// <summary>
		/// These two table names lack the "Table" ending the others share; the text must stay as
		/// written for matching to hold.
		/// </summary>
		public static string USERPREFERENCE_SORTING_TABLENAME_GROUPMEMBERLIST		  = "groupMemberList";
		public static string USERPREFERENCE_SORTING_TABLENAME_GROUPMEMBERS			  = "groupMembers";

		public static string USERPREFERENCE_USERPROPERTIES_REALM = "ECM.USERPREFERENCE.USERPROPERTIES.Realm";
		public static string USERPREFERENCE_USERPROPERTIES_DOMAIN = "ECM.USERPREFERENCE.USERPROPERTIES.Domain";
		public static string USERPREFERENCE_USERPROPERTIES_DOMAINUSER = "ECM.USERPREFERENCE.USERPROPERTIES.DomainUser";
		public static string USERPREFERENCE_USERPROPERTIES_DOMAINADMINUSER = "ECM.USERPREFERENCE.USERPROPERTIES.DomainAdminUser";
		public static string USERPREFERENCE_USERPROPERTIES_USERNAME = "ECM.USERPREFERENCE.USERPROPERTIES.UserName";
		public static string USERPREFERENCE_USERPROPERTIES_DISPLAYNAME = "ECM.USERPREFERENCE.USERPROPERTIES.DisplayName";
		/// <summary>
		/// These two hold the same strings as the USERPROPERTIES language and character-set keys
		/// below, so both names refer to one key and cannot be told apart by value.
		/// </summary>
		public static string USERPREFERENCE_DEFAULTDOCUMENT_LANGUAGE = "ECM.USERPREFERENCE.USERPROPERTIES.Language";
		public static string USERPREFERENCE_DEFAULTDOCUMENT_CHARSET = "ECM.USERPREFERENCE.USERPROPERTIES.CharacterSet";
		public static string USERPREFERENCE_USERPROPERTIES_LANGUAGE = "ECM.USERPREFERENCE.USERPROPERTIES.Language";
		public static string USERPREFERENCE_USERPROPERTIES_CHARACTERSET = "ECM.USERPREFERENCE.USERPROPERTIES.CharacterSet";
		public static string USERPREFERENCE_USERPROPERTIES_PERSONALWORKSPACE = "ECM.USERPREFERENCE.USERPROPERTIES.PersonalWorkspace";
		public static string USERPREFERENCE_USERPROPERTIES_ISRECORDSADMIN = "ECM.USERPREFERENCE.USERPROPERTIES.IsRecordsAdmin";
		public static string USERPREFERENCE_USERPROPERTIES_EMAILADDRESS = "ECM.USERPREFERENCE.USERPROPERTIES.EmailAddress";
		public static string USERPREFERENCE_USERPROPERTIES_FTPPASSWORD = "ECM.USERPREFERENCE.USERPROPERTIES.FtpPassword";
		public static string USERPREFERENCE_USERPROPERTIES_TIMEZONE = "ECM.USERPREFERENCE.USERPROPERTIES.TimeZone";
		public static string USERPREFERENCE_USERPROPERTIES_LOCALE = "ECM.USERPREFERENCE.USERPROPERTIES.Locale";


		/// <summary>
		/// Role keys share the "ECM.ROLEKEY." prefix and are distinct strings except where noted.
		/// </summary>
		public static string ROLEKEY_NONE               = "ECM.ROLEKEY.None";
		/// <summary>
		/// Holds the same text as ROLEKEY_CONTAINERVIEWER, so a value comparison treats the two
		/// names as one role.
		/// </summary>
		public static string ROLEKEY_DOMAINDISCOVERER   = "ECM.ROLEKEY.ContainerViewer";
		public static string ROLEKEY_CONTAINERVIEWER    = "ECM.ROLEKEY.ContainerViewer";
		public static string ROLEKEY_DOMAINADMIN        = "ECM.ROLEKEY.DomainAdministrator";
		public static string ROLEKEY_USERADMIN          = "ECM.ROLEKEY.UserAdministrator";
		public static string ROLEKEY_CATEGORYADMIN      = "ECM.ROLEKEY.CategoryAdministrator";
		public static string ROLEKEY_RECORDSADMIN       = "ECM.ROLEKEY.RecordsAdministrator";
		public static string ROLEKEY_ROLEADMIN          = "ECM.ROLEKEY.RoleAdministrator";
		public static string ROLEKEY_CONTAINERADMIN     = "ECM.ROLEKEY.ContainerAdministrator";
		public static string ROLEKEY_QUOTAADMIN         = "ECM.ROLEKEY.QuotaAdministrator";
		public static string ROLEKEY_SECURITYADMIN      = "ECM.ROLEKEY.SecurityAdministrator";
		public static string ROLEKEY_CONFIGURATIONADMIN = "ECM.ROLEKEY.ConfigurationAdministrator";
		public static string ROLEKEY_WORKSPACEADMIN     = "ECM.ROLEKEY.WorkspaceAdministrator";
		public static string ROLEKEY_WORKSPACECREATOR    = "ECM.ROLEKEY.WorkspaceCreator";
		public static string ROLEKEY_CONTENTADMIN       = "ECM.ROLEKEY.ContentAdministrator"; 
		public static string ROLEKEY_ADMIN              = "ECM.ROLEKEY.Administrator";
		public static string ROLEKEY_ADMINASSISTANT     = "ECM.ROLEKEY.AdministrativeAssistant";
		public static string ROLEKEY_MANAGER            = "ECM.ROLEKEY.Manager";
		public static string ROLEKEY_DISCOVERER         = "ECM.ROLEKEY.Discoverer";
		public static string ROLEKEY_READER             = "ECM.ROLEKEY.Reader";
		public static string ROLEKEY_AUTHOR             = "ECM.ROLEKEY.Author";
		public static string ROLEKEY_LIMITEDAUTHOR      = "ECM.ROLEKEY.LimitedAuthor";
		public static string ROLEKEY_REVIEWER           = "ECM.ROLEKEY.Reviewer";
		public static string ROLEKEY_CONTENTEDITOR      = "ECM.ROLEKEY.ContentEditor";
		public static string ROLEKEY_COMMENTATOR        = "ECM.ROLEKEY.Commentator";
		public static string ROLEKEY_APPROVER           = "ECM.ROLEKEY.Approver";
		public static string ROLEKEY_ORGANIZER          = "ECM.ROLEKEY.Organizer";
		public static string ROLEKEY_CUSTODIAN          = "ECM.ROLEKEY.Custodian";

		/// <summary>
		/// Pending is 0, succeeded is 1, and the four other outcomes are negative, so among these
		/// codes a test of status &lt; 0 selects exactly canceled, aborted, expired and failed.
		/// </summary>
		public static int REQUEST_STATUS_PENDING   = 0;
		public static int REQUEST_STATUS_CANCELED  = -1;
		public static int REQUEST_STATUS_SUCCEEDED = 1;
		public static int REQUEST_STATUS_ABORTED   = -2;
		public static int REQUEST_STATUS_EXPIRED   = -3;
		public static int REQUEST_STATUS_FAILED    = -4;
		public static long RESPONDER_ESCALATION_VALUE = -1;

		/// <summary>
		/// Only MANUAL, WORKFLOW and DAV are const: their values are copied into calling code at
		/// compile time and may be used as switch case labels, while the static lock codes are read
		/// at run time and cannot be case labels.
		/// </summary>
		public const int LOCKTYPE_MANUAL = 1;
		public static int LOCKTYPE_CHECKOUT = 2;
		public static int LOCKTYPE_FINALIZED = 3;
		public const int LOCKTYPE_WORKFLOW = 4;
		public static int LOCKTYPE_RECORD   = 5;
		public static int LOCKTYPE_FAMILYHASRECORD = 6;
		public const int LOCKTYPE_DAV = 7;
		
		/// <summary>
		/// Same value, 6, as LOCKTYPE_FAMILYHASRECORD, so either name matches the same lock code.
		/// </summary>
		public static int LOCKTYPE_HAS_RECORD = 6;

		/// <summary>
		/// Each capability is a distinct power of two, one bit per capability, so sets are combined
		/// with | and tested with &amp;; for example DISCOVER | GET_CONTENT is 1 | 4 = 5, and 5
		/// &amp; CAPABILITY_GET_CONTENT is 4, which is nonzero, so that capability is present.
		/// </summary>
		public static long CAPABILITY_DISCOVER = 1;
		public static long CAPABILITY_SET_ATTR = 2;
		public static long CAPABILITY_GET_CONTENT = 4;
		public static long CAPABILITY_SET_CONTENT = 8;
		public static long CAPABILITY_DELETE = 16;
		public static long CAPABILITY_LOCK = 32;
		public static long CAPABILITY_ADDITEM = 16384;
		public static long CAPABILITY_ADDVERSION = 1048576;
		/// <summary>
		/// From here each value, starting at 2^32, lies beyond the int range, so masks must be held
		/// in long; casting a mask to int would drop these bits.
		/// </summary>
		public static long CAPABILITY_ADMINISTER_DOMAIN = 4294967296L;
		public static long CAPABILITY_CREATEFOLDER = 8589934592L;
		public static long CAPABILITY_ADMINISTER_USER = 281474976710656L;
		public static long CAPABILITY_ADMINISTER_CATEGORY = 562949953421312L;
		public static long CAPABILITY_ADMINISTER_RECORD = 1125899906842624L;
		public static long CAPABILITY_ADMINISTER_ROLE = 2251799813685248L;
		public static long CAPABILITY_ADMINISTER_CONTAINER = 4503599627370496L;
		public static long CAPABILITY_ADMINISTER_QUOTA = 9007199254740992L;
		public static long CAPABILITY_ADMINISTER_WORKSPACE = 18014398509481984L;
		public static long CAPABILITY_ADMINISTER_SECURITY = 36028797018963968L;
		public static long CAPABILITY_ADMINISTER_CONFIGURATION = 72057594037927936L;
		public static long CAPABILITY_CREATEWORKSPACE = 144115188075855872L;
		public static long CAPABILITY_CREATECONTAINER = 288230376151711744L;
		public static long CAPABILITY_MOVE = 576460752303423488L;
		public static long CAPABILITY_GETMETADATA = 1152921504606846976L;
		public static long CAPABILITY_SETMETADATA = 2305843009213693952L;
		/// <summary>
		/// COPY is 2^62, the highest bit used; 2^63 is the sign bit of long, so every mask built
		/// from these flags stays non-negative.
		/// </summary>
		public static long CAPABILITY_COPY = 4611686018427387904L;

		/// <summary>
		/// Labeling codes run consecutively from 0 to 5, with 0 as the none case.
		/// </summary>
		public static int VERSION_LABELING_NONE = 0;
		public static int VERSION_LABELING_TRIVIAL = 1;
		public static int VERSION_LABELING_LOWERCASE = 2;
		public static int VERSION_LABELING_UPPERCASE = 3;
		public static int VERSION_LABELING_ROMAN = 4;
		public static int VERSION_LABELING_DECIMAL = 5;

		/// <summary>
		/// Membership viewability codes run 1 to 3; no member of this class uses 0.
		/// </summary>
		public static int USERGROUP_MEMBERSHIP_VIEWABLE_BY_ALL = 1;
		public static int USERGROUP_MEMBERSHIP_VIEWABLE_BY_MEMBERS = 2;
		public static int USERGROUP_MEMBERSHIP_VIEWABLE_BY_MANAGERS = 3;

		/// <summary>
		/// Static field initializers run in textual order, so these aliases copy 1, 2 and 3 only
		/// because the USERGROUP fields are declared above them; declared before those fields, they
		/// would read the default 0.
		/// </summary>
		public static int VIEWABLE_BY_ALL = USERGROUP_MEMBERSHIP_VIEWABLE_BY_ALL;
		public static int VIEWABLE_BY_MEMBERS = USERGROUP_MEMBERSHIP_VIEWABLE_BY_MEMBERS;
		public static int VIEWABLE_BY_MANAGERS = USERGROUP_MEMBERSHIP_VIEWABLE_BY_MANAGERS;

		/// <summary>
		/// Two session modes, 1 and 2, with no zero value defined.
		/// </summary>
		public static int SESSION_MODE_NORMAL = 1;
		public static int SESSION_MODE_DOMAIN_ADMINISTRATION = 2;

		/// <summary>
		/// Operator names are upper-case words, with underscores in the compound comparisons; an
		/// exact-text match against "and" or "Equal" would fail.
		/// </summary>
		public static string OPERATOR_AND = "AND"; 
		public static string OPERATOR_OR = "OR";
		public static string OPERATOR_NOT = "NOT";
		public static string OPERATOR_EQUAL = "EQUAL";
		public static string OPERATOR_GREATER_THAN = "GREATER_THAN";
		public static string OPERATOR_GREATER_THAN_EQUAL = "GREATER_THAN_EQUAL";
		public static string OPERATOR_LESS_THAN = "LESS_THAN";
		public static string OPERATOR_LESS_THAN_EQUAL = "LESS_THAN_EQUAL";
		public static string OPERATOR_NOT_EQUAL = "NOT_EQUAL";
		public static string OPERATOR_IN = "IN";
		public static string OPERATOR_CONTAINS = "CONTAINS";
		public static string OPERATOR_HAS_CATEGORY = "HAS_CATEGORY";
		
		/// <summary>
		/// The first three tags carry a BACKGROUNDREQUEST ending, and the record-lifecycle-error
		/// tag has no matching workflow operation in the list below; the others pair by stem with a
		/// WORKFLOWCONFIGURATION value.
		/// </summary>
		public static string ADD_GRANTS_BACKGROUND_REQUEST_REQUEST_TYPE = "ADDGRANTSBACKGROUNDREQUEST";
		public static string DELETE_CONTAINER_BACKGROUND_REQUEST_REQUEST_TYPE = "DELETECONTAINERBACKGROUNDREQUEST";
		public static string SET_CONFIGURATION_BACKGROUND_REQUEST_REQUEST_TYPE = "SETCONFIGURATIONBACKGROUNDREQUEST";
		public static string CREATE_WORKSPACE_REQUEST_TYPE = "CREATEWORKSPACEREQUEST";
		public static string JOIN_WORKSPACE_REQUEST_TYPE = "JOINWORKSPACEREQUEST";
		public static string INCREASE_QUOTA_REQUEST_TYPE = "INCREASEQUOTAREQUEST";
		public static string CHECKIN_REQUEST_TYPE = "CHECKINREQUEST";
		public static string CHECKOUT_REQUEST_TYPE = "CHECKOUTREQUEST";
		public static string COPY_REQUEST_TYPE = "COPYREQUEST";
		public static string CREATE_DOCUMENT_REQUEST_TYPE = "CREATEDOCUMENTREQUEST";
		public static string DELETE_REQUEST_TYPE = "DELETEREQUEST";
		public static string MOVE_REQUEST_TYPE = "MOVEREQUEST";
		public static string READ_DOCUMENT_REQUEST_TYPE = "READDOCUMENTREQUEST";
		public static string USER_REQUEST_REQUEST_TYPE = "USERREQUEST";
		public static string RECORD_LIFECYCLE_ERROR_REQUEST_TYPE = "RECORDLIFECYCLEERRORREQUEST";

		/// <summary>
		/// The codes are not contiguous: 1 to 8, then 12 and 16, so a range check such as type
		/// &lt;= 8 would miss the binary and string-array types.
		/// </summary>
		public static int ATTRIBUTE_TYPE_DATE = 1;
		public static int ATTRIBUTE_TYPE_STRING = 2;
		public static int ATTRIBUTE_TYPE_FLOAT = 3;
		public static int ATTRIBUTE_TYPE_INTEGER = 4;
		public static int ATTRIBUTE_TYPE_BOOLEAN = 5;
		public static int ATTRIBUTE_TYPE_USER = 6;
		public static int ATTRIBUTE_TYPE_GROUP = 7;
		public static int ATTRIBUTE_TYPE_LONG = 8;
		public static int ATTRIBUTE_TYPE_BINARY = 12;
		public static int ATTRIBUTE_TYPE_STRING_ARRAY = 16;

		/// <summary>
		/// Each value is an operation stem followed by WORKFLOWCONFIGURATION, and the stems match
		/// the request-type tags above; there are eleven of these against fifteen request types.
		/// </summary>
		public static string CREATE_WORKSPACE_WORKFLOW_OPERATION = "CREATEWORKSPACEWORKFLOWCONFIGURATION";
		public static string JOIN_WORKSPACE_WORKFLOW_OPERATION = "JOINWORKSPACEWORKFLOWCONFIGURATION";
		public static string INCREASE_QUOTA_WORKFLOW_OPERATION = "INCREASEQUOTAWORKFLOWCONFIGURATION";
		public static string CHECKIN_WORKFLOW_OPERATION = "CHECKINWORKFLOWCONFIGURATION";
		public static string CHECKOUT_WORKFLOW_OPERATION = "CHECKOUTWORKFLOWCONFIGURATION";
		public static string COPY_WORKFLOW_OPERATION = "COPYWORKFLOWCONFIGURATION";
		public static string CREATE_DOCUMENT_WORKFLOW_OPERATION = "CREATEDOCUMENTWORKFLOWCONFIGURATION";
		public static string DELETE_WORKFLOW_OPERATION = "DELETEWORKFLOWCONFIGURATION";
		public static string MOVE_WORKFLOW_OPERATION = "MOVEWORKFLOWCONFIGURATION";
		public static string READ_DOCUMENT_WORKFLOW_OPERATION = "READDOCUMENTWORKFLOWCONFIGURATION";
		public static string USER_REQUEST_WORKFLOW_OPERATION = "USERREQUESTWORKFLOWCONFIGURATION";

		/// <summary>
		/// Two workflow type tags, followed by two display names that contain spaces and must match
		/// their text exactly.
		/// </summary>
		public static string WORKFLOW_TYPE_ORACLE = "ORACLEWORKFLOW";
		public static string WORKFLOW_TYPE_BPEL = "BPELWORKFLOW";
		public static string ORACLE_WORKFLOW_NAME_PARALLEL = "Parallel Vote";
		public static string ORACLE_WORKFLOW_NAME_SERIAL = "Serial Approval";

		/// <summary>
		/// A single parameter name, kept here so that every place that sets or reads the
		/// justification value uses identical text.
		/// </summary>
		public static string WORKFLOW_JUSTIFICATION_PARAMETER_NAME = "IFS_ECM_WORKFLOW_JUSTIFICATION";

		/// <summary>
		/// Each operation string is identical to its field name.
		/// </summary>
		public static string OPERATION_MOVE = "OPERATION_MOVE";
		public static string OPERATION_COPY = "OPERATION_COPY";
		public static string OPERATION_CREATE = "OPERATION_CREATE";
	}
}
