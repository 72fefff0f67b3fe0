/*
 * Runs a modal dialog that searches for users by first name, last name and user name and lists the
 * matches in a grid with one radio button per row. It reports the chosen user's ID and name back
 * to the caller. On load it reads localized strings from a file-based resource set and draws a
 * grid with only the header. Search builds a parameter object, hands it with the shared context to
 * a user data provider, and redraws the grid through ShowPage. OK scans the grid for the checked
 * row, fills UserID and User, and sets RetCode to success before closing. The four-entry header
 * array sets the column count for both ShowPage and OK_Click.
 */
using System;
using System.Reflection;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Resources;
using System.IO;
using Talvato.GridCtrl;
using TalveRa.Interface;
using TalveRa.DataStructures;
using TalveRa.Define;
using TalveRa;

namespace Talvato.SourceFiles
{
	/// <summary>
	/// Summary description for SelectUsers.
	/// </summary>
	public class SelectUsers : System.Windows.Forms.Form
	{
        private System.Windows.Forms.Button Search;
        private System.Windows.Forms.Button Clear;
        private System.Windows.Forms.Button OK;
        private System.Windows.Forms.Button Cancel;
        private System.Windows.Forms.TextBox LastName;
        private System.Windows.Forms.TextBox UserName;
        private System.Windows.Forms.TextBox FirstName;
        private System.Windows.Forms.GroupBox UserInfo;
        /// <summary>
        /// Context received by reference in the constructor and passed by reference to the data
        /// provider on every search.
        /// </summary>
        private TalveRa.DataStructures.CContext m_oContext;
        private ResourceManager m_objResMgr;
        /// <summary>
        /// The English defaults are overwritten with localized text on load. The array's length of
        /// four drives the column loops in ShowPage and OK_Click. Index 3 is the column whose cell
        /// holds both the user name and the user ID.
        /// </summary>
        private String[] m_strHeaders = { "Select", "First Name", "Last Name", "User Name" };
        //member variables
        private CGridControl cGridControl;
        private String m_strUserName;
        private long m_lUserID;
        private int m_nErrorRet;
        /// <summary>
        /// Extended window style flags that CreateParams ORs in when the installed layout is
        /// right-to-left.
        /// </summary>
        private const int WS_EX_LAYOUTRTL = 0x00400000;
        private const int WS_EX_NOINHERITLAYOUT = 0x00100000;
        private System.Windows.Forms.Label Label_FirstName;
        private System.Windows.Forms.Label Label_LastName;
        private System.Windows.Forms.Label Label_UserName;
        private System.Windows.Forms.Label Label_Note;
        private System.Windows.Forms.Label Label_SearchResult;

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// RetCode starts as cancelled, so closing the dialog any way other than OK (Esc, the close
		/// box, Cancel) reports a cancel to the caller.
		/// </summary>
		public SelectUsers(ref CContext ctx)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
            m_oContext = ctx;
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

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SelectUsers));
            this.Search = new System.Windows.Forms.Button();
            this.Clear = new System.Windows.Forms.Button();
            this.Label_SearchResult = new System.Windows.Forms.Label();
            this.OK = new System.Windows.Forms.Button();
            this.Cancel = new System.Windows.Forms.Button();
            this.UserInfo = new System.Windows.Forms.GroupBox();
            this.LastName = new System.Windows.Forms.TextBox();
            this.UserName = new System.Windows.Forms.TextBox();
            this.FirstName = new System.Windows.Forms.TextBox();
            this.Label_FirstName = new System.Windows.Forms.Label();
            this.Label_LastName = new System.Windows.Forms.Label();
            this.Label_UserName = new System.Windows.Forms.Label();
            this.Label_Note = new System.Windows.Forms.Label();
            this.cGridControl = new Talvato.GridCtrl.CGridControl();
            this.UserInfo.SuspendLayout();
            this.SuspendLayout();
            // 
            // Search
            // 
            this.Search.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Search.Location = new System.Drawing.Point(456, 24);
            this.Search.Name = "Search";
            this.Search.Size = new System.Drawing.Size(104, 24);
            this.Search.TabIndex = 1;
            this.Search.Text = "&Search";
            this.Search.Click += new System.EventHandler(this.Search_Click);
            // 
            // Clear
            // 
            this.Clear.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Clear.Location = new System.Drawing.Point(456, 64);
            this.Clear.Name = "Clear";
            this.Clear.Size = new System.Drawing.Size(104, 24);
            this.Clear.TabIndex = 2;
            this.Clear.Text = "&Clear All";
            this.Clear.Click += new System.EventHandler(this.Clear_Click);
            // 
            // Label_SearchResult
            // 
            this.Label_SearchResult.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Label_SearchResult.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Label_SearchResult.Location = new System.Drawing.Point(24, 160);
            this.Label_SearchResult.Name = "Label_SearchResult";
            this.Label_SearchResult.Size = new System.Drawing.Size(424, 16);
            this.Label_SearchResult.TabIndex = 6;
            this.Label_SearchResult.Text = "Search Results";
            // 
            // OK
            // 
            this.OK.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.OK.Location = new System.Drawing.Point(346, 376);
            this.OK.Name = "OK";
            this.OK.Size = new System.Drawing.Size(104, 24);
            this.OK.TabIndex = 3;
            this.OK.Text = "&OK";
            this.OK.Click += new System.EventHandler(this.OK_Click);
            // 
            // Cancel
            // 
            this.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.Cancel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Cancel.Location = new System.Drawing.Point(458, 376);
            this.Cancel.Name = "Cancel";
            this.Cancel.Size = new System.Drawing.Size(104, 24);
            this.Cancel.TabIndex = 4;
            this.Cancel.Text = "&Cancel";
            this.Cancel.Click += new System.EventHandler(this.Cancel_Click);
            // 
            // UserInfo
            // 
            this.UserInfo.Controls.Add(this.LastName);
            this.UserInfo.Controls.Add(this.UserName);
            this.UserInfo.Controls.Add(this.FirstName);
            this.UserInfo.Controls.Add(this.Label_FirstName);
            this.UserInfo.Controls.Add(this.Label_LastName);
            this.UserInfo.Controls.Add(this.Label_UserName);
            this.UserInfo.Controls.Add(this.Label_Note);
            this.UserInfo.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.UserInfo.Location = new System.Drawing.Point(24, 16);
            this.UserInfo.Name = "UserInfo";
            this.UserInfo.Size = new System.Drawing.Size(424, 128);
            this.UserInfo.TabIndex = 0;
            this.UserInfo.TabStop = false;
            this.UserInfo.Text = "User Information";
            // 
            // LastName
            // 
            this.LastName.Location = new System.Drawing.Point(168, 40);
            this.LastName.Name = "LastName";
            this.LastName.Size = new System.Drawing.Size(240, 20);
            this.LastName.TabIndex = 1;
            // 
            // UserName
            // 
            this.UserName.Location = new System.Drawing.Point(168, 64);
            this.UserName.Name = "UserName";
            this.UserName.Size = new System.Drawing.Size(240, 20);
            this.UserName.TabIndex = 2;
            // 
            // FirstName
            // 
            this.FirstName.Location = new System.Drawing.Point(168, 16);
            this.FirstName.Name = "FirstName";
            this.FirstName.Size = new System.Drawing.Size(240, 20);
            this.FirstName.TabIndex = 0;
            // 
            // Label_FirstName
            // 
            this.Label_FirstName.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Label_FirstName.Location = new System.Drawing.Point(8, 24);
            this.Label_FirstName.Name = "Label_FirstName";
            this.Label_FirstName.Size = new System.Drawing.Size(152, 16);
            this.Label_FirstName.TabIndex = 6;
            this.Label_FirstName.Text = "First Name";
            // 
            // Label_LastName
            // 
            this.Label_LastName.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Label_LastName.Location = new System.Drawing.Point(8, 48);
            this.Label_LastName.Name = "Label_LastName";
            this.Label_LastName.Size = new System.Drawing.Size(152, 16);
            this.Label_LastName.TabIndex = 5;
            this.Label_LastName.Text = "Last Name";
            // 
            // Label_UserName
            // 
            this.Label_UserName.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.Label_UserName.Location = new System.Drawing.Point(8, 72);
            this.Label_UserName.Name = "Label_UserName";
            this.Label_UserName.Size = new System.Drawing.Size(152, 16);
            this.Label_UserName.TabIndex = 4;
            this.Label_UserName.Text = "User Name";
            // 
            // Label_Note
            // 
            this.Label_Note.Font = new System.Drawing.Font("Microsoft Sans Serif", 6.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Label_Note.Location = new System.Drawing.Point(160, 88);
            this.Label_Note.Name = "Label_Note";
            this.Label_Note.Size = new System.Drawing.Size(248, 32);
            this.Label_Note.TabIndex = 3;
            this.Label_Note.Text = "You can use the wildcards ? and *";
            // 
            // cGridControl
            // 
            this.cGridControl.BackColor = System.Drawing.SystemColors.Control;
            this.cGridControl.GridLine = Talvato.GridCtrl.CGridControl.GridLineStyle.Both;
            this.cGridControl.GridLineColor = System.Drawing.Color.CornflowerBlue;
            this.cGridControl.GridOpacity = 100;
            this.cGridControl.HeaderColor = System.Drawing.Color.LightGray;
            this.cGridControl.HeaderFont = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cGridControl.Location = new System.Drawing.Point(24, 184);
            this.cGridControl.LockUpdates = false;
            this.cGridControl.Name = "cGridControl";
            this.cGridControl.SelectionMode = Talvato.GridCtrl.CGridControl.SelectionModeType.CellSelect;
            this.cGridControl.Size = new System.Drawing.Size(424, 168);
            this.cGridControl.TabIndex = 7;
            this.cGridControl.ToolTips = true;
            // 
            // SelectUsers
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.CancelButton = this.Cancel;
            this.ClientSize = new System.Drawing.Size(578, 408);
            this.Controls.Add(this.cGridControl);
            this.Controls.Add(this.UserInfo);
            this.Controls.Add(this.Clear);
            this.Controls.Add(this.Search);
            this.Controls.Add(this.Label_SearchResult);
            this.Controls.Add(this.OK);
            this.Controls.Add(this.Cancel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "SelectUsers";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "WebCenter Desktop: Content - Find a User";
            this.TopMost = true;
            this.Load += new System.EventHandler(this.SelectUsers_Load);
            this.HelpRequested += new System.Windows.Forms.HelpEventHandler(this.SelectUsers_HelpRequested);
            this.UserInfo.ResumeLayout(false);
            this.UserInfo.PerformLayout();
            this.ResumeLayout(false);

		}
		#endregion

        /// <summary>
        /// Applies right-to-left layout, loads the localized strings, then draws the empty grid.
        /// </summary>
        private void SelectUsers_Load(object sender, System.EventArgs e)
        {
            if (RegUtil.IsLayoutRTL())
            {
                this.RightToLeft = RightToLeft.Yes;
            }

            Assembly talvatoAssem = Assembly.GetExecutingAssembly();

            // English installs load "talvato.en-US"; any other language code is used as given, e.g.
            // "de" gives "talvato.de". The resource files are looked up in the directory of this
            // assembly.
            String strLangPrefix =  "talvato." + RegUtil.GetInstalledLanguage();
            if ((RegUtil.GetInstalledLanguage() == "en" ) ||
                (RegUtil.GetInstalledLanguage() == "EN"     ))
            {
                strLangPrefix = strLangPrefix + "-US";
            }        
            
            // The resource set is looked up by the prefix built above in the directory of the
            // executing assembly.
            m_objResMgr = ResourceManager.CreateFileBasedResourceManager(strLangPrefix, System.IO.Path.GetDirectoryName(talvatoAssem.Location), null);

            // The localized title has one fixed product name replaced by another before it is
            // shown.
            this.Text = m_objResMgr.GetString("SU_FORM_TITLE").Replace("Oracle Drive", "Oracle WebCenter Content");
            OK.Text = m_objResMgr.GetString("SU_BTN_OK");
            Cancel.Text = m_objResMgr.GetString("SU_BTN_CANCEL");
            Search.Text = m_objResMgr.GetString("SU_BTN_SEARCH");
            Clear.Text = m_objResMgr.GetString("SU_BTN_CLEARALL");
            // The headers must be localized before the ShowPage call below, because ShowPage
            // copies m_strHeaders into row 0 of the grid.
            m_strHeaders[0] = m_objResMgr.GetString("SU_GRID_HEADER_SELECT");
            m_strHeaders[1] = m_objResMgr.GetString("SU_GRID_HEADER_FIRSTNAME");
            m_strHeaders[2] = m_objResMgr.GetString("SU_GRID_HEADER_LASTNAME");
            m_strHeaders[3] = m_objResMgr.GetString("SU_GRID_HEADER_USER_NAME");
            UserInfo.Text = m_objResMgr.GetString("SU_GRP_MSG");
            Label_Note.Text = m_objResMgr.GetString("SU_SEARCH_MSG");
            Label_SearchResult.Text = m_objResMgr.GetString("SU_RESULT_MSG");
            Label_FirstName.Text = m_objResMgr.GetString("SU_GRID_LABEL_FIRSTNAME");
            Label_LastName.Text = m_objResMgr.GetString("SU_GRID_LABEL_LASTNAME");
            Label_UserName.Text = m_objResMgr.GetString("SU_GRID_LABEL_USER_NAME");

            // A null list gives a grid with the header row and one blank row.
            ShowPage(null);
        }

        private void Search_Click(object sender, System.EventArgs e)
        {
            // The wait cursor marks a search in progress. Search, Clear, OK and Help all return
            // early while it is set.
            if (this.Cursor == Cursors.WaitCursor)
            {
                return;
            }
            Cursor prevCursor = this.Cursor;

            try
            {
                this.Cursor = Cursors.WaitCursor;

                UserSearchParam userInfo = new UserSearchParam();

                // Empty fields are left unset on the parameter object, so only the fields the user
                // filled in are sent to the provider.
                if ((FirstName.Text != null) && (FirstName.Text != ""))
                {
                    userInfo.FIRST_NAME = FirstName.Text;
                }
                if ((LastName.Text != null) && (LastName.Text != ""))
                {
                    userInfo.LAST_NAME = LastName.Text;
                }
                if ((UserName.Text != null) && (UserName.Text != ""))
                {
                    userInfo.USER_NAME = UserName.Text;
                }
                SessionCtx sessionCtx = new SessionCtx();
                sessionCtx.INPUTPARAM = userInfo;

                GarsaVik.DataProvider.UserBrowseDataProvider dataProvider = new GarsaVik.DataProvider.UserBrowseDataProvider();

                // When the provider rejects the input, a warning is shown and the grid keeps its
                // previous rows. The cursor is restored here because this return skips the restore
                // after the search.
                if ( dataProvider.initialize(ref m_oContext, null, sessionCtx) == (int)GarsaVik.DataProvider.Define.CDataProvider.PS_INPUT_INVALID)
                {
                    MessageBox.Show(m_objResMgr.GetString("SU_MSGBOX_SEARCH_ERROR"), this.Text,  
                                    MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    this.Cursor = prevCursor;
                    return;
                }

                GarsaVik.DataProvider.Data.UserDataObject[] rgUsers = dataProvider.getUsers();
                

                // An empty result redraws the header-only grid before the message, so stale rows
                // from an earlier search are not left selectable.
                if (rgUsers.Length == 0)
                {
                    ShowPage(null);
                    MessageBox.Show(m_objResMgr.GetString("SU_MSGBOX_SEARCH_NORES_ERROR"), this.Text,  
                                    MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
                else
                {
                    ShowPage(rgUsers);
                }

                this.Cursor = prevCursor;

            }
            catch (System.Exception)
            {
                // Any exception during the search restores the cursor and shows the same warning
                // as invalid input. The grid is left as it was.
                this.Cursor = prevCursor;
                MessageBox.Show(m_objResMgr.GetString("SU_MSGBOX_SEARCH_ERROR"), this.Text,  
                                MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// Empties all three search fields and redraws the grid without results, unless a search is
        /// running.
        /// </summary>
        private void Clear_Click(object sender, System.EventArgs e)
        {
            if (this.Cursor == Cursors.WaitCursor)
            {
                return;
            }
            LastName.Text = "";
            UserName.Text = "";
            FirstName.Text = "";
            ShowPage(null);
        }

        /// <summary>
        /// Starts at row 1 because row 0 holds the headers. For each row it walks the columns; a
        /// checked radio button in column 0 sets the flag, and when column 3 is reached with the
        /// flag set it reads that row's user ID and name. Example: with three result rows and the
        /// second one checked, row 1 is skipped, and row 2 sets the flag at column 0 and is read at
        /// column 3. If no row is checked, UserID and User keep their earlier values, yet RetCode
        /// is still set to success.
        /// </summary>
        private void OK_Click(object sender, System.EventArgs e)
        {
            if (this.Cursor == Cursors.WaitCursor)
            {
                return;
            }
            bool bSelectedFound = false;

            for (int iRow = 1; iRow < cGridControl.GetRowCount(); iRow++)
            {
                int iCol;
                for (iCol = 0; iCol < m_strHeaders.Length; iCol++)
                {
                    if (cGridControl.GetCell(iRow, iCol).CtrlType == CCell.CTRLTYPE.RADIOBUTTON)
                    {
                        if ((bool) cGridControl.GetCell(iRow, iCol).Value == true)
                        {
                            bSelectedFound = true;
                        }
                    }
                    if (( bSelectedFound == true ) && (iCol == 3))
                    {
                        UserID = (long) cGridControl.GetCell(iRow, iCol).ItemData;
                        // With a null name the user ID has already been taken and User keeps its
                        // earlier value. The outer loop still stops, because the flag is set.
                        if ( cGridControl.GetCell(iRow, iCol).Value == null )
                        {
                            // just to be safe
                            break;
                        }
                        User = cGridControl.GetCell(iRow, iCol).Value.ToString();
                        break;
                    }
                } // iCol
                if (bSelectedFound == true)
                {
                    break;
                }
            } // iRow

            // Success is reported whether or not a row was found checked.
            RetCode = ErrorCode.WSF_SUCCESS;

            Close();
        }

        private void Cancel_Click(object sender, System.EventArgs e)
        {
            RetCode = ErrorCode.WSF_CANCELLED;
            Close();
        }

        /// <summary>
        /// Set by OK_Click from the ItemData of column 3 in the checked row.
        /// </summary>
        public long UserID
        {
            get
            {
                return m_lUserID;
            }
            set
            {
                m_lUserID = value;
            }
        }

        public String User
        {
            get
            {
                return m_strUserName;
            }
            set
            {
                m_strUserName = value;
            }
        }

        /// <summary>
        /// Holds WSF_CANCELLED until OK_Click sets WSF_SUCCESS. Cancel_Click sets it back to
        /// cancelled.
        /// </summary>
        public Int32 RetCode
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

        /// <summary>
        /// Rebuilds the whole grid each time. It adds one more row than there are users so that row
        /// 0 can hold the headers: three users give four rows, and null gives two rows, the header
        /// and one blank. Exceptions are caught and dropped, so a failed rebuild shows no message.
        /// </summary>
        private void ShowPage(GarsaVik.DataProvider.Data.UserDataObject[] oUsers)
        {
            try
            {
                cGridControl.LockUpdates = true;
                cGridControl.Initialize();
                // Defaults to one row for the null case, so the grid still shows a blank line
                // below the header.
                int nRowDim = 1;
                if (oUsers != null)
                {
                    nRowDim = oUsers.Length;
                }
                for (int iRow = 0; iRow <= nRowDim; iRow++)
                {
                    cGridControl.AddRow();
                }
                for (int iCol = 0; iCol < m_strHeaders.Length; iCol++)
                {
                    cGridControl.AddColumn();
                }
                int nRow = 0;
                for (int iCol = 0; iCol < m_strHeaders.Length; iCol++)
                {
                    cGridControl.GetCell(nRow, iCol).CtrlType = CCell.CTRLTYPE.LABELCTRL;
                    cGridControl.GetCell(nRow, iCol).Value = m_strHeaders[iCol];
                    cGridControl.GetCell(nRow, iCol).CellFont = (Font) this.Font.Clone();
                }

                // A null list stops after the header row, leaving the remaining row empty.
                if (oUsers == null)
                {
                    cGridControl.SetFixedRow(1);
                    cGridControl.LockUpdates = false;
                    cGridControl.AdjustScrollbars();
                    return;
                }

                // User data starts at row 1, matching the row where OK_Click begins its scan.
                nRow ++;

                foreach (GarsaVik.DataProvider.Data.UserDataObject user in oUsers)
                {
                    for (int iCol = 0; iCol < m_strHeaders.Length; iCol++)
                    {
                        cGridControl.GetCell(nRow, iCol).CellFont = (Font) this.Font.Clone();
                        switch ( iCol )
                        {
                            case 0 :
                                cGridControl.GetCell(nRow, iCol).CtrlType = CCell.CTRLTYPE.RADIOBUTTON; 
                                // The first result row is checked by default, so pressing OK
                                // without clicking selects the first match.
                                if( ( nRow == 1 ) && ( iCol == 0 ) )
                                    { // first row by default selected
                                        cGridControl.GetCell(nRow, iCol).Value = true;
                                    }
                                    else
                                    {
                                        cGridControl.GetCell(nRow, iCol).Value = false;
                                    }
                                break;
                            case 1:
                                cGridControl.GetCell(nRow, iCol).CtrlType = CCell.CTRLTYPE.LABELCTRL;
                                // A null first or last name leaves that cell's value unset instead
                                // of storing null.
                                if ( user.getFirstName() != null )
                                {
                                    cGridControl.GetCell(nRow, iCol).Value = user.getFirstName();
                                }
                                break;
                            case 2:
                                cGridControl.GetCell(nRow, iCol).CtrlType = CCell.CTRLTYPE.LABELCTRL;
                                if ( user.getLastName() != null )
                                {
                                    cGridControl.GetCell(nRow, iCol).Value = user.getLastName();
                                }
                                break;
                            case 3:
                                cGridControl.GetCell(nRow, iCol).CtrlType = CCell.CTRLTYPE.LABELCTRL; 
                                if ( user.getUsrName() != null )
                                {
                                    cGridControl.GetCell(nRow, iCol).Value = user.getUsrName();
                                }
                                // The user ID is kept as item data on the user-name cell. OK_Click
                                // reads it from there, so the ID and the name must stay in the
                                // same column.
                                cGridControl.GetCell(nRow, iCol).ItemData = user.getUsrID();
                                break;
                        }
                    }
                    nRow++;
                }
                cGridControl.SetFixedRow(1);
                cGridControl.AdjustScrollbars();
                cGridControl.LockUpdates = false;
                this.Invalidate(); this.Focus();
            }
            catch (System.Exception ex)
            {
                String str = ex.Message;
            }
        }

        /// <summary>
        /// Opens the same help page as F1 unless a search is in progress.
        /// </summary>
        private void Help_Click(object sender, System.EventArgs e)
        {
            if (this.Cursor == Cursors.WaitCursor)
            {
                return;
            }
            RegUtil.ShowHelpFile(this.Handle, "find_user.htm");
        }

        /// <summary>
        /// Handles F1 by opening the find-user help page for this window.
        /// </summary>
        private void SelectUsers_HelpRequested(object sender, System.Windows.Forms.HelpEventArgs hlpevent)
        {
            RegUtil.ShowHelpFile(this.Handle, "find_user.htm");
        }

        /// <summary>
        /// When the installed layout is right-to-left, the window is created with the mirroring
        /// flags, so its layout is flipped without child windows inheriting the mirroring.
        /// RightToLeft is also set here; SelectUsers_Load sets it again on load.
        /// </summary>
        protected override CreateParams CreateParams
        {
            get
            {
                CreateParams cp = base.CreateParams;
                if(RegUtil.IsLayoutRTL())
                {
                    this.RightToLeft = RightToLeft.Yes; //from .NET fw
                    cp.ExStyle |= WS_EX_LAYOUTRTL | WS_EX_NOINHERITLAYOUT; //mirror
                }

                return cp;
            }
        }
    }
}
