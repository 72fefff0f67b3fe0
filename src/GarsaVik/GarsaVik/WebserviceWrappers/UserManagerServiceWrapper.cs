/*
 * Wraps the user-management SOAP proxy with the setup and 409 retry loop the other service
 * wrappers use, for finding domain users, fetching one user and reading a user preference. The
 * constructor aims the proxy at the USRWMGR endpoint, copies the context's cookie container and
 * proxy, and resets the process-wide TLS setting. Each method then forwards its arguments and
 * returns the service's result, retrying only on HTTP 409 Conflict.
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

    public class UserManagerServiceWrapper 
	{
		private CContext m_cContext;
		/// <summary>
		/// Built once in the constructor and shared by all three methods.
		/// </summary>
		private GarsaVik.Webservices.UserManagerService m_UsrMgrSrv;

		public UserManagerServiceWrapper(ref CContext cContext)
		{
			m_cContext	= cContext;
			// The endpoint differs from the other wrappers only in the USRWMGR suffix; host, port
			// and directory come from the same context.
			String strWSDirectoryURL	= cContext.SRVURL + ":" + cContext.PORT + 
				cContext.WSDIR + CommonURLDefines.USRWMGR;
			
			m_UsrMgrSrv		= new GarsaVik.Webservices.UserManagerService(strWSDirectoryURL);

			m_UsrMgrSrv.UserAgent = global::Version.ODriveVersion.ODRIVEVERSIONSTR;
			
			// When several wrappers are given the same container, the session cookies set through
			// one proxy are sent by the others too.
			if (m_cContext.COOKIECNT != null)
				m_UsrMgrSrv.CookieContainer	= m_cContext.COOKIECNT;
			else if (m_cContext.getCookieContainer != null)
				m_UsrMgrSrv.CookieContainer	= m_cContext.getCookieContainer();

			// Proxy Settings
			if (m_cContext.PROXY != null)
			{
				m_UsrMgrSrv.Proxy = new WebProxy(m_cContext.PROXY.URL + ":" + m_cContext.PROXY.PORT, true,
					null, new NetworkCredential(m_cContext.PROXY.USER,  m_cContext.PROXY.PWD));
			}
			else
				m_UsrMgrSrv.Proxy = new WebProxy();

			m_UsrMgrSrv.AllowAutoRedirect = true;
			// ServicePointManager settings
			ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12 | SecurityProtocolType.Tls11 | SecurityProtocolType.Tls;
		}

		/**
		 * Webservice Wrapper for method findDomainUsers in Webservice UserManager
		 */
		public Item[] findDomainUsers(NamedValue[] options, AttributeRequest[] attrs)
		{
			// The counter restarts at RETRYCOUNT on every call. With RETRYCOUNT 2, three 409
			// replies in a row make the third exception propagate.
			int retryCount					=	COUNT.RETRYCOUNT;
			Item[] users			=	null;
			while(true)
			{
				try
				{
					users	=	m_UsrMgrSrv.findDomainUsers(options, attrs);
					break;
				}
				catch(WebException webExp)
				{
					// Anything other than a 409 with retries left, including a missing HTTP
					// response, is rethrown as the same exception object.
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
			return users;
		}

		/**
		 * Webservice Wrapper for method getUser in Webservice UserManager
		 */
		public Item getUser(String	name, AttributeRequest[] attributes)
		{
			int retryCount					=	COUNT.RETRYCOUNT;
			Item usr				=	null;
			while(true)
			{
				try
				{
					// name is forwarded as given; this wrapper does not check it for null.
					usr	=	m_UsrMgrSrv.getUser(name, attributes);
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
			return usr;
		}

		/**
		 * Webservice Wrapper for method getUserPreference in Webservice UserManager
		 */
		public Preference getUserPreference(String key, AttributeRequest[] attributes)
		{
			int retryCount					=	COUNT.RETRYCOUNT;
			Preference pref			=	null;
			while(true)
			{
				try
				{
					// The Preference from the service is returned without a check and may be null.
					pref	=	m_UsrMgrSrv.getUserPreference(key, attributes);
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
			return pref;
		}
	}
}
