using System;
using System.Net;
using TalveRa.DataStructures;
using TalveRa.Define;
using GarsaVik.WebserviceWrappers;
using GarsaVik.Webservices.Search;

namespace GarsaVik.Helper
{
    /// <summary>
    /// Hands out the service proxies for the server that cContext names. Each call makes a new
    /// proxy, which shares the context's cookies and proxy settings.
    /// </summary>
    public sealed class WSManager
    {
        public static FileManagerServiceWrapper GetFileManager(ref CContext cContext)
        {
            return new FileManagerServiceWrapper(ref cContext);
        }

        public static CommonManagerServiceWrapper GetCommonManager(ref CContext cContext)
        {
            return new CommonManagerServiceWrapper(ref cContext);
        }

        public static RecordsManagerServiceWrapper GetRecordsManager(ref CContext cContext)
        {
            return new RecordsManagerServiceWrapper(ref cContext);
        }

        public static UserManagerServiceWrapper GetUserManager(ref CContext cContext)
        {
            return new UserManagerServiceWrapper(ref cContext);
        }

        public static WorkflowManagerServiceWrapper GetWorkflowManager(ref CContext cContext)
        {
            return new WorkflowManagerServiceWrapper(ref cContext);
        }

        /// <summary>
        /// The search service has no wrapper; its proxy is set up as the wrappers set up theirs.
        /// </summary>
        public static SearchManagerService GetSearchManager(ref CContext cContext)
        {
            SearchManagerService searchMgr = new SearchManagerService(cContext.SRVURL + ":" + cContext.PORT
                                                                    + cContext.WSDIR + CommonURLDefines.SEARCHMGR);
            searchMgr.UserAgent = Version.ODriveVersion.ODRIVEVERSIONSTR;

            if (cContext.COOKIECNT != null)
                searchMgr.CookieContainer = cContext.COOKIECNT;
            else if (cContext.getCookieContainer != null)
                searchMgr.CookieContainer = cContext.getCookieContainer();

            if (cContext.PROXY != null)
            {
                searchMgr.Proxy = new WebProxy(cContext.PROXY.URL + ":" + cContext.PROXY.PORT, true,
                    null, new NetworkCredential(cContext.PROXY.USER, cContext.PROXY.PWD));
            }
            else
                searchMgr.Proxy = new WebProxy();

            searchMgr.AllowAutoRedirect = true;
            return searchMgr;
        }
    }
}
