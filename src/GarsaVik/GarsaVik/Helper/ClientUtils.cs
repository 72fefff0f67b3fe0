using System;
using System.Collections.Specialized;
using TalveRa.Define;
using GarsaVik.Webservices;
using GarsaVik.WebserviceWrappers;

namespace GarsaVik.Helper
{
    /// <summary>
    /// Reads the server's replies: attribute maps, lock state and fault entries.
    /// </summary>
    public sealed class ClientUtils
    {
        /// <summary>
        /// Name of the user a lock excepts, and of the user who made it, asked of each lock.
        /// </summary>
        public static string LOCK_EXCEPTED_USER_NAME = Attributes.LOCK_EXCEPTED_USER + FdkConstants.SEPARATOR + Attributes.NAME;
        public static string LOCK_CREATOR_USER_NAME = Attributes.CREATED_BY + FdkConstants.SEPARATOR + Attributes.NAME;

        /// <summary>
        /// name -> value of each NamedValue; null when there are none.
        /// </summary>
        public static HybridDictionary namedValuesToMap(NamedValue[] nv)
        {
            if (nv == null)
                return null;
            HybridDictionary map = new HybridDictionary(nv.Length);
            foreach (NamedValue v in nv)
                map[v.name] = v.value;
            return map;
        }

        /// <summary>
        /// A step succeeded when it is done (NOERROR 0, or 25000) or handed to a workflow (25007).
        /// </summary>
        public static bool IsSuccessErrorCode(int iErr)
        {
            return iErr == ErrorCode.NOERROR || iErr == ErrorCode.WSF_SUCCESS || iErr == ErrorCode.WSF_SUBMITTEDFORWRKFLW;
        }

        /// <summary>
        /// The item at path with the attributes asked for; null when nothing is there.
        /// </summary>
        public static Item GetAttributes(ref FileManagerServiceWrapper fileMgr, AttributeRequest[] attributes, string path)
        {
            return fileMgr.resolvePath(path, attributes);
        }

        /// <summary>
        /// Why an item can't be deleted, from its IS_RECORD, CHECKED_OUT_BY and LOCKS: 25011 a
        /// record, 25012 checked out, 25013 locked, else 25499 (unknown: the server decides).
        /// </summary>
        public static int FailureReason(ref HybridDictionary attrs)
        {
            if (attrs[Attributes.IS_RECORD] is bool && (bool)attrs[Attributes.IS_RECORD])
                return ErrorCode.WSF_ISARECORD;
            if (attrs[Attributes.CHECKED_OUT_BY] != null)
                return ErrorCode.WSF_CHECKEDOUT;
            Item[] locks = attrs[Attributes.LOCKS] as Item[];
            if (locks != null && locks.Length > 0)
                return ErrorCode.WSF_LOCKED;
            return ErrorCode.WSF_UNKNOWN;
        }

        /// <summary>
        /// A fault without entries read as its one entry.
        /// </summary>
        public static FdkExceptionEntry FdkExceptionToEntry(FdkException fdkExp)
        {
            FdkExceptionEntry entry = new FdkExceptionEntry();
            entry.info = fdkExp.info;
            entry.detailedErrorCode = fdkExp.detailedErrorCode;
            entry.errorCode = fdkExp.errorCode;
            entry.serverStackTraceId = fdkExp.serverStackTraceId;
            return entry;
        }
    }
}
