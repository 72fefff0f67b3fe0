using System;
using System.Windows.Forms;
using System.Threading;
using System.Security;
using TalveRa.DataStructures;
using TalveRa.Interface;
using GarsaVik.WSOperationMgr;
using Talvato.SourceFiles;

namespace GarsaVik.WSOperationMgr
{
    /// <summary>
    /// Gets the single-sign-on cookie by running the sso form on a worker thread. Request data
    /// travels through fields, so one instance serves one call at a time.
    /// </summary>
    public sealed class SSOMgr : MarshalByRefObject, ISSOCookie
    {
        private string m_sCookie;
        private bool m_bShowSSOWindow;
        ManualResetEvent m_DocCompleteEvent; // block until the SSO page completes.
        ManualResetEvent m_BlockEvent; // block until the SSO form is closed.
        bool m_bFormFailed; // the SSO form failed on the worker thread.
        CContext m_objCtx;

        private string m_UrlPath;

        public SSOMgr()
        {
        }

        public int GetSSOCookie(ref CContext cContext, ref string sCookie, bool bShowSSOWindow)
        {
            m_objCtx = cContext;
            m_bShowSSOWindow = bShowSSOWindow;

            int nret = TalveRa.Define.ErrorCode.ERROR_ODWS_UI_SSOCLASS;
            try
            {
                // The form needs its own message loop, so it runs on a new thread while the caller
                // blocks.
                Thread t = new System.Threading.Thread(new ThreadStart(Work));

                // Both events must exist before Start, because the worker thread uses them.
                m_DocCompleteEvent = new ManualResetEvent(false); // block until SSO Web page completes
                m_BlockEvent = new ManualResetEvent(false); // block
                m_bFormFailed = false;
                t.Start();

                // wait until the app completes.
                m_DocCompleteEvent.WaitOne();
                // Waits first for the page to signal completion and then for the form to close.
                // The cookie is read only after both.
                m_BlockEvent.WaitOne();
                m_DocCompleteEvent.Close();
                m_BlockEvent.Close();

                sCookie = m_sCookie;
                nret = m_bFormFailed ? TalveRa.Define.ErrorCode.ERROR_ODWS_UI_SSOCLASS : TalveRa.Define.ErrorCode.NOERROR;
            }
            catch (Exception)
            {
                nret = TalveRa.Define.ErrorCode.ERROR_ODWS_UI_SSOCLASS;
            }

            return nret;
        }

        public void Work()
        {
            try
            {
                // pass m_DocCompleteEvent handle to event object which is used to reset event to synchronize between threads.
                sso oSsoform = new sso(ref m_DocCompleteEvent, ref m_objCtx, m_bShowSSOWindow);

                // Application.Run returns only when the form closes.
                Application.Run(oSsoform);
                // form is closed, m_sCookie is processed.
                m_sCookie = oSsoform.m_sCookie;
                m_BlockEvent.Set();
            }
            catch (Exception)
            {
                // Setting both events on failure keeps the caller from staying blocked; the
                // caller then returns the failure.
                m_bFormFailed = true;
                m_BlockEvent.Set();
                m_DocCompleteEvent.Set();
                m_sCookie = "";
            }
        }

        /// <summary>
        /// Same as GetSSOCookie, except that the form is also given sUrlPath.
        /// </summary>
        public int GetSSOCookieWithUrl(ref CContext cContext, string sUrlPath, ref string sCookie, bool bShowSSOWindow)
        {
            m_objCtx = cContext;
            m_UrlPath = sUrlPath;
            m_bShowSSOWindow = bShowSSOWindow;

            int nret = TalveRa.Define.ErrorCode.ERROR_ODWS_UI_SSOCLASS;
            try
            {
                // start new thread
                Thread t = new System.Threading.Thread(new ThreadStart(WorkWithUrl));

                //call member function Work in created thread's processing area.
                m_DocCompleteEvent = new ManualResetEvent(false); // block until SSO Web page completes
                m_BlockEvent = new ManualResetEvent(false); // block
                m_bFormFailed = false;
                t.Start();

                // wait until the app completes.
                m_DocCompleteEvent.WaitOne();
                m_BlockEvent.WaitOne();
                m_DocCompleteEvent.Close();
                m_BlockEvent.Close();

                sCookie = m_sCookie;
                nret = m_bFormFailed ? TalveRa.Define.ErrorCode.ERROR_ODWS_UI_SSOCLASS : TalveRa.Define.ErrorCode.NOERROR;
            }
            catch (Exception)
            {
                nret = TalveRa.Define.ErrorCode.ERROR_ODWS_UI_SSOCLASS;
            }

            return nret;
        }

        public void WorkWithUrl()
        {
            try
            {
                // pass m_DocCompleteEvent handle to event object which is used to reset event to synchronize between threads.
                sso oSsoform = new sso(ref m_DocCompleteEvent, ref m_objCtx, m_UrlPath, m_bShowSSOWindow);

                Application.Run(oSsoform);
                // form is closed, m_sCookie is processed.
                m_sCookie = oSsoform.m_sCookie;
                m_BlockEvent.Set();
            }
            catch (Exception)
            {
                m_bFormFailed = true;
                m_BlockEvent.Set();
                m_DocCompleteEvent.Set();
                m_sCookie = "";
            }
        }
    }
}
