/*
 * Integer result codes shared across the program: a WSF block written in hexadecimal starting at
 * 0x61a8 (25000 decimal), a zero value, and one sign-on code. Callers compare returned ints
 * against these constants, so changing a value changes the meaning of any result already compared
 * or stored.
 */
namespace TalveRa.Define
{
    public class ErrorCode
    {
        /// <summary>
        /// Same value as WSF_SUCCESS, so the block opens with success and every WSF code above it
        /// is a non-success result.
        /// </summary>
        private const int WSF_ERRORSTART = 0x61a8;

        public const int WSF_SUCCESS = 0x61a8;
        public const int WSF_FAILURE = 0x61a9;
        public const int WSF_CANCELLED = 0x61aa;
        public const int WSF_UNKNOWNERROR = 0x61ab;
        public const int WSF_UNSUPPORTED = 0x61ac;
        public const int WSF_PARAMETERERROR = 0x61ad;
        public const int WSF_PARAMETERNULL = 0x61ae;
        public const int WSF_SUBMITTEDFORWRKFLW = 0x61af;
        public const int WSF_UPLOADAGAIN = 0x61b0;
        public const int WSF_CANNOTRECORDIZE = 0x61b1;
        public const int WSF_CANNOTDELETE = 0x61b2;
        public const int WSF_ISARECORD = 0x61b3;
        public const int WSF_CHECKEDOUT = 0x61b4;
        public const int WSF_LOCKED = 0x61b5;
        public const int WSF_DONOTEXIST = 0x61b6;
        public const int WSF_QUARANTINED = 0x61b7;
        /// <summary>
        /// Values 0x61b8 through 0x61bb are skipped, so the WSF sequence is not contiguous.
        /// </summary>
        public const int WSF_CANNOTGETMETADATA = 0x61bc;
        public const int WSF_CANNOTSETMETADATA = 0x61bd;
        public const int WSF_NOSERVICEAVAILBLE = 0x61be;
        public const int WSF_SEARCHTOOLARGE = 0x61bf;
        public const int WSF_INVALIDSEARCHOPTION = 0x61c0;
        public const int WSF_NOSEARCHRESULT = 0x61c1;
        /// <summary>
        /// Written in decimal, unlike the rest; 25499 is 0x639b, well past the last hex code 0x61c1
        /// (25025).
        /// </summary>
        public const int WSF_UNKNOWN = 25499;

        /// <summary>
        /// Plain success of the discovery and sign-on calls, and the sign-on form's failure.
        /// </summary>
        public const int NOERROR = 0;
        /// <summary>
        /// Takes the value right after WSF_NOSEARCHRESULT (0x61c1), so it falls inside the WSF
        /// numeric range.
        /// </summary>
        public const int ERROR_ODWS_UI_SSOCLASS = 0x61c2;

    }
}
