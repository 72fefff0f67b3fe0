/*
 * Names each kind of item the program handles as a String literal whose text equals the field
 * name, so a type read back as text can be compared directly against these fields. None of the
 * values come from ExternalConstants.
 */
using System;

namespace TalveRa.Define
{
    public class ItemTypes
    {
        /// <summary>
        /// Private so no instance is ever created; every member is static.
        /// </summary>
        private ItemTypes() { }
        /// <summary>
        /// == between String operands compares text, so any value whose characters equal FOLDER
        /// exactly, case included, matches this field.
        /// </summary>
        public static String FOLDER = "FOLDER";
        public static String DOMAIN = "DOMAIN";
        public static String CONTAINER = "CONTAINER";
        public static String WORKSPACE = "WORKSPACE";
        /// <summary>
        /// TRASH_FOLDER is a distinct string from FOLDER, so an equality test against FOLDER does
        /// not match it.
        /// </summary>
        public static String TRASH_FOLDER = "TRASH_FOLDER";
        public static String ARCHIVE = "ARCHIVE";
        public static String DOCUMENT = "DOCUMENT";
        public static String DOCUMENT_DEFINITION = "DOCUMENT_DEFINITION";
        public static String VERSION = "VERSION";
        public static String FAMILY = "FAMILY";
        public static String LINK = "LINK";
        /// <summary>
        /// Likewise, an equality test for LINK never matches FOLDERLINK.
        /// </summary>
        public static String FOLDERLINK = "FOLDERLINK";
        public static String USER = "USER";
        public static String GROUP = "GROUP";
        public static String CUSTOM_CATEGORY = "CUSTOM_CATEGORY";
        public static String VERSIONING_CONFIGURATION = "VERSIONING_CONFIGURATION";
        public static String CATEGORY_CONFIGURATION = "CATEGORY_CONFIGURATION";
        public static String RECORD_CONFIGURATION = "RECORD_CONFIGURATION";
        /// <summary>
        /// Unlike the _CONFIGURATION names around it, this one has no underscore between its words,
        /// and its text matches that spelling.
        /// </summary>
        public static String WORKFLOWCONFIGURATION = "WORKFLOWCONFIGURATION";
        public static String SECURITY_CONFIGURATION = "SECURITY_CONFIGURATION";
        public static String GRANT = "GRANT";
        public static String ROLE = "ROLE";
        public static String ATTRIBUTE_OVERRIDE = "ATTRIBUTE_OVERRIDE";
        public static String WORKFLOW_PARAMETER = "WORKFLOW_PARAMETER";
        public static String FILE_PLAN = "FILE_PLAN";
        public static String RECORD_SERIES = "RECORD_SERIES";
        public static String EXTERNAL_RECORD = "EXTERNAL_RECORD";
        public static String RECORD_CATEGORY = "RECORD_CATEGORY";
        public static String DOD5015RECORD_CATEGORY = "DOD5015RECORD_CATEGORY";
        public static String DOD5015RECORD = "DOD5015RECORD";
        public static String RECORD_FOLDER = "RECORD_FOLDER";
        public static String DISPOSITION_PHASE = "DISPOSITION_PHASE";
        public static String RECORDS_MANAGEMENT_EVENT = "RECORDS_MANAGEMENT_EVENT";
        public static String RECORD = "RECORD";
        public static String EXTERNAL_RECORDS_AGENCY = "EXTERNAL_RECORDS_AGENCY";
        public static String CATEGORY_CLASS = "CATEGORY_CLASS";
        public static String METADATA_ATTRIBUTE = "METADATA_ATTRIBUTE";
        public static String CATEGORY = "CATEGORY";
        public static String WORKFLOW = "WORKFLOW";
        public static String REQUEST = "REQUEST";
        public static String RESPONDER = "RESPONDER";
        public static String LOCK = "LOCK";
        public static String VIRUS_REPORT = "VIRUS_REPORT";
        public static String MOST_RECENT_DOC = "MOST_RECENT_DOC";
    }
}
