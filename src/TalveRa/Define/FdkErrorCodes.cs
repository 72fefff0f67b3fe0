/*
 * Turns a server fault name into one of the numeric codes declared here. The static field
 * initializers create the empty table and set the key prefix. The static constructor then fills
 * the table with one prefixed-name-to-code pair for each constant this class declares, and the
 * runtime runs it once, before the class is first used. After that, GetValue only reads the table:
 * it returns the stored boxed code, or null when the string is not an exact key. The table is
 * private and nothing writes to it after the static constructor, so its contents stay fixed for
 * the life of the process.
 */
using System;
using System.Collections.Specialized;

namespace TalveRa.Define
{
    /// <summary>
    /// Maps the fault names the server reports to numeric codes in the 25500–26023 range and holds
    /// those codes as constants. Public const values are copied into calling assemblies at compile
    /// time, so renumbering one means rebuilding those callers.
    /// </summary>
    public class FdkErrorCodes : ExternalConstants
    {
        /// <summary>
        /// Only the static constructor fills this table. Keys are full fault names including the
        /// prefix, and values are the boxed int codes. The no-argument HybridDictionary compares
        /// keys case-sensitively, so a name that differs only in case is not found.
        /// </summary>
        private static HybridDictionary dictExpDefines = new HybridDictionary();

        #region String Constants
        /// <summary>
        /// This must stay declared above ORACLE_FDK_INFO_PREFIX because static initializers run in
        /// textual order. If this one ran later, the prefix would still be null and every key would
        /// lose its "ORACLE.FDK." part.
        /// </summary>
        private static string ORACLE_FDK_PREFIX = "ORACLE.FDK.";
        /// <summary>
        /// Each key is this prefix plus the server's fault name, e.g. "ORACLE.FDK." +
        /// "ItemNotFound".
        /// </summary>
        private static string ORACLE_FDK_INFO_PREFIX = ORACLE_FDK_PREFIX;
        #endregion
        #region Info Constants
        /// <summary>
        /// Codes 25500–25506 name pieces of information a fault can carry rather than faults
        /// themselves. They share the lookup table with the error names.
        /// </summary>
        public const int ORACLE_FDK_INFO_ID = 25500;
        /// <summary>
        /// These follow the 25500 base one step apart. Their keys are bare words such as "Value",
        /// so "ORACLE.FDK.Value" gives 25505 and "ORACLE.FDK.Parameter" gives 25506.
        /// </summary>
        public const int ORACLE_FDK_INFO_ATTRIBUTE = 25501;
        public const int ORACLE_FDK_INFO_ATTRIBUTE_DETAIL = 25502;
        public const int ORACLE_FDK_INFO_EXPECTED_ITEM_TYPE = 25503;
        public const int ORACLE_FDK_INFO_OPTION = 25504;
        public const int ORACLE_FDK_INFO_VALUE = 25505;
        public const int ORACLE_FDK_INFO_PARAMETER = 25506;
        #region New Bulk Work
        /// <summary>
        /// These are group base codes, and specific faults are numbered just above their group's
        /// base. For example, SessionError is 25650 and the session faults run 25651–25657, while
        /// the workflow faults 26011–26023 follow WorkflowError 26010.
        /// </summary>
        public const int ORACLE_FDK_UNEXPECTED_ERROR = 25510;
        /// <summary>
        /// The bases are spaced unevenly, from 10 apart (25510, 25520, 25530) up to 120 apart
        /// (25650 to 25770), which leaves room above each base for its faults. Each base is also a
        /// lookup key, so a reported group name such as "ParameterError" gives 25530 rather than
        /// null.
        /// </summary>
        public const int ORACLE_FDK_AGGREGATE_ERROR = 25520;
        public const int ORACLE_FDK_PARAMETER_ERROR = 25530;
        public const int ORACLE_FDK_OPERATION_ERROR = 25550;
        public const int ORACLE_FDK_SESSION_ERROR = 25650;
        public const int ORACLE_FDK_AUTHENTICATION_ERROR = 25770;
        public const int ORACLE_FDK_ACCESS_ERROR = 25890;
        public const int ORACLE_FDK_LOCK_ERROR = 25900;
        /// <summary>
        /// Its key is spelled "MetaDataError" with a capital D, unlike the "Metadata..." keys of
        /// its faults. Because matching is case-sensitive, "ORACLE.FDK.MetadataError" finds
        /// nothing.
        /// </summary>
        public const int ORACLE_FDK_METADATA_ERROR = 25910;
        public const int ORACLE_FDK_RECORD_ERROR = 25960;
        public const int ORACLE_FDK_WORKFLOW_ERROR = 26010;
        #endregion
        #endregion
        #region Union Errors
        /// <summary>
        /// These follow UnexpectedError 25510 as 25511–25513.
        /// </summary>
        public const int ORACLE_FDK_SERVER_ERROR = 25511;
        /// <summary>
        /// Keys "FeatureNotEnabled" and "MetadataSchemaInvalid" give 25512 and 25513.
        /// </summary>
        public const int ORACLE_FDK_FEATURE_NOT_ENABLED = 25512;
        public const int ORACLE_FDK_METADATA_SCHEMA_INVALID = 25513;
        #endregion
        #region Attribute Errors
        /// <summary>
        /// The numbering shows the group, not the region. 25531–25539 sit under ParameterError
        /// 25530, while the session, authentication, access, lock, metadata, record and workflow
        /// faults below use their own bases.
        /// </summary>
        public const int ORACLE_FDK_INVALID_ATTRIBUTE = 25531;
        public const int ORACLE_FDK_INVALID_OPTION = 25532;
        public const int ORACLE_FDK_INVALID_ATTRIBUTE_VALUE = 25533;
        public const int ORACLE_FDK_INVALID_DOMAIN_PROPERTY_VALUE = 25534;
        public const int ORACLE_FDK_SYNTAX_NOT_SUPPORTED = 25535;
        public const int ORACLE_FDK_REQUIRED_PARAMETER_MISSING = 25536;
        public const int ORACLE_FDK_INVALID_SEARCH_EXPR = 25537;
        public const int ORACLE_FDK_STRING_PARAMETER_TOO_LONG = 25538;
        public const int ORACLE_FDK_INVALID_FOLDER_RESTRICTION_FOR_ARCHIVE_SEARCH = 25539;
        public const int ORACLE_FDK_SESSION_NOT_CONNECTED = 25651;
        public const int ORACLE_FDK_MAX_SESSIONS_PER_USER = 25652;
        public const int ORACLE_FDK_MAX_CONCURRENT_REQUESTS_PER_USER = 25653;
        public const int ORACLE_FDK_MAX_CONCURRENT_REQUESTS_PER_SESSION = 25654;
        public const int ORACLE_FDK_CONCURRENT_REQUESTS_PER_SESSION_WAIT_TIMEOUT = 25655;
        public const int ORACLE_FDK_TRANSACTION_NOT_CURRENT = 25656;
        public const int ORACLE_FDK_TRANSACTION_IN_PROGRESS = 25657;
        /// <summary>
        /// The authentication faults run 25771–25775, just above their 25770 base.
        /// </summary>
        public const int ORACLE_FDK_INVALID_CREDENTIALS = 25771;
        public const int ORACLE_FDK_AUTHORIZATION_DISABLED = 25772;
        public const int ORACLE_FDK_AUTHORIZATION_FAILED = 25773;
        public const int ORACLE_FDK_FTP_PASSWORD_NOT_SET = 25774;
        public const int ORACLE_FDK_NON_EXISTENT_DOMAIN_FOR_SPECIFIED_REALM = 25775;
        /// <summary>
        /// The access group has this single fault, one above its 25890 base.
        /// </summary>
        public const int ORACLE_FDK_ACCESS_DENIED = 25891;
        /// <summary>
        /// The lock faults are 25901 and 25902, under the 25900 base.
        /// </summary>
        public const int ORACLE_FDK_ITEM_LOCKED = 25901;
        public const int ORACLE_FDK_ITEM_CHECKED_OUT = 25902;
        /// <summary>
        /// The metadata faults run 25911–25918 under the 25910 base.
        /// </summary>
        public const int ORACLE_FDK_METADATA_REQUIRED = 25911;
        public const int ORACLE_FDK_METADATA_ATTRIBUTE_REQUIRED = 25912;
        public const int ORACLE_FDK_METADATA_ATTRIBUTE_NOT_SETTABLE = 25913;
        public const int ORACLE_FDK_METADATA_NOT_ALLOWED = 25914;
        public const int ORACLE_FDK_METADATA_ILLEGAL_OPERATION = 25915;
        public const int ORACLE_FDK_METADATA_FOLDER_OPERATION_NOT_ALLOWED = 25916;
        public const int ORACLE_FDK_METADATA_OPERATION_FAILED = 25917;
        public const int ORACLE_FDK_METADATA_CANNOT_DELETE = 25918;
        /// <summary>
        /// The records faults run 25961–25972 under the 25960 base. Their keys often differ from
        /// these names; for example, "RecordsManagementObjectNotEmpty" gives 25964 and
        /// "DuplicateRecordsManagementObjectName" gives 25971.
        /// </summary>
        public const int ORACLE_FDK_INVALID_NAME_FOR_RM_OBJECT = 25961;
        public const int ORACLE_FDK_RECORD_NOT_UNDER_RECORDCATEGORY = 25962;
        public const int ORACLE_FDK_INVALID_DISPOSITION_PHASE = 25963;
        public const int ORACLE_FDK_RM_NODE_NOT_EMPTY = 25964;
        public const int ORACLE_FDK_RECORD_CATEGORY_CLOSED = 25965;
        public const int ORACLE_FDK_ATTEMPT_TO_RE_RECORDIZE_UNDER_SAME_CATEGORY = 25966;
        public const int ORACLE_FDK_INVALID_RECORD_CONFIGURATION = 25967;
        public const int ORACLE_FDK_INVALID_CUTOFF_SPECIFICATION = 25968;
        public const int ORACLE_FDK_RECORD_FOLDER_CLOSED = 25969;
        public const int ORACLE_FDK_DOCUMENT_ALREADY_RECORD = 25970;
        public const int ORACLE_FDK_RM_DUPLICATE_NAME = 25971;
        public const int ORACLE_FDK_NOACCESSTOFILEPLANCOMP = 25972;
        public const int ORACLE_FDK_WORKFLOW_PARAMETER_REQUIRED = 26011;
        public const int ORACLE_FDK_WORKFLOW_PARAMETER_PROMPT_REQUIRED = 26012;
        public const int ORACLE_FDK_WORKFLOW_PARAMETER_INVALID = 26013;
        public const int ORACLE_FDK_WORKFLOW_ITEMS_HAVE_MULTIPLE_WORKFLOW_CONFIGURATIONS = 26014;
        public const int ORACLE_FDK_WORKFLOW_PARAMETER_VALUE_INVALID = 26015;
        public const int ORACLE_FDK_READWORKFLOW_NOT_ALLOWED_IN_BLOCKING_MODE = 26016;
        public const int ORACLE_FDK_PROMPTED_PARAMETERS_NOT_ALLOWED = 26017;
        public const int ORACLE_FDK_CANNOT_RESPOND_TO_REQUEST = 26018;
        public const int ORACLE_FDK_CANNOT_CREATE_REQUEST = 26019;
        public const int ORACLE_FDK_NO_RESPONDERS_SPECIFIED = 26020;
        public const int ORACLE_FDK_UNABLE_TO_APPROVE_REQUEST = 26021;
        public const int ORACLE_FDK_TARGETS_NOT_ASSOCIATED_WITH_REQUEST_LOCK = 26022;
        public const int ORACLE_FDK_REQUESTS_SHOULD_BE_PENDING = 26023;
        #endregion
        #region Item Errors
        /// <summary>
        /// 25551–25568 sit under OperationError 25550, and 25561–25564 are not assigned here.
        /// </summary>
        public const int ORACLE_FDK_ITEM_NOT_FOUND = 25551;
        /// <summary>
        /// The keys for these mostly repeat the constant names in camel case, so
        /// "ItemAlreadyExists" gives 25552 and "SearchResultTooLarge" gives 25560.
        /// </summary>
        public const int ORACLE_FDK_ITEM_ALREADY_EXISTS = 25552;
        public const int ORACLE_FDK_ATTRIBUTE_NOT_UPDATABLE = 25553;
        public const int ORACLE_FDK_UNEXPECTED_ITEM_TYPE = 25554;
        public const int ORACLE_FDK_CANNOT_CREATE_ITEM = 25555;
        public const int ORACLE_FDK_CANNOT_UPDATE_ITEM = 25556;
        public const int ORACLE_FDK_OPERATION_TIMED_OUT = 25557;
        public const int ORACLE_FDK_COMPETING_OPERATION_IN_PROGRESS = 25558;
        public const int ORACLE_FDK_DUPLICATE_SEARCH_RESULTS = 25559;
        public const int ORACLE_FDK_SEARCH_RESULT_TOO_LARGE = 25560;
        /// <summary>
        /// The numbering picks up again here at 25565, after the unassigned 25561–25564.
        /// </summary>
        public const int ORACLE_FDK_OPERATION_NOT_ALLOWED_FOR_ITEM_IN_TRASH = 25565;
        public const int ORACLE_FDK_DIRECTORY_NOT_EMPTY = 25566;
        public const int ORACLE_FDK_CYCLIC_FOLDER_OPERATION_DETECTED = 25567;
        /// <summary>
        /// 25568 is the highest item code, and its key is "InvalidLinkTargetType". A new item fault
        /// with its own Add entry could take 25569 or one of the free 25561–25564 without clashing.
        /// </summary>
        public const int ORACLE_FKD_INVALID_LINK_TARGET_TYPE = 25568;
        #endregion

        /// <summary>
        /// Static field initializers have already run when this body starts, so the table and
        /// prefix exist. Add throws ArgumentException on a repeated key, which fails the type
        /// initializer and makes every later use of FdkErrorCodes throw
        /// TypeInitializationException. Each name may appear only once.
        /// </summary>
        static FdkErrorCodes()
        {
            // The order of these Add calls has no effect on lookups. Only the uniqueness of each
            // key matters, and values may be added in any sequence. The first seven register the
            // information codes 25500–25506.
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "Id", ORACLE_FDK_INFO_ID);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "Attribute", ORACLE_FDK_INFO_ATTRIBUTE);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "AttributeDetail", ORACLE_FDK_INFO_ATTRIBUTE_DETAIL);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "ExpectedItemType", ORACLE_FDK_INFO_EXPECTED_ITEM_TYPE);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "Option", ORACLE_FDK_INFO_OPTION);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "Value", ORACLE_FDK_INFO_VALUE);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "Parameter", ORACLE_FDK_INFO_PARAMETER);
            // These eleven register the group names themselves. A fault reported only by its group
            // therefore still maps to a code, e.g. "ORACLE.FDK.SessionError" gives 25650.
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "UnexpectedError", ORACLE_FDK_UNEXPECTED_ERROR);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "AggregateError", ORACLE_FDK_AGGREGATE_ERROR);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "ParameterError", ORACLE_FDK_PARAMETER_ERROR);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "OperationError", ORACLE_FDK_OPERATION_ERROR);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "SessionError", ORACLE_FDK_SESSION_ERROR);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "AuthenticationError", ORACLE_FDK_AUTHENTICATION_ERROR);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "AccessError", ORACLE_FDK_ACCESS_ERROR);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "LockError", ORACLE_FDK_LOCK_ERROR);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "MetaDataError", ORACLE_FDK_METADATA_ERROR);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "RecordError", ORACLE_FDK_RECORD_ERROR);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "WorkflowError", ORACLE_FDK_WORKFLOW_ERROR);
            // These are the three faults registered under the 25510 base.
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "ServerError", ORACLE_FDK_SERVER_ERROR);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "FeatureNotEnabled", ORACLE_FDK_FEATURE_NOT_ENABLED);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "MetadataSchemaInvalid", ORACLE_FDK_METADATA_SCHEMA_INVALID);
            // These are the parameter faults. "InvalidSearchExpression" is one key that differs
            // from its constant's abbreviated name, and it gives 25537.
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "InvalidAttribute", ORACLE_FDK_INVALID_ATTRIBUTE);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "InvalidOption", ORACLE_FDK_INVALID_OPTION);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "InvalidAttributeValue", ORACLE_FDK_INVALID_ATTRIBUTE_VALUE);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "InvalidDomainPropertyValue", ORACLE_FDK_INVALID_DOMAIN_PROPERTY_VALUE);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "SyntaxNotSupported", ORACLE_FDK_SYNTAX_NOT_SUPPORTED);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "RequiredParameterMissing", ORACLE_FDK_REQUIRED_PARAMETER_MISSING);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "InvalidSearchExpression", ORACLE_FDK_INVALID_SEARCH_EXPR);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "StringParameterTooLong", ORACLE_FDK_STRING_PARAMETER_TOO_LONG);
            // The key text must equal the server's fault name exactly and is not derived from the
            // constant's name. The lookup matches this spelling as written.
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "InvalidFolderRestrictionForAchiveSearch", ORACLE_FDK_INVALID_FOLDER_RESTRICTION_FOR_ARCHIVE_SEARCH);
            // These are the session faults. Several keys add a "Reached" suffix the constants
            // lack, e.g. "MaximumSessionsPerUserReached" gives 25652.
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "SessionNotConnected", ORACLE_FDK_SESSION_NOT_CONNECTED);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "MaximumSessionsPerUserReached", ORACLE_FDK_MAX_SESSIONS_PER_USER);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "MaximumConcurrentRequestsPerUserReached", ORACLE_FDK_MAX_CONCURRENT_REQUESTS_PER_USER);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "MaximumConcurrentRequestsPerSessionReached", ORACLE_FDK_MAX_CONCURRENT_REQUESTS_PER_SESSION);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "ConcurrentRequestsPerSessionWaitTimeout", ORACLE_FDK_CONCURRENT_REQUESTS_PER_SESSION_WAIT_TIMEOUT);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "TransactionNotCurrent", ORACLE_FDK_TRANSACTION_NOT_CURRENT);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "TransactionInProgress", ORACLE_FDK_TRANSACTION_IN_PROGRESS);
            // These five authentication keys give 25771–25775, in the same order as the constants.
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "InvalidCredentials", ORACLE_FDK_INVALID_CREDENTIALS);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "AuthorizationDisabled", ORACLE_FDK_AUTHORIZATION_DISABLED);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "AuthorizationFailed", ORACLE_FDK_AUTHORIZATION_FAILED);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "FtpPasswordNotSet", ORACLE_FDK_FTP_PASSWORD_NOT_SET);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "NonExistentDomainForSpecifiedRealm", ORACLE_FDK_NON_EXISTENT_DOMAIN_FOR_SPECIFIED_REALM);
            // Access and lock keys: "AccessDenied" gives 25891, and "ItemLocked" and
            // "ItemCheckedOut" give 25901 and 25902.
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "AccessDenied", ORACLE_FDK_ACCESS_DENIED);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "ItemLocked", ORACLE_FDK_ITEM_LOCKED);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "ItemCheckedOut", ORACLE_FDK_ITEM_CHECKED_OUT);
            // These eight metadata keys give 25911–25918, one each, in declaration order.
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "MetadataRequired", ORACLE_FDK_METADATA_REQUIRED);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "MetadataAttributeRequired", ORACLE_FDK_METADATA_ATTRIBUTE_REQUIRED);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "MetadataAttributeNotSettable", ORACLE_FDK_METADATA_ATTRIBUTE_NOT_SETTABLE);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "MetadataNotAllowed", ORACLE_FDK_METADATA_NOT_ALLOWED);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "MetadataIllegalOperation", ORACLE_FDK_METADATA_ILLEGAL_OPERATION);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "MetadataFolderOperationNotAllowed", ORACLE_FDK_METADATA_FOLDER_OPERATION_NOT_ALLOWED);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "MetadataOperationFailed", ORACLE_FDK_METADATA_OPERATION_FAILED);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "MetadataCannotDelete", ORACLE_FDK_METADATA_CANNOT_DELETE);
            // Several keys differ from their constant names. For example, "InvalidName" gives the
            // records-management code 25961, and "OperationInProgress" further down gives 25558.
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "InvalidName", ORACLE_FDK_INVALID_NAME_FOR_RM_OBJECT);
            // These are the records faults. Keys such as "RecordsManagementObjectNotEmpty" and
            // "NoAccessToFilePlanComponent" are longer than their constants' abbreviations.
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "RecordNotUnderRecordCategory", ORACLE_FDK_RECORD_NOT_UNDER_RECORDCATEGORY);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "InvalidDispositionPhase", ORACLE_FDK_INVALID_DISPOSITION_PHASE);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "RecordsManagementObjectNotEmpty", ORACLE_FDK_RM_NODE_NOT_EMPTY);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "RecordCategoryClosed", ORACLE_FDK_RECORD_CATEGORY_CLOSED);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "AttemptToReRecordizeUnderSameRecordCategory", ORACLE_FDK_ATTEMPT_TO_RE_RECORDIZE_UNDER_SAME_CATEGORY);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "InvalidRecordConfiguration", ORACLE_FDK_INVALID_RECORD_CONFIGURATION);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "InvalidCutoffSpecification", ORACLE_FDK_INVALID_CUTOFF_SPECIFICATION);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "RecordFolderClosed", ORACLE_FDK_RECORD_FOLDER_CLOSED);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "DocumentAlreadyRecord", ORACLE_FDK_DOCUMENT_ALREADY_RECORD);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "DuplicateRecordsManagementObjectName", ORACLE_FDK_RM_DUPLICATE_NAME);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "NoAccessToFilePlanComponent", ORACLE_FDK_NOACCESSTOFILEPLANCOMP);
            // These are the workflow faults, 26011–26023. The last key is
            // "RequestShouldBeInPendingState", which gives 26023, although its constant reads
            // differently.
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "WorkflowParameterRequired", ORACLE_FDK_WORKFLOW_PARAMETER_REQUIRED);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "WorkflowParameterPromptRequired", ORACLE_FDK_WORKFLOW_PARAMETER_PROMPT_REQUIRED);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "WorkflowParameterInvalid", ORACLE_FDK_WORKFLOW_PARAMETER_INVALID);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "WorkflowItemsHaveMultipleWorkflowConfigurations", ORACLE_FDK_WORKFLOW_ITEMS_HAVE_MULTIPLE_WORKFLOW_CONFIGURATIONS);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "WorkflowParameterValueInvalid", ORACLE_FDK_WORKFLOW_PARAMETER_VALUE_INVALID);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "ReadWorkflowNotAllowedInBlockingMode", ORACLE_FDK_READWORKFLOW_NOT_ALLOWED_IN_BLOCKING_MODE);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "PromptedParametersNotAllowed", ORACLE_FDK_PROMPTED_PARAMETERS_NOT_ALLOWED);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "CannotRespondToRequest", ORACLE_FDK_CANNOT_RESPOND_TO_REQUEST);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "CannotCreateRequest", ORACLE_FDK_CANNOT_CREATE_REQUEST);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "NoRespondersSpecified", ORACLE_FDK_NO_RESPONDERS_SPECIFIED);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "UnableToApproveRequest", ORACLE_FDK_UNABLE_TO_APPROVE_REQUEST);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "TargetsNotAssociatedWithRequestLock", ORACLE_FDK_TARGETS_NOT_ASSOCIATED_WITH_REQUEST_LOCK);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "RequestShouldBeInPendingState", ORACLE_FDK_REQUESTS_SHOULD_BE_PENDING);
            // These are the item faults. Every key in this block matches its constant's words
            // except "OperationInProgress", which is noted above.
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "ItemNotFound", ORACLE_FDK_ITEM_NOT_FOUND);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "ItemAlreadyExists", ORACLE_FDK_ITEM_ALREADY_EXISTS);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "AttributeNotUpdatable", ORACLE_FDK_ATTRIBUTE_NOT_UPDATABLE);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "UnexpectedItemType", ORACLE_FDK_UNEXPECTED_ITEM_TYPE);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "CannotCreateItem", ORACLE_FDK_CANNOT_CREATE_ITEM);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "CannotUpdateItem", ORACLE_FDK_CANNOT_UPDATE_ITEM);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "OperationTimedOut", ORACLE_FDK_OPERATION_TIMED_OUT);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "OperationInProgress", ORACLE_FDK_COMPETING_OPERATION_IN_PROGRESS);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "DuplicateSearchResults", ORACLE_FDK_DUPLICATE_SEARCH_RESULTS);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "SearchResultTooLarge", ORACLE_FDK_SEARCH_RESULT_TOO_LARGE);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "OperationNotAllowedForItemInTrash", ORACLE_FDK_OPERATION_NOT_ALLOWED_FOR_ITEM_IN_TRASH);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "DirectoryNotEmpty", ORACLE_FDK_DIRECTORY_NOT_EMPTY);
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "CyclicFolderOperationDetected", ORACLE_FDK_CYCLIC_FOLDER_OPERATION_DETECTED);
            // Adding a code takes two steps: declare the constant and add one entry here. A
            // constant with no entry still compiles, but GetValue returns null for its fault name.
            dictExpDefines.Add(ORACLE_FDK_INFO_PREFIX + "InvalidLinkTargetType", ORACLE_FKD_INVALID_LINK_TARGET_TYPE);
        }

        /// <summary>
        /// Returns the error code registered for the given server error name, or null.
        /// </summary>
        /// <param name="key"></param>
        /// <returns></returns>
        public static object GetValue(object key)
        {
            // The result is a boxed int, so callers cast it with (int) after a null check. Only an
            // exact string match counts: "ORACLE.FDK.ItemNotFound" gives 25551, while
            // "ItemNotFound" without the prefix gives null.
            object retval = null;
            // A key that is not a string, such as a boxed int, never equals a stored string key,
            // so it also misses and leaves the result null.
            if (dictExpDefines.Contains(key))
            {
                // This is the value exactly as the constructor stored it, a boxed int. Unboxing it
                // as (int) works, but casting it directly to another numeric type such as (long)
                // throws InvalidCastException.
                retval = dictExpDefines[key];
            }
            // Every registered code is 25500 or higher, and no value is null or 0. A null result
            // therefore can only mean the name was not found.
            return retval;
        }
    }
}
