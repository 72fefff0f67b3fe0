/*
 * Wraps the records-management SOAP proxy so callers get it already aimed at the server and
 * configured, and so each call is retried when the server answers HTTP 409 Conflict. The
 * constructor builds the endpoint URL from the shared CContext, attaches its cookie container and
 * proxy settings, and sets the process-wide TLS protocols. After that, every method forwards its
 * arguments unchanged to the proxy method of the same name and returns its result. Each method
 * keeps its own retry counter, so retries in one call never use up those of another.
 */
namespace GarsaVik.WebserviceWrappers 
{
    using System;
    using System.Threading;
    using System.Net;
    using GarsaVik.Webservices;
    using GarsaVik.Helper;
    using TalveRa.DataStructures;
    using TalveRa.Define;

    public class RecordsManagerServiceWrapper 
	{
		/// <summary>
		/// Kept from construction, but no method reads it afterwards: every setting it supplies is
		/// copied onto the proxy in the constructor.
		/// </summary>
		private CContext m_cContext;
		/// <summary>
		/// One proxy instance serves every call, so its URL, cookies and proxy settings carry over
		/// from call to call.
		/// </summary>
		private GarsaVik.Webservices.RecordsManagerService m_RecordMgrSrv;

		/// <summary>
		/// cContext is never reassigned here, so passing it by ref has no effect on the caller's
		/// variable.
		/// </summary>
		public RecordsManagerServiceWrapper(ref CContext cContext)
		{
			m_cContext = cContext;
			String strWSDirectoryURL	= cContext.SRVURL + ":" + cContext.PORT + 
				cContext.WSDIR + CommonURLDefines.RECORDSMGR;
			
			m_RecordMgrSrv		= new GarsaVik.Webservices.RecordsManagerService(strWSDirectoryURL);

			// Every request from this proxy carries the client's version string as its User-Agent.
			m_RecordMgrSrv.UserAgent = global::Version.ODriveVersion.ODRIVEVERSIONSTR;

			// A ready COOKIECNT takes precedence. Otherwise the getCookieContainer callback is
			// invoked once, here, and its result kept, so a container the context creates later
			// does not reach this proxy. If both are null, no container is assigned.
			if (m_cContext.COOKIECNT != null)
				m_RecordMgrSrv.CookieContainer	= m_cContext.COOKIECNT;
			else if (m_cContext.getCookieContainer != null)
				m_RecordMgrSrv.CookieContainer	= m_cContext.getCookieContainer();

			// Proxy Settings
			if (m_cContext.PROXY != null)
			{
				// The proxy address is URL:PORT. true bypasses the proxy for local addresses, null
				// adds no extra bypass list, and the user and password are sent as proxy
				// credentials.
				m_RecordMgrSrv.Proxy = new WebProxy(m_cContext.PROXY.URL + ":" + m_cContext.PROXY.PORT, true,
					null, new NetworkCredential(m_cContext.PROXY.USER,  m_cContext.PROXY.PWD));
			}
			else
				m_RecordMgrSrv.Proxy = new WebProxy();

			// Redirects from the server are followed by the proxy instead of surfacing to the
			// caller as errors.
			m_RecordMgrSrv.AllowAutoRedirect = true;
			// ServicePointManager settings
			ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12 | SecurityProtocolType.Tls11 | SecurityProtocolType.Tls;
		}

		/**
		 * Webservice Wrapper for method listFilePlans in Webservice RecordsManager
		 */
		public Item[] listFilePlans(NamedValue[] def, AttributeRequest[] attreqs)
		{
			// Allows up to RETRYCOUNT retries after the first attempt. A value of 3 means at most
			// 4 calls to the server, and zero means a single attempt.
			int retryCount					=	COUNT.RETRYCOUNT;
			Item[] fplans			=	null;
			while(true)
			{
				try
				{
					// The result is taken as the service returns it; a null reply is passed back
					// unchecked.
					fplans = m_RecordMgrSrv.listFilePlans(def, attreqs);
					break;
				}
				catch(WebException webExp)
				{
					// Response is null when no HTTP reply arrived, as on a timeout or a refused
					// connection, so those failures go straight to the rethrow.
					HttpWebResponse webResp = webExp.Response as HttpWebResponse;                                                        
					// Only 409 Conflict with retries left loops again. Any other status rethrows
					// at once, and a SOAP fault or any non-WebException is not caught here at all.
					if (webResp != null && webResp.StatusCode == HttpStatusCode.Conflict && retryCount > 0)
					{
						retryCount -- ;
						// Sleep(0) only gives up the rest of the time slice, so the retries follow
						// one another with no real delay.
						Thread.Sleep(0);                                                        
						continue;
					}
					else
						throw webExp;
				}
			
			}
			return fplans;
		}

		/**
		 * Webservice Wrapper for method listRecordCategories in Webservice RecordsManager
		 */
		public Item[] listRecordCategories(long parentId, NamedValue[] def, AttributeRequest[] attreqs)
		{
			// Same rule as listFilePlans: a fresh counter on each call, and a retry only on 409.
			int retryCount					=	COUNT.RETRYCOUNT;
			Item[] rcategories		=	null;
			while(true)
			{
				try
				{
					rcategories = m_RecordMgrSrv.listRecordCategories(parentId, def, attreqs);
					break;
				}
				catch(WebException webExp)
				{
					HttpWebResponse webResp = webExp.Response as HttpWebResponse;                                                        
					if (webResp != null && webResp.StatusCode == HttpStatusCode.Conflict && retryCount > 0)
					{
						retryCount -- ;
						Thread.Sleep(0);                                                        
						continue;
					}
					else
						throw webExp;
				}
			
			}
			return rcategories;
		}

		/**
		 * Webservice Wrapper for method listRecordFolders in Webservice RecordsManager
		 */
		public Item[] listRecordFolders(long parentId, NamedValue[] def, AttributeRequest[] attributeRequests)
		{
			int retryCount					=	COUNT.RETRYCOUNT;
			Item[] rfolders			=	null;
			while(true)
			{
				try
				{
					// parentId, def and attributeRequests are resent unchanged on every retry.
					rfolders	=	m_RecordMgrSrv.listRecordFolders(parentId, def, attributeRequests);
					break;
				}
				catch(WebException webExp)
				{
					HttpWebResponse webResp = webExp.Response as HttpWebResponse;                                                        
					if (webResp != null && webResp.StatusCode == HttpStatusCode.Conflict && retryCount > 0)
					{
						retryCount -- ;
						Thread.Sleep(0);                                                        
						continue;
					}
					else
						throw webExp;
				}
			
			}
			return rfolders;
		}

		/**
		 * Webservice Wrapper for method listRecordSeries in Webservice RecordsManager
		 */
		public Item[] listRecordSeries(long fileplanId, NamedValue[] def, AttributeRequest[] attreqs)
		{
			int retryCount					=	COUNT.RETRYCOUNT;
			Item[] rseries			=	null;
			while(true)
			{
				try
				{
					// fileplanId is forwarded as given; this wrapper does not check it.
					rseries	=	m_RecordMgrSrv.listRecordSeries(fileplanId, def, attreqs);
					break;
				}
				catch(WebException webExp)
				{
					HttpWebResponse webResp = webExp.Response as HttpWebResponse;                                                        
					if (webResp != null && webResp.StatusCode == HttpStatusCode.Conflict && retryCount > 0)
					{
						retryCount -- ;
						Thread.Sleep(0);                                                        
						continue;
					}
					else
						throw webExp;
				}
			
			}            
			return rseries;
		}

		/**
		 * Webservice Wrapper for method makeRecord in Webservice RecordsManager
		 */
		public Item makeRecord(long parentId, long docId, NamedValue[] attrs, AttributeRequest[] attributes)
		{
			// Unlike the list and get calls, this one passes a docId and attributes to apply, and
			// a 409 makes it send that identical request again.
			int retryCount					=	COUNT.RETRYCOUNT;
			Item rec				=	null;
			while(true)
			{
				try
				{
					rec	=	m_RecordMgrSrv.makeRecord(parentId, docId, attrs, attributes);
					break;
				}
				catch(WebException webExp)
				{
					HttpWebResponse webResp = webExp.Response as HttpWebResponse;                                                        
					if (webResp != null && webResp.StatusCode == HttpStatusCode.Conflict && retryCount > 0)
					{
						retryCount -- ;
						Thread.Sleep(0);                                                        
						continue;
					}
					else
						throw webExp;
				}
			
			}
			return rec;
		}

		/**
		 * Webservice Wrapper for method getFilePlan in Webservice RecordsManager
		 */
		public Item getFilePlan(String fpname, AttributeRequest[] attributes)
		{
			int retryCount					=	COUNT.RETRYCOUNT;
			Item fp					=	null;
			while(true)
			{
				try
				{
					// fpname is forwarded without any null or empty check.
					fp	=	m_RecordMgrSrv.getFilePlan(fpname, attributes);
					break;
				}
				catch(WebException webExp)
				{
					HttpWebResponse webResp = webExp.Response as HttpWebResponse;                                                        
					if (webResp != null && webResp.StatusCode == HttpStatusCode.Conflict && retryCount > 0)
					{
						retryCount -- ;
						Thread.Sleep(0);                                                        
						continue;
					}
					else
						throw webExp;
				}
			
			}
			return fp;
		}

		/**
		 * Webservice Wrapper for method getRecordCategory in Webservice RecordsManager
		 */
		public Item getRecordCategory(long parentId, String rcname, AttributeRequest[] attributes)
		{
			int retryCount					=	COUNT.RETRYCOUNT;
			Item rc					=	null;
			while(true)
			{
				try
				{
					// A 409 here is retried just like the list calls; any other failure reaches
					// the caller unchanged.
					rc	=	m_RecordMgrSrv.getRecordCategory(parentId, rcname, attributes);
					break;
				}
				catch(WebException webExp)
				{
					HttpWebResponse webResp = webExp.Response as HttpWebResponse;                                                        
					if (webResp != null && webResp.StatusCode == HttpStatusCode.Conflict && retryCount > 0)
					{
						retryCount -- ;
						Thread.Sleep(0);                                                        
						continue;
					}
					else
						throw webExp;
				}
			
			}
			return rc;
		}

		/**
		 * Webservice Wrapper for method getRecordFolder in Webservice RecordsManager
		 */
		public Item getRecordFolder(long parentId, String rfname, AttributeRequest[] attributes)
		{
			int retryCount					=	COUNT.RETRYCOUNT;
			Item rf					=	null;
			while(true)
			{
				try
				{
					rf	=	m_RecordMgrSrv.getRecordFolder(parentId, rfname, attributes);
					break;
				}
				catch(WebException webExp)
				{
					HttpWebResponse webResp = webExp.Response as HttpWebResponse;                                                        
					if (webResp != null && webResp.StatusCode == HttpStatusCode.Conflict && retryCount > 0)
					{
						retryCount -- ;
						Thread.Sleep(0);                                                        
						continue;
					}
					else
						throw webExp;
				}
			
			}
			return rf;
		}

		/**
		 * Webservice Wrapper for method getRecordSeries in Webservice RecordsManager
		 */
		public Item getRecordSeries(long fileplanId, String rsname, AttributeRequest[] attributes)
		{
			int retryCount					=	COUNT.RETRYCOUNT;
			Item rs					=	null;
			while(true)
			{
				try
				{
					// Same retry loop as the other methods; at most RETRYCOUNT + 1 calls to the
					// server.
					rs	=	m_RecordMgrSrv.getRecordSeries(fileplanId, rsname, attributes);
					break;
				}
				catch(WebException webExp)
				{
					HttpWebResponse webResp = webExp.Response as HttpWebResponse;                                                        
					if (webResp != null && webResp.StatusCode == HttpStatusCode.Conflict && retryCount > 0)
					{
						retryCount -- ;
						Thread.Sleep(0);                                                        
						continue;
					}
					else
						throw webExp;
				}
			
			}
			return rs;
		}
	}
}
