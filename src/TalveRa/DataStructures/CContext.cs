using System;
using System.Net;

namespace TalveRa.DataStructures
{
    /// <summary>
    ///    CContext Describes the application context and 
    ///    consists of all the data used by all the applications
    /// </summary>
    [Serializable()]
    public class CContext
    {
        /// <summary>
        /// default constructor
        /// </summary>
        public CContext()
        {
            // Every instance starts with no server URL or directory, port "80" as text, the WSDIR
            // constant as the web-services path, and no proxy or cookies.
            strSrvURL = null;
            strSrvDir = null;
            strWSDir = TalveRa.Define.CommonURLDefines.WSDIR;
            strPort = "80";

            getCookieContainer = null;
            cCookieContainer = null;
            // This repeats the field initializer. The constructor runs after it, so this value is
            // the one that takes effect.
            strWSPathRemove = "/content/dav";
            cCProxy = null;
        }
        /// <summary>
        /// getter and setter for the Web Services Proxy Information
        /// </summary>
        public CProxy PROXY { get { return cCProxy; } set { cCProxy = value; } }

        //Strip this from the complete path
        private string strWSPathRemove = "/content/dav";
        /// <summary>
        /// getter and setter for the Remove Path which has to be removed in the Complete path
        /// </summary>
        public string REMOVEWSPATH { get { return strWSPathRemove; } set { strWSPathRemove = value; } }
        
        /// <summary>
        /// The service name and log file path have no default and stay null until set.
        /// </summary>
        private string strServiceName;
        /// <summary>
        /// getter and setter for the Service Name
        /// </summary>
        public string SERVICENAME { get { return strServiceName; } set { strServiceName = value; } }
        private string strLogFilePath;
        /// <summary>
        /// getter and setter for the Log File
        /// </summary>
        public string LOGFILE { get { return strLogFilePath; } set { strLogFilePath = value; } }
        
        private string strSrvURL;
        /// <summary>
        /// getter and setter for the Server URL
        /// </summary>
        public string SRVURL { get { return strSrvURL; } set { strSrvURL = value; } }
        private string strSrvDir;
        /// <summary>
        /// Getter and setter for the Root Path (Server Root)
        /// </summary>
        public string SRVDIR { get { return strSrvDir; } set { strSrvDir = value; } }

        private string strWSDir;
        /// <summary>
        /// Getter and Setter for the WebServices URL
        /// </summary>
        public string WSDIR { get { return strWSDir; } set { strWSDir = value; } }

        private string strPort;
        /// <summary>
        /// getter and setter for the Web Server Port
        /// </summary>
        public string PORT { get { return strPort; } set { strPort = value; } }

        private CProxy cCProxy;

        /// <summary>
        /// Cookie Delegate which returns the cookie for the current user session
        /// </summary>
        /// <returns>Cookie for the current User Instance</returns>
        public delegate System.Net.CookieContainer CookieDelegate();
        /// <summary>
        /// Starts null, as does the getCookieContainer callback; the two are separate fields and
        /// setting one does not set the other.
        /// </summary>
        private CookieContainer cCookieContainer;
        /// <summary>
        /// getter and setter for the User Cookie
        /// </summary>
        public System.Net.CookieContainer COOKIECNT{get{return cCookieContainer;}set{cCookieContainer=value;}}
        /// <summary>
        /// Callback instance for the getCookieContainer Delegate.
        /// If this is a reference to some callback then this is invoked first to get the Appropriate Cookie
        /// for the User Instance running.
        /// </summary>
        public CookieDelegate getCookieContainer;
    }
}
