// Stand-in for AxSHDocVw.AxWebBrowser, the Windows Forms wrapper of the Internet Explorer ActiveX
// browser, which can't be had off Windows. Holds only what the program uses: OcxState,
// Navigate2(ref URL, ref Flags, ref TargetFrameName, ref PostData, ref Headers) and the
// NavigateComplete2 event. Navigate2 fetches the page over HTTP (keeping the cookies the server
// sets, also in wininet's store), shows its text and, once the page has arrived, raises
// NavigateComplete2 with its URL on the control's thread.
using System;
using System.ComponentModel;
using System.IO;
using System.Net;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;

namespace AxSHDocVw
{
    public class DWebBrowserEvents2_NavigateComplete2Event
    {
        public object pDisp;
        public object uRL;

        public DWebBrowserEvents2_NavigateComplete2Event(object pDisp, object uRL)
        {
            this.pDisp = pDisp;
            this.uRL = uRL;
        }
    }

    public delegate void DWebBrowserEvents2_NavigateComplete2EventHandler(object sender, DWebBrowserEvents2_NavigateComplete2Event e);

    public class AxWebBrowser : Control, ISupportInitialize
    {
        private readonly TextBox m_oPage = new TextBox();
        private readonly CookieContainer m_oCookies = new CookieContainer();

        [DllImport("wininet.dll", CharSet = CharSet.Auto)]
        private static extern bool InternetSetCookie(string lpszUrl, string lpszCookieName, string lpszCookieData);

        public event DWebBrowserEvents2_NavigateComplete2EventHandler NavigateComplete2;

        public AxWebBrowser()
        {
            m_oPage.Multiline = true;
            m_oPage.ReadOnly = true;
            m_oPage.ScrollBars = ScrollBars.Both;
            m_oPage.Dock = DockStyle.Fill;
            Controls.Add(m_oPage);
        }

        /// <summary>
        /// The saved state of the ActiveX control; nothing here reads it.
        /// </summary>
        public AxHost.State OcxState { get; set; }

        public void BeginInit()
        {
        }

        public void EndInit()
        {
        }

        public void Navigate2(ref object URL, ref object Flags, ref object TargetFrameName, ref object PostData, ref object Headers)
        {
            string strUrl = Convert.ToString(URL);
            new Thread(() => Fetch(strUrl)) { IsBackground = true }.Start();
        }

        private void Fetch(string strUrl)
        {
            string strText, strFinalUrl = strUrl;
            try
            {
                HttpWebRequest oRequest = (HttpWebRequest)WebRequest.Create(strUrl);
                oRequest.CookieContainer = m_oCookies;
                using (HttpWebResponse oResponse = (HttpWebResponse)oRequest.GetResponse())
                using (StreamReader oReader = new StreamReader(oResponse.GetResponseStream()))
                {
                    strFinalUrl = oResponse.ResponseUri.ToString();
                    strText = oReader.ReadToEnd();
                    // As the real browser, it keeps them in wininet's store, where the program
                    // reads them with InternetGetCookie.
                    foreach (Cookie oCookie in oResponse.Cookies)
                        InternetSetCookie(strFinalUrl, null, oCookie.Name + "=" + oCookie.Value + "; path=" + oCookie.Path);
                }
            }
            catch (Exception oEx)
            {
                strText = oEx.Message;
            }
            if (!IsHandleCreated)
                return;
            BeginInvoke((MethodInvoker)delegate
            {
                m_oPage.Text = strText;
                if (NavigateComplete2 != null)
                    NavigateComplete2(this, new DWebBrowserEvents2_NavigateComplete2Event(this, strFinalUrl));
            });
        }
    }
}
