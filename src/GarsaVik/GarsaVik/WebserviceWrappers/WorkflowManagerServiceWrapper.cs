/*
 * Wraps the workflow-management SOAP proxy, configured from CContext like the other wrappers, for
 * reading a workflow process's request, fetching one or all workflow configurations, and
 * validating a parameter value. The constructor aims the proxy at the WRFLWMGR endpoint and copies
 * the context's cookies and proxy settings. It also sets the TLS protocols, which applies
 * process-wide and not just to this proxy. Each method retries its call while the server answers
 * HTTP 409 Conflict and retries remain, then returns the service's result unchanged or rethrows
 * the failure.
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

    public class WorkflowManagerServiceWrapper 
	{
		private CContext m_cContext;
		/// <summary>
		/// Created in the constructor and reused by every method, so cookie and proxy settings
		/// apply to all four calls.
		/// </summary>
		private GarsaVik.Webservices.WorkflowManagerService m_WrkFlowMgrSrv;

		public WorkflowManagerServiceWrapper(ref CContext cContext)
		{
			m_cContext	=  cContext;
			// Only a colon is inserted, between port and host, so WSDIR and WRFLWMGR must supply
			// their own slashes.
			String strWSDirectoryURL	= cContext.SRVURL + ":" + cContext.PORT + 
				cContext.WSDIR + CommonURLDefines.WRFLWMGR;
			
			m_WrkFlowMgrSrv		= new GarsaVik.Webservices.WorkflowManagerService(strWSDirectoryURL);

			m_WrkFlowMgrSrv.UserAgent = global::Version.ODriveVersion.ODRIVEVERSIONSTR;

			if (m_cContext.COOKIECNT != null)
				m_WrkFlowMgrSrv.CookieContainer	= m_cContext.COOKIECNT;
			else if (m_cContext.getCookieContainer != null)
				m_WrkFlowMgrSrv.CookieContainer	= m_cContext.getCookieContainer();

			// Proxy Settings
			if (m_cContext.PROXY != null)
			{
				// Proxy credentials come from the context's user and password; local addresses
				// skip the proxy because of the true argument.
				m_WrkFlowMgrSrv.Proxy = new WebProxy(m_cContext.PROXY.URL + ":" + m_cContext.PROXY.PORT, true,
					null, new NetworkCredential(m_cContext.PROXY.USER,  m_cContext.PROXY.PWD));
			}
			else
				m_WrkFlowMgrSrv.Proxy = new WebProxy();

			m_WrkFlowMgrSrv.AllowAutoRedirect = true;
			// ServicePointManager settings
			ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12 | SecurityProtocolType.Tls11 | SecurityProtocolType.Tls;
		}

		/**
		 * Webservice Wrapper for method getRequestForWorkflowProcess in Webservice WorkFlowManager
		 */
		public Item getRequestForWorkflowProcess(long workflowPid, AttributeRequest[] attrs)
		{
			// Up to RETRYCOUNT retries follow the first attempt, so RETRYCOUNT 3 allows at most
			// four calls.
			int retryCount					=	COUNT.RETRYCOUNT;
			Item item				=	null;
			while(true)
			{
				try
				{
					item	=	m_WrkFlowMgrSrv.getRequestForWorkflowProcess(workflowPid, attrs);
					// break out of while(true) because no exception occured
					break;
				}
				catch(WebException webExp)
				{
					HttpWebResponse webResp = webExp.Response as HttpWebResponse;                                                        
					// A null Response, such as after a timeout, or any status other than 409 ends
					// the loop with a rethrow.
					if (webResp != null && webResp.StatusCode == HttpStatusCode.Conflict && retryCount > 0)
					{
						retryCount -- ;
						// Sleep(0) yields the thread only briefly, so the next attempt follows
						// almost at once.
						Thread.Sleep(0);                                                        
						continue;
					}
					else
						throw webExp;
				}
			
			}
			return item;
		}

		/**
		 * Webservice Wrapper for method getWorkflowConfiguration in Webservice WorkFlowManager
		 */
		public Item getWorkflowConfiguration(long id, String operation, bool direct, AttributeRequest[] attrs)
		{
			int retryCount					=	COUNT.RETRYCOUNT;
			Item config				=	null;
			while(true)
			{
				try
				{
					// operation and direct are forwarded as given; this wrapper does not check
					// them.
					config	=	m_WrkFlowMgrSrv.getWorkflowConfiguration(id, operation, direct, attrs);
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
			return config;
		}

		/**
		 * Webservice Wrapper for method getWorkflowConfigurations in Webservice WorkFlowManager
		 */
		public Item[] getWorkflowConfigurations(long id, AttributeRequest[] attrs)
		{
			int retryCount					=	COUNT.RETRYCOUNT;
			Item [] config			=	null;
			while(true)
			{
				try
				{
					// The array from the service, possibly null, is returned as is.
					config	=	m_WrkFlowMgrSrv.getWorkflowConfigurations(id, attrs);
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
			return config;
		}

		/**
		 * Webservice Wrapper for method validateWorkflowParameterValue in Webservice WorkFlowManager
		 */
		public String validateWorkflowParameterValue(long workflowId, String paramName, String value)
		{
			int retryCount					=	COUNT.RETRYCOUNT;
			String strValidateWorkfParam			=	null;
			while(true)
			{
				try
				{
					// The service's string is passed back unchanged; whether and how it signals an
					// invalid value is left to the service and the caller.
					strValidateWorkfParam	=	m_WrkFlowMgrSrv.validateWorkflowParameterValue(workflowId, paramName, value);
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
			return strValidateWorkfParam;
		}
	}
}
