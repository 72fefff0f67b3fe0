/*
 * Gathers the numeric codes and string keys the rest of the program shares into one class that
 * cannot be instantiated. At the top are int codes that tag value types. Two small sets of int
 * fields give numbered positions for attribute properties and for workflow parameter properties.
 * The many string fields that follow each hold a key. Three OD_IFS_ fields pair a two-line prompt
 * text with an IFS_ key by name. No member reads another at run time, so the members can be used
 * in any order.
 */
using System;

namespace TalveRa.Define
{
    /// <summary>
    /// Serves only as a holder for named values: every member is const or static, so callers reach
    /// them through the class name and never need an object.
    /// </summary>
    public class Attributes
    {
        /// <summary>
        /// Type codes for attribute values. The codes run 1 to 6 and then 8, 9 and 10, so 7 is not
        /// assigned. Being const, each value is copied into every compiled caller, so changing a
        /// number means rebuilding all code that uses it.
        /// </summary>
        public const int OD_DATE = 1;
        public const int OD_STRING = 2;
        public const int OD_DOUBLE = 3;
        public const int OD_INT = 4;
        public const int OD_BOOL = 5;
        public const int OD_USER = 6;
        public const int OD_LONG = 8;
        /// <summary>
        /// The enumeration codes are aliases, not new numbers: OD_ENUM_STRING equals OD_STRING (2),
        /// OD_ENUM_INT equals OD_INT (4) and OD_ENUM_LONG equals OD_LONG (8). A switch cannot give
        /// an enumeration code and its base code separate case labels, since C# rejects duplicate
        /// case values. Code that receives 4 cannot tell which of the two names was used.
        /// </summary>
        public const int OD_ENUM_STRING = 2;
        public const int OD_ENUM_INT = 4;
        public const int OD_ENUM_LONG = 8;
        /// <summary>
        /// OD_TIME_PERIOD and OD_PATH continue after OD_LONG's 8, which makes 10 the highest type
        /// code in this class.
        /// </summary>
        public const int OD_TIME_PERIOD = 9;
        public const int OD_PATH = 10;

        /// <summary>
        /// Each of these five keys holds text equal to its own name. Unlike the string fields
        /// further down, they are const, so they can serve as switch case labels and as attribute
        /// arguments.
        /// </summary>
        public const String IFS_ECM_WORKFLOW_JUSTIFICATION = "IFS_ECM_WORKFLOW_JUSTIFICATION";
        public const String IFS_REQUEST_TIMEOUT = "IFS_REQUEST_TIMEOUT";
        public const String IFS_RESPONDER_TIMEOUT = "IFS_RESPONDER_TIMEOUT";
        /// <summary>
        /// The two vote-count keys have no matching OD_IFS_ prompt text in this class. Only the
        /// justification and the two timeouts have one.
        /// </summary>
        public const String IFS_ECM_WORKFLOW_MINYESVOTES = "IFS_ECM_WORKFLOW_MINYESVOTES";
        public const String IFS_ECM_WORKFLOW_MINNOVOTES = "IFS_ECM_WORKFLOW_MINNOVOTES";

        /// <summary>
        /// A private constructor stops code outside the class from creating an instance or deriving
        /// from it, because a derived class would have no accessible base constructor to call.
        /// </summary>
        private Attributes() { }

        /// <summary>
        /// Attribute property positions numbered 0 through 9 with no gaps. These are static fields
        /// rather than const, so they are read at run time and cannot be used as case labels. A new
        /// property placed after OD_iATTRIBUTE_HIDDEN would take 10 to keep the run unbroken.
        /// </summary>
        public static int OD_iDISPLAY_NAME = 0;
        public static int OD_iATTRIBUTE_NAME = 1;
        public static int OD_iATTRIBUTE_TYPE = 2;
        public static int OD_iATTRIBUTE_DEFAULT = 3;
        public static int OD_iATTRIBUTE_PROMPTED = 4;
        public static int OD_iATTRIBUTE_REQUIRED = 5;
        public static int OD_iATTRIBUTE_SETTABLE = 6;
        public static int OD_iATTRIBUTE_UPDATEABLE = 7;
        public static int OD_iATTRIBUTE_ENUMERATION = 8;
        public static int OD_iATTRIBUTE_HIDDEN = 9;

        /// <summary>
        /// A separate run of positions, 0 through 3, for workflow parameter properties. It reuses
        /// the numbers of the attribute set, so the two sets cannot be mixed in one layout. For
        /// example, OD_iATTRIBUTE_TYPE and OD_iWORKFLOW_PARAMETER_PROMPTED are both 2.
        /// </summary>
        public static int OD_iWORKFLOW_PARAMETER_NAME = 0;
        public static int OD_iWORKFLOW_PARAMETER_DEFAULT_VALUE = 1;
        public static int OD_iWORKFLOW_PARAMETER_PROMPTED = 2;
        public static int OD_iWORKFLOW_PARAMETER_REQUIRED = 3;

        /// <summary>
        /// UNIQUE_KEY is mixed case, unlike the upper-case keys that follow. A case-sensitive
        /// comparison with "UNIQUEKEY" or "UNIQUE_KEY" will not match it.
        /// </summary>
        public static String UNIQUE_KEY = "UniqueKey";
        /// <summary>
        /// Each prompt text is a heading line that starts with an asterisk, then CRLF, then one
        /// sentence. Splitting the request timeout text on "\r\n" gives two parts: "*Request
        /// Timeout" and "Number of days before request expires.". Each field pairs with an IFS_
        /// const above once the OD_ prefix is dropped. The responder timeout heading reads
        /// Escalation Period rather than repeating the key's words.
        /// </summary>
        public static String OD_IFS_ECM_WORKFLOW_JUSTIFICATION = "*Justification\r\nRequestor's justification for submitting the request.";
        public static String OD_IFS_REQUEST_TIMEOUT = "*Request Timeout\r\nNumber of days before request expires.";
        public static String OD_IFS_RESPONDER_TIMEOUT = "*Escalation Period\r\nNumber of days before request is escalated to next responder.";

        /// <summary>
        /// String keys for object properties. For nearly every field below, the text equals the
        /// field name. Where the two differ, the text is what any comparison sees, so code should
        /// refer to the field rather than retype the text.
        /// </summary>
        public static String ID = "ID";
        public static String NAME = "NAME";
        public static String TYPE = "TYPE";
        public static String CUSTOM_ALL = "CUSTOM_ALL";
        public static String SIZE = "SIZE";
        public static String ETAG = "ETAG";
        public static String DESCRIPTION = "DESCRIPTION";
        public static String RECORD = "RECORD";
        public static String CATEGORIES = "CATEGORIES";
        public static String JOINABLE_WORKSPACE_DESCRIPTION = "JOINABLE_WORKSPACE_DESCRIPTION";
        public static String UNDERLYING_WORKSPACE_ID = "UNDERLYING_WORKSPACE_ID";
        public static String LAST_MODIFIED_DATE = "LAST_MODIFIED_DATE";
        public static String LAST_MODIFIED_BY = "LAST_MODIFIED_BY";
        /// <summary>
        /// CREATE_DATE and CREATED_BY use different word forms, unlike the LAST_MODIFIED_DATE and
        /// LAST_MODIFIED_BY pair above. Building one key from the other by swapping the suffix
        /// would therefore give a text that is not defined here.
        /// </summary>
        public static String CREATE_DATE = "CREATE_DATE";
        public static String CREATED_BY = "CREATED_BY";
        public static String MIME_TYPE = "MIME_TYPE";
        public static String IS_RECOGNIZED_MIME_TYPE = "IS_RECOGNIZED_MIME_TYPE";
        public static String DOCUMENT_LANGUAGE = "DOCUMENT_LANGUAGE";
        public static String DOCUMENT_CHARACTER_SET = "DOCUMENT_CHARACTER_SET";
        public static String CHARACTER_SET_RELEVANT = "CHARACTER_SET_RELEVANT";
        public static String HAS_SUBFOLDERS = "HAS_SUBFOLDERS";
        public static String HAS_ITEMS = "HAS_ITEMS";
        public static String FOLDER_ITEMS = "FOLDER_ITEMS";
        public static String SUBFOLDER_ITEMS = "SUBFOLDER_ITEMS";
        public static String FAMILY = "FAMILY";
        public static String IS_VERSION_CONTROLLED = "IS_VERSION_CONTROLLED";
        public static String VERSIONS = "VERSIONS";
        public static String LAST_VERSION = "LAST_VERSION";
        public static String WORKING_COPY = "WORKING_COPY";
        /// <summary>
        /// CAN_CHECKOUT is also the tail of CAN_CANCEL_CHECKOUT, so a test that a key ends with or
        /// contains "CHECKOUT" matches both of them, and CHECKOUT_COMMENT and CHECKOUT_DATE further
        /// down as well.
        /// </summary>
        public static String CAN_CHECKOUT = "CAN_CHECKOUT";
        public static String CAN_CANCEL_CHECKOUT = "CAN_CANCEL_CHECKOUT";
        public static String CAN_CHECKIN = "CAN_CHECKIN";
        public static String IS_QUARANTINED = "IS_QUARANTINED";
        public static String QUARANTINED_DATE = "QUARANTINED_DATE";
        public static String LAST_SCANNED_DEFINITION_DATE = "LAST_SCANNED_DEFINITION_DATE";
        public static String REPAIR_ATTEMPTS = "REPAIR_ATTEMPTS";
        public static String RETENTION_DATE = "RENTENTION_DATE";
        public static String VERSIONED_DOCUMENT = "VERSIONED_DOCUMENT";
        public static String CHECKOUT_COMMENT = "CHECKOUT_COMMENT";
        public static String CHECKOUT_DATE = "CHECKOUT_DATE";
        public static String CHECKED_OUT_BY = "CHECKED_OUT_BY";
        public static String VERSION_COMMENT = "VERSION_COMMENT";
        public static String VERSION_LABEL = "VERSION_LABEL";
        public static String VERSION_NUMBER = "VERSION_NUMBER";
        public static String DO_NOT_PURGE = "DO_NOT_PURGE";
        /// <summary>
        /// CAN_COPY_VERSION is the leading part of CAN_COPY_VERSION_TO_WORKING_COPY and
        /// CAN_COPY_VERSION_TO_LATEST. A starts-with test on it matches three keys, so only an
        /// exact comparison picks out the plain copy permission.
        /// </summary>
        public static String CAN_DELETE_VERSION = "CAN_DELETE_VERSION";
        public static String CAN_MOVE_VERSION = "CAN_MOVE_VERSION";
        public static String CAN_COPY_VERSION = "CAN_COPY_VERSION";
        public static String CAN_COPY_VERSION_TO_WORKING_COPY = "CAN_COPY_VERSION_TO_WORKING_COPY";
        public static String CAN_COPY_VERSION_TO_LATEST = "CAN_COPY_VERSION_TO_LATEST";
        /// <summary>
        /// CHARACTER_SET and LANGUAGE are distinct texts from DOCUMENT_CHARACTER_SET and
        /// DOCUMENT_LANGUAGE above. A lookup with one pair never finds a value stored under the
        /// other.
        /// </summary>
        public static String CHARACTER_SET = "CHARACTER_SET";
        public static String LANGUAGE = "LANGUAGE";
        public static String LOCALE = "LOCALE";
        public static String TIME_ZONE = "TIME_ZONE";
        /// <summary>
        /// DOMAIN is the leading part of DOMAIN_USER, DOMAIN_ADMIN_USER and DOMAIN_ENABLED.
        /// Matching on the prefix "DOMAIN" instead of exact text would pick up four keys.
        /// </summary>
        public static String DOMAIN = "DOMAIN";
        public static String DOMAIN_USER = "DOMAIN_USER";
        public static String DOMAIN_ADMIN_USER = "DOMAIN_ADMIN_USER";
        public static String USER_NAME = "USER_NAME";
        public static String DISPLAY_NAME = "DISPLAY_NAME";
        public static String REALM = "REALM";
        public static String WORLD_GRANTS_ENABLED = "WORLD_GRANTS_ENABLED";
        public static String DEFAULT_WORKSPACE_ROLES = "DEFAULT_WORKSPACE_ROLES";
        public static String PERSONAL_WORKSPACES_ENABLED = "PERSONAL_WORKSPACES_ENABLED";
        public static String PERSONAL_WORKSPACE = "PERSONAL_WORKSPACE";
        public static String DOMAIN_ENABLED = "DOMAIN_ENABLED";
        public static String IS_DEFAULT_DOMAIN = "IS_DEFAULT_DOMAIN";
        public static String USER_WORKSPACES_ROOT = "USER_WORKSPACES_ROOT";
        public static String ALL_USERS_GROUP = "ALL_USERS_GROUP";
        public static String ALL_ADMIN_USERS_GROUP = "ALL_ADMIN_USERS_GROUP";
        public static String WORLD_GROUP = "WORLD_GROUP";
        public static String MOST_RECENT_DOCS_MAX_ITEMS = "MOST_RECENT_DOCS_MAX_ITEMS";
        public static String IS_IN_ARCHIVE = "IS_IN_ARCHIVE";
        public static String IS_IN_TRASH = "IS_IN_TRASH";
        public static String PATH = "PATH";
        public static String URL = "URL";
        public static String ICON_URL = "ICON_URL";
        public static String ID_URL = "ID_URL";
        public static String PARENT_FOLDER = "PARENT_FOLDER";
        public static String FIRST_NAME = "FIRST_NAME";
        public static String LAST_NAME = "LAST_NAME";
        public static String EMAIL_ADDRESS = "EMAIL_ADDRESS";
        public static String LINK_DESTINATION = "LINK_DESTINATION";
        public static String LINK_IS_BROKEN = "LINK_IS_BROKEN";
        public static String CREATE_WORKSPACE_REQUEST_ALLOWED = "CREATE_WORKSPACE_REQUEST_ALLOWED";
        public static String JOINABLE = "JOINABLE";
        /// <summary>
        /// The TRASH_ and ARCHIVE_ groups below run in parallel, each with an ENABLED, a
        /// MIN_HOLDING_PERIOD and an AUTO_EMPTY_ENABLED key. Four keys begin with "TRASH_" and four
        /// with "ARCHIVE_", counting ARCHIVE_QUOTA_CONSUMED. IS_IN_TRASH and IS_IN_ARCHIVE match
        /// neither prefix.
        /// </summary>
        public static String TRASH_FOLDER = "TRASH_FOLDER";
        public static String TRASH_ENABLED = "TRASH_ENABLED";
        public static String TRASH_MIN_HOLDING_PERIOD = "TRASH_MIN_HOLDING_PERIOD";
        public static String TRASH_AUTO_EMPTY_ENABLED = "TRASH_AUTO_EMPTY_ENABLED";
        public static String ARCHIVE = "ARCHIVE";
        public static String ARCHIVE_ENABLED = "ARCHIVE_ENABLED";
        public static String ARCHIVE_MIN_HOLDING_PERIOD = "ARCHIVE_MIN_HOLDING_PERIOD";
        public static String ARCHIVE_AUTO_EMPTY_ENABLED = "ARCHIVE_AUTO_EMPTY_ENABLED";
        public static String ARCHIVE_QUOTA_CONSUMED = "ARCHIVE_QUOTA_CONSUMED";
        public static String CONFIGURATION_ENABLED = "CONFIGURATION_ENABLED";
        /// <summary>
        /// CONFIGURATION_ ends with an underscore, unlike the complete keys around it. In this
        /// class its text is the leading part of CONFIGURATION_ENABLED only.
        /// VERSIONING_CONFIGURATION and SECURITY_CONFIGURATION do not start with it, because the
        /// word comes later in their text.
        /// </summary>
        public static String CONFIGURATION_ = "CONFIGURATION_";
        /// <summary>
        /// VERSIONING_CONFIGURATION is the leading part of the four VERSIONING_CONFIGURATION_ keys
        /// after it, so an exact comparison is needed to tell the whole configuration from one of
        /// its settings.
        /// </summary>
        public static String VERSIONING_CONFIGURATION = "VERSIONING_CONFIGURATION";
        public static String HAS_EXPLICIT_VERSIONING_CONFIGURATION = "HAS_EXPLICIT_VERSIONING_CONFIGURATION";
        public static String VERSIONING_CONFIGURATION_AUTO_VERSION = "VERSIONING_CONFIGURATION_AUTO_VERSION";
        public static String VERSIONING_CONFIGURATION_AUTO_LABEL = "VERSIONING_CONFIGURATION_AUTO_LABEL";
        public static String VERSIONING_CONFIGURATION_MAX_VERSIONS = "VERSIONING_CONFIGURATION_MAX_VERSIONS";
        public static String VERSIONING_CONFIGURATION_LABEL_TYPE = "VERSIONING_CONFIGURATION_LABEL_TYPE";
        public static String MEMBER_LIST = "MEMBER_LIST";
        public static String ALL_USER_MEMBERS = "ALL_USER_MEMBERS";
        public static String GROUP_MEMBER_LIST = "GROUP_MEMBER_LIST";
        public static String IS_EXTERNALLY_MANAGED = "IS_EXTERNALLY_MANAGED";
        public static String IS_INTERNAL = "IS_INTERNAL";
        public static String IS_ALL_USERS_GROUP = "IS_ALL_USERS_GROUP";
        public static String IS_ALL_ADMIN_USERS_GROUP = "IS_ALL_ADMIN_USERS_GROUP";
        public static String IS_WORLD = "IS_WORLD";
        public static String MANAGER_LIST = "MANAGER_LIST";
        public static String RECORD_CATEGORY_ID = "RECORD_CATEGORY_ID";
        public static String RECORDIZED_OBJECT = "RECORDIZED_OBJECT";
        public static String DISPOSITION_DESCRIPTION = "DISPOSITION_DESCRIPTION";
        public static String CUTOFF_FREQUENCY = "CUTOFF_FREQUENCY";
        /// <summary>
        /// Every key from CUTOFF_FREQUENCY_NONE through CUTOFF_FREQUENCY_MULTIPLIER begins with
        /// "CUTOFF_FREQUENCY_". A starts-with test on that text matches six keys: the five
        /// frequency names and the multiplier.
        /// </summary>
        public static String CUTOFF_FREQUENCY_NONE = "CUTOFF_FREQUENCY_NONE";
        public static String CUTOFF_FREQUENCY_DAILY = "CUTOFF_FREQUENCY_DAILY";
        public static String CUTOFF_FREQUENCY_WEEKLY = "CUTOFF_FREQUENCY_WEEKLY";
        public static String CUTOFF_FREQUENCY_MONTHLY = "CUTOFF_FREQUENCY_MONTHLY";
        public static String CUTOFF_FREQUENCY_YEARLY = "CUTOFF_FREQUENCY_YEARLY";
        public static String CUTOFF_FREQUENCY_MULTIPLIER = "CUTOFF_FREQUENCY_MULTIPLIER";
        public static String IS_CUTOFF_INHERITED = "IS_CUTOFF_INHERITED";
        public static String INITIAL_CUTOFF_DATE = "INITIAL_CUTOFF_DATE";
        public static String NEXT_CUTOFF_DATE = "NEXT_CUTOFF_DATE";
        public static String LAST_CUTOFF_DATE = "LAST_CUTOFF_DATE";
        public static String DISPOSITION_PHASES = "DISPOSITION_PHASES";
        public static String ACTION = "ACTION";
        /// <summary>
        /// The five DISPOSITION_ACTION_ keys share a prefix, while the key ACTION above them is
        /// plain text without that prefix. Looking up ACTION therefore never returns one of these
        /// five names.
        /// </summary>
        public static String DISPOSITION_ACTION_RETAIN = "DISPOSITION_ACTION_RETAIN";
        public static String DISPOSITION_ACTION_MOVE = "DISPOSITION_ACTION_MOVE";
        public static String DISPOSITION_ACTION_TRANSFER = "DISPOSITION_ACTION_TRANSFER";
        public static String DISPOSITION_ACTION_ACCESSION = "DISPOSITION_ACTION_ACCESSION";
        public static String DISPOSITION_ACTION_DELETE = "DISPOSITION_ACTION_DELETE";
        public static String RETENTION = "RETENTION";
        public static String STORAGE_DEVICE = "STORAGE_DEVICE";
        /// <summary>
        /// Three STORAGE_DEVICE_ keys follow STORAGE_DEVICE and share its text as a prefix, so
        /// telling the key from its named devices requires exact comparison.
        /// </summary>
        public static String STORAGE_DEVICE_DATABASE = "STORAGE_DEVICE_DATABASE";
        public static String STORAGE_DEVICE_BFILE = "STORAGE_DEVICE_BFILE";
        public static String STORAGE_DEVICE_HSM = "STORAGE_DEVICE_HSM";
        public static String DESTINATION_FOLDER = "DESTINATION_FOLDER";
        public static String DESTINATION_STRING = "DESTINATION_STRING";
        public static String DISPOSITION_EVENT = "DISPOSITION_EVENT";
        public static String CUTOFF_EVENT = "CUTOFF_EVENT";
        public static String CLOSE_EVENT = "CLOSE_EVENT";
        public static String IS_FROZEN = "IS_FROZEN";
        public static String IS_CLOSED = "IS_CLOSED";
        public static String VITAL_RECORD = "VITAL_RECORD";
        public static String PERMANENT_RECORD = "PERMANENT_RECORD";
        public static String DISPOSITION_AUTHORITY = "DISPOSITION_AUTHORITY";
        public static String START_DATE = "START_DATE";
        public static String END_DATE = "END_DATE";
        public static String END_EVENT = "END_EVENT";
        public static String CURRENT_DISPOSITION_PHASE = "CURRENT_DISPOSITION_PHASE";
        public static String RECORD_CATEGORY = "RECORD_CATEGORY";
        public static String QUALIFIED_NAME = "QUALIFIED_NAME";
        public static String RECORDS_MANAGEMENT_PARENT = "RECORDS_MANAGEMENT_PARENT";
        public static String HAS_RECORD_BEHAVIOR = "HAS_RECORD_BEHAVIOR";
        public static String CAN_RECORDIZE = "CAN_RECORDIZE";
        public static String ERROR_FLAG = "ERROR_FLAG";
        public static String IS_RECORD = "IS_RECORD";
        public static String IS_DOD_FILEPLAN = "IS_DOD_FILEPLAN";
        public static String HAS_IMMEDIATE_CHILDREN = "HAS_IMMEDIATE_CHILDREN";
        public static String SUBJECT = "SUBJECT";
        public static String ADDRESSEES = "ADDRESSEES";
        public static String OTHER_ADDRESSEES = "OTHER_ADDRESSEES";
        public static String AUTHOR = "AUTHOR";
        public static String FILED_BY = "FILED_BY";
        public static String FILED_DATE = "FILED_DATE";
        public static String FORMAT = "FORMAT";
        public static String LOCATION = "LOCATION";
        public static String MEDIA_TYPE = "MEDIA_TYPE";
        public static String ORIGINATING_ORGANIZATION = "ORIGINATING_ORGANIZATION";
        public static String PUBLICATION_DATE = "PUBLICATION_DATE";
        public static String RECEIVED_DATE = "RECEIVED_DATE";
        public static String CLASS_NAME = "CLASS_NAME";
        public static String SUPERCLASS = "SUPERCLASS";
        public static String CLASS_ABSTRACT = "CLASS_ABSTRACT";
        /// <summary>
        /// CLASS_ ends with an underscore and is the leading part of five keys here: CLASS_NAME,
        /// CLASS_ABSTRACT, CLASS_HAS_SUBCLASSES, CLASS_HIDDEN and CLASS_COPIED. SUPERCLASS does not
        /// start with it.
        /// </summary>
        public static String CLASS_ = "CLASS_";
        public static String CLASS_HAS_SUBCLASSES = "CLASS_HAS_SUBCLASSES";
        public static String CLASS_HIDDEN = "CLASS_HIDDEN";
        public static String CLASS_COPIED = "CLASS_COPIED";
        /// <summary>
        /// ATTRIBUTE_DETAILS and ATTRIBUTE_DETAIL differ only by the final S, so a starts-with test
        /// on the singular also matches the plural.
        /// </summary>
        public static String ATTRIBUTE_DETAILS = "ATTRIBUTE_DETAILS";
        public static String ATTRIBUTE_DETAIL = "ATTRIBUTE_DETAIL";
        /// <summary>
        /// Several of these keys share words with the OD_iATTRIBUTE_ positions above, but those
        /// positions are ints and these keys are strings. ATTRIBUTE_CLASS_OBJECT, ATTRIBUTE_INDEXED
        /// and ATTRIBUTE_OVERRIDEABLE have no position counterpart.
        /// </summary>
        public static String ATTRIBUTE_NAME = "ATTRIBUTE_NAME";
        public static String ATTRIBUTE_CLASS_OBJECT = "ATTRIBUTE_CLASS_OBJECT";
        public static String ATTRIBUTE_TYPE = "ATTRIBUTE_TYPE";
        public static String ATTRIBUTE_REQUIRED = "ATTRIBUTE_REQUIRED";
        public static String ATTRIBUTE_SETTABLE = "ATTRIBUTE_SETTABLE";
        public static String ATTRIBUTE_UPDATEABLE = "ATTRIBUTE_UPDATEABLE";
        public static String ATTRIBUTE_HIDDEN = "ATTRIBUTE_HIDDEN";
        public static String ATTRIBUTE_INDEXED = "ATTRIBUTE_INDEXED";
        public static String ATTRIBUTE_PROMPTED = "ATTRIBUTE_PROMPTED";
        public static String ATTRIBUTE_OVERRIDEABLE = "ATTRIBUTE_OVERRIDEABLE";
        public static String ATTRIBUTE_DEFAULT = "ATTRIBUTE_DEFAULT";
        public static String ATTRIBUTE_ENUMERATION = "ATTRIBUTE_ENUMERATION";
        public static String CATEGORY_CLASS_OBJECT = "CATEGORY_CLASS_OBJECT";
        public static String CATEGORY_CLASSES = "CATEGORY_CLASSES";
        public static String ROOT_CATEGORY_CLASSES = "ROOT_CATEGORY_CLASSES";
        public static String DIRECT_CATEGORY_SUBCLASSES = "DIRECT_CATEGORY_SUBCLASSES";
        public static String METADATA_ATTRIBUTES = "METADATA_ATTRIBUTES";
        public static String METADATA_DIRECT_ATTRIBUTES = "METADATA_DIRECT_ATTRIBUTES";
        public static String SECURITY_CONFIGURATION = "SECURITY_CONFIGURATION";
        public static String HAS_EXPLICIT_SECURITY_CONFIGURATION = "HAS_EXPLICIT_SECURITY_CONFIGURATION";
        public static String EFFECTIVE_ROLES = "EFFECTIVE_ROLES";
        public static String RECORD_CONFIGURATION = "RECORD_CONFIGURATION";
        public static String HAS_EXPLICIT_RECORD_CONFIGURATION = "HAS_EXPLICIT_RECORD_CONFIGURATION";
        public static String CATEGORY_CONFIGURATION = "CATEGORY_CONFIGURATION";
        public static String HAS_EXPLICIT_CATEGORY_CONFIGURATION = "HAS_EXPLICIT_CATEGORY_CONFIGURATION";
        /// <summary>
        /// GRANTS is contained in PROPAGATED_GRANTS and WORLD_GRANTS_ENABLED, so a contains test on
        /// it matches three keys and an exact comparison matches one.
        /// </summary>
        public static String GRANTS = "GRANTS";
        public static String PROPAGATED_GRANTS = "PROPAGATED_GRANTS";
        public static String ROLES = "ROLES";
        public static String GRANTEE = "GRANTEE";
        public static String HAS_ADMIN_ROLES = "HAS_ADMIN_ROLES";
        public static String HAS_NORMAL_ROLES = "HAS_NORMAL_ROLES";
        public static String PROPAGATING = "PROPAGATING";
        public static String PROPAGATED_FROM = "PROPAGATED_FROM";
        public static String CUSTOMIZABLE = "CUSTOMIZABLE";
        public static String REGISTRATION_KEY = "REGISTRATION_KEY";
        public static String ACCESS_LEVEL = "ACCESS_LEVEL";
        public static String CAN_RELEASE_MANUAL_LOCK = "CAN_RELEASE_MANUAL_LOCK";
        public static String CAN_RELEASE_DAV_LOCK = "CAN_RELEASE_DAV_LOCK";
        public static String CAN_ACQUIRE_MANUAL_LOCK = "CAN_ACQUIRE_MANUAL_LOCK";
        /// <summary>
        /// LOCKS does not start with "LOCK_", but the seven LOCK_ keys after it do, as does
        /// LOCK_EXCEPTED_USER near the end. A starts-with test on "LOCK_" therefore matches eight
        /// keys and leaves out LOCKS.
        /// </summary>
        public static String LOCKS = "LOCKS";
        public static String LOCK_TYPE = "LOCK_TYPE";
        public static String LOCK_INFO = "LOCK_INFO";
        public static String LOCK_TIMEOUT = "LOCK_TIMEOUT";
        public static String LOCK_TOKEN = "LOCK_TOKEN";
        public static String LOCK_DAV_OWNER = "LOCK_DAV_OWNER";
        public static String LOCK_DEPTH = "LOCK_DEPTH";
        public static String LOCK_RESTRICTIONS = "LOCK_RESTRICTIONS";
        public static String CAPABILITIES = "CAPABILITIES";
        public static String QUOTA_ALLOCATED = "QUOTA_ALLOCATED";
        /// <summary>
        /// QUOTA_CONSUMED is also the tail of ARCHIVE_QUOTA_CONSUMED and COMPOSITE_QUOTA_CONSUMED.
        /// An ends-with test on it matches three keys.
        /// </summary>
        public static String QUOTA_CONSUMED = "QUOTA_CONSUMED";
        public static String COMPOSITE_QUOTA_CONSUMED = "COMPOSITE_QUOTA_CONSUMED";
        public static String DEFAULT_QUOTA_ALLOCATION = "DEFAULT_QUOTA_ALLOCATION";
        public static String ALLOW_ALL_CATEGORIES = "ALLOW_ALL_CATEGORIES";
        public static String ALLOW_ALL_RECORD_CATEGORIES = "ALLOW_ALL_RECORD_CATEGORIES";
        public static String ALLOWED_CATEGORIES = "ALLOWED_CATEGORIES";
        public static String ALLOWED_RECORD_CATEGORIES = "ALLOWED_RECORD_CATEGORIES";
        public static String REQUIRED_CATEGORIES = "REQUIRED_CATEGORIES";
        public static String REQUIRED_RECORD_CATEGORY = "REQUIRED_RECORD_CATEGORY";
        /// <summary>
        /// Nine keys begin with "ATTRIBUTE_OVERRIDE": the plural, the singular and the seven
        /// suffixed ones. ATTRIBUTE_OVERRIDE_DEFAULT is also the leading part of
        /// ATTRIBUTE_OVERRIDE_DEFAULT_SET, so only exact comparison separates those two.
        /// </summary>
        public static String ATTRIBUTE_OVERRIDES = "ATTRIBUTE_OVERRIDES";
        public static String ATTRIBUTE_OVERRIDE = "ATTRIBUTE_OVERRIDE";
        public static String ATTRIBUTE_OVERRIDE_CATEGORY_CLASS = "ATTRIBUTE_OVERRIDE_CATEGORY_CLASS";
        public static String ATTRIBUTE_OVERRIDE_ATTRIBUTE = "ATTRIBUTE_OVERRIDE_ATTRIBUTE";
        public static String ATTRIBUTE_OVERRIDE_DEFAULT = "ATTRIBUTE_OVERRIDE_DEFAULT";
        public static String ATTRIBUTE_OVERRIDE_DEFAULT_SET = "ATTRIBUTE_OVERRIDE_DEFAULT_SET";
        public static String ATTRIBUTE_OVERRIDE_REQUIRED = "ATTRIBUTE_OVERRIDE_REQUIRED";
        public static String ATTRIBUTE_OVERRIDE_PROMPT = "ATTRIBUTE_OVERRIDE_PROMPT";
        public static String ATTRIBUTE_OVERRIDE_SETTABLE = "ATTRIBUTE_OVERRIDE_SETTABLE";
        public static String EXTERNAL_AGENCY_EMAIL_ADDRESS = "EXTERNAL_AGENCY_EMAIL_ADDRESS";
        public static String EXTERNAL_AGENCY_PHONE = "EXTERNAL_AGENCY_PHONE";
        public static String EXTERNAL_AGENCY_ADDRESS = "EXTERNAL_AGENCY_ADDRESS";
        public static String EXTERNAL_AGENCY_CONTACTS = "EXTERNAL_AGENCY_CONTACTS";
        public static String EXTERNAL_RECORD_LOCATOR = "EXTERNAL_RECORD_LOCATOR";
        public static String EXTERNAL_RECORDS_AGENCY = "EXTERNAL_RECORDS_AGENCY";
        public static String RECORD_FOLDER_ID = "RECORD_FOLDER_ID";
        public static String RECORD_FOLDER_LOCATION = "RECORD_FOLDER_LOCATION";
        public static String WORKFLOW_TYPE = "WORKFLOW_TYPE";
        public static String WORKFLOW_IS_TRIGGERED = "WORKFLOW_IS_TRIGGERED";
        public static String WORKFLOW_REQUIRES_RESPONDERS = "WORKFLOW_REQUIRES_RESPONDERS";
        public static String WORKFLOW_PARAMETERS = "WORKFLOW_PARAMETERS";
        /// <summary>
        /// Six keys begin with "WORKFLOW_CONFIGURATION_". WORKFLOW_CONFIGURATION_RESPONDERS is the
        /// leading part of WORKFLOW_CONFIGURATION_RESPONDERS_BYPASS.
        /// </summary>
        public static String WORKFLOW_CONFIGURATION_OPERATION = "WORKFLOW_CONFIGURATION_OPERATION";
        public static String WORKFLOW_CONFIGURATION_WORKFLOW = "WORKFLOW_CONFIGURATION_WORKFLOW";
        public static String WORKFLOW_CONFIGURATION_PARAMETERS = "WORKFLOW_CONFIGURATION_PARAMETERS";
        public static String WORKFLOW_CONFIGURATION_RESPONDERS = "WORKFLOW_CONFIGURATION_RESPONDERS";
        public static String WORKFLOW_CONFIGURATION_RESPONDERS_BYPASS = "WORKFLOW_CONFIGURATION_RESPONDERS_BYPASS";
        public static String WORKFLOW_CONFIGURATION_IS_TRIGGERED = "WORKFLOW_CONFIGURATION_IS_TRIGGERED";
        public static String WORKFLOW_OPERATIONS = "WORKFLOW_OPERATIONS";
        /// <summary>
        /// BLOCKING_WORKFLOW_OPERATIONS is the tail of NON_BLOCKING_WORKFLOW_OPERATIONS, and
        /// WORKFLOW_OPERATIONS is contained in both. An ends-with test on the blocking key matches
        /// two keys, and one on WORKFLOW_OPERATIONS matches three.
        /// </summary>
        public static String BLOCKING_WORKFLOW_OPERATIONS = "BLOCKING_WORKFLOW_OPERATIONS";
        public static String NON_BLOCKING_WORKFLOW_OPERATIONS = "NON_BLOCKING_WORKFLOW_OPERATIONS";
        /// <summary>
        /// Eight WORKFLOW_PARAMETER_ keys. Four of them, NAME, DEFAULT_VALUE, PROMPTED and
        /// REQUIRED, share words with the OD_iWORKFLOW_PARAMETER_ positions 0 to 3. DESCRIPTION,
        /// VALIDATOR_NAME, HIDDEN and FINAL have no position.
        /// </summary>
        public static String WORKFLOW_PARAMETER_NAME = "WORKFLOW_PARAMETER_NAME";
        public static String WORKFLOW_PARAMETER_DESCRIPTION = "WORKFLOW_PARAMETER_DESCRIPTION";
        public static String WORKFLOW_PARAMETER_DEFAULT_VALUE = "WORKFLOW_PARAMETER_DEFAULT_VALUE";
        public static String WORKFLOW_PARAMETER_VALIDATOR_NAME = "WORKFLOW_PARAMETER_VALIDATOR_NAME";
        public static String WORKFLOW_PARAMETER_PROMPTED = "WORKFLOW_PARAMETER_PROMPTED";
        public static String WORKFLOW_PARAMETER_REQUIRED = "WORKFLOW_PARAMETER_REQUIRED";
        public static String WORKFLOW_PARAMETER_HIDDEN = "WORKFLOW_PARAMETER_HIDDEN";
        public static String WORKFLOW_PARAMETER_FINAL = "WORKFLOW_PARAMETER_FINAL";
        public static String VIRUS_ID = "VIRUS_ID";
        public static String VIRUS_NAME = "VIRUS_NAME";
        public static String LAST_ATTEMPTED_REPAIR_DATE = "LAST_ATTEMPTED_REPAIR_DATE";
        public static String VIRUS_IS_REPAIRED = "IS_REPAIRED";
        public static String ACCESSED_BY = "ACCESSED_BY";
        public static String DOCUMENT_ACCESSED = "DOCUMENT_ACCESSED";
        public static String ACCESS_DATE = "ACCESS_DATE";
        /// <summary>
        /// The REQUEST_CAN_ keys do not begin with "CAN_", so a starts-with test on "CAN_" skips
        /// them.
        /// </summary>
        public static String REQUEST_CAN_CANCEL = "REQUEST_CAN_CANCEL";
        public static String REQUEST_CAN_DELETE = "REQUEST_CAN_DELETE";
        public static String REQUEST_CAN_RESPOND = "REQUEST_CAN_RESPOND";
        /// <summary>
        /// REQUEST_TYPES and REQUEST_TYPE differ only by the final S. A starts-with test on the
        /// singular matches both.
        /// </summary>
        public static String REQUEST_TYPES = "REQUEST_TYPES";
        public static String REQUEST_TYPE = "REQUEST_TYPE";
        public static String REQUEST_WORKFLOW = "REQUEST_WORKFLOW";
        public static String REQUEST_STATUS = "REQUEST_STATUS";
        public static String REQUEST_CREATED = "REQUEST_CREATED";
        public static String REQUEST_RESPONSE = "REQUEST_RESPONSE";
        public static String REQUEST_RESPONSE_DATE = "REQUEST_RESPONSE_DATE";
        public static String REQUEST_TRIGGERED = "REQUEST_TRIGGERED";
        public static String REQUEST_FAILURE_CAUSE = "REQUEST_FAILURE_CAUSE";
        public static String REQUEST_TARGETS = "REQUEST_TARGETS";
        public static String REQUEST_DEFINITIONS = "REQUEST_DEFINITIONS";
        public static String REQUEST_WORKFLOW_PARAMETERS = "REQUEST_WORKFLOW_PARAMETERS";
        public static String REQUEST_RESPONDERS = "REQUEST_RESPONDERS";
        /// <summary>
        /// RESPONDER_RESPONSE and RESPONDER_RESPONSE_DATE differ from REQUEST_RESPONSE and
        /// REQUEST_RESPONSE_DATE in their first word. The two pairs never match each other, even
        /// though both end in the same words.
        /// </summary>
        public static String RESPONDER_RESPONSE = "RESPONDER_RESPONSE";
        public static String RESPONDER_RESPONSE_DATE = "RESPONDER_RESPONSE_DATE";
        public static String RESPONDER_COMMENT = "RESPONDER_COMMENT";
        public static String RESPONDER_USER = "RESPONDER_USER";
        public static String RESPONDER_ESCALATED = "RESPONDER_ESCALATED";
        public static String LOCK_EXCEPTED_USER = "LOCK_EXCEPTED_USER";
        /// <summary>
        /// With these two keys, fourteen keys in this class begin with "CAN_", spread from
        /// CAN_CHECKOUT near the top to CAN_UNCOMPRESS here. A prefix scan has to cover the whole
        /// class to find them all.
        /// </summary>
        public static String CAN_UPDATE_CONTENT = "CAN_UPDATE_CONTENT";
        public static String CAN_UNCOMPRESS = "CAN_UNCOMPRESS";
    }
}
