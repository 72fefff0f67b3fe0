/*
 * Wraps the file-manager SOAP client so that its file and folder operations are retried when the
 * server answers HTTP 409 Conflict. The constructor is set up the same way as in
 * CommonManagerServiceWrapper: the endpoint is built from the shared context, cookies and proxy
 * are taken from it, and the process-wide TLS mask is set. Every public method then runs a single
 * client call inside an identical loop. The loop retries only on 409 while the COUNT.RETRYCOUNT
 * budget lasts and rethrows anything else. resolvePath also writes start and end markers to the
 * context's log file.
 */
using System;
using TalveRa.DataStructures;
using GarsaVik.Webservices;

namespace GarsaVik.WebserviceWrappers
{
    public class FileManagerServiceWrapper
    {
        private CContext m_cContext;
        private FileManagerService m_FileMgrSrv;

        public FileManagerServiceWrapper(ref CContext cContext)
        {
            m_cContext = cContext;
            // The endpoint is the server URL, a colon, the port, WSDIR and the FILEMGR constant,
            // concatenated with no separators added, so each piece must supply its own slashes.
            string fileManagerSrvURLStr = m_cContext.SRVURL + ":" + cContext.PORT + cContext.WSDIR 
                                        + TalveRa.Define.CommonURLDefines.FILEMGR;
            m_FileMgrSrv = new FileManagerService(fileManagerSrvURLStr);

            // UserAgent
            m_FileMgrSrv.UserAgent = Version.ODriveVersion.ODRIVEVERSIONSTR;

            // When COOKIECNT is set, this client and any other wrapper built from the same context
            // hold that one container, so cookies received by one are sent by the others.
            if (m_cContext.COOKIECNT != null)
            {
                m_FileMgrSrv.CookieContainer = m_cContext.COOKIECNT;
            }
            else
            {
                // The delegate is called only when no container is on the context; if it is also
                // null, no container is assigned.
                if (m_cContext.getCookieContainer != null)
                    m_FileMgrSrv.CookieContainer = m_cContext.getCookieContainer();
            }
            if (m_cContext.PROXY != null)
            {
                // The true argument bypasses the proxy for local addresses, and the null bypass
                // list adds no further exceptions. USER and PWD are sent as proxy credentials.
                m_FileMgrSrv.Proxy = new System.Net.WebProxy(m_cContext.PROXY.URL + ":" + m_cContext.PROXY.PORT,
                                                            true,
                                                            null,
                                                            new System.Net.NetworkCredential(m_cContext.PROXY.USER,
                                                                                              m_cContext.PROXY.PWD
                                                                                            )
                                                           );
            }
            else
            {
                // A WebProxy with no address sends requests directly to the server instead of
                // through a configured proxy.
                m_FileMgrSrv.Proxy = new System.Net.WebProxy();
            }
            m_FileMgrSrv.AllowAutoRedirect = true;
            // This static setting applies to the whole process, so constructing either wrapper
            // resets the mask for all later connections.
            System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls
                                                            | System.Net.SecurityProtocolType.Tls11
                                                            | System.Net.SecurityProtocolType.Tls12;
        }

        // Why the "retryCount--;" ? e.g. newCount=FileManagerService.copy()
        // when "newCount" already exists at given path, FileManagerService__copy()
        // throws WebException (HttpStatusCode : Conflict)
        // The webservice keeps this "newCount" connection open(caused by wrong Server code?)
        // and causes the following FileManagerService:copy() which tries to open new connection
        // to fail. But after IE conforms the existence of "newCount", the keept open
        // "newcount" connection in server side seems to automatically close  and the
        // following FileManagerService:copy() call opens connection without any problem
        public Item[] copy(long[] items, NamedValue[] workflowParams, NamedValueSet[] attrs)
        {
            // With a budget of 3, copy is attempted at most four times: three 409 replies lower
            // the count 3, 2, 1, 0, and a fourth 409 is rethrown. Each attempt sends the same
            // items, parameters and attributes unchanged.
            int retryCount = COUNT.RETRYCOUNT;
            Item[] ret = null;
            while (true)
            {
                try
                {
                    // ret is assigned only by a call that returned normally, and break then skips
                    // the catch block entirely.
                    ret = m_FileMgrSrv.copy(items, workflowParams, attrs);
                    break;
                }
                catch (System.Net.WebException webEx)
                {
                    // Response is null when the failure produced no HTTP reply, for example a
                    // timeout or a refused connection. Such failures are rethrown at once, as is
                    // any HTTP status other than 409.
                    System.Net.HttpWebResponse webResp = webEx.Response as System.Net.HttpWebResponse;
                    if ((webResp != null) && (webResp.StatusCode == System.Net.HttpStatusCode.Conflict) 
                        && 
                        (retryCount > 0))
                    {
                        retryCount--;
                        // Sleep(0) only yields the rest of the time slice, so the retry follows
                        // almost immediately, with no waiting period.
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

        public Item createDocument(NamedValue[] docDef, NamedValue[] workflowParams, AttributeRequest[] attributes)
        {
            // As with copy, a 409 re-sends the identical definition, so the server may receive the
            // same create request up to four times.
            int retryCount = COUNT.RETRYCOUNT;
            Item ret = null;
            while (true)
            {
                try
                {
                    ret = m_FileMgrSrv.createDocument(docDef, workflowParams, attributes);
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

        public Item createDocumentDefinition(NamedValue[] def, AttributeRequest[] attributes)
        {
            // Same loop as createDocument. Exceptions other than WebException, such as SOAP
            // faults, are not caught and leave on the first attempt.
            int retryCount = COUNT.RETRYCOUNT;
            Item ret = null;
            while (true)
            {
                try
                {
                    ret = m_FileMgrSrv.createDocumentDefinition(def, attributes);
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

        public void delete(long[] items, NamedValue[] workflowParams, NamedValueSet[] attrs)
        {
            // There is no result to return, so success is simply leaving the loop. A failure that
            // is not retried propagates out of this void method.
            int retryCount = COUNT.RETRYCOUNT;
            while (true)
            {
                try
                {
                    m_FileMgrSrv.delete(items, workflowParams, attrs);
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
        }

        public bool exists(string absolutePath)
        {
            int retryCount = COUNT.RETRYCOUNT;
            // The false initialiser is never returned after a failure: the loop either exits after
            // a successful call or throws. A returned value therefore always comes from the
            // service.
            bool ret = false;
            while (true)
            {
                try
                {
                    ret = m_FileMgrSrv.exists(absolutePath);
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

        public bool existsRelative(long folderId, string relativePath)
        {
            int retryCount = COUNT.RETRYCOUNT;
            // As in exists, the value returned always comes from a successful service call, never
            // from the initialiser.
            bool ret = false;
            while (true)
            {
                try
                {
                    ret = m_FileMgrSrv.existsRelative(folderId, relativePath);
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

        public Item[] move(long[] items, NamedValue[] workflowParams, NamedValueSet[] attrs)
        {
            int retryCount = COUNT.RETRYCOUNT;
            // move re-sends the same request on each 409, and the returned array is whatever the
            // last successful call produced.
            Item[] ret = null;
            while (true)
            {
                try
                {
                    ret = m_FileMgrSrv.move(items, workflowParams, attrs);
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

        public Item resolvePath(string path, AttributeRequest[] attributes)
        {            
            int retryCount = COUNT.RETRYCOUNT;
            Item ret = null;
            // START is written once, before the first attempt, however many retries follow.
            string logBuf = "****** resolvePath START *******\r\n";
            GarsaVik.Helper.Logging.WSFrameworkLogger.Write(m_cContext.LOGFILE, logBuf);                  
            while (true)
            {
                try
                {
                    ret = m_FileMgrSrv.resolvePath(path, attributes);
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
            // End is reached only after a successful call. When the loop throws, the log holds a
            // START line with no matching End.
            logBuf = "****** resolvePath End *******\r\n";
            GarsaVik.Helper.Logging.WSFrameworkLogger.Write(m_cContext.LOGFILE, logBuf);                     
            return ret;
        }

        public Item resolveRelativePath(long folderId, string path, AttributeRequest[] attributes)
        {
            // Unlike resolvePath, this variant writes nothing to the log.
            int retryCount = COUNT.RETRYCOUNT;
            Item ret = null;
            while (true)
            {
                try
                {
                    ret = m_FileMgrSrv.resolveRelativePath(folderId, path, attributes);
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

        public Item updateDocument(long docId, NamedValue[] attrs, AttributeRequest[] attributes)
        {
            // Same retry loop; the attribute changes in attrs are sent again unchanged on each
            // 409.
            int retryCount = COUNT.RETRYCOUNT;
            Item ret = null;
            while (true)
            {
                try
                {
                    ret = m_FileMgrSrv.updateDocument(docId, attrs, attributes);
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

        public Item updateFolder(long folderId, NamedValue[] attrs, AttributeRequest[] attributes)
        {
            // Same retry loop as updateDocument, applied to a folder id.
            int retryCount = COUNT.RETRYCOUNT;
            Item ret = null;
            while (true)
            {
                try
                {
                    ret = m_FileMgrSrv.updateFolder(folderId, attrs, attributes);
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
