namespace TalveRa.Define
{
    /// <summary>
    /// A <see cref="TalveRa.Define.CommonURLDefines"/> class defines the commonly used URLs
    /// </summary>
    public class CommonURLDefines
    {
        /// <summary>
        /// Web Services directory in oracle drive web application.
        /// </summary>
        public static string WSDIR = @"/content/ws/";
        /// <summary>
        /// Login Manager file mangement ws name.
        /// </summary>
        public static string RMTLGNMGR = @"RemoteLoginManager";
        /// <summary>
        /// The oracle drive file manager ws name
        /// </summary>
        public static string FILEMGR = @"FileManager";
        /// <summary>
        /// The oracle drive common manager ws name
        /// </summary>
        public static string COMNMGR = @"CommonManager";
        /// <summary>
        /// The oracle drive workflow manager ws name
        /// </summary>
        public static string WRFLWMGR = @"WorkflowManager";
        /// <summary>
        /// The oracle drive records management manager ws name
        /// </summary>
        public static string RECORDSMGR = @"RecordsManager";
        /// <summary>
        /// The oracle drive request management manager ws name
        /// </summary>
        public static string REQWMGR = @"RequestManager";
        /// <summary>
        /// The oracle drive user profile management manager ws name
        /// </summary>
        public static string USRWMGR = @"UserManager";
        /// <summary>
        /// The oracle drive search manager ws name
        /// </summary>
        public static string SEARCHMGR = @"SearchManager";
    }//class ends
}
