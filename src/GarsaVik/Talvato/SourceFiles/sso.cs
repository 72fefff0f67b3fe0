namespace Talvato.SourceFiles {
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Threading;
using TalveRa.DataStructures;
using TalveRa.Define;

  /// <summary>
  /// Summary description for sso.
  /// </summary>
  public class sso : System.Windows.Forms.Form 
  {

    // Constants for window messages and ShowWindow
    public const Int32 WM_WINDOWPOSCHANGING = 0x0046;
    public const Int32 SWP_SHOWWINDOW = 0x0040;
    public const int SW_SHOW = 5;
    public const int SW_SHOWNORMAL = 1;
    private bool m_bShowSSOWindow;

    // Needed Imports from user32.dll
    [DllImport("user32.dll")]
    static extern bool ShowWindow(IntPtr hWnd, int nCmdShow);
    
    // Need to get User Information
    [DllImport("wininet.dll", SetLastError = true, CharSet = CharSet.Auto)]
    static extern bool InternetGetCookie(string lpszUrlName, string lpszCookieName, System.Text.StringBuilder lpszCookieData, [MarshalAs(UnmanagedType.U4)] ref int lpdwSize);

    // Needed to send Windows Messages
    [DllImport("user32.dll")]
    public static extern Int32 SendMessage(IntPtr hwnd, int wMsg, IntPtr wParam, IntPtr lParam);

    // Needed Structure
    [StructLayout(LayoutKind.Sequential)]
    private struct WINDOWPOS
    {
      public IntPtr hwnd;
      public IntPtr hwndInsertAfter;
      public Int32 x;
      public Int32 y;
      public Int32 cx;
      public Int32 cy;
      public Int32 flags;
    }

    /// <summary>
    /// Initialize SSO Window Components
    /// </summary>
    public void InitializeSSOFormComponents()
    {
      // A visible dialog is centred, kept on top and hidden here. sso_Load shows it again.
      if (m_bShowSSOWindow)
      {
        this.Visible = false;
        CenterToScreen();
        ControlBox = false;
        TopMost = true;
        WindowState = FormWindowState.Normal;
        Hide();
      }
    }

    /// <summary>
    /// Overload 1
    /// </summary>
    public sso( bool bShowSSOWindow )
    {
      m_bShowSSOWindow = bShowSSOWindow;
      // The minimised state is set before InitializeComponent when the dialog is to stay hidden.
      if( ! m_bShowSSOWindow )
      {
        WindowState = FormWindowState.Minimized;
      }
      InitializeComponent();
      InitializeSSOFormComponents();
      m_bVisible = false;
    }

    /// <summary>
    /// Overload 2 
    /// </summary>
    public sso(ref ManualResetEvent manualEvent, ref CContext cContext , bool bShowSSOWindow )
    {
      m_bShowSSOWindow = bShowSSOWindow;
      if( ! m_bShowSSOWindow )
      {
        WindowState = FormWindowState.Minimized;
      }
      InitializeComponent();
      InitializeSSOFormComponents();
      m_bVisible = false;
      m_oEvent = manualEvent;
      m_objCtx = cContext;
      // A null path makes both sso_Load and the navigate handler use the server's start page.
      m_sUrlPath = null;
    }

    /// <summary>
    /// Overload 3 to call sso with given URL
    /// </summary>
    public sso(ref ManualResetEvent manualEvent, ref CContext cContext, string sUrlPath, bool bShowSSOWindow)
    {
      m_bShowSSOWindow = bShowSSOWindow;
      if( ! m_bShowSSOWindow )
      {
        WindowState = FormWindowState.Minimized;
      }
      InitializeComponent();
      InitializeSSOFormComponents();
      m_bVisible = false;
      m_oEvent = manualEvent;
      m_objCtx = cContext;
      m_sUrlPath = sUrlPath;
    }

    /// <summary>
    /// Overload - with ( Session Context ) 
    /// </summary>
    /// 
    public sso(ref ManualResetEvent oInitEvent, ref CContext cContext, 
       ref SessionCtx ctx, ref string sCookie, bool bShowSSOWindow )
    {
      m_bShowSSOWindow = bShowSSOWindow;
      if( ! m_bShowSSOWindow )
      {
        WindowState = FormWindowState.Minimized;
      }
      InitializeComponent();
      InitializeSSOFormComponents();
      m_oInitialized = oInitEvent;
      m_oEvent = oInitEvent;
      m_objCtx = cContext;
      m_oSessionctx = ctx;
      m_sCookie = sCookie;
      RetCode = ErrorCode.WSF_CANCELLED;
    }

    /// <summary>
    /// Clean up any resources being used.
    /// </summary>
    protected override void Dispose( bool disposing )
    {
      if( disposing )
      {
        if(components != null)
        {
          components.Dispose();
        }
      }
      base.Dispose( disposing );
    }

    /// <summary>
    /// Required method for Designer support - do not modify
    /// the contents of this method with the code editor.
    /// </summary>
    private void InitializeComponent()
    {
      System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(sso));
      this.axWebBrowserSSO = new AxSHDocVw.AxWebBrowser();
      ((System.ComponentModel.ISupportInitialize)(this.axWebBrowserSSO)).BeginInit();
      this.SuspendLayout();
      // 
      // axWebBrowserSSO
      // 
      this.axWebBrowserSSO.CausesValidation = false;
      this.axWebBrowserSSO.Enabled = true;
      this.axWebBrowserSSO.Location = new System.Drawing.Point(0, 0);
      this.axWebBrowserSSO.OcxState = ((System.Windows.Forms.AxHost.State)(resources.GetObject("axWebBrowserSSO.OcxState")));
      this.axWebBrowserSSO.Size = new System.Drawing.Size(560, 440);
      this.axWebBrowserSSO.TabIndex = 0;
      this.axWebBrowserSSO.NavigateComplete2 += new AxSHDocVw.DWebBrowserEvents2_NavigateComplete2EventHandler(this.axWebBrowserSSO_NavigateComplete2);
      // 
      // sso
      // 
      this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
      this.ClientSize = new System.Drawing.Size(344, 325);
      this.ControlBox = false;
      this.Controls.Add(this.axWebBrowserSSO);
      this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
      this.MaximizeBox = false;
      this.MinimizeBox = false;
      this.Name = "sso";
      this.ShowInTaskbar = false;
      this.Text = "sso";
      this.Load += new System.EventHandler(this.sso_Load);
      ((System.ComponentModel.ISupportInitialize)(this.axWebBrowserSSO)).EndInit();
      this.ResumeLayout(false);

    }
        
    /// <summary>
    /// Form Load Handler
    /// </summary>
    private void sso_Load(object sender, System.EventArgs e)
    {
      if( m_bShowSSOWindow )
      {
        Show();
      } /// if
      string sUrl;
      if (string.IsNullOrEmpty(m_sUrlPath))
      {
        // The one-argument form has no server and no URL, so it navigates nowhere.
        if (m_objCtx == null)
          return;
        sUrl = m_objCtx.SRVURL + ":" + m_objCtx.PORT + "/content/app/explorerPage.jspx";      
      }
      else
      {
        sUrl = m_sUrlPath;
      }
      // Navigate2 takes every argument by ref as object, so the values are boxed into locals
      // first. nFlags fills both Flags and the target frame, and oEmpty fills post data and
      // headers.
      object oUrl = sUrl;
      object oEmpty = "";
      object nFlags = 0;
      axWebBrowserSSO.Navigate2( ref oUrl, ref nFlags, ref nFlags, ref oEmpty, ref oEmpty );
    } /// sso_Load

    /// <summary>
    /// WebBrowser NavigateComplete Handler
    /// </summary>
    private void axWebBrowserSSO_NavigateComplete2(object sender, AxSHDocVw.DWebBrowserEvents2_NavigateComplete2Event e)
    {
        string sUrl;
        if (string.IsNullOrEmpty(m_sUrlPath))
        {
            sUrl = m_objCtx.SRVURL + ":" + m_objCtx.PORT + "/content/app/explorerPage.jspx";
        }
        else
        {
            sUrl = m_sUrlPath;
        }

        // Buffer of 5120 characters. When that is too small, nS comes back with the size needed
        // and a second buffer of that size is used. Once the cookies are read they are stored,
        // the waiting caller is signalled and this thread's message loop ends. Without cookies
        // for the URL yet, the dialog stays open for the next navigation.
        int nS = 5120; //MAX_COOKIE.
        System.Text.StringBuilder sCookies = new System.Text.StringBuilder( nS );
        bool bOkay = InternetGetCookie( sUrl, null, sCookies, ref nS );
        if ( ! bOkay && nS > sCookies.Capacity )
        {
          sCookies = new System.Text.StringBuilder( nS );
          bOkay = InternetGetCookie( sUrl, null, sCookies, ref nS );
        }
        if ( bOkay )
        {
          m_sCookie = sCookies.ToString();
          m_oEvent.Set();
          Application.ExitThread(); 
        }
      }

      public int RetCode
      {
        get
        {
          return m_nErrorRet;
        }
        set
        {
          m_nErrorRet = value;
        }
      }

      protected override void WndProc( ref System.Windows.Forms.Message m )
      {
        if( m_bShowSSOWindow && m.Msg == WM_WINDOWPOSCHANGING )
        {
        
          WINDOWPOS wpos = (WINDOWPOS)Marshal.PtrToStructure( m.LParam, typeof( WINDOWPOS ) );

          // Clearing SWP_SHOWWINDOW keeps this position change from showing the window. The edited
          // copy must be written back to LParam before base.WndProc runs, because PtrToStructure
          // returns a copy.
          wpos.flags &= ~SWP_SHOWWINDOW;
          Marshal.StructureToPtr( wpos, m.LParam, true );

          m_bVisible = true;
          
          // The window is shown through an explicit call instead, and m_bVisible records that this
          // happened. This path only runs when the dialog is meant to be visible.
          ShowWindow( m.HWnd, SW_SHOWNORMAL );
        }
        base.WndProc (ref m);
      }

      public string m_sCookie;
      private CContext m_objCtx;
      protected ManualResetEvent m_oInitialized;
      protected SessionCtx m_oSessionctx;
      public bool m_bVisible;
      public ManualResetEvent m_oEvent;
      private string m_sUrlPath;
      private AxSHDocVw.AxWebBrowser axWebBrowserSSO;
      /// <summary>
      /// Required designer variable.
      /// </summary>
      private System.ComponentModel.Container components = null;
      private int m_nErrorRet = ErrorCode.WSF_CANCELLED;
  }
} // namespace
