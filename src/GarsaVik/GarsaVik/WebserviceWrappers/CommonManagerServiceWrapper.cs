/*
 * Wraps the common-manager SOAP client so that item lookups by id are retried when the server
 * answers HTTP 409 Conflict. The constructor builds the endpoint from the shared context, copies
 * the context's cookie and proxy settings onto the client, and sets the process-wide TLS mask.
 * Each public method forwards one call inside the same retry loop used by
 * FileManagerServiceWrapper, with the budget taken from COUNT.
 */
using TalveRa.DataStructures;
using GarsaVik.Webservices;
using Version;

namespace GarsaVik.WebserviceWrappers
{
    /// <summary>
    /// Retry budget read by every wrapper method at the start of each call. It is a mutable static,
    /// so changing it affects later calls on all wrappers but not a loop already running.
    /// </summary>
    class COUNT
    {
        public static int RETRYCOUNT = 3;
    }

    public class CommonManagerServiceWrapper
    {
        private CContext m_cContext;
        private CommonManagerService m_ComMgrSrv;

        public CommonManagerServiceWrapper(ref CContext cContext)
        {
            m_cContext = cContext;
            // No separators are inserted after PORT or WSDIR, so WSDIR and the service constant
            // must carry their own slashes.
            string commonWSURLStr = m_cContext.SRVURL + ":" + m_cContext.PORT + m_cContext.WSDIR
                                  + TalveRa.Define.CommonURLDefines.COMNMGR;
            m_ComMgrSrv = new CommonManagerService(commonWSURLStr);
            // UserAgent
            m_ComMgrSrv.UserAgent = ODriveVersion.ODRIVEVERSIONSTR;

            // A container already on the context takes precedence. The delegate is consulted only
            // when none is set, and if both are null no container is assigned.
            if (m_cContext.COOKIECNT != null)
            {
                m_ComMgrSrv.CookieContainer = m_cContext.COOKIECNT;
            }
            else
            {
                if (m_cContext.getCookieContainer != null)
                    m_ComMgrSrv.CookieContainer = m_cContext.getCookieContainer();
            }
            if (m_cContext.PROXY != null)
            {
                m_ComMgrSrv.Proxy = new System.Net.WebProxy((m_cContext.PROXY).URL + ":" + (m_cContext.PROXY).PORT,
                                                            true,
                                                            null,
                                                            new System.Net.NetworkCredential((m_cContext.PROXY).USER,
                                                                                              (m_cContext.PROXY).PWD
                                                                                            )
                                                           );
            }
            else
            {
                m_ComMgrSrv.Proxy = new System.Net.WebProxy();
            }
            m_ComMgrSrv.AllowAutoRedirect = true;
            // ServicePointManager is static, so this mask applies to every connection the process
            // opens afterwards, not only to this client.
            System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls
                                                            | System.Net.SecurityProtocolType.Tls11
                                                            | System.Net.SecurityProtocolType.Tls12;
        }

        // see WebserviceWrappers.FileManagerServiceWrapper for explanation
        public Item getItem(long id, AttributeRequest[] attributes)
        {
            // With a budget of 3 the call is attempted at most four times: three 409 replies lower
            // the count 3, 2, 1, 0, and the fourth is rethrown. Exceptions other than WebException
            // are not caught and pass straight out.
            int retryCount = COUNT.RETRYCOUNT;
            Item ret = null;
            while (true)
            {
                try
                {
                    ret = m_ComMgrSrv.getItem(id, attributes);
                    break;
                }
                catch (System.Net.WebException webEx)
                {
                    // Response is null when no HTTP reply arrived, for example on a timeout. Such
                    // failures are rethrown at once, as is any status other than 409.
                    System.Net.HttpWebResponse webResp = webEx.Response as System.Net.HttpWebResponse;
                    if ((webResp != null) && (webResp.StatusCode == System.Net.HttpStatusCode.Conflict) &&
                        (retryCount > 0))
                    {
                        retryCount--;
                        // Sleep(0) only gives up the rest of the time slice, so the retry follows
                        // almost immediately.
                        System.Threading.Thread.Sleep(0);
                        continue;
                    }
                    else
                    {
                        throw webEx;
                    }
                }
            }
            return ret;
        }

        // see WebserviceWrappers.FileManagerServiceWrapper for explanation
        public Item[] getItems(long[] ids, AttributeRequest[] attributes)
        {
            // The same rules as getItem apply, and the whole id batch is re-sent on each 409.
            int retryCount = COUNT.RETRYCOUNT;
            Item[] ret = null;
            while (true)
            {
                try
                {
                    ret = m_ComMgrSrv.getItems(ids, attributes);
                    break;
                }
                catch (System.Net.WebException webEx)
                {
                    System.Net.HttpWebResponse webResp = webEx.Response as System.Net.HttpWebResponse;
                    if ((webResp != null) && (webResp.StatusCode == System.Net.HttpStatusCode.Conflict) &&
                        (retryCount > 0))
                    {
                        retryCount--;
                        System.Threading.Thread.Sleep(0);
                        continue;
                    }
                    else
                    {
                        throw webEx;
                    }
                }
            }
            return ret;
        }
    }
}
