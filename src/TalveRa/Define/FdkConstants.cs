/*
 * Collects the string, int and Int64 codes the rest of the program uses as names for search
 * property types, user preferences, roles, request states, lock types, capabilities, version
 * labeling, membership visibility, session modes, query operators, request types, attribute types
 * and workflow settings. The first seven fields are literals written here. Every field after them
 * takes its initializer from a member of ExternalConstants, usually one with the same name, so
 * this class re-exposes those values under TalveRa.Define. All members are static and are read
 * through the type name. The initializers run once, before first use, so callers need no setup
 * call and no particular call order.
 */
using System;

namespace TalveRa.Define
{
    /// <summary>
    /// Only the private constructor below stands in the way of instances. Code outside the class
    /// body also cannot derive from it, because a derived constructor would have to call that
    /// private one.
    /// </summary>
    public class FdkConstants
    {
        /// <summary>
        /// Empty and private, so no instance can be created from outside. An instance would carry
        /// no state anyway, since every field is static.
        /// </summary>
        private FdkConstants() { }
        /// <summary>
        /// The five search property type names are literals whose text is exactly the field name.
        /// In C#, == between two String operands compares characters, not references, so a value
        /// built or read elsewhere still matches one of these whenever the text is equal, case
        /// included.
        /// </summary>
        public static String SEARCH_PROPERTY_TYPE_STRING = "SEARCH_PROPERTY_TYPE_STRING";
        public static String SEARCH_PROPERTY_TYPE_NUMBER = "SEARCH_PROPERTY_TYPE_NUMBER";
        public static String SEARCH_PROPERTY_TYPE_DATE = "SEARCH_PROPERTY_TYPE_DATE";
        public static String SEARCH_PROPERTY_TYPE_BOOLEAN = "SEARCH_PROPERTY_TYPE_BOOLEAN";
        /// <summary>
        /// CONTENT belongs to the same String family as the four data type names above it. It is
        /// matched by text like them, not by any numeric code.
        /// </summary>
        public static String SEARCH_PROPERTY_TYPE_CONTENT = "SEARCH_PROPERTY_TYPE_CONTENT";
        /// <summary>
        /// Held as a String rather than a char, so it can go straight into string concatenation or
        /// the String.Split overloads that take strings. Every reader gets this single field, so
        /// changing the literal changes the delimiter for all of them at once.
        /// </summary>
        public static String SEPARATOR = ":";
        /// <summary>
        /// Like the fields above it, this is a literal fixed by this file alone, not a value taken
        /// from ExternalConstants.
        /// </summary>
        public static String DAV_MOUNT_POINT = "IFS.ECM.DAV_MOUNT_POINT";


        /// <summary>
        /// From here to the end, each initializer reads ExternalConstants once, when FdkConstants
        /// is initialized. Each field keeps the value it got then unless it is assigned again.
        /// Adding a field here means its source member must first exist in ExternalConstants, or
        /// the initializer will not compile.
        /// </summary>
        public static String EXCEPTION_INFO_CONFLICTING_OBJECT_ID = ExternalConstants.EXCEPTION_INFO_CONFLICTING_OBJECT_ID;
        public static String EXCEPTION_INFO_OBJECT_ID = ExternalConstants.EXCEPTION_INFO_OBJECT_ID;
        public static String EXCEPTION_INFO_MISSING_REQUIRED_METADATA_IDS = ExternalConstants.EXCEPTION_INFO_MISSING_REQUIRED_METADATA_IDS;
        /// <summary>
        /// This name and the one above differ only by the word ATTRIBUTE, so choosing the wrong one
        /// still compiles and quietly reads a different exception info key.
        /// </summary>
        public static String EXCEPTION_INFO_MISSING_REQUIRED_METADATA_ATTRIBUTE_IDS = ExternalConstants.EXCEPTION_INFO_MISSING_REQUIRED_METADATA_ATTRIBUTE_IDS;
        public static String EXCEPTION_INFO_NON_ALLOWED_METADATA_IDS = ExternalConstants.EXCEPTION_INFO_NON_ALLOWED_METADATA_IDS;
        public static String EXCEPTION_INFO_CONFLICT_RESOLUTION_OPTIONS = ExternalConstants.EXCEPTION_INFO_CONFLICT_RESOLUTION_OPTIONS;
        /// <summary>
        /// The USERPREFERENCE fields are String keys only. Nothing here states what type of value
        /// is stored under each key, for example whether ITEMSPERPAGE or PERSISTENTCOOKIETIMEOUT
        /// holds text or a number.
        /// </summary>
        public static String USERPREFERENCE_GENERAL_ITEMSPERPAGE = ExternalConstants.USERPREFERENCE_GENERAL_ITEMSPERPAGE;
        public static String USERPREFERENCE_SECURITY_PERSISTENTCOOKIETIMEOUT = ExternalConstants.USERPREFERENCE_SECURITY_PERSISTENTCOOKIETIMEOUT;
        public static String USERPREFERENCE_MOSTRECENTDOCS_MAXITEMS = ExternalConstants.USERPREFERENCE_MOSTRECENTDOCS_MAXITEMS;
        public static String USERPREFERENCE_MOSTRECENTDOCS_EXCEPTEDEXTENSIONS = ExternalConstants.USERPREFERENCE_MOSTRECENTDOCS_EXCEPTEDEXTENSIONS;
        public static String USERPREFERENCE_WEBDAV_OSCHARENCODING = ExternalConstants.USERPREFERENCE_WEBDAV_OSCHARENCODING;
        public static String USERPREFERENCE_WEBDAV_SENDRAWBYTES = ExternalConstants.USERPREFERENCE_WEBDAV_SENDRAWBYTES;
        public static String USERPREFERENCE_UIPROPERTIES_USESSCREENREADER = ExternalConstants.USERPREFERENCE_UIPROPERTIES_USESSCREENREADER;
        public static String USERPREFERENCE_UIPROPERTIES_VIEWEDFIRSTLOGIN = ExternalConstants.USERPREFERENCE_UIPROPERTIES_VIEWEDFIRSTLOGIN;
        public static String USERPREFERENCE_UIPROPERTIES_LASTVIEW = ExternalConstants.USERPREFERENCE_UIPROPERTIES_LASTVIEW;
        public static String USERPREFERENCE_UIPROPERTIES_FOLDERTREESTATE = ExternalConstants.USERPREFERENCE_UIPROPERTIES_FOLDERTREESTATE;
        public static String USERPREFERENCE_UIPROPERTIES_LASTFOLDER = ExternalConstants.USERPREFERENCE_UIPROPERTIES_LASTFOLDER;
        public static String USERPREFERENCE_UIPROPERTIES_PROMPTFORVERSIONINFO = ExternalConstants.USERPREFERENCE_UIPROPERTIES_PROMPTFORVERSIONINFO;
        /// <summary>
        /// The prefix stands apart from the TABLENAME fields that follow it. This class never joins
        /// it to a table name, so any key built from the two is formed outside this class.
        /// </summary>
        public static String USERPREFERENCE_SORTING_PREFIX = ExternalConstants.USERPREFERENCE_SORTING_PREFIX;
        /// <summary>
        /// Each TABLENAME field down to GROUPMEMBERS is a separate String. Two of them,
        /// GROUPMEMBERLIST and GROUPMEMBERS, differ only by the word LIST, so an equality test on
        /// one never matches the other.
        /// </summary>
        public static String USERPREFERENCE_SORTING_TABLENAME_FILELISTING = ExternalConstants.USERPREFERENCE_SORTING_TABLENAME_FILELISTING;
        public static String USERPREFERENCE_SORTING_TABLENAME_VERSIONHISTORY = ExternalConstants.USERPREFERENCE_SORTING_TABLENAME_VERSIONHISTORY;
        public static String USERPREFERENCE_SORTING_TABLENAME_SECURITYCONFIG = ExternalConstants.USERPREFERENCE_SORTING_TABLENAME_SECURITYCONFIG;
        public static String USERPREFERENCE_SORTING_TABLENAME_MEMBERLISTING = ExternalConstants.USERPREFERENCE_SORTING_TABLENAME_MEMBERLISTING;
        public static String USERPREFERENCE_SORTING_TABLENAME_ROLES = ExternalConstants.USERPREFERENCE_SORTING_TABLENAME_ROLES;
        public static String USERPREFERENCE_SORTING_TABLENAME_USERSORGROUPSRESULTS = ExternalConstants.USERPREFERENCE_SORTING_TABLENAME_USERSORGROUPSRESULTS;
        public static String USERPREFERENCE_SORTING_TABLENAME_SELECTEDUSERSORGROUPS = ExternalConstants.USERPREFERENCE_SORTING_TABLENAME_SELECTEDUSERSORGROUPS;
        public static String USERPREFERENCE_SORTING_TABLENAME_JOINABLEWORKSPACES = ExternalConstants.USERPREFERENCE_SORTING_TABLENAME_JOINABLEWORKSPACES;
        public static String USERPREFERENCE_SORTING_TABLENAME_USERSEARCHRESULTS = ExternalConstants.USERPREFERENCE_SORTING_TABLENAME_USERSEARCHRESULTS;
        public static String USERPREFERENCE_SORTING_TABLENAME_VIRUSNAMES = ExternalConstants.USERPREFERENCE_SORTING_TABLENAME_VIRUSNAMES;
        public static String USERPREFERENCE_SORTING_TABLENAME_RECENTFILES = ExternalConstants.USERPREFERENCE_SORTING_TABLENAME_RECENTFILES;
        public static String USERPREFERENCE_SORTING_TABLENAME_LOCKEDFILES = ExternalConstants.USERPREFERENCE_SORTING_TABLENAME_LOCKEDFILES;
        public static String USERPREFERENCE_SORTING_TABLENAME_CHECKEDOUTFILES = ExternalConstants.USERPREFERENCE_SORTING_TABLENAME_CHECKEDOUTFILES;
        public static String USERPREFERENCE_SORTING_TABLENAME_WORKFLOWREPORT = ExternalConstants.USERPREFERENCE_SORTING_TABLENAME_WORKFLOWREPORT;
        public static String USERPREFERENCE_SORTING_TABLENAME_SEARCHRESULTS = ExternalConstants.USERPREFERENCE_SORTING_TABLENAME_SEARCHRESULTS;
        public static String USERPREFERENCE_SORTING_TABLENAME_GROUPMEMBERLIST = ExternalConstants.USERPREFERENCE_SORTING_TABLENAME_GROUPMEMBERLIST;
        public static String USERPREFERENCE_SORTING_TABLENAME_GROUPMEMBERS = ExternalConstants.USERPREFERENCE_SORTING_TABLENAME_GROUPMEMBERS;
        /// <summary>
        /// The USERPROPERTIES fields share the USERPREFERENCE_ prefix with the UI settings above.
        /// That prefix groups them by name only, and at runtime they are ordinary String keys like
        /// the rest.
        /// </summary>
        public static String USERPREFERENCE_USERPROPERTIES_REALM = ExternalConstants.USERPREFERENCE_USERPROPERTIES_REALM;
        public static String USERPREFERENCE_USERPROPERTIES_DOMAIN = ExternalConstants.USERPREFERENCE_USERPROPERTIES_DOMAIN;
        public static String USERPREFERENCE_USERPROPERTIES_DOMAINUSER = ExternalConstants.USERPREFERENCE_USERPROPERTIES_DOMAINUSER;
        public static String USERPREFERENCE_USERPROPERTIES_DOMAINADMINUSER = ExternalConstants.USERPREFERENCE_USERPROPERTIES_DOMAINADMINUSER;
        public static String USERPREFERENCE_USERPROPERTIES_USERNAME = ExternalConstants.USERPREFERENCE_USERPROPERTIES_USERNAME;
        public static String USERPREFERENCE_USERPROPERTIES_DISPLAYNAME = ExternalConstants.USERPREFERENCE_USERPROPERTIES_DISPLAYNAME;
        public static String USERPREFERENCE_USERPROPERTIES_LANGUAGE = ExternalConstants.USERPREFERENCE_USERPROPERTIES_LANGUAGE;
        public static String USERPREFERENCE_USERPROPERTIES_CHARACTERSET = ExternalConstants.USERPREFERENCE_USERPROPERTIES_CHARACTERSET;
        public static String USERPREFERENCE_USERPROPERTIES_PERSONALWORKSPACE = ExternalConstants.USERPREFERENCE_USERPROPERTIES_PERSONALWORKSPACE;
        public static String USERPREFERENCE_USERPROPERTIES_ISRECORDSADMIN = ExternalConstants.USERPREFERENCE_USERPROPERTIES_ISRECORDSADMIN;
        public static String USERPREFERENCE_USERPROPERTIES_EMAILADDRESS = ExternalConstants.USERPREFERENCE_USERPROPERTIES_EMAILADDRESS;
        public static String USERPREFERENCE_USERPROPERTIES_FTPPASSWORD = ExternalConstants.USERPREFERENCE_USERPROPERTIES_FTPPASSWORD;
        public static String USERPREFERENCE_USERPROPERTIES_TIMEZONE = ExternalConstants.USERPREFERENCE_USERPROPERTIES_TIMEZONE;
        public static String USERPREFERENCE_USERPROPERTIES_LOCALE = ExternalConstants.USERPREFERENCE_USERPROPERTIES_LOCALE;
        /// <summary>
        /// Role keys are Strings compared by text. ROLEKEY_NONE is one more named key in this
        /// group, so the no-role case uses the same type as the others.
        /// </summary>
        public static String ROLEKEY_NONE = ExternalConstants.ROLEKEY_NONE;
        public static String ROLEKEY_CONTAINERVIEWER = ExternalConstants.ROLEKEY_CONTAINERVIEWER;
        public static String ROLEKEY_DOMAINADMIN = ExternalConstants.ROLEKEY_DOMAINADMIN;
        public static String ROLEKEY_USERADMIN = ExternalConstants.ROLEKEY_USERADMIN;
        public static String ROLEKEY_CATEGORYADMIN = ExternalConstants.ROLEKEY_CATEGORYADMIN;
        public static String ROLEKEY_RECORDSADMIN = ExternalConstants.ROLEKEY_RECORDSADMIN;
        public static String ROLEKEY_ROLEADMIN = ExternalConstants.ROLEKEY_ROLEADMIN;
        public static String ROLEKEY_CONTAINERADMIN = ExternalConstants.ROLEKEY_CONTAINERADMIN;
        public static String ROLEKEY_QUOTAADMIN = ExternalConstants.ROLEKEY_QUOTAADMIN;
        public static String ROLEKEY_SECURITYADMIN = ExternalConstants.ROLEKEY_SECURITYADMIN;
        public static String ROLEKEY_CONFIGURATIONADMIN = ExternalConstants.ROLEKEY_CONFIGURATIONADMIN;
        public static String ROLEKEY_WORKSPACEADMIN = ExternalConstants.ROLEKEY_WORKSPACEADMIN;
        public static String ROLEKEY_WORKSPACECREATOR = ExternalConstants.ROLEKEY_WORKSPACECREATOR;
        public static String ROLEKEY_CONTENTADMIN = ExternalConstants.ROLEKEY_CONTENTADMIN;
        public static String ROLEKEY_ADMIN = ExternalConstants.ROLEKEY_ADMIN;
        public static String ROLEKEY_ADMINASSISTANT = ExternalConstants.ROLEKEY_ADMINASSISTANT;
        public static String ROLEKEY_MANAGER = ExternalConstants.ROLEKEY_MANAGER;
        public static String ROLEKEY_DISCOVERER = ExternalConstants.ROLEKEY_DISCOVERER;
        public static String ROLEKEY_READER = ExternalConstants.ROLEKEY_READER;
        public static String ROLEKEY_AUTHOR = ExternalConstants.ROLEKEY_AUTHOR;
        public static String ROLEKEY_LIMITEDAUTHOR = ExternalConstants.ROLEKEY_LIMITEDAUTHOR;
        public static String ROLEKEY_REVIEWER = ExternalConstants.ROLEKEY_REVIEWER;
        public static String ROLEKEY_CONTENTEDITOR = ExternalConstants.ROLEKEY_CONTENTEDITOR;
        public static String ROLEKEY_COMMENTATOR = ExternalConstants.ROLEKEY_COMMENTATOR;
        public static String ROLEKEY_APPROVER = ExternalConstants.ROLEKEY_APPROVER;
        public static String ROLEKEY_ORGANIZER = ExternalConstants.ROLEKEY_ORGANIZER;
        public static String ROLEKEY_CUSTODIAN = ExternalConstants.ROLEKEY_CUSTODIAN;
        /// <summary>
        /// Request statuses are int, while the request types further down are String. Comparing a
        /// status with a request type is therefore a compile error, not a silent mismatch.
        /// </summary>
        public static int REQUEST_STATUS_PENDING = ExternalConstants.REQUEST_STATUS_PENDING;
        public static int REQUEST_STATUS_CANCELED = ExternalConstants.REQUEST_STATUS_CANCELED;
        public static int REQUEST_STATUS_SUCCEEDED = ExternalConstants.REQUEST_STATUS_SUCCEEDED;
        public static int REQUEST_STATUS_ABORTED = ExternalConstants.REQUEST_STATUS_ABORTED;
        public static int REQUEST_STATUS_EXPIRED = ExternalConstants.REQUEST_STATUS_EXPIRED;
        public static int REQUEST_STATUS_FAILED = ExternalConstants.REQUEST_STATUS_FAILED;
        /// <summary>
        /// Lock types are int codes. This class does not say whether they are mutually exclusive or
        /// combinable, so it offers no helper for testing combinations.
        /// </summary>
        public static int LOCKTYPE_MANUAL = ExternalConstants.LOCKTYPE_MANUAL;
        public static int LOCKTYPE_CHECKOUT = ExternalConstants.LOCKTYPE_CHECKOUT;
        public static int LOCKTYPE_FINALIZED = ExternalConstants.LOCKTYPE_FINALIZED;
        public static int LOCKTYPE_WORKFLOW = ExternalConstants.LOCKTYPE_WORKFLOW;
        public static int LOCKTYPE_RECORD = ExternalConstants.LOCKTYPE_RECORD;
        /// <summary>
        /// Reads the same ExternalConstants member as LOCKTYPE_HASRECORD on the next line. The two
        /// fields therefore hold the same number, and no comparison can tell them apart.
        /// </summary>
        public static int LOCKTYPE_FAMILYHASRECORD = ExternalConstants.LOCKTYPE_HAS_RECORD;
        /// <summary>
        /// The field name has no underscore between HAS and RECORD, while its source member does,
        /// so searching the code for one spelling does not find the other.
        /// </summary>
        public static int LOCKTYPE_HASRECORD = ExternalConstants.LOCKTYPE_HAS_RECORD;
        public static int LOCKTYPE_DAV = ExternalConstants.LOCKTYPE_DAV;
        /// <summary>
        /// Capabilities are the only Int64 group in the class; every other numeric field is int.
        /// Storing one in an int needs an explicit cast, and that cast drops the upper 32 bits if
        /// any are set.
        /// </summary>
        public static Int64 CAPABILITY_DISCOVER = ExternalConstants.CAPABILITY_DISCOVER;
        public static Int64 CAPABILITY_SET_ATTR = ExternalConstants.CAPABILITY_SET_ATTR;
        public static Int64 CAPABILITY_GET_CONTENT = ExternalConstants.CAPABILITY_GET_CONTENT;
        public static Int64 CAPABILITY_SET_CONTENT = ExternalConstants.CAPABILITY_SET_CONTENT;
        public static Int64 CAPABILITY_DELETE = ExternalConstants.CAPABILITY_DELETE;
        public static Int64 CAPABILITY_LOCK = ExternalConstants.CAPABILITY_LOCK;
        public static Int64 CAPABILITY_ADDITEM = ExternalConstants.CAPABILITY_ADDITEM;
        public static Int64 CAPABILITY_ADDVERSION = ExternalConstants.CAPABILITY_ADDVERSION;
        /// <summary>
        /// The ADMINISTER_ capabilities run from DOMAIN through CONFIGURATION, with CREATEFOLDER
        /// placed between DOMAIN and USER. Their order here is not a numeric order, since the
        /// values come from ExternalConstants.
        /// </summary>
        public static Int64 CAPABILITY_ADMINISTER_DOMAIN = ExternalConstants.CAPABILITY_ADMINISTER_DOMAIN;
        public static Int64 CAPABILITY_CREATEFOLDER = ExternalConstants.CAPABILITY_CREATEFOLDER;
        public static Int64 CAPABILITY_ADMINISTER_USER = ExternalConstants.CAPABILITY_ADMINISTER_USER;
        public static Int64 CAPABILITY_ADMINISTER_CATEGORY = ExternalConstants.CAPABILITY_ADMINISTER_CATEGORY;
        public static Int64 CAPABILITY_ADMINISTER_RECORD = ExternalConstants.CAPABILITY_ADMINISTER_RECORD;
        public static Int64 CAPABILITY_ADMINISTER_ROLE = ExternalConstants.CAPABILITY_ADMINISTER_ROLE;
        public static Int64 CAPABILITY_ADMINISTER_CONTAINER = ExternalConstants.CAPABILITY_ADMINISTER_CONTAINER;
        public static Int64 CAPABILITY_ADMINISTER_QUOTA = ExternalConstants.CAPABILITY_ADMINISTER_QUOTA;
        public static Int64 CAPABILITY_ADMINISTER_WORKSPACE = ExternalConstants.CAPABILITY_ADMINISTER_WORKSPACE;
        public static Int64 CAPABILITY_ADMINISTER_SECURITY = ExternalConstants.CAPABILITY_ADMINISTER_SECURITY;
        public static Int64 CAPABILITY_ADMINISTER_CONFIGURATION = ExternalConstants.CAPABILITY_ADMINISTER_CONFIGURATION;
        public static Int64 CAPABILITY_CREATEWORKSPACE = ExternalConstants.CAPABILITY_CREATEWORKSPACE;
        public static Int64 CAPABILITY_CREATECONTAINER = ExternalConstants.CAPABILITY_CREATECONTAINER;
        /// <summary>
        /// MOVE, GETMETADATA, SETMETADATA and COPY end the capability group and keep the Int64
        /// type, like all the capabilities above them.
        /// </summary>
        public static Int64 CAPABILITY_MOVE = ExternalConstants.CAPABILITY_MOVE;
        public static Int64 CAPABILITY_GETMETADATA = ExternalConstants.CAPABILITY_GETMETADATA;
        public static Int64 CAPABILITY_SETMETADATA = ExternalConstants.CAPABILITY_SETMETADATA;
        public static Int64 CAPABILITY_COPY = ExternalConstants.CAPABILITY_COPY;
        /// <summary>
        /// Version labeling schemes are int codes. NONE is a named code in the same group, so a
        /// missing scheme is expressed as a value rather than by leaving a field unset.
        /// </summary>
        public static int VERSION_LABELING_NONE = ExternalConstants.VERSION_LABELING_NONE;
        public static int VERSION_LABELING_TRIVIAL = ExternalConstants.VERSION_LABELING_TRIVIAL;
        public static int VERSION_LABELING_LOWERCASE = ExternalConstants.VERSION_LABELING_LOWERCASE;
        public static int VERSION_LABELING_UPPERCASE = ExternalConstants.VERSION_LABELING_UPPERCASE;
        public static int VERSION_LABELING_ROMAN = ExternalConstants.VERSION_LABELING_ROMAN;
        public static int VERSION_LABELING_DECIMAL = ExternalConstants.VERSION_LABELING_DECIMAL;
        /// <summary>
        /// Membership visibility levels are int, while the role keys above are String. A visibility
        /// value cannot be passed where a role key is expected without a compile error.
        /// </summary>
        public static int USERGROUP_MEMBERSHIP_VIEWABLE_BY_ALL = ExternalConstants.USERGROUP_MEMBERSHIP_VIEWABLE_BY_ALL;
        public static int USERGROUP_MEMBERSHIP_VIEWABLE_BY_MEMBERS = ExternalConstants.USERGROUP_MEMBERSHIP_VIEWABLE_BY_MEMBERS;
        public static int USERGROUP_MEMBERSHIP_VIEWABLE_BY_MANAGERS = ExternalConstants.USERGROUP_MEMBERSHIP_VIEWABLE_BY_MANAGERS;
        /// <summary>
        /// These fields are static and not const, so they cannot serve as case labels in a switch
        /// statement. Code that branches on a session mode, or on any other code in this class, has
        /// to compare with == in if chains.
        /// </summary>
        public static int SESSION_MODE_NORMAL = ExternalConstants.SESSION_MODE_NORMAL;
        public static int SESSION_MODE_DOMAIN_ADMINISTRATION = ExternalConstants.SESSION_MODE_DOMAIN_ADMINISTRATION;
        /// <summary>
        /// Logical operators such as AND, OR and NOT share the String type with the comparison
        /// operators that follow. Which kind an operator is can only be told from its text.
        /// </summary>
        public static String OPERATOR_AND = ExternalConstants.OPERATOR_AND;
        public static String OPERATOR_OR = ExternalConstants.OPERATOR_OR;
        public static String OPERATOR_NOT = ExternalConstants.OPERATOR_NOT;
        public static String OPERATOR_EQUAL = ExternalConstants.OPERATOR_EQUAL;
        public static String OPERATOR_GREATER_THAN = ExternalConstants.OPERATOR_GREATER_THAN;
        public static String OPERATOR_GREATER_THAN_EQUAL = ExternalConstants.OPERATOR_GREATER_THAN_EQUAL;
        public static String OPERATOR_LESS_THAN = ExternalConstants.OPERATOR_LESS_THAN;
        public static String OPERATOR_LESS_THAN_EQUAL = ExternalConstants.OPERATOR_LESS_THAN_EQUAL;
        public static String OPERATOR_NOT_EQUAL = ExternalConstants.OPERATOR_NOT_EQUAL;
        /// <summary>
        /// IN, CONTAINS and HAS_CATEGORY close the operator group. Like the others, they are plain
        /// Strings with no marker of how many operands they take.
        /// </summary>
        public static String OPERATOR_IN = ExternalConstants.OPERATOR_IN;
        public static String OPERATOR_CONTAINS = ExternalConstants.OPERATOR_CONTAINS;
        public static String OPERATOR_HAS_CATEGORY = ExternalConstants.OPERATOR_HAS_CATEGORY;
        /// <summary>
        /// The first three request types carry BACKGROUND_REQUEST in their names. Their spelling
        /// must be matched exactly, since REQUEST appears twice in each.
        /// </summary>
        public static String ADD_GRANTS_BACKGROUND_REQUEST_REQUEST_TYPE = ExternalConstants.ADD_GRANTS_BACKGROUND_REQUEST_REQUEST_TYPE;
        public static String DELETE_CONTAINER_BACKGROUND_REQUEST_REQUEST_TYPE = ExternalConstants.DELETE_CONTAINER_BACKGROUND_REQUEST_REQUEST_TYPE;
        public static String SET_CONFIGURATION_BACKGROUND_REQUEST_REQUEST_TYPE = ExternalConstants.SET_CONFIGURATION_BACKGROUND_REQUEST_REQUEST_TYPE;
        /// <summary>
        /// Every request type from CREATE_WORKSPACE through USER_REQUEST has a WORKFLOW_OPERATION
        /// field with the same stem further down. The class does not link each pair, so a new
        /// request type needs its own operation field added separately.
        /// </summary>
        public static String CREATE_WORKSPACE_REQUEST_TYPE = ExternalConstants.CREATE_WORKSPACE_REQUEST_TYPE;
        public static String JOIN_WORKSPACE_REQUEST_TYPE = ExternalConstants.JOIN_WORKSPACE_REQUEST_TYPE;
        public static String INCREASE_QUOTA_REQUEST_TYPE = ExternalConstants.INCREASE_QUOTA_REQUEST_TYPE;
        public static String CHECKIN_REQUEST_TYPE = ExternalConstants.CHECKIN_REQUEST_TYPE;
        public static String CHECKOUT_REQUEST_TYPE = ExternalConstants.CHECKOUT_REQUEST_TYPE;
        public static String COPY_REQUEST_TYPE = ExternalConstants.COPY_REQUEST_TYPE;
        public static String CREATE_DOCUMENT_REQUEST_TYPE = ExternalConstants.CREATE_DOCUMENT_REQUEST_TYPE;
        public static String DELETE_REQUEST_TYPE = ExternalConstants.DELETE_REQUEST_TYPE;
        public static String MOVE_REQUEST_TYPE = ExternalConstants.MOVE_REQUEST_TYPE;
        public static String READ_DOCUMENT_REQUEST_TYPE = ExternalConstants.READ_DOCUMENT_REQUEST_TYPE;
        public static String USER_REQUEST_REQUEST_TYPE = ExternalConstants.USER_REQUEST_REQUEST_TYPE;
        /// <summary>
        /// RECORD_LIFECYCLE_ERROR is the only request type in this run with no matching
        /// WORKFLOW_OPERATION field below.
        /// </summary>
        public static String RECORD_LIFECYCLE_ERROR_REQUEST_TYPE = ExternalConstants.RECORD_LIFECYCLE_ERROR_REQUEST_TYPE;
        /// <summary>
        /// Attribute types are int codes. The SEARCH_PROPERTY_TYPE names at the top are Strings,
        /// and this class provides no conversion between the two families.
        /// </summary>
        public static int ATTRIBUTE_TYPE_DATE = ExternalConstants.ATTRIBUTE_TYPE_DATE;
        public static int ATTRIBUTE_TYPE_STRING = ExternalConstants.ATTRIBUTE_TYPE_STRING;
        public static int ATTRIBUTE_TYPE_FLOAT = ExternalConstants.ATTRIBUTE_TYPE_FLOAT;
        public static int ATTRIBUTE_TYPE_INTEGER = ExternalConstants.ATTRIBUTE_TYPE_INTEGER;
        public static int ATTRIBUTE_TYPE_BOOLEAN = ExternalConstants.ATTRIBUTE_TYPE_BOOLEAN;
        public static int ATTRIBUTE_TYPE_USER = ExternalConstants.ATTRIBUTE_TYPE_USER;
        public static int ATTRIBUTE_TYPE_GROUP = ExternalConstants.ATTRIBUTE_TYPE_GROUP;
        /// <summary>
        /// LONG, BINARY and STRING_ARRAY follow the scalar types. STRING_ARRAY is the only name
        /// here for a multi-valued type, and its code is a separate value from STRING.
        /// </summary>
        public static int ATTRIBUTE_TYPE_LONG = ExternalConstants.ATTRIBUTE_TYPE_LONG;
        public static int ATTRIBUTE_TYPE_BINARY = ExternalConstants.ATTRIBUTE_TYPE_BINARY;
        public static int ATTRIBUTE_TYPE_STRING_ARRAY = ExternalConstants.ATTRIBUTE_TYPE_STRING_ARRAY;
        /// <summary>
        /// The WORKFLOW_OPERATION names follow the same order as the matching request types above,
        /// from CREATE_WORKSPACE to USER_REQUEST. Adding a request type at one end leaves this list
        /// one entry short until a matching field is added here.
        /// </summary>
        public static String CREATE_WORKSPACE_WORKFLOW_OPERATION = ExternalConstants.CREATE_WORKSPACE_WORKFLOW_OPERATION;
        public static String JOIN_WORKSPACE_WORKFLOW_OPERATION = ExternalConstants.JOIN_WORKSPACE_WORKFLOW_OPERATION;
        public static String INCREASE_QUOTA_WORKFLOW_OPERATION = ExternalConstants.INCREASE_QUOTA_WORKFLOW_OPERATION;
        public static String CHECKIN_WORKFLOW_OPERATION = ExternalConstants.CHECKIN_WORKFLOW_OPERATION;
        public static String CHECKOUT_WORKFLOW_OPERATION = ExternalConstants.CHECKOUT_WORKFLOW_OPERATION;
        public static String COPY_WORKFLOW_OPERATION = ExternalConstants.COPY_WORKFLOW_OPERATION;
        public static String CREATE_DOCUMENT_WORKFLOW_OPERATION = ExternalConstants.CREATE_DOCUMENT_WORKFLOW_OPERATION;
        public static String DELETE_WORKFLOW_OPERATION = ExternalConstants.DELETE_WORKFLOW_OPERATION;
        public static String MOVE_WORKFLOW_OPERATION = ExternalConstants.MOVE_WORKFLOW_OPERATION;
        public static String READ_DOCUMENT_WORKFLOW_OPERATION = ExternalConstants.READ_DOCUMENT_WORKFLOW_OPERATION;
        public static String USER_REQUEST_WORKFLOW_OPERATION = ExternalConstants.USER_REQUEST_WORKFLOW_OPERATION;
        /// <summary>
        /// The workflow type and workflow name fields are Strings. This class states no link
        /// between a workflow name and the workflow type it belongs to.
        /// </summary>
        public static String WORKFLOW_TYPE_ORACLE = ExternalConstants.WORKFLOW_TYPE_ORACLE;
        public static String WORKFLOW_TYPE_BPEL = ExternalConstants.WORKFLOW_TYPE_BPEL;
        public static String ORACLE_WORKFLOW_NAME_PARALLEL = ExternalConstants.ORACLE_WORKFLOW_NAME_PARALLEL;
        public static String ORACLE_WORKFLOW_NAME_SERIAL = ExternalConstants.ORACLE_WORKFLOW_NAME_SERIAL;
        /// <summary>
        /// This is the last field in the class. It names a parameter, and the value passed under
        /// that name is not defined anywhere in this class.
        /// </summary>
        public static String WORKFLOW_JUSTIFICATION_PARAMETER_NAME = ExternalConstants.WORKFLOW_JUSTIFICATION_PARAMETER_NAME;
    }
}
