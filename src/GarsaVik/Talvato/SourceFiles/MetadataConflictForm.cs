/*
 * Runs a wizard-style dialog that asks the user for the category attribute values still needed for
 * one file or folder, showing one category per page in a grid. The constructor picks the path to
 * show. The Load handler localizes the text, hides navigation, starts a wait bar on a worker
 * thread and then sets the supplied init event. The caller then hands in the categories through
 * SetCategoryConflictData, which stops the wait bar and draws page 0. Next and Back first copy
 * grid values into the attribute objects through SetAttributeValue, then rebuild the grid with
 * ShowPage. RetCode stays WSF_CANCELLED unless Finish is pressed on the last page.
 */
using System.Collections;
using System;
using System.Drawing;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;

using System.Reflection;
using System.Resources;
using System.IO;
using System.Text;

using GarsaVik.DataProvider;
using GarsaVik.DataProvider.Data;
using TalveRa.Define;

namespace Talvato.SourceFiles
{
	/// <summary>
	/// Dialog whose result is read through RetCode after it closes; the attribute objects in the
	/// array passed to SetCategoryConflictData receive the edited values.
	/// </summary>
	public class MetadataConflictForm : System.Windows.Forms.Form
	{
		private System.Windows.Forms.GroupBox groupBox2;
		private System.Windows.Forms.Button cancel;
		private ProgressCtrl WaitBar;
		private Talvato.GridCtrl.CGridControl cGridControl;
		private System.Windows.Forms.Button m_btnBack;
		private System.Windows.Forms.Button m_btnNext;
		/// <summary>
		/// Grid header captions; the array length also sets how many grid columns ShowPage adds,
		/// and the empty third entry heads the column that holds the user-search button.
		/// </summary>
		private string[] m_strHeaders = {"Attribute Name", "Value", ""};
		/// <summary>
		/// Zero-based index of the category shown, which is also the index into m_CatDataObj.
		/// </summary>
		private int m_nPage;
		/// <summary>
		/// Index of the last category (array length minus one), not the count, so the footer shows
		/// it plus one: three categories give 2 here and "1 of 3" on the first page.
		/// </summary>
		private int m_nPageCount;
		
		/// <summary>
		/// Worker that animates WaitBar; it is created in CreateWaitBar and stopped and cleared in
		/// SetWaitEnd.
		/// </summary>
		private Talvato.GridCtrl.CWaitThread m_objWait;
		private System.Resources.ResourceManager m_objResMgr;
		/// <summary>
		/// One entry per page; its attribute lists are read to build rows and written back when the
		/// page is left.
		/// </summary>
		private GarsaVik.DataProvider.Data.MetadataDataObject[] m_CatDataObj;
		private TalveRa.DataStructures.CContext m_objCtx;
		/// <summary>
		/// Set once the Load handler finishes or fails, so a thread waiting on it is released in
		/// both cases.
		/// </summary>
		protected System.Threading.ManualResetEvent m_oInitialized;
        protected TalveRa.DataStructures.SessionCtx m_oSessionctx;
		private string m_strFilePath = "";
		
		private System.Windows.Forms.Label m_lblGuid;
		private System.Windows.Forms.Label m_lblQuickInfo;
		private System.Windows.Forms.Label m_lblCatName;
		private System.Windows.Forms.PictureBox pictureBox1;
		
		
		
		/// <summary>
		/// Built-in texts used until ConflictForm_Load replaces them from the resource file; the
		/// {0} and {1} placeholders are filled through String.Format.
		/// </summary>
		private string INITIAL_MSG = "Fetching Metadata for the following {0}:";
		private string FINAL_MSG = "You must provide additional information for the following {0}:";
		private string BOTTOM_MSG = "{0} of {1} Categories";
		private string DOCUMENT = "file";
		private string FOLDER = "folder";
		private string TOOLTIP_NUMERIC = "Numeric";
		private string TOOLTIP_STRING = "String";
		private string TOOLTIP_USER = "User";
		private string TOOLTIP_BOOL = "Bool";
		private string TOOLTIP_DATE = "Date";
		private string MSGBOX_ERROR_MSG = "Enter a valid value for: {0}";
		/// <summary>
		/// Backing field for RetCode; it starts as cancelled so closing the dialog any way other
		/// than Finish reports cancellation.
		/// </summary>
		private int m_nErrorRet = ErrorCode.WSF_CANCELLED;
		private SelectUsers m_oSearchUsers;
		
		private System.Windows.Forms.Label m_oLabelRequired;
		private System.Windows.Forms.PictureBox m_oDocIcon;
		private System.Windows.Forms.TextBox m_oPath;
		private System.Windows.Forms.GroupBox groupBox3;
		/// <summary>
		/// Win32 extended window styles used in CreateParams: the first mirrors the window layout
		/// right-to-left, and the second keeps child windows from inheriting that mirroring.
		/// </summary>
		private const int WS_EX_LAYOUTRTL = 0x400000;
		private const int WS_EX_NOINHERITLAYOUT = 0x100000;
		private System.ComponentModel.Container components;

		/// <summary>
		/// Stores the shared context, session and init event that later handlers use; none of them
		/// is checked for null here.
		/// </summary>
		public MetadataConflictForm(ref System.Threading.ManualResetEvent oInitEvent, ref TalveRa.DataStructures.CContext cContext, 
									ref TalveRa.DataStructures.SessionCtx ctx)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			cGridControl.Dock = DockStyle.None;
			
			m_oInitialized = oInitEvent;
			m_objCtx = cContext;
            m_oSessionctx = ctx;

            // OPERATION is compared as a string with the MOVE and COPY enum names; for those two
            // operations the destination path is shown, and for any other operation the source
            // path is shown.
            if (m_oSessionctx.OPERATION.CompareTo(TalveRa.DataStructures.OPERATIONS.MOVE.ToString()) == 0 || m_oSessionctx.OPERATION.CompareTo(TalveRa.DataStructures.OPERATIONS.COPY.ToString()) == 0)
            {
                m_strFilePath = m_oSessionctx.DSTUIPATH;
            }
            else
            {
                m_strFilePath = m_oSessionctx.SRCUIPATH;
            }

			// Cancelled is the default result until Next succeeds on the last page.
			RetCode = ErrorCode.WSF_CANCELLED;
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if(disposing && this.components != null)
			{
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MetadataConflictForm));
			this.m_lblGuid = new System.Windows.Forms.Label();
			this.groupBox2 = new System.Windows.Forms.GroupBox();
			this.cancel = new System.Windows.Forms.Button();
			this.m_btnBack = new System.Windows.Forms.Button();
			this.m_btnNext = new System.Windows.Forms.Button();
			this.m_lblQuickInfo = new System.Windows.Forms.Label();
			this.m_lblCatName = new System.Windows.Forms.Label();
			this.pictureBox1 = new System.Windows.Forms.PictureBox();
			this.m_oLabelRequired = new System.Windows.Forms.Label();
			this.m_oDocIcon = new System.Windows.Forms.PictureBox();
			this.m_oPath = new System.Windows.Forms.TextBox();
			this.groupBox3 = new System.Windows.Forms.GroupBox();
			this.WaitBar = new Talvato.SourceFiles.ProgressCtrl();
			this.cGridControl = new Talvato.GridCtrl.CGridControl();
			((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.m_oDocIcon)).BeginInit();
			this.SuspendLayout();
			//
			// m_lblGuid
			//
			this.m_lblGuid.BackColor = System.Drawing.SystemColors.Control;
			this.m_lblGuid.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.m_lblGuid.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.m_lblGuid.Location = new System.Drawing.Point(32, 8);
			this.m_lblGuid.Name = "m_lblGuid";
			this.m_lblGuid.Size = new System.Drawing.Size(528, 16);
			this.m_lblGuid.TabIndex = 5;
			this.m_lblGuid.Text = "Here a short message will  be displayed";
			//
			// groupBox2
			//
			this.groupBox2.BackColor = System.Drawing.SystemColors.Control;
			this.groupBox2.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.groupBox2.Location = new System.Drawing.Point(-8, 360);
			this.groupBox2.Name = "groupBox2";
			this.groupBox2.Size = new System.Drawing.Size(592, 8);
			this.groupBox2.TabIndex = 8;
			this.groupBox2.TabStop = false;
			//
			// cancel
			//
			this.cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.cancel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.cancel.Location = new System.Drawing.Point(453, 376);
			this.cancel.Name = "cancel";
			this.cancel.Size = new System.Drawing.Size(112, 24);
			this.cancel.TabIndex = 3;
			this.cancel.Text = "&Cancel";
			this.cancel.Click += new System.EventHandler(this.cancel_Click);
			//
			// m_btnBack
			//
			this.m_btnBack.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.m_btnBack.Location = new System.Drawing.Point(213, 376);
			this.m_btnBack.Name = "m_btnBack";
			this.m_btnBack.Size = new System.Drawing.Size(112, 24);
			this.m_btnBack.TabIndex = 2;
			this.m_btnBack.Text = "< &Back";
			this.m_btnBack.Click += new System.EventHandler(this.Back_Click);
			//
			// m_btnNext
			//
			this.m_btnNext.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.m_btnNext.Location = new System.Drawing.Point(333, 376);
			this.m_btnNext.Name = "m_btnNext";
			this.m_btnNext.Size = new System.Drawing.Size(112, 24);
			this.m_btnNext.TabIndex = 1;
			this.m_btnNext.Text = "&Next >";
			this.m_btnNext.Click += new System.EventHandler(this.Next_Click);
			//
			// m_lblQuickInfo
			//
			this.m_lblQuickInfo.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.m_lblQuickInfo.Location = new System.Drawing.Point(208, 344);
			this.m_lblQuickInfo.Name = "m_lblQuickInfo";
			this.m_lblQuickInfo.Size = new System.Drawing.Size(352, 16);
			this.m_lblQuickInfo.TabIndex = 7;
			this.m_lblQuickInfo.Text = "label2";
			this.m_lblQuickInfo.TextAlign = System.Drawing.ContentAlignment.TopRight;
			this.m_lblQuickInfo.Visible = false;
			//
			// m_lblCatName
			//
			this.m_lblCatName.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.m_lblCatName.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.m_lblCatName.Location = new System.Drawing.Point(16, 72);
			this.m_lblCatName.Name = "m_lblCatName";
			this.m_lblCatName.Size = new System.Drawing.Size(544, 24);
			this.m_lblCatName.TabIndex = 6;
			this.m_lblCatName.Text = "label1";
			this.m_lblCatName.Visible = false;
			//
			// pictureBox1
			//
			this.pictureBox1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)));
			this.pictureBox1.Image = ((System.Drawing.Image)(resources.GetObject("pictureBox1.Image")));
			this.pictureBox1.Location = new System.Drawing.Point(8, 0);
			this.pictureBox1.Name = "pictureBox1";
			this.pictureBox1.Size = new System.Drawing.Size(24, 24);
			this.pictureBox1.TabIndex = 8;
			this.pictureBox1.TabStop = false;
			//
			// m_oLabelRequired
			//
			this.m_oLabelRequired.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.m_oLabelRequired.Location = new System.Drawing.Point(16, 344);
			this.m_oLabelRequired.Name = "m_oLabelRequired";
			this.m_oLabelRequired.Size = new System.Drawing.Size(176, 16);
			this.m_oLabelRequired.Text = "* Required";
			this.m_oLabelRequired.TabIndex = 7;
			this.m_oLabelRequired.Visible = false;
			//
			// m_oDocIcon
			//
			this.m_oDocIcon.Location = new System.Drawing.Point(40, 24);
			this.m_oDocIcon.Name = "m_oDocIcon";
			this.m_oDocIcon.Size = new System.Drawing.Size(24, 32);
			this.m_oDocIcon.TabIndex = 9;
			this.m_oDocIcon.TabStop = false;
			//
			// m_oPath
			//
			this.m_oPath.BackColor = System.Drawing.SystemColors.Control;
			this.m_oPath.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.m_oPath.Location = new System.Drawing.Point(64, 24);
			this.m_oPath.Multiline = true;
			this.m_oPath.Name = "m_oPath";
			this.m_oPath.ReadOnly = true;
			this.m_oPath.Size = new System.Drawing.Size(496, 32);
			this.m_oPath.TabIndex = 10;
			this.m_oPath.TabStop = false;
			this.m_oPath.Text = "...";
			//
			// groupBox3
			//
			this.groupBox3.BackColor = System.Drawing.SystemColors.Control;
			this.groupBox3.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.groupBox3.Location = new System.Drawing.Point(-8, 56);
			this.groupBox3.Name = "groupBox3";
			this.groupBox3.Size = new System.Drawing.Size(592, 8);
			this.groupBox3.TabIndex = 8;
			this.groupBox3.TabStop = false;
			//
			// WaitBar
			//
			this.WaitBar.Location = new System.Drawing.Point(181, 196);
			this.WaitBar.Maximum = 100;
			this.WaitBar.Minimum = 0;
			this.WaitBar.Name = "WaitBar";
			this.WaitBar.ProgressBarColor = System.Drawing.Color.Blue;
			this.WaitBar.Size = new System.Drawing.Size(216, 17);
			this.WaitBar.TabIndex = 4;
			this.WaitBar.Value = 0;
			//
			// cGridControl
			//
			this.cGridControl.BackColor = System.Drawing.SystemColors.Control;
			this.cGridControl.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.cGridControl.GridLine = Talvato.GridCtrl.CGridControl.GridLineStyle.Both;
			this.cGridControl.GridLineColor = System.Drawing.Color.CornflowerBlue;
			this.cGridControl.GridOpacity = ((byte)(100));
			this.cGridControl.HeaderColor = System.Drawing.Color.LightGray;
			this.cGridControl.HeaderFont = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.cGridControl.Location = new System.Drawing.Point(16, 96);
			this.cGridControl.LockUpdates = false;
			this.cGridControl.Name = "cGridControl";
			this.cGridControl.SelectionMode = Talvato.GridCtrl.CGridControl.SelectionModeType.CellSelect;
			this.cGridControl.Size = new System.Drawing.Size(544, 232);
			this.cGridControl.TabIndex = 0;
			this.cGridControl.ToolTips = true;
			//
			// MetadataConflictForm
			//
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.BackColor = System.Drawing.SystemColors.Control;
			this.CancelButton = this.cancel;
			this.ClientSize = new System.Drawing.Size(578, 408);
			this.Controls.Add(this.m_oPath);
			this.Controls.Add(this.m_oDocIcon);
			this.Controls.Add(this.pictureBox1);
			this.Controls.Add(this.m_lblCatName);
			this.Controls.Add(this.m_lblQuickInfo);
			this.Controls.Add(this.WaitBar);
			this.Controls.Add(this.cancel);
			this.Controls.Add(this.m_lblGuid);
			this.Controls.Add(this.groupBox2);
			this.Controls.Add(this.m_btnBack);
			this.Controls.Add(this.m_btnNext);
			this.Controls.Add(this.cGridControl);
			this.Controls.Add(this.m_oLabelRequired);
			this.Controls.Add(this.groupBox3);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MaximizeBox = false;
			this.Name = "MetadataConflictForm";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "WebCenter Desktop: Content - Required Categories";
			this.Activated += new System.EventHandler(this.MetadataConflictForm_Activated);
			this.Load += new System.EventHandler(this.ConflictForm_Load);
			this.HelpRequested += new System.Windows.Forms.HelpEventHandler(this.MetadataConflictForm_HelpRequested);
			((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.m_oDocIcon)).EndInit();
			this.ResumeLayout(false);
		}
		#endregion
		/// <summary>
		/// Cancel only records the result; WndProc then handles the WM_CLOSE that Close sends.
		/// </summary>
		private void cancel_Click(object sender, System.EventArgs e)
		{
			RetCode = ErrorCode.WSF_CANCELLED;
			this.Close();
		}

		/// <summary>
		/// Click handler for the search button that ShowPage places in column 2 of rows that hold a
		/// USER attribute; it puts the chosen user into the grid cell only, and SetAttributeValue
		/// later copies it into the attribute.
		/// </summary>
		private void FindUser_Click(object sender, System.EventArgs e)
		{
			// The button Tag carries a packed row and column, the same layout ShowPage writes into
			// RowCol.
			uint nRowCol = ((uint)((System.Windows.Forms.Button)sender).Tag);

			try
			{
				// The dialog is kept in m_oSearchUsers so WndProc can close it if this form gets
				// WM_CLOSE while it is open.
				m_oSearchUsers = new SelectUsers(ref m_objCtx);
				m_oSearchUsers.ShowDialog();
			
				if(m_oSearchUsers.RetCode != ErrorCode.WSF_CANCELLED)
				{
				
					ArrayList aryAttrObjs = m_CatDataObj[m_nPage].getAttributes();

					if(aryAttrObjs == null || aryAttrObjs.Count < 0)
					{
						return;				
					}

					IEnumerator ie = aryAttrObjs.GetEnumerator();

					// Row comes from the upper 16 bits and the column from the lower 16 bits minus
					// one, so the value cell to the left of the button is targeted: 0x00030002
					// gives row 3, column 1.
					int nRow = (int) ((nRowCol & 0xFFFF0000) >> 16);
					int nCol = (int) ((nRowCol & 0x0000FFFF) - 1);

					// Walks the attributes with the same CanRenderAttribute filter as ShowPage,
					// and stops at the first USER attribute whose target row holds a string edit
					// cell in column 1.
					while(ie.MoveNext())
					{
						AttributeDataObject attributeObj = (AttributeDataObject)ie.Current;

						if(attributeObj != null && CanRenderAttribute(ref attributeObj)) 
						{
							if(attributeObj.getAttributeType() == (int)CAttributeData.SEAB_GVT_CVT_META_TYPES.USER && cGridControl.GetCell(nRow,1).CtrlType == Talvato.GridCtrl.CCell.CTRLTYPE.EDITSTRCTRL)
							{
								// ItemData keeps the chosen user ID and Value the display name; if
								// a text box is open on the cell, its text is updated too so the
								// edit shows the new name.
								cGridControl.GetCell(nRow, nCol).ItemData = m_oSearchUsers.UserID;
								cGridControl.GetCell(nRow, nCol).Value = m_oSearchUsers.User;
								if(cGridControl.GetCell(nRow, nCol).TextCtrl != null) 
								{
									cGridControl.GetCell(nRow, nCol).TextCtrl.Text = m_oSearchUsers.User;
								}
								break;
							}											
						}
					}
				}

			}
			catch(Exception e1)
			{
				System.Windows.Forms.MessageBox.Show(this, e1.Message, this.Text, MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
				return;
			}
		}
		
		private void Help_Click(object sender, System.EventArgs e)
		{
			Talvato.GridCtrl.RegUtil.ShowHelpFile(this.Handle, "metadata.htm");	
		}

		/// <summary>
		/// Moves forward one category after saving and validating the current page; pressing it on
		/// the last page (shown as Finish) ends the dialog with success.
		/// </summary>
		private void Next_Click(object sender, System.EventArgs e)
		{
			try
			{	
				// The wait cursor works as a busy flag, so a second click while a page is being
				// saved or drawn is ignored.
				if(this.Cursor == Cursors.WaitCursor)
				{
					return;
				}
				
				Cursor oOldCur = this.Cursor;
				this.Cursor = Cursors.WaitCursor;

				// Validation failure keeps the user on the same page, with the message and
				// scrolling already done inside SetAttributeValue.
				if(!SetAttributeValue(m_nPage, true))
				{
					this.Cursor = oOldCur;
					return;
				}
							
				// With two categories (m_nPageCount 1): from page 0 the index becomes 1, equal to
				// the count, so the button turns into Finish; pressing it again makes the index 2,
				// which takes the close branch below.
				m_nPage++;
				
				if(m_nPageCount == m_nPage) 
				{
					m_btnNext.Text = m_objResMgr.GetString("RC_BTN_FINISH");
					ShowHideButtons(true,ref m_btnBack);
				}
				else if(m_nPageCount > m_nPage)  
				{
					ShowHideButtons(true,ref m_btnBack);
				}
				else
				{
					// The index is now one past the last page, so every page has been saved and
					// validated; the result is success.
					RetCode = ErrorCode.WSF_SUCCESS;
					this.Cursor = oOldCur;
					Close();
					return;
				}

				// The footer is one-based for display, so page index 1 of count 1 reads "2 of 2".
				m_lblQuickInfo.Text = String.Format(BOTTOM_MSG, m_nPage + 1, m_nPageCount + 1);
				
				// The grid is cleared before ShowPage adds rows and columns for the new page.
				cGridControl.Initialize();

				this.Cursor = oOldCur;
				ShowPage(m_nPage);
			}
			catch(System.Exception e1)
			{
				System.Windows.Forms.MessageBox.Show(this, e1.Message, this.Text, MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
				return;
			}
			
		}
		/// <summary>
		/// Moves back one category and saves the current page without validation, so required
		/// fields left empty do not block going back; an unknown user name still stops it.
		/// </summary>
		private void Back_Click(object sender, System.EventArgs e)
		{
			try
			{
				if(this.Cursor == Cursors.WaitCursor)
				{
					return;
				}
				
				Cursor oOldCur = this.Cursor;
				this.Cursor = Cursors.WaitCursor;
				
				if(!SetAttributeValue(m_nPage, false))
				{
					this.Cursor = oOldCur;
					return;
				}

				m_nPage--;

				// On page 0 the Back button is hidden, and in every case the Next text is
				// restored, because leaving the last page removes the Finish label.
				if(m_nPage == 0) 
				{
					m_btnNext.Text = m_objResMgr.GetString("RC_BTN_NEXT");
					ShowHideButtons(false,ref m_btnBack);
				}
				else 
				{
					ShowHideButtons(true,ref m_btnBack);
					m_btnNext.Text = m_objResMgr.GetString("RC_BTN_NEXT");
				}
				
				// Keeps the index from going below zero.
				if(m_nPage < 0)
				{
					m_nPage = 0;
				}
				
				m_lblQuickInfo.Text = String.Format(BOTTOM_MSG,m_nPage + 1, m_nPageCount + 1);
				
				cGridControl.Initialize();

				this.Cursor = oOldCur;
				ShowPage(m_nPage);
			}
			catch(System.Exception e1)
			{
				System.Windows.Forms.MessageBox.Show(this, e1.Message, this.Text, MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
				return;

			}
		}
		
		/// <summary>
		/// Loads localized texts, shows the path and its icon, hides navigation until data arrives,
		/// starts the wait bar and then signals m_oInitialized.
		/// </summary>
		private void ConflictForm_Load(object sender, System.EventArgs e)
		{
			bool bInitDone = false;
			try
			{
								
				TopLevel = true;
				
				Assembly myAssembly = System.Reflection.Assembly.GetExecutingAssembly();
				
				string strResourceName = String.Format(Talvato.GridCtrl.Macro.RESOURCE_NAME, Talvato.GridCtrl.RegUtil.GetInstalledLanguage());
						
				// Only English gets a region suffix: "en" gives "talvato.en-US", while "de" stays
				// "talvato.de". The resource files are looked up next to the executing assembly.
				if((Talvato.GridCtrl.RegUtil.GetInstalledLanguage() == "en") || (Talvato.GridCtrl.RegUtil.GetInstalledLanguage() == "EN"))
				{
					strResourceName +="-US";
				}

				// Resources are read from .resources files in the folder of the executing assembly
				// rather than from embedded resources.
				m_objResMgr = ResourceManager.CreateFileBasedResourceManager(strResourceName, Path.GetDirectoryName(myAssembly.Location), null);

				this.Text = m_objResMgr.GetString("RC_FORM_TITLE").Replace("Fabrikam Drive", "Fabrikam WebCenter Content");	
				cancel.Text = m_objResMgr.GetString("RC_BTN_CANCEL");
				this.m_btnBack.Text = m_objResMgr.GetString("RC_BTN_BACK");		
				this.m_btnNext.Text = m_objResMgr.GetString("RC_BTN_NEXT");			
				this.m_strHeaders[0] = m_objResMgr.GetString("RC_GRID_HEADER_ATTRIB_NAME");	
				this.m_strHeaders[1] = m_objResMgr.GetString("RC_GRID_HEADERHEADER_ATTRIB_VALUE");
				INITIAL_MSG = m_objResMgr.GetString("RC_HEADER_INITIAL_MSG");
				FINAL_MSG = m_objResMgr.GetString("RC_HEADER_FINAL_MSG");
				BOTTOM_MSG = m_objResMgr.GetString("RC_BOTTOM_MSG");
				DOCUMENT = m_objResMgr.GetString("HEADER_DOCUMENT");
				FOLDER = m_objResMgr.GetString("HEADER_FOLDER");
				TOOLTIP_NUMERIC = m_objResMgr.GetString("TOOLTIP_NUMERIC");
				TOOLTIP_STRING = m_objResMgr.GetString("TOOLTIP_STRING");
				TOOLTIP_USER = m_objResMgr.GetString("TOOLTIP_USER");
				TOOLTIP_BOOL = m_objResMgr.GetString("TOOLTIP_BOOL");
				TOOLTIP_DATE = m_objResMgr.GetString("TOOLTIP_DATE");
				MSGBOX_ERROR_MSG = m_objResMgr.GetString("RC_MSGBOX_ERROR_MSG");
				
				// The icon and path are only shown when the context has a service name; any
				// failure while getting the icon is swallowed so the rest of loading goes on.
				if(m_objCtx.SERVICENAME != null)
				{
				try
				    {
					IntPtr hIcon = IntPtr.Zero;
					
					// A path without an extension is treated as a folder, both for the icon here
					// and for the header text below.
					if(Path.GetExtension(m_strFilePath).Length == 0) 
					{
						hIcon = Talvato.GridCtrl.ExtractImage.GetImage(m_strFilePath, Talvato.GridCtrl.ExtractImage.FileType.TYPE_FOLDER);		
					}
					else 
					{
						hIcon = Talvato.GridCtrl.ExtractImage.GetImage(m_strFilePath, Talvato.GridCtrl.ExtractImage.FileType.TYPE_FILE);		
					}

					if((int) hIcon != 0)
					{
						Bitmap bmpIcon = Bitmap.FromHicon(hIcon);
						
						if(bmpIcon != null) 
						{
							m_oDocIcon.Image = bmpIcon;							
						}
						
						// The icon handle is released once the bitmap has been built from it, and
						// only when a handle was returned.
						Talvato.GridCtrl.ExtractImage.DestroyImage(hIcon);
					}
					

					m_oPath.Text = m_strFilePath;
				}
				catch(Exception exc)
				{
					string msg = exc.Message;
				}
				}

				if(Path.GetExtension(m_strFilePath).Length == 0) 
				{
					m_lblGuid.Text = String.Format(INITIAL_MSG, FOLDER);
				}
				else 
				{
					m_lblGuid.Text = String.Format(INITIAL_MSG, DOCUMENT);				
				}



				m_lblQuickInfo.Hide();
				m_lblCatName.Hide();
				this.ShowHideButtons(false,ref m_btnNext);
				this.ShowHideButtons(false,ref m_btnBack);

				CreateWaitBar();

				
				// Setting the event tells whoever created the form that it is ready to receive
				// SetCategoryConflictData.
				if(m_oInitialized != null) 
				{
					m_oInitialized.Set();
					bInitDone = true;
				}				
				
				
			}
			catch(Exception ex)
			{
				// The event is also set when loading throws, unless it was already set, so a
				// waiting thread is not left blocked; the error itself is not shown.
				if(m_oInitialized != null) 
				{
					if(!bInitDone) 
					{
						m_oInitialized.Set();
					}
				}

				string message = ex.Message;
			}
		}

		public delegate int EnumWindowsDelegate(int hWnd,int lParam);
		
		/// <summary>
		/// Callback for window enumeration: it sends WM_CLOSE to each window it is given whose
		/// parent is this form, and returns 1 so the enumeration carries on through all windows.
		/// </summary>
		public int EnumWindowsCallBackProc(int nWnd, int lParam)
		{
			IntPtr hWnd = new IntPtr(nWnd);
			int nParent = Talvato.GridCtrl.Win32Calls.GetParent(hWnd);
			
			if(this.Handle == (IntPtr) nParent)
			{
				Talvato.GridCtrl.Win32Calls.SendMessage(hWnd, Talvato.GridCtrl.Macro.WM_CLOSE, IntPtr.Zero, IntPtr.Zero);
			}
			return 1;
		}
		
		/// <summary>
		/// When this form gets WM_CLOSE, child windows and the user search dialog are closed first,
		/// and the message then goes on to the base handler as usual.
		/// </summary>
		protected override void  WndProc(ref Message msg)
		{
			if (msg.Msg == Talvato.GridCtrl.Macro.WM_CLOSE)
			{
				Talvato.GridCtrl.Win32Calls.EnumWindows(new EnumWindowsDelegate(EnumWindowsCallBackProc),0);
				
				if(m_oSearchUsers != null) 
				{
					Talvato.GridCtrl.Win32Calls.SendMessage(m_oSearchUsers.Handle, Talvato.GridCtrl.Macro.WM_CLOSE, IntPtr.Zero, IntPtr.Zero);
				}
			}
			base.WndProc (ref msg);
		}
			
		/// <summary>
		/// Builds the grid for one category: a header row, then one row per attribute that passes
		/// CanRenderAttribute, in list order. SetAttributeValue and FindUser_Click rely on that
		/// order, with rendered attribute n in grid row n starting at 1, to find each attribute's
		/// cell.
		/// </summary>
		private void ShowPage(int nPage)
		{

			try
			{
				// Grid updates stay locked while the rows are built and are released once the page
				// is complete, or in the catch below when building it fails.
				cGridControl.LockUpdates = true;
				
				if(m_CatDataObj == null)
				{
					return;
				}

				// An index beyond the array throws here and ends in the catch below.
				ArrayList aryAttrObjs = m_CatDataObj[nPage].getAttributes();

				if(aryAttrObjs == null || aryAttrObjs.Count < 0)
				{
					return;				
				}

				IEnumerator ie = aryAttrObjs.GetEnumerator();
				
				int nRows = 0;
				while(ie.MoveNext())
				{
					AttributeDataObject attributeObj = (AttributeDataObject)ie.Current;

					if(CanRenderAttribute(ref attributeObj)) 
					{
						nRows++;
					}
				}
				
				// The loop runs nRows + 1 times, giving one row for the header and one for each
				// rendered attribute.
				for(int i = 0;i <= nRows;i++)
				{
					cGridControl.AddRow();
				}

				int nCols = m_strHeaders.Length;
				
				for(int j = 0;j < nCols;j++)
				{
					cGridControl.AddColumn();
				}
				
				// Create Header Row
				int nRow = 0;
				// Row 0 is the header; RowCol packs the row into the upper 16 bits and the column
				// into the lower ones.
				for(int k = 0; k < nCols; k++)
				{
					cGridControl.GetCell(nRow, k).CtrlType	= Talvato.GridCtrl.CCell.CTRLTYPE.LABELCTRL;
					cGridControl.GetCell(nRow, k).Value		= m_strHeaders[k];
					cGridControl.GetCell(nRow, k).CellFont	= (System.Drawing.Font) this.Font.Clone();
					cGridControl.GetCell(nRow, k).RowCol	= (uint) (nRow << 16 | k);
				}

				nRow++;
				this.m_lblCatName.Show();
				this.m_lblCatName.Text = m_CatDataObj[nPage].getName();
				
				// The enumerator is rewound so the same list can be walked again to fill in the
				// rows.
				ie.Reset();

				while(ie.MoveNext())
				{
					AttributeDataObject attributeObj = (AttributeDataObject)ie.Current;

					if(attributeObj != null && CanRenderAttribute(ref attributeObj)) 
					{
						for(int k = 0; k < nCols; k++)
						{	
							cGridControl.GetCell(nRow, k).RowCol  = (uint) (nRow << 16 | k);

							cGridControl.GetCell(nRow, k).CellFont	= (System.Drawing.Font) this.Font.Clone();

							switch(k)
							{
								case 0:
									
									cGridControl.GetCell(nRow, k).CtrlType	= Talvato.GridCtrl.CCell.CTRLTYPE.LABELCTRL;	
									// Required attributes get a "* " prefix, matched by the "*
									// Required" note shown below the grid.
									if(attributeObj.isEffectiveRequired()) 
									{
										string strLabel = "* ";
										strLabel += attributeObj.getAttributeDisplayName();
										cGridControl.GetCell(nRow, k).Value = strLabel;
									}
									else 
									{
										cGridControl.GetCell(nRow, k).Value = attributeObj.getAttributeDisplayName();
									}
								break;

								case 1:
									// Enumerated attributes become combo boxes whatever their
									// type. The current value, or else the effective default,
									// becomes the preselected DefValue, and a blank first entry
									// allows having no choice.
									if(attributeObj.isEnumerated()) 
									{
										cGridControl.GetCell(nRow, k).CtrlType	= Talvato.GridCtrl.CCell.CTRLTYPE.COMBOCTRL;						
										object oEnumeration = attributeObj.getAttributeEnumeration();
										
										if(attributeObj.getAttributeValue() != null) 
										{
											cGridControl.GetCell(nRow,k).DefValue = attributeObj.getAttributeValue();
										}
										else if(attributeObj.getAttributeEffectiveDefault() != null)
										{
											cGridControl.GetCell(nRow,k).DefValue = attributeObj.getAttributeEffectiveDefault();
										}
										
										ArrayList aryData = new ArrayList();
										aryData.Add("");
										IEnumerator enumEnums = ((Array)oEnumeration).GetEnumerator();
										while(enumEnums.MoveNext())
										{
											aryData.Add(enumEnums.Current);
										}
										cGridControl.GetCell(nRow, k).Value	= aryData;
									}
									else 
									{
										switch(attributeObj.getAttributeType())
										{
											case (int)CAttributeData.SEAB_GVT_CVT_META_TYPES.MEMO:
												cGridControl.GetCell(nRow, k).CtrlType  = Talvato.GridCtrl.CCell.CTRLTYPE.EDITLONGCTRL;

												if(attributeObj.getAttributeValue() != null) 
												{
													cGridControl.GetCell(nRow,k).Value = attributeObj.getAttributeValue();
												} 
												else if(attributeObj.getAttributeEffectiveDefault() != null)
												{
													cGridControl.GetCell(nRow,k).Value = attributeObj.getAttributeEffectiveDefault();
												}
												
												cGridControl.GetCell(nRow,k).TipText = TOOLTIP_NUMERIC;
											break;
											
											case (int)CAttributeData.SEAB_GVT_CVT_META_TYPES.INTEGER:
												cGridControl.GetCell(nRow, k).CtrlType = Talvato.GridCtrl.CCell.CTRLTYPE.EDITINTCTRL;

												if(attributeObj.getAttributeValue() != null) 
												{
													cGridControl.GetCell(nRow,k).Value = attributeObj.getAttributeValue();
												} 
												else if(attributeObj.getAttributeEffectiveDefault() != null)
												{
													cGridControl.GetCell(nRow,k).Value = attributeObj.getAttributeEffectiveDefault();
												}
												cGridControl.GetCell(nRow,k).TipText = TOOLTIP_NUMERIC;
											break;

											case (int)CAttributeData.SEAB_GVT_CVT_META_TYPES.FLOAT:
												cGridControl.GetCell(nRow, k).CtrlType  = Talvato.GridCtrl.CCell.CTRLTYPE.EDITNUMCTRL;
												
												if(attributeObj.getAttributeValue() != null) 
												{
													cGridControl.GetCell(nRow,k).Value = attributeObj.getAttributeValue();
												} 
												else if(attributeObj.getAttributeEffectiveDefault() != null)
												{
													cGridControl.GetCell(nRow,k).Value = attributeObj.getAttributeEffectiveDefault();
												}
												cGridControl.GetCell(nRow,k).TipText = TOOLTIP_NUMERIC;
											break;

											case (int)CAttributeData.SEAB_GVT_CVT_META_TYPES.STRING:
												cGridControl.GetCell(nRow, k).CtrlType	= Talvato.GridCtrl.CCell.CTRLTYPE.EDITSTRCTRL;

												if(attributeObj.getAttributeValue() != null) 
												{
													cGridControl.GetCell(nRow, k).Value = attributeObj.getAttributeValue();
												} 
												else if(attributeObj.getAttributeEffectiveDefault() != null)
												{
													cGridControl.GetCell(nRow, k).Value = attributeObj.getAttributeEffectiveDefault();
												}
												else 
												{
													cGridControl.GetCell(nRow,k).Value = "";
												}
												cGridControl.GetCell(nRow, k).TipText = TOOLTIP_STRING;
											break;
											
											// The user cell shows the name, while column 1's
											// ItemData keeps the stored value, which is the user
											// ID that SetAttributeValue writes.
											case (int)CAttributeData.SEAB_GVT_CVT_META_TYPES.USER:
												cGridControl.GetCell(nRow, k).CtrlType = Talvato.GridCtrl.CCell.CTRLTYPE.EDITSTRCTRL;
																								
												if(attributeObj.getUserName() != null) 
												{
													cGridControl.GetCell(nRow, k).Value = attributeObj.getUserName();
													cGridControl.GetCell(nRow, 1).ItemData = attributeObj.getAttributeValue();

												}
												else 
												{
													cGridControl.GetCell(nRow, k).Value = "";
													cGridControl.GetCell(nRow, 1).ItemData = null;
												}
												cGridControl.GetCell(nRow, k).TipText = TOOLTIP_USER;
											break;
											
											// Stored booleans are compared as "true" or "false"
											// without regard to case and shown with the localized
											// combo texts; any other stored text is used as it is.
											case (int)CAttributeData.SEAB_GVT_CVT_META_TYPES.BOOLEAN:
												cGridControl.GetCell(nRow, k).CtrlType	= Talvato.GridCtrl.CCell.CTRLTYPE.COMBOCTRL;												
												ArrayList oBoolValues = new ArrayList(2);
												
												if(attributeObj.getAttributeValue() != null) 
												{
													if(attributeObj.getAttributeValue().ToString().ToLower() == "true") 
													{
														cGridControl.GetCell(nRow, k).DefValue = m_objResMgr.GetString("CBO_TRUE");												
													}
													else if(attributeObj.getAttributeValue().ToString().ToLower() == "false")
													{
														cGridControl.GetCell(nRow, k).DefValue = m_objResMgr.GetString("CBO_FALSE");																						
													} 
													else 
													{
														cGridControl.GetCell(nRow,k).DefValue = attributeObj.getAttributeValue();													
													}
												} 
												else if(attributeObj.getAttributeEffectiveDefault() != null)
												{
													if(attributeObj.getAttributeEffectiveDefault().ToString().ToLower() == "true") 
													{
														cGridControl.GetCell(nRow, k).DefValue = m_objResMgr.GetString("CBO_TRUE");												
													}
													else if(attributeObj.getAttributeEffectiveDefault().ToString().ToLower() == "false")
													{
														cGridControl.GetCell(nRow, k).DefValue = m_objResMgr.GetString("CBO_FALSE");												
													} 
													else 
													{
														cGridControl.GetCell(nRow,k).DefValue = attributeObj.getAttributeEffectiveDefault();
													}
												}
												else
												{
													cGridControl.GetCell(nRow, k).DefValue = null;
												}

												// The list order is blank, true, false;
												// SetAttributeValue maps the localized texts back to
												// "True" and "False".
												oBoolValues.Add("");
												oBoolValues.Add(m_objResMgr.GetString("CBO_TRUE"));
												oBoolValues.Add(m_objResMgr.GetString("CBO_FALSE"));

												cGridControl.GetCell(nRow, k).Value = oBoolValues;
												cGridControl.GetCell(nRow, k).TipText = TOOLTIP_BOOL;
											break;
											
											// The value or default is converted with
											// Convert.ToDateTime; with neither, the cell starts at
											// the current date and time.
											case (int)CAttributeData.SEAB_GVT_CVT_META_TYPES.DATE:
												cGridControl.GetCell(nRow, k).CtrlType = Talvato.GridCtrl.CCell.CTRLTYPE.DATETIMECTRL;
												
												if(attributeObj.getAttributeValue() != null) 
												{
													cGridControl.GetCell(nRow, k).Value = Convert.ToDateTime(attributeObj.getAttributeValue());
												}
												else if(attributeObj.getAttributeEffectiveDefault() != null)
												{
													cGridControl.GetCell(nRow, k).Value = Convert.ToDateTime(attributeObj.getAttributeEffectiveDefault());													
												}
												else
												{
													cGridControl.GetCell(nRow, k).Value = DateTime.Now;
												}
												cGridControl.GetCell(nRow, k).TipText = TOOLTIP_DATE;
											break;
										}
										
									}
								break;

								// Column 2 holds a search button that opens the user picker only
								// for USER attributes; on other rows it holds an empty label.
								case 2:
									cGridControl.GetCell(nRow,k).m_objCol.Virtual = true;
									if(attributeObj.getAttributeType() == (int)CAttributeData.SEAB_GVT_CVT_META_TYPES.USER) 
									{
										cGridControl.GetCell(nRow,k).CtrlType = Talvato.GridCtrl.CCell.CTRLTYPE.BUTTONCTRL;
										cGridControl.GetCell(nRow,k).Value = "ODWSFramework.Resource.search.gif";
										cGridControl.GetCell(nRow,k).m_evtClick = new EventHandler(FindUser_Click);
									}
									else 
									{
										cGridControl.GetCell(nRow,k).CtrlType = Talvato.GridCtrl.CCell.CTRLTYPE.LABELCTRL;
										cGridControl.GetCell(nRow,k).Value = "";
									}
								break;
								
								default:
								break;
							}
														
						}

						nRow++;
					}
				}

				// Row 1 is passed as the fixed row count, so only the header stays in place while
				// scrolling; updates are unlocked before the scrollbars are adjusted.
				cGridControl.SetFixedRow(1);
				cGridControl.MergeColumns(2, 3);
				cGridControl.LockUpdates = false;
				cGridControl.AdjustScrollbars();
				this.Focus();
				this.Invalidate();
			}
			catch(Exception e)
			{
				// The rows built before the error are drawn again.
				cGridControl.LockUpdates = false;
				System.Windows.Forms.MessageBox.Show(this, e.Message, this.Text, MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
				return;
			}
		}
		

		/// <summary>
		/// Copies the page's grid values back into its attribute objects and returns false to keep
		/// the page open. Validation of required cells runs only when bValidate is true, but an
		/// unknown user name fails in both modes.
		/// </summary>
		private bool SetAttributeValue(int nPage, bool bValidate)
		{
			try
			{
				ArrayList aryAttrObjs = m_CatDataObj[nPage].getAttributes();

				if(aryAttrObjs == null || aryAttrObjs.Count < 0)
				{
					return false;				
				}

				IEnumerator ie = aryAttrObjs.GetEnumerator();
			
				// Column 1 holds the values, and row 1 is the first attribute row after the
				// header.
				int nRow = 1;
				int nCol = 1;
				while(ie.MoveNext())
				{
					AttributeDataObject attributeObj = (AttributeDataObject)ie.Current;
					if(attributeObj != null && CanRenderAttribute(ref attributeObj)) 
					{
					    object uiVal =  cGridControl.GetCell(nRow, nCol).Value;
						
						// A boolean combo shows localized text, which is turned back into "True"
						// or "False" before it is stored; other texts pass through unchanged.
						if(attributeObj.getAttributeType() == (int)CAttributeData.SEAB_GVT_CVT_META_TYPES.BOOLEAN) 
						{
							if(Convert.ToString(uiVal).Equals(this.m_objResMgr.GetString("CBO_TRUE"))) 
							{
								uiVal = "True";
							} 
							else if(Convert.ToString(uiVal).Equals(this.m_objResMgr.GetString("CBO_FALSE"))) 
							{
								uiVal = "False";
							}
						}

						// Only required attributes are checked; the first failing one is reported
						// and scrolled into view, and the attributes before it have already been
						// updated.
						if(bValidate)
						{
							if(attributeObj.isEffectiveRequired() && !cGridControl.GetCell(nRow, nCol).ValidateCellValue())
							{
								System.Windows.Forms.MessageBox.Show(this, String.Format(MSGBOX_ERROR_MSG, attributeObj.getAttributeDisplayName().ToString()), this.Text, MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
								this.cGridControl.EnsureVisible(cGridControl.GetCell(nRow, nCol));
								return false;
							}
						}
						
						// Typed user names are resolved to IDs through the data provider; an empty
						// name leaves the attribute unchanged.
						if(	(attributeObj.getAttributeType() == (int)CAttributeData.SEAB_GVT_CVT_META_TYPES.USER) && 
							(cGridControl.GetCell(nRow, nCol).CtrlType == Talvato.GridCtrl.CCell.CTRLTYPE.EDITSTRCTRL) )
						{
							if(uiVal != null) 
							{
								string strVal = uiVal.ToString();
							
								if(strVal != null && strVal.Length > 0)
								{
									long lUserID = GarsaVik.DataProvider.UserBrowseDataProvider.getUserIdFromName(ref m_objCtx, strVal);

									if(lUserID != ErrorCode.WSF_DONOTEXIST)
									{
										attributeObj.setAttributeValue(lUserID);
										attributeObj.setUserName(strVal);
									}
									else
									{
										System.Windows.Forms.MessageBox.Show(this, String.Format(MSGBOX_ERROR_MSG, attributeObj.getAttributeDisplayName().ToString()), this.Text, MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
										this.cGridControl.EnsureVisible(cGridControl.GetCell(nRow, nCol));
										if(this.cGridControl.GetCell(nRow, nCol).TextCtrl != null)
										{
											this.cGridControl.GetCell(nRow, nCol).TextCtrl.Focus();
										}
										return false;
									}
								}
							}
							
						}
						else 
						{
							// Values that fail the cell's own validation are skipped without a
							// message, so a non-required attribute keeps its earlier value.
							if(uiVal != null) 
							{
								if(cGridControl.GetCell(nRow, nCol).ValidateCellValue())
								{
									attributeObj.setAttributeValue(uiVal);								
								}
							}
						}

						// The row moves only for rendered attributes, so it keeps in step with the
						// rows ShowPage built.
						nRow ++;
					}
				}
			
				// The same list object, now edited, is stored back on the category.
				m_CatDataObj[nPage].setAttributes(aryAttrObjs);

				return true;
				
			}
			catch(Exception e)
			{
				System.Windows.Forms.MessageBox.Show(this, e.Message, this.Text, MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
				return false;
				
			}
		}
		
		/// <summary>
		/// Starts the wait bar's animation on a new thread and centers the bar in the client area;
		/// SetWaitEnd stops it.
		/// </summary>
		public void CreateWaitBar()
		{
			m_objWait = new Talvato.GridCtrl.CWaitThread(WaitBar,this.Size);
			System.Threading.Thread oThread = new System.Threading.Thread(new System.Threading.ThreadStart(m_objWait.ThreadProc));
			this.WaitBar.Location = new Point((this.ClientRectangle.Left + this.ClientRectangle.Width/2) - this.WaitBar.ClientRectangle.Width/2 ,
											  (this.ClientRectangle.Top + this.ClientRectangle.Height/2) - this.WaitBar.ClientRectangle.Height/2);
							
			oThread.Start();
		}

				
		/// <summary>
		/// Ends the waiting state once the category data has arrived: stops the animation, swaps
		/// the header to the request message, shows the footer and Next, and draws the current
		/// page. It reads m_objResMgr, so ConflictForm_Load must have run first.
		/// </summary>
		public void SetWaitEnd()
		{
			
			if(m_objWait != null)
			{
				// Clearing Wait tells the worker thread to stop; the reference is dropped so a
				// second call does nothing here.
				m_objWait.Wait = false;
				m_objWait = null;
			}

			if(Path.GetExtension(m_strFilePath).Length == 0) 
			{
				m_lblGuid.Text = String.Format(FINAL_MSG, FOLDER);
			}
			else 
			{
				m_lblGuid.Text = String.Format(FINAL_MSG, DOCUMENT);				
			}

			m_lblQuickInfo.Show();
			
			this.m_oLabelRequired.Show();	
			this.m_oLabelRequired.Text = m_objResMgr.GetString("BOTTOM_MSG_REQUIRED");
			
			m_lblQuickInfo.Text = String.Format(BOTTOM_MSG, m_nPage + 1, m_nPageCount + 1);
			
			// With one category, m_nPageCount and m_nPage are both 0, so Next is labeled Finish at
			// once.
			if(m_nPageCount == m_nPage) 
			{
				ShowHideButtons(true,ref m_btnNext);
				m_btnNext.Text = m_objResMgr.GetString("RC_BTN_FINISH");
				
			}
			else 
			{
				ShowHideButtons(true,ref m_btnNext);
			}

			cGridControl.Initialize();
			ShowPage(m_nPage);
		}
		
		private void ShowHideButtons(bool bShow,ref System.Windows.Forms.Button oButton)
		{
			if(bShow) 
			{
				oButton.Show();
			}
			else 
			{
				oButton.Hide();
			}
		}
		
		/// <summary>
		/// Takes the categories to edit and switches the dialog from waiting to editing; a null
		/// array throws inside and is reported in a message box.
		/// </summary>
		public void SetCategoryConflictData(ref GarsaVik.DataProvider.Data.MetadataDataObject[]  catDataObj)
		{
			try
			{
				m_CatDataObj = catDataObj;
				// One category gives 0, the last valid page index.
				m_nPageCount = m_CatDataObj.Length - 1;
				SetWaitEnd();
			}
			catch(Exception e)
			{
				System.Windows.Forms.MessageBox.Show(this, e.Message, this.Text, MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
				return;

			}	
		}

		public int RetCode
		{
			get
			{
				return(m_nErrorRet);			
			}
			set
			{
				m_nErrorRet = value;
			}

		}
		/// <summary>
		/// Decides whether an attribute gets a grid row. A hidden attribute needs prompt or
		/// required to be shown. One that may not be prompted is shown only when it is required and
		/// has no effective default. For example, required, not promptable and with a default gives
		/// false, while promptable gives true.
		/// </summary>
		private bool CanRenderAttribute(ref GarsaVik.DataProvider.Data.AttributeDataObject attrObj) 
		{
			bool bMayPrompt = attrObj.isEffectivePrompt();
			bool bMayRequire = attrObj.isEffectiveRequired();

			if(attrObj.isHidden() && !bMayPrompt && !bMayRequire) 
			{
				// should not display this attribute to the user
				return false;
			}
			
			object effectiveDefault = attrObj.getAttributeEffectiveDefault();
				// if it is not possible to ask the user
			if(!bMayPrompt) 
			{
				// and no input is needed from the user
				if(!bMayRequire || effectiveDefault != null) 
				{
					// do not show
					return false;
				}
			}
			
			return true;
		}

		private void MetadataConflictForm_HelpRequested(object sender, System.Windows.Forms.HelpEventArgs hlpevent)
		{
			Talvato.GridCtrl.RegUtil.ShowHelpFile(this.Handle, "metadata.htm");				
		}

		/// <summary>
		/// Each time the form is activated it is made topmost and brought to the front again.
		/// </summary>
		private void MetadataConflictForm_Activated(object sender, System.EventArgs e)
		{
			Talvato.GridCtrl.WindowOp winOp = new Talvato.GridCtrl.WindowOp(this.Handle);
			winOp.SetTopMostWindow();
			winOp.ActivateWindow();
		}
		
		/// <summary>
		/// When the installed layout is right-to-left, the form mirrors itself and sets RightToLeft
		/// before its window is created.
		/// </summary>
		protected override CreateParams CreateParams 
		{
			get
			{
				CreateParams cp = base.CreateParams;

				if(Talvato.GridCtrl.RegUtil.IsLayoutRTL())
				{
					this.RightToLeft = RightToLeft.Yes;
					cp.ExStyle = cp.ExStyle | WS_EX_LAYOUTRTL | WS_EX_NOINHERITLAYOUT;
				}

				return cp;
			}
		}
	}
}
