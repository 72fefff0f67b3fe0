/*
 * Shows a dialog where the user supplies values for workflow attributes on a document or folder,
 * then writes those values back into the workflow data. The constructor picks the path to show.
 * Form load loads localized strings, shows a wait bar on its own thread and signals the init
 * event. A later call to SetWorkFlowConflictData stores the attributes, stops the wait bar and
 * builds the grid in ShowPage. Submit validates each grid row in SetAttributeValue and copies it
 * into its attribute, and RetCode tells the caller whether the user submitted or cancelled.
 * ShowPage, SetAttributeValue and FindUser_Click walk the attribute list in the same order and
 * skip the same attributes, so a grid row number always maps to the same attribute.
 */
using System;
using System.IO;
using System.Drawing;
using System.Collections;
using System.Reflection;
using System.Resources;
using System.Threading;
using System.Windows.Forms;
using System.ComponentModel;
using GarsaVik;
using GarsaVik.DataProvider.Data;
using TalveRa.DataStructures;

namespace Talvato.SourceFiles
{
	/// <summary>
	/// Modal dialog whose outcome is read through RetCode after it closes; it starts as
	/// user-cancelled and becomes success only after a submit that passes validation.
	/// </summary>
	public class WorkflowConflictForm : System.Windows.Forms.Form
	{
        
		#region members
		
		private System.Windows.Forms.GroupBox groupBox2;
		/// <summary>
		/// Grid column headers. The first two are replaced by localized text on load; the blank
		/// third one sits over the column that holds the search buttons.
		/// </summary>
		private string[] m_strHeaders = new string[3] {"Attribute Name","Value",""};
		private System.Windows.Forms.Button cancel;
		private ProgressCtrl WaitBar;
		private System.Windows.Forms.Button m_btnNext;
		/// <summary>
		/// Wait-bar worker started in CreateWaitBar; it is stopped and cleared in SetWaitEnd, so it
		/// is non-null only while the form shows its waiting state.
		/// </summary>
		private Talvato.GridCtrl.CWaitThread m_objWait = null;
		private ResourceManager m_objResMgr = null;
		/// <summary>
		/// Attribute source for the grid. It stays null until SetWorkFlowConflictData runs, and
		/// ShowPage returns early while it is null.
		/// </summary>
		private WorkflowDataObject m_objWorkflow = null;
		private CContext m_objCtx = null;
        /// <summary>
        /// Event handed in by the caller and set once when loading finishes, whether loading
        /// succeeds or throws.
        /// </summary>
        protected System.Threading.ManualResetEvent m_oInitialized = null;
        protected SessionCtx m_oSessionctx = null;
		/// <summary>
		/// Path of the item the dialog is about. Whether it has a file extension decides between
		/// the folder and document wording and icon.
		/// </summary>
		private string m_strFilePath = "";
		
		#region Display Strings
		
		/// <summary>
		/// English defaults used until the resource file replaces them on load; the {0} slot takes
		/// the FOLDER or DOCUMENT word.
		/// </summary>
		private string INITIAL_MSG = "Fetching Workflow conflict information for the following {0}:";
		private string FINAL_MSG = "You must provide additional information for the following {0}:";
		private string DOCUMENT = "document";
		private string FOLDER = "folder";
		private string TOOLTIP_NUMERIC = "Numeric";
		private string TOOLTIP_STRING = "String";
		private string	TOOLTIP_USER = "User";
		private string	TOOLTIP_BOOL = "Bool";
		private string	TOOLTIP_DATE ="Date";
		private string	TOOLTIP_PATH ="Path";
		private string	MSGBOX_ERROR_MSG ="Enter a valid value for: {0}";
        
        /// <summary>
        /// These five labels are static, so loading any instance of the form overwrites them for
        /// every instance. GetDisplayName maps internal attribute names to them.
        /// </summary>
        public static string OD_IFS_ECM_WORKFLOW_JUSTIFICATION = "Justification";
		public static string OD_IFS_REQUEST_TIMEOUT = "Request Timeout";
		public static string OD_IFS_RESPONDER_TIMEOUT = "Escalation Period";
		public static string OD_IFS_ECM_WORKFLOW_MINYESVOTES = "Minimum approvals to approve";
		public static string OD_IFS_ECM_WORKFLOW_MINNOVOTES = "Minimum rejections to reject";


        #endregion
		 private System.Windows.Forms.Label m_lblGuid;
		 private Talvato.GridCtrl.CGridControl cGridControl;
		 private System.Windows.Forms.Label m_lbInstruction;
		 private System.Windows.Forms.PictureBox pictureBox1;
		 private SelectUsers m_oSearchUsers = null;
		 private System.Windows.Forms.FolderBrowserDialog m_oFolderBrowserDialog;
		 private System.Windows.Forms.Label m_oLabelRequired;
		 private System.Windows.Forms.PictureBox m_oDocIcon;
		 private System.Windows.Forms.TextBox m_oPath;
        private System.Windows.Forms.GroupBox groupBox3;
        /// <summary>
        /// Return codes reported through RetCode; the user picker's RetCode is compared against the
        /// same cancel value.
        /// </summary>
        private const int WF_RET_SUCCESS = 25000;
        private const int WF_RET_USER_CANCELLED = 25002;
		private int m_nErrorRet = WF_RET_USER_CANCELLED;
        private const int WS_EX_LAYOUTRTL		= 0x400000; // Right to left mirroring
        private const int WS_EX_NOINHERITLAYOUT = 0x100000; // Disable inheritence of mirroring by children
        private const int WM_CLOSE = 0x0010;
		#endregion
        private System.ComponentModel.Container components = null;
		
		
		 /// <summary>
		 /// Result read by the caller after the dialog closes: WF_RET_SUCCESS after a validated
		 /// submit, otherwise WF_RET_USER_CANCELLED.
		 /// </summary>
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


		#region Constructor
        /// <summary>
        /// Keeps the init event, the context and the session context. The context is passed by
        /// reference to the user picker and to attribute validation.
        /// </summary>
        public WorkflowConflictForm(ref System.Threading.ManualResetEvent oInitEvent, ref CContext cContext,ref SessionCtx ctx)
		{
		
			//
			// Required for Windows Form Designer support
			//
			
			InitializeComponent();
            cGridControl.Dock = DockStyle.None;
			m_oInitialized = oInitEvent;
			m_objCtx = cContext;
			m_oSessionctx = ctx;
			// A copy or move shows the destination path, because that is where the item ends up;
			// every other operation shows the source path.
			if(m_oSessionctx.OPERATION.CompareTo(OPERATIONS.MOVE.ToString()) == 0 || m_oSessionctx.OPERATION.CompareTo(OPERATIONS.COPY.ToString()) == 0) // copy or move operation
			{
				m_strFilePath = m_oSessionctx.DSTUIPATH;
			}
			else
			{
				m_strFilePath = m_oSessionctx.SRCUIPATH;
			}
		
			// Closing the window by any route other than Submit leaves this cancel code in place.
			RetCode = WF_RET_USER_CANCELLED;


		}

		#endregion

		/// <summary>
		/// Disposes the designer component container, then lets the base form dispose its controls.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if(disposing)
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(WorkflowConflictForm));
            this.m_lblGuid = new System.Windows.Forms.Label();
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.cancel = new System.Windows.Forms.Button();
            this.m_btnNext = new System.Windows.Forms.Button();
            this.m_lbInstruction = new System.Windows.Forms.Label();
            this.pictureBox1 = new System.Windows.Forms.PictureBox();
            this.WaitBar = new Talvato.SourceFiles.ProgressCtrl();
            this.cGridControl = new Talvato.GridCtrl.CGridControl();
            this.m_oFolderBrowserDialog = new System.Windows.Forms.FolderBrowserDialog();
            this.m_oLabelRequired = new System.Windows.Forms.Label();
            this.m_oDocIcon = new System.Windows.Forms.PictureBox();
            this.m_oPath = new System.Windows.Forms.TextBox();
            this.groupBox3 = new System.Windows.Forms.GroupBox();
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
            this.m_lblGuid.Size = new System.Drawing.Size(536, 16);
            this.m_lblGuid.TabIndex = 8;
            this.m_lblGuid.Text = "Here a short message will  be displayed";
            // 
            // groupBox2
            // 
            this.groupBox2.BackColor = System.Drawing.SystemColors.Control;
            this.groupBox2.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.groupBox2.Location = new System.Drawing.Point(-8, 360);
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.Size = new System.Drawing.Size(592, 8);
            this.groupBox2.TabIndex = 4;
            this.groupBox2.TabStop = false;
            // 
            // cancel
            // 
            this.cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.cancel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.cancel.Location = new System.Drawing.Point(428, 376);
            this.cancel.Name = "cancel";
            this.cancel.Size = new System.Drawing.Size(128, 24);
            this.cancel.TabIndex = 2;
            this.cancel.Text = "&Cancel";
            this.cancel.Click += new System.EventHandler(this.cancel_Click);
            // 
            // m_btnNext
            // 
            this.m_btnNext.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.m_btnNext.Location = new System.Drawing.Point(292, 376);
            this.m_btnNext.Name = "m_btnNext";
            this.m_btnNext.Size = new System.Drawing.Size(128, 24);
            this.m_btnNext.TabIndex = 1;
            this.m_btnNext.Text = "&Submit";
            this.m_btnNext.Click +=new System.EventHandler(Submit);
            // 
            // m_lbInstruction
            // 
            this.m_lbInstruction.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.m_lbInstruction.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.m_lbInstruction.Location = new System.Drawing.Point(16, 72);
            this.m_lbInstruction.Name = "m_lbInstruction";
            this.m_lbInstruction.Size = new System.Drawing.Size(544, 24);
            this.m_lbInstruction.TabIndex = 6;
            this.m_lbInstruction.Text = "Enter Parameter values";
            this.m_lbInstruction.Visible = false;
            // 
            // pictureBox1
            // 
            this.pictureBox1.Image = ((System.Drawing.Image)(resources.GetObject("pictureBox1.Image")));
            this.pictureBox1.Location = new System.Drawing.Point(8, 0);
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.Size = new System.Drawing.Size(24, 24);
            this.pictureBox1.TabIndex = 9;
            this.pictureBox1.TabStop = false;
            // 
            // WaitBar
            // 
            this.WaitBar.Location = new System.Drawing.Point(177, 196);
            this.WaitBar.Maximum = 100;
            this.WaitBar.Minimum = 0;
            this.WaitBar.Name = "WaitBar";
            this.WaitBar.ProgressBarColor = System.Drawing.Color.Blue;
            this.WaitBar.Size = new System.Drawing.Size(216, 17);
            this.WaitBar.TabIndex = 5;
            this.WaitBar.Value = 0;
            // 
            // cGridControl
            // 
            this.cGridControl.BackColor = System.Drawing.SystemColors.Control;
            this.cGridControl.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cGridControl.GridLine = Talvato.GridCtrl.CGridControl.GridLineStyle.Both;
            this.cGridControl.GridLineColor = System.Drawing.Color.CornflowerBlue;
            this.cGridControl.GridOpacity = 100;
            this.cGridControl.HeaderColor = System.Drawing.Color.LightGray;
            this.cGridControl.HeaderFont = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cGridControl.Location = new System.Drawing.Point(16, 96);
            this.cGridControl.LockUpdates = false;
            this.cGridControl.Name = "cGridControl";
            this.cGridControl.SelectionMode = Talvato.GridCtrl.CGridControl.SelectionModeType.CellSelect;
            this.cGridControl.Size = new System.Drawing.Size(544, 224);
            this.cGridControl.TabIndex = 0;
            this.cGridControl.ToolTips = true;
            // 
            // m_oLabelRequired
            // 
            this.m_oLabelRequired.Location = new System.Drawing.Point(16, 336);
            this.m_oLabelRequired.Name = "m_oLabelRequired";
            this.m_oLabelRequired.Size = new System.Drawing.Size(360, 23);
            this.m_oLabelRequired.TabIndex = 0;
            this.m_oLabelRequired.Text = "* Required";
            this.m_oLabelRequired.Visible = false;
            // 
            // m_oDocIcon
            // 
            this.m_oDocIcon.Location = new System.Drawing.Point(40, 24);
            this.m_oDocIcon.Name = "m_oDocIcon";
            this.m_oDocIcon.Size = new System.Drawing.Size(24, 32);
            this.m_oDocIcon.TabIndex = 10;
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
            this.m_oPath.Size = new System.Drawing.Size(504, 32);
            this.m_oPath.TabIndex = 11;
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
            this.groupBox3.TabIndex = 4;
            this.groupBox3.TabStop = false;
            // 
            // WorkflowConflictForm
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.BackColor = System.Drawing.SystemColors.Control;
            this.CancelButton = this.cancel;
            this.ClientSize = new System.Drawing.Size(570, 408);
            this.Controls.Add(this.m_oPath);
            this.Controls.Add(this.m_oDocIcon);
            this.Controls.Add(this.m_oLabelRequired);
            this.Controls.Add(this.pictureBox1);
            this.Controls.Add(this.m_lbInstruction);
            this.Controls.Add(this.cancel);
            this.Controls.Add(this.m_lblGuid);
            this.Controls.Add(this.groupBox2);
            this.Controls.Add(this.m_btnNext);
            this.Controls.Add(this.WaitBar);
            this.Controls.Add(this.cGridControl);
            this.Controls.Add(this.groupBox3);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.Name = "WorkflowConflictForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "WebCenter Desktop: Content - Workflow Attributes";
            this.Activated += new System.EventHandler(this.WorkflowConflictForm_Activated);
            this.Load += new System.EventHandler(this.LoadWorkflowForm);
            this.HelpRequested += new System.Windows.Forms.HelpEventHandler(this.WorkflowConflictForm_HelpRequested);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_oDocIcon)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

		}
		#endregion
		

		#region Events and Event Handlers
		/// <summary>
		/// Marks the dialog as cancelled before closing, so the caller does not take a value stored
		/// earlier.
		/// </summary>
		private void cancel_Click(object sender, System.EventArgs e) 
		{
			RetCode = WF_RET_USER_CANCELLED;
			Close();
		}
		
		/// <summary>
		/// Validates and stores every shown attribute and closes with success. A failed validation
		/// leaves the dialog open with its error already shown.
		/// </summary>
		private void Submit(object sender, System.EventArgs e) 
		{
			// The wait cursor acts as a re-entry guard: a second click while a submit is running
			// does nothing.
			if(this.Cursor == System.Windows.Forms.Cursors.WaitCursor) 
			{
				return;
			}
			
			Cursor prevCursor = this.Cursor;
			this.Cursor = System.Windows.Forms.Cursors.WaitCursor;
			
			// SetAttributeValue shows its own message and scrolls to the bad cell, so here the
			// cursor only has to be restored.
			if(SetAttributeValue(true) == false) 
			{
				this.Cursor = prevCursor;
				return;
			}
			
			RetCode = WF_RET_SUCCESS;
			
			this.Cursor = prevCursor;			
			Close();
		}
		
		
		
		/// <summary>
		/// Opens the user picker for the USER row whose search button was clicked and puts the
		/// chosen user into that row's value cell.
		/// </summary>
		private void FindUser_Click(object sender, System.EventArgs e) 
		{
			// The button's tag holds its row in the upper 16 bits, as in MetadataConflictForm.
			uint nRowCol = (uint)((System.Windows.Forms.Button)sender).Tag;
			// Only the row is read from the tag; the user name always goes into value column 1,
			// the column left of the button.
			int nRow = (int)((nRowCol & 0xFFFF0000) >> 16);
			m_oSearchUsers = new SelectUsers(ref m_objCtx);
			
			if(m_oSearchUsers != null) 
			{
				// open in modal mode
				m_oSearchUsers.ShowDialog(this);
                // Any code other than the cancel value counts as a confirmed pick.
                if (m_oSearchUsers.RetCode != WF_RET_USER_CANCELLED) // true if OK pressed
				{
					// Update the User name field					
					ArrayList attributeArr = m_objWorkflow.getAttributes();
					if(attributeArr == null || attributeArr.Count < 0)
					{
						return;
					}
					
					IEnumerator iEnum = attributeArr.GetEnumerator();
					
					// Grid rows start at 1 because row 0 holds the headers; j stays at 1, the
					// value column.
					int i = 1, j = 1;
					
					while(iEnum.MoveNext())
					{
						WorkflowAttributeDataObject attributeObj = (WorkflowAttributeDataObject) iEnum.Current;
						
						// Skipped attributes have no grid row, so i must not advance for them;
						// otherwise it would drift away from the row numbers ShowPage assigned.
						if(!CanRenderAttribute(ref attributeObj))
						{
							continue;
						}
                        // Only the row whose button was clicked gets the picked user. Both the
                        // stored value and any live edit box are set so the text shows at once.
                        if (i == nRow && attributeObj.getAttributeType() == (int)CAttributeData.SEAB_GVT_CVT_META_TYPES.USER && cGridControl.GetCell(i, j).CtrlType == Talvato.GridCtrl.CCell.CTRLTYPE.EDITSTRCTRL)
						{
							cGridControl.GetCell(i, j).Value = m_oSearchUsers.User;
							if(cGridControl.GetCell(i, j).TextCtrl != null)
							{
								cGridControl.GetCell(i, j).TextCtrl.Text = m_oSearchUsers.User;
							}
						}
					    // Counts only rendered attributes, so i tracks the grid row of the current
					    // attribute.
					    i++;
					}
				}
				m_oSearchUsers = null;
			}
		}
		
		/// <summary>
		/// Lets the user pick a folder for the path parameter whose button was clicked; the value
		/// cell left of the button gets the chosen path.
		/// </summary>
		private void Browse_Click(object sender, System.EventArgs e) 
		{
			// The tag packs the row into the upper 16 bits and the button's column into the lower
			// 16 bits; for example 0x20002 gives row 2, column 2.
			uint nRowCol = (uint)((System.Windows.Forms.Button)sender).Tag;
			int nRow = (int)((nRowCol & 0xFFFF0000) >> 16);
			// Minus one points at the value cell left of the button, so column 2 becomes column 1.
			int nCol = (int)((nRowCol & 0x0000FFFF) - 1);

			if(m_oFolderBrowserDialog.ShowDialog(this) == DialogResult.OK)
			{
				cGridControl.GetCell(nRow, nCol).Value = m_oFolderBrowserDialog.SelectedPath;
				if(cGridControl.GetCell(nRow, nCol).TextCtrl != null)
				{
					cGridControl.GetCell(nRow, nCol).TextCtrl.Text = m_oFolderBrowserDialog.SelectedPath;
				}
			}
		}
		
		
		
		private void Help_Click(object sender, System.EventArgs e) 
		{
			Talvato.GridCtrl.RegUtil.ShowHelpFile(this.Handle, "workflow.htm");
		}
		
		// called after form load
		private void LoadWorkflowForm(object sender, System.EventArgs e) 
		{
			// Records whether the init event was already set, so the catch block does not set it a
			// second time.
			bool bInit  = false;
			try
			{
				// Mirrors the form when the installed layout is right to left; CreateParams
				// applies the matching window styles.
				if(Talvato.GridCtrl.RegUtil.IsLayoutRTL())
				{
					this.RightToLeft = RightToLeft.Yes;
				}
				//added to resolve problems with dialog popping up behind the main container
                TopLevel = true;
				//Get the resource strings
				System.Reflection.Assembly thisExe;
				// The resource files are looked up next to this assembly's file, so its location
				// has to be known.
				thisExe = System.Reflection.Assembly.GetExecutingAssembly();
				// The resource base name is "talvato." plus the installed language, so "de" gives
				// "talvato.de". Only "en" or "EN" becomes "talvato.en-US". The files are looked up in the
				// folder of this assembly.
				String strResourceName = String.Format(Talvato.GridCtrl.Macro.RESOURCE_NAME, Talvato.GridCtrl.RegUtil.GetInstalledLanguage());
				
				//Appending the United States identifier to make it region specific
				if(Talvato.GridCtrl.RegUtil.GetInstalledLanguage() == "en" || Talvato.GridCtrl.RegUtil.GetInstalledLanguage() == "EN")
					strResourceName +="-US";

                // A null type means the manager reads plain .resources files from disk instead of
                // embedded resources.
                m_objResMgr = ResourceManager.CreateFileBasedResourceManager(strResourceName, Path.GetDirectoryName(thisExe.Location), null);
				
                // Any exception from here on skips the rest of this block, including the icon and
                // the wait bar. A missing key is one cause, because GetString then returns null.
                // Strings not yet read keep their English defaults, and the catch still hides
                // Submit and signals the init event.
                this.Text = m_objResMgr.GetString("WF_FORM_TITLE").Replace("Contoso Drive", "Contoso WebCenter Content");
				cancel.Text		= m_objResMgr.GetString("WF_BTN_CANCEL");
				m_btnNext.Text	= m_objResMgr.GetString("WF_BTN_SUBMIT");
				
				m_strHeaders[0] = m_objResMgr.GetString("WF_GRID_HEADER_ATTRIB_NAME");
				m_strHeaders[1] = m_objResMgr.GetString("WF_GRID_HEADERHEADERWF_ATTRIB_VALUE");
				
				INITIAL_MSG = m_objResMgr.GetString("WF_HEADER_INITIAL_MSG");
				FINAL_MSG = m_objResMgr.GetString("WF_HEADER_FINAL_MSG");
				DOCUMENT = m_objResMgr.GetString("HEADER_DOCUMENT");
				FOLDER = m_objResMgr.GetString("HEADER_FOLDER");
				TOOLTIP_NUMERIC = m_objResMgr.GetString("TOOLTIP_NUMERIC");
				TOOLTIP_STRING = m_objResMgr.GetString("TOOLTIP_STRING");
				TOOLTIP_USER = m_objResMgr.GetString("TOOLTIP_USER");
				TOOLTIP_BOOL = m_objResMgr.GetString("TOOLTIP_BOOL");
				TOOLTIP_DATE = m_objResMgr.GetString("TOOLTIP_DATE");
				TOOLTIP_PATH = m_objResMgr.GetString("TOOLTIP_PATH");
				OD_IFS_ECM_WORKFLOW_JUSTIFICATION = m_objResMgr.GetString("WF_JUSTIFICATION");
				OD_IFS_REQUEST_TIMEOUT = m_objResMgr.GetString("WF_REQUEST_TIMEOUT");
				OD_IFS_RESPONDER_TIMEOUT = m_objResMgr.GetString("WF_RESPONDER_TIMEOUT");
				OD_IFS_ECM_WORKFLOW_MINYESVOTES = m_objResMgr.GetString("WF_MINYESVOTES");
				OD_IFS_ECM_WORKFLOW_MINNOVOTES = m_objResMgr.GetString("WF_MINNOVOTES");
				MSGBOX_ERROR_MSG = m_objResMgr.GetString("RC_MSGBOX_ERROR_MSG");
				
				//Draw icon
                // Slashes become backslashes for the shell icon lookup and for the path shown.
                m_strFilePath = m_strFilePath.Replace('/', '\\');
                // The icon and the path text are filled only when the context has a service name;
                // otherwise the path box keeps its designer text.
                if (m_objCtx.SERVICENAME != null)
				{
					try
					{
						IntPtr iconNativeHandle = IntPtr.Zero;
						// A path without an extension is treated as a folder, for example
						// "\docs\reports", while "\docs\a.txt" is treated as a file.
						if(Path.GetExtension(m_strFilePath).Length == 0)
						{
							iconNativeHandle = Talvato.GridCtrl.ExtractImage.GetImage(m_strFilePath,Talvato.GridCtrl.ExtractImage.FileType.TYPE_FOLDER);
						}
						else
						{
							iconNativeHandle = Talvato.GridCtrl.ExtractImage.GetImage(m_strFilePath,Talvato.GridCtrl.ExtractImage.FileType.TYPE_FILE);
						}
						
						
						// The native handle is released once the bitmap has been made from it. A
						// zero handle means no icon was found, and the icon box stays empty.
						if(iconNativeHandle != new System.IntPtr(0))
						{
							m_oDocIcon.Image = Bitmap.FromHicon(iconNativeHandle);
							//Free Native memory
							Talvato.GridCtrl.ExtractImage.DestroyImage(iconNativeHandle);
						}
						m_oPath.Text = m_strFilePath;
					}
					catch(Exception iconEx)
					{
						String sEx = iconEx.Message.ToString();
					}
				}
							
			
				// Same extension test as for the icon: no extension gives the folder wording, any
				// extension gives the document wording.
				if(Path.GetExtension(m_strFilePath).Length == 0)
				{
					m_lblGuid.Text = string.Format(INITIAL_MSG, FOLDER);
				}
				else
				{
					m_lblGuid.Text = string.Format(INITIAL_MSG, DOCUMENT);
				}
				
				// Submit stays hidden until SetWaitEnd has stored the workflow data, so
				// SetAttributeValue cannot run before m_objWorkflow is set.
				m_btnNext.Hide();

				// Starts the animated wait bar on its own thread while the caller gathers the
				// workflow data.
				CreateWaitBar();
				// Signals that the form is loaded and ready to receive SetWorkFlowConflictData.
				if(m_oInitialized != null)
				{
					m_oInitialized.Set();
					bInit = true;
				}
			}
			catch(Exception ex)
			{
				m_btnNext.Hide();
				// Still signals on failure, so a caller waiting on the event is not left blocked.
				if(m_oInitialized != null && !bInit)	
				{
					m_oInitialized.Set();
				}
				string sEx = ex.Message;
				
			}
		}
		
		
		/// <summary>
		/// Callback for EnumWindows: sends WM_CLOSE to each top-level window whose parent is this
		/// form. Returning 1 keeps the enumeration going.
		/// </summary>
		public int EnumWindowsCallBackProc(int nWnd, int lParam)
		{
			IntPtr hWnd = new IntPtr(nWnd);
			int hParentWnd = Talvato.GridCtrl.Win32Calls.GetParent(hWnd);
			if((int) this.Handle == hParentWnd)
			{
				Talvato.GridCtrl.Win32Calls.SendMessage(hWnd, WM_CLOSE, IntPtr.Zero, IntPtr.Zero);
			}
			return 1;
		}
		
		/// <summary>
		/// Before the form handles WM_CLOSE, it closes its own child windows and an open user
		/// picker, so no dialog of its own stays open after it closes.
		/// </summary>
		protected override void WndProc(ref Message msg)
		{
			if (msg.Msg == WM_CLOSE) 
			{
				// The delegate is passed straight to native code and is used only during this
				// call.
				Talvato.GridCtrl.Win32Calls.EnumWindows(new EnumWindowsDelegate(this.EnumWindowsCallBackProc),0);
				if(m_oSearchUsers != null) 
				{
					Talvato.GridCtrl.Win32Calls.SendMessage(m_oSearchUsers.Handle, WM_CLOSE, IntPtr.Zero, IntPtr.Zero);
				}
			}
			base.WndProc(ref msg);
		}
		
		#endregion
		#region Application logic		
		
		
		public delegate int EnumWindowsDelegate(int hWnd, int lParam);
		
		/// <summary>
		/// Returns the localized label for the five known workflow attribute names; any other name
		/// is shown unchanged, for example "IFS_REQUEST_TIMEOUT" becomes "Request Timeout" and
		/// "MyField" stays "MyField".
		/// </summary>
		private string GetDisplayName(string strName)
		{
			string strRet = strName;
			switch(strName)
			{
				case "IFS_ECM_WORKFLOW_JUSTIFICATION":
					strRet = OD_IFS_ECM_WORKFLOW_JUSTIFICATION;
					break;
				case "IFS_REQUEST_TIMEOUT":
					strRet = OD_IFS_REQUEST_TIMEOUT;
					break;
				case "IFS_RESPONDER_TIMEOUT":
					strRet = OD_IFS_RESPONDER_TIMEOUT;
					break;
				case "IFS_ECM_WORKFLOW_MINYESVOTES":
					strRet = OD_IFS_ECM_WORKFLOW_MINYESVOTES;
					break;
				case "IFS_ECM_WORKFLOW_MINNOVOTES":
					strRet = OD_IFS_ECM_WORKFLOW_MINNOVOTES;
					break;

			}
			return strRet;
		}
		
		/// <summary>
		/// Walks the rendered attributes in grid order, validates each value cell and stores it in
		/// its attribute. It stops at the first bad row with an error message. Attributes before
		/// the bad one have already been updated at that point.
		/// </summary>
		private bool SetAttributeValue(bool bValidate) 
		{
			ArrayList attributeArr = m_objWorkflow.getAttributes();

			if(attributeArr == null || attributeArr.Count < 0) 
			{
                return false;
			}
			
			IEnumerator iEnum = attributeArr.GetEnumerator();
			
			// Row 1 is the first attribute row below the header; j is the value column.
			int i = 1, j = 1;
			
			while(iEnum.MoveNext()) 
			{
				WorkflowAttributeDataObject attributeObj = (WorkflowAttributeDataObject) iEnum.Current;
	
				// Skips the same attributes ShowPage skipped, so i stays aligned with the grid
				// rows.
				if(attributeObj == null || !CanRenderAttribute(ref attributeObj)) 
				{
					continue;
				}
				
				// A required attribute must pass the cell's own check first; the error names the
				// attribute by its display label.
				if(attributeObj.isRequired() == true && cGridControl.GetCell(i,j).ValidateCellValue() == false)
				{
					MessageBox.Show(this, string.Format(MSGBOX_ERROR_MSG,GetDisplayName(attributeObj.getAttributeName()) ), this.Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
					cGridControl.EnsureVisible(cGridControl.GetCell(i,j));

					return false;
				}
				
				object oValue = cGridControl.GetCell(i,j).Value;

                // The combo shows localized true and false text, which is turned back into the
                // "True" and "False" strings stored on the attribute. Any other text passes
                // through as is.
                if (attributeObj.getAttributeType() == (int)CAttributeData.SEAB_GVT_CVT_META_TYPES.BOOLEAN)
				{
					if(oValue.ToString() == m_objResMgr.GetString("CBO_TRUE"))
					{
						oValue = "True";
					}
					else if(oValue.ToString() == m_objResMgr.GetString("CBO_FALSE"))
					{
						oValue = "False";
					}
				}
				
				if(oValue != null) 
				{
                    // An interval is stored as number and unit in one string: the number is joined
                    // with a space to the unit combo's value in the next column, for example 5 and
                    // Hours give "5 Hours". ShowPage splits that string the same way.
                    if (attributeObj.getAttributeType() == (int)(CAttributeData.SEAB_GVT_CVT_META_TYPES.HOURS) && cGridControl.GetCell(i, j).CtrlType == Talvato.GridCtrl.CCell.CTRLTYPE.EDITINTCTRL)
					{
						oValue = oValue.ToString() + " ";
						oValue = oValue.ToString() + cGridControl.GetCell(i, j+1).Value.ToString();
					}

					// The attribute checks the value against the context; on failure, focus and
					// scrolling go to the offending cell.
					if(attributeObj.validateAttributeValue(ref m_objCtx, oValue) == false) 
					{
						cGridControl.GetCell(i, j).SetFocus();
						MessageBox.Show(this, string.Format(MSGBOX_ERROR_MSG,GetDisplayName(attributeObj.getAttributeName()) ), this.Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
						cGridControl.EnsureVisible(cGridControl.GetCell(i,j));
						return false;
					}
					else 
					{
						// Only values that pass both checks are written back; a null value leaves
						// the attribute unchanged.
						attributeObj.setAttributeValue(oValue);
					}
				}
				
				i++;
			}

            return true;
		}
		
		#region GUI controls functions
		
		/// <summary>
		/// The bar is sized from the form, and the worker thread runs CWaitThread.ThreadProc until
		/// SetWaitEnd clears its Wait flag.
		/// </summary>
		public void CreateWaitBar()
		{
			m_objWait = new Talvato.GridCtrl.CWaitThread(WaitBar, this.Size);
			Thread oThread = new Thread(new ThreadStart(m_objWait.ThreadProc));
			
			// Move the progress bar to the center of the form
			WaitBar.Location = new Point(this.ClientRectangle.Left + this.ClientRectangle.Width/2 - WaitBar.ClientRectangle.Width/2, 
				this.ClientRectangle.Top + this.ClientRectangle.Height/2 - WaitBar.ClientRectangle.Height/2);
			
			// The bar is centred before the thread starts. With a 570 by 408 client area and a bar
			// whose client area is its full 216 by 17, the centre gives 285 - 108 = 177 and 204 -
			// 8 = 196.
			oThread.Start();
		}
		
		/// <summary>
		/// Ends the waiting state: it stops the wait thread, switches to the final message, shows
		/// the instruction, required note and Submit, and builds the grid. m_objWorkflow must
		/// already be set when this runs.
		/// </summary>
		public void SetWaitEnd()
		{
			if(m_objWait != null)
			{
				m_objWait.Wait = false;
				m_objWait = null;
			}
			
			// Same folder-or-document choice as on load, using the final message text.
			if(Path.GetExtension(m_strFilePath).Length == 0)
			{
				m_lblGuid.Text = string.Format(FINAL_MSG, FOLDER);
			}
			else
			{
				m_lblGuid.Text = string.Format(FINAL_MSG, DOCUMENT);
			}
			
			m_lbInstruction.Show();
			m_oLabelRequired.Show();
			m_oLabelRequired.Text = m_objResMgr.GetString("BOTTOM_MSG_REQUIRED");
			m_btnNext.Show();
			m_lbInstruction.Text = m_objResMgr.GetString("WF_ENTER_MSG");

			// The grid is reset before ShowPage adds rows and columns.
			cGridControl.Initialize();
			ShowPage();
		}


		/// <summary>
		/// Entry point for the caller once the workflow data is ready. Keeps the data and then
		/// builds the page, so the order of these two calls matters.
		/// </summary>
		public void SetWorkFlowConflictData(ref WorkflowDataObject objWorkflowData)
		{
			m_objWorkflow = objWorkflowData;
			SetWaitEnd();
		}
		#endregion
		#region helper functions

		/// <summary>
		/// An attribute gets a grid row only if it is required or prompted; an attribute that is
		/// neither is never shown or written back.
		/// </summary>
		private bool CanRenderAttribute(ref WorkflowAttributeDataObject attrObj)
		{

			if (!attrObj.isRequired() && !attrObj.isPrompted())
			{
				return false;
			}

			return true;
		}
		#endregion
		#endregion
		#region render functions
		
		/// <summary>
		/// Builds a three-column grid: header row 0, then one row per rendered attribute with
		/// label, value editor and an optional search button or unit combo. The editor is chosen by
		/// attribute type, and existing values win over defaults.
		/// </summary>
		private void ShowPage()  // Adds rows based on number of attributes in the document
		{
			try
			{
				// Updates stay locked while rows and cells are built and are unlocked after the
				// last row, or in the catch below when building them fails.
				cGridControl.LockUpdates = true;
				if(m_objWorkflow == null) 
				{
					return;
				}
				
				// The list is walked twice, first to count the rendered attributes and then to
				// fill them, and both passes skip the same entries.
				ArrayList attributeArr = m_objWorkflow.getAttributes();
				if(attributeArr == null || attributeArr.Count < 0)
				{
					return;
				}
				
				IEnumerator iEnum = attributeArr.GetEnumerator();
				
				int i = 0;
				
				while(iEnum.MoveNext()) 
				{
					WorkflowAttributeDataObject attributeObj = (WorkflowAttributeDataObject) iEnum.Current;
					if(!CanRenderAttribute(ref attributeObj))
					{
						continue;
					}
					i++;
				}
				
				// Runs i + 1 times: one header row plus one row per rendered attribute, so three
				// shown attributes give four rows.
				for (int j = 0; j <= i; j++)
				{
					cGridControl.AddRow();
				}
				
				// The column count follows the header array, which is three.
				int numberOfCols = m_strHeaders.Length, curRow = 0;
				
				for(int k = 0; k < numberOfCols; k++)
				{
					cGridControl.AddColumn();
				}
				
				// The header row uses plain labels with a copy of the form's font.
				for(int j = 0; j < numberOfCols;j++)
				{
					cGridControl.GetCell(curRow,j).CtrlType = Talvato.GridCtrl.CCell.CTRLTYPE.LABELCTRL;
					cGridControl.GetCell(curRow,j).Value = m_strHeaders[j];
					
					cGridControl.GetCell(curRow, j).CellFont = (Font) this.Font.Clone();
				}
				
				curRow++;
				
				// Rewinds the enumerator for the second pass, which fills the cells.
				iEnum.Reset();
				
				while(iEnum.MoveNext())
				{
					WorkflowAttributeDataObject attributeObj = (WorkflowAttributeDataObject) iEnum.Current;
					if(!CanRenderAttribute(ref attributeObj)) {
						continue;
					}

					for(int j = 0; j < numberOfCols; j++)
					{
						// Packs the row into the upper 16 bits and the column into the lower 16
						// bits; row 2, column 2 gives 0x20002, which the button handlers unpack.
						cGridControl.GetCell(curRow, j).RowCol = (uint) (curRow << 16 | j);
						cGridControl.GetCell(curRow, j).CellFont = (Font) this.Font.Clone();

						switch(j) 
						{
							case 0:
								{
									cGridControl.GetCell(curRow,j).CtrlType = Talvato.GridCtrl.CCell.CTRLTYPE.LABELCTRL;
									// A leading "* " marks required attributes, matching the "*
									// Required" note below the grid.
									if(attributeObj.isRequired())
									{
										string strLabel = "* ";
										strLabel +=GetDisplayName(attributeObj.getAttributeName());
										cGridControl.GetCell(curRow,j).Value = strLabel;
									}
									else
									{
										cGridControl.GetCell(curRow,j).Value = GetDisplayName(attributeObj.getAttributeName());
									}
									
									break;
								}
							case 1:
								{
                                 

                                    // The value cell's editor depends on the attribute type. A
                                    // type not listed here leaves the cell with no editor type or
                                    // value set.
                                    switch (attributeObj.getAttributeType())
                                    {
                                        case (int)(CAttributeData.SEAB_GVT_CVT_META_TYPES.MEMO):
                                            {
                                                cGridControl.GetCell(curRow, j).CtrlType = Talvato.GridCtrl.CCell.CTRLTYPE.EDITLONGCTRL;
                                                cGridControl.GetCell(curRow, j).TipText = TOOLTIP_NUMERIC;
                                                if (attributeObj.getAttributeValue() != null)
                                                {
                                                    cGridControl.GetCell(curRow, j).Value = attributeObj.getAttributeValue();
                                                }
                                                else if (attributeObj.getAttributeDefault() != null)
                                                {
                                                    cGridControl.GetCell(curRow, j).Value = attributeObj.getAttributeDefault();
                                                }
                                                break;
                                            }
                                        case ((int)CAttributeData.SEAB_GVT_CVT_META_TYPES.INTEGER):
                                            {
                                                cGridControl.GetCell(curRow, j).CtrlType = Talvato.GridCtrl.CCell.CTRLTYPE.EDITINTCTRL;
                                                cGridControl.GetCell(curRow, j).TipText = TOOLTIP_NUMERIC;
                                                if (attributeObj.getAttributeValue() != null)
                                                {
                                                    cGridControl.GetCell(curRow, j).Value = attributeObj.getAttributeValue();
                                                }
                                                else if (attributeObj.getAttributeDefault() != null)
                                                {
                                                    cGridControl.GetCell(curRow, j).Value = attributeObj.getAttributeDefault();
                                                }
                                                break;
                                            }
                                        case (int)(CAttributeData.SEAB_GVT_CVT_META_TYPES.FLOAT):
                                            {
                                                cGridControl.GetCell(curRow, j).CtrlType = Talvato.GridCtrl.CCell.CTRLTYPE.EDITNUMCTRL;
                                                cGridControl.GetCell(curRow, j).TipText = TOOLTIP_NUMERIC;
                                                if (attributeObj.getAttributeValue() != null)
                                                {
                                                    cGridControl.GetCell(curRow, j).Value = attributeObj.getAttributeValue();
                                                }
                                                else if (attributeObj.getAttributeDefault() != null)
                                                {
                                                    cGridControl.GetCell(curRow, j).Value = attributeObj.getAttributeDefault();
                                                }
                                                break;
                                            }
                                        case (int)(CAttributeData.SEAB_GVT_CVT_META_TYPES.STRING):
                                            {
                                                cGridControl.GetCell(curRow, j).CtrlType = Talvato.GridCtrl.CCell.CTRLTYPE.EDITSTRCTRL;
                                                cGridControl.GetCell(curRow, j).TipText = TOOLTIP_STRING;

                                                if (attributeObj.getAttributeValue() != null)
                                                {
                                                    cGridControl.GetCell(curRow, j).Value = attributeObj.getAttributeValue();
                                                }
                                                else if (attributeObj.getAttributeDefault() != null)
                                                {
                                                    cGridControl.GetCell(curRow, j).Value = attributeObj.getAttributeDefault();
                                                }
                                                else
                                                {
                                                    cGridControl.GetCell(curRow, j).Value = "";
                                                }
                                                break;
                                            }
                                        case (int)(CAttributeData.SEAB_GVT_CVT_META_TYPES.FILENAME):
                                            {
                                                cGridControl.GetCell(curRow, j).CtrlType = Talvato.GridCtrl.CCell.CTRLTYPE.EDITSTRCTRL;
                                                cGridControl.GetCell(curRow, j).TipText = TOOLTIP_PATH;
                                                if (attributeObj.getAttributeValue() != null)
                                                {
                                                    cGridControl.GetCell(curRow, j).Value = attributeObj.getAttributeValue();
                                                }
                                                else if (attributeObj.getAttributeDefault() != null)
                                                {
                                                    cGridControl.GetCell(curRow, j).Value = attributeObj.getAttributeDefault();
                                                }
                                                else
                                                {
                                                    cGridControl.GetCell(curRow, j).Value = "";
                                                }
                                                break;
                                            }
                                        // An interval value such as "10 Days" is split into its
                                        // number, shown here, and its unit, shown in the combo in
                                        // column 2.
                                        case (int)(CAttributeData.SEAB_GVT_CVT_META_TYPES.HOURS):
                                            {
                                                cGridControl.GetCell(curRow, j).CtrlType = Talvato.GridCtrl.CCell.CTRLTYPE.EDITINTCTRL;
                                                cGridControl.GetCell(curRow, j).TipText = TOOLTIP_NUMERIC;
                                                string strValue = "";

                                                if (attributeObj.getAttributeValue() != null)
                                                {
                                                    strValue = attributeObj.getAttributeValue().ToString();
                                                }
                                                else if (attributeObj.getAttributeDefault() != null)
                                                {
                                                    strValue = attributeObj.getAttributeDefault().ToString();
                                                }

                                                // An empty stored value leaves the number cell
                                                // unset.
                                                if (strValue != null && strValue.Length > 0)
                                                {
                                                    // A value that does not split into exactly two
                                                    // space-separated parts, such as "10" or "10  Days"
                                                    // with two spaces, is left out of this cell.
                                                    string[] strTokens = strValue.Split(" ".ToCharArray(), strValue.Length);
                                                    if (strTokens != null && strTokens.Length == 2)
                                                    {
                                                        cGridControl.GetCell(curRow, j).Value = Convert.ToInt32(strTokens[0]);
                                                    }
                                                    else
                                                    {
                                                        // Inside the switch, continue moves on to the next
                                                        // column of the same row, so the cell stays without
                                                        // a value.
                                                        continue;
                                                    }
                                                }
                                                break;
                                            }
                                        case (int)(CAttributeData.SEAB_GVT_CVT_META_TYPES.USER):
                                            {
                                                cGridControl.GetCell(curRow, j).CtrlType = Talvato.GridCtrl.CCell.CTRLTYPE.EDITSTRCTRL;

                                                if (attributeObj.getAttributeValue() != null)
                                                {
                                                    cGridControl.GetCell(curRow, j).Value = attributeObj.getAttributeValue();
                                                }
                                                else if (attributeObj.getAttributeDefault() != null)
                                                {
                                                    cGridControl.GetCell(curRow, j).Value = attributeObj.getAttributeDefault();
                                                }
                                                else
                                                {
                                                    cGridControl.GetCell(curRow, j).Value = "";
                                                }
                                                cGridControl.GetCell(curRow, j).TipText = TOOLTIP_USER;
                                                break;
                                            }
                                        // Offers a blank, a true and a false choice. The stored
                                        // value is matched case-insensitively against "true" and
                                        // "false" and preselected as localized text; any other
                                        // stored text is preselected unchanged.
                                        case (int)(CAttributeData.SEAB_GVT_CVT_META_TYPES.BOOLEAN):
                                            {
                                                cGridControl.GetCell(curRow, j).TipText = TOOLTIP_BOOL;
                                                ArrayList ar = new ArrayList(3);
                                                if (attributeObj.getAttributeValue() != null)
                                                {
                                                    if (attributeObj.getAttributeValue().ToString().ToLower() == "true")
                                                    {
                                                        cGridControl.GetCell(curRow, j).DefValue = m_objResMgr.GetString("CBO_TRUE");
                                                    }
                                                    else if (attributeObj.getAttributeValue().ToString().ToLower() == "false")
                                                    {
                                                        cGridControl.GetCell(curRow, j).DefValue = m_objResMgr.GetString("CBO_FALSE");
                                                    }
                                                    else
                                                    {
                                                        cGridControl.GetCell(curRow, j).DefValue = attributeObj.getAttributeValue();
                                                    }
                                                }
                                                else if (attributeObj.getAttributeDefault() != null)
                                                {
                                                    if (attributeObj.getAttributeDefault().ToString().ToLower() == "true")
                                                    {
                                                        cGridControl.GetCell(curRow, j).DefValue = m_objResMgr.GetString("CBO_TRUE");
                                                    }
                                                    else if (attributeObj.getAttributeDefault().ToString().ToLower() == "false")
                                                    {
                                                        cGridControl.GetCell(curRow, j).DefValue = m_objResMgr.GetString("CBO_FALSE");
                                                    }
                                                    else
                                                    {
                                                        cGridControl.GetCell(curRow, j).DefValue = attributeObj.getAttributeDefault();
                                                    }
                                                }
                                                else
                                                {
                                                    cGridControl.GetCell(curRow, j).DefValue = null;
                                                }
                                                // The blank first entry lets a non-required boolean
                                                // be left unset.
                                                ar.Add("");
                                                ar.Add(m_objResMgr.GetString("CBO_TRUE"));
                                                ar.Add(m_objResMgr.GetString("CBO_FALSE"));
                                                cGridControl.GetCell(curRow, j).CtrlType = Talvato.GridCtrl.CCell.CTRLTYPE.COMBOCTRL;
                                                cGridControl.GetCell(curRow, j).Value = ar;
                                                break;
                                            }
                                        // Stored values are parsed with Convert.ToDateTime; with
                                        // no value and no default the cell shows the current date
                                        // and time.
                                        case (int)(CAttributeData.SEAB_GVT_CVT_META_TYPES.DATE):
                                            {
                                                cGridControl.GetCell(curRow, j).TipText = TOOLTIP_DATE;
                                                {
                                                    cGridControl.GetCell(curRow, j).CtrlType = Talvato.GridCtrl.CCell.CTRLTYPE.DATETIMECTRL;
                                                    if (attributeObj.getAttributeValue() != null)
                                                    {
                                                        cGridControl.GetCell(curRow, j).Value = Convert.ToDateTime(attributeObj.getAttributeValue());
                                                    }
                                                    else if (attributeObj.getAttributeDefault() != null)
                                                    {
                                                        cGridControl.GetCell(curRow, j).Value = Convert.ToDateTime(attributeObj.getAttributeDefault());
                                                    }
                                                    else
                                                    {
                                                        cGridControl.GetCell(curRow, j).Value = DateTime.Now;
                                                    }

                                                }
                                                break;
                                            }
                                    }
                                    break;
								}
							case 2:
								{
                                    // Column 2 holds a helper for three types: a unit combo for
                                    // intervals, and a search button for users or paths. Every
                                    // other type gets an empty label.
                                    switch (attributeObj.getAttributeType())
                                    {
                                        // The unit combo offers blank, seconds, hours and days,
                                        // and preselects the unit part of a two-part stored value
                                        // such as "10 Days".
                                        case (int)(CAttributeData.SEAB_GVT_CVT_META_TYPES.HOURS):
                                            {
                                                cGridControl.GetCell(curRow, j).m_objCol.Virtual = true;
                                                cGridControl.GetCell(curRow, j).CtrlType = Talvato.GridCtrl.CCell.CTRLTYPE.COMBOCTRL;
                                                ArrayList ar = new ArrayList();
                                                ar.Add("");
                                                ar.Add(m_objResMgr.GetString("CBO_SECONDS"));
                                                ar.Add(m_objResMgr.GetString("CBO_HOURS"));
                                                ar.Add(m_objResMgr.GetString("CBO_DAYS"));
                                                cGridControl.GetCell(curRow, j).Value = ar;
                                                string strValue = "";

                                                if (attributeObj.getAttributeValue() != null)
                                                {
                                                    strValue = attributeObj.getAttributeValue().ToString();
                                                }
                                                else if (attributeObj.getAttributeDefault() != null)
                                                {
                                                    strValue = attributeObj.getAttributeDefault().ToString();
                                                }

                                                if (strValue != null && strValue.Length > 0)
                                                {
                                                    // Uses the same split as column 1; a value without
                                                    // exactly two parts leaves the combo without a
                                                    // preselected unit.
                                                    string[] strTokens = strValue.Split(" ".ToCharArray(), strValue.Length);

                                                    if (strTokens != null && strTokens.Length == 2)
                                                    {
                                                        cGridControl.GetCell(curRow, j).DefValue = strTokens[1];
                                                    }
                                                    else
                                                    {
                                                        continue;
                                                    }
                                                }
                                                break;
                                            }
                                        // The search button opens the user picker through
                                        // FindUser_Click, which writes the picked user into column
                                        // 1 of the same row.
                                        case (int)(CAttributeData.SEAB_GVT_CVT_META_TYPES.USER):
                                            {
                                                cGridControl.GetCell(curRow, j).m_objCol.Virtual = true;

                                                cGridControl.GetCell(curRow, j).CtrlType = Talvato.GridCtrl.CCell.CTRLTYPE.BUTTONCTRL;
                                                cGridControl.GetCell(curRow, j).Value = "ODWSFramework.Resource.search.gif";
                                                // The handler finds its row from the button's tag,
                                                // which holds the RowCol value packed above.
                                                cGridControl.GetCell(curRow, j).m_evtClick = new System.EventHandler(this.FindUser_Click);
                                                break;
                                            }
                                        case (int)(CAttributeData.SEAB_GVT_CVT_META_TYPES.FILENAME):
                                            {
                                                cGridControl.GetCell(curRow, j).m_objCol.Virtual = true;
                                                cGridControl.GetCell(curRow, j).CtrlType = Talvato.GridCtrl.CCell.CTRLTYPE.BUTTONCTRL;
                                                cGridControl.GetCell(curRow, j).Value = "ODWSFramework.Resource.search.gif";
                                                cGridControl.GetCell(curRow, j).m_evtClick = new System.EventHandler(this.Browse_Click);
                                                break;
                                            }
                                        // Types without a helper get an empty label, so every row
                                        // has all three columns filled.
                                        default:
                                            {
                                                cGridControl.GetCell(curRow, j).CtrlType = Talvato.GridCtrl.CCell.CTRLTYPE.LABELCTRL;
                                                cGridControl.GetCell(curRow, j).Value = "";
                                                break;
                                            }
                                    }
									break;
								}
						}
					}
					curRow++;
				}
				
				// Keeps the header row fixed, then unlocks updates, refreshes the scrollbars and
				// redraws the grid with all rows in place.
				cGridControl.SetFixedRow(1);
				cGridControl.MergeColumns(2,3);
				cGridControl.LockUpdates = false;
				cGridControl.AdjustScrollbars();
				Invalidate();
				Focus();
								
			}
			catch(Exception e)
			{
				// The rows built before the error are drawn again, and the error is shown.
				cGridControl.LockUpdates = false;
				MessageBox.Show(this, e.Message, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
		}
		
		#endregion 
		/// <summary>
		/// F1 opens the same workflow help topic as Help_Click.
		/// </summary>
		private void WorkflowConflictForm_HelpRequested(object sender, System.Windows.Forms.HelpEventArgs hlpevent)
		{
			Talvato.GridCtrl.RegUtil.ShowHelpFile(this.Handle, "workflow.htm");
		}

		/// <summary>
		/// Each time the dialog is activated it is made the topmost window and brought forward.
		/// </summary>
		private void WorkflowConflictForm_Activated(object sender, System.EventArgs e)
		{
			Talvato.GridCtrl.WindowOp wndOp = new Talvato.GridCtrl.WindowOp(this.Handle);
			wndOp.SetTopMostWindow();
			wndOp.ActivateWindow();
		}

        //function added to deal with RTL langauges
		#region RTL
        protected override CreateParams CreateParams
        {
            // Read when the window handle is created, so the right-to-left choice takes effect
            // before the form is first drawn.
            get
            {
                CreateParams parms = base.CreateParams;
                if(Talvato.GridCtrl.RegUtil.IsLayoutRTL())
				{
					this.RightToLeft = RightToLeft.Yes;
					// Mirrors the whole window layout, while WS_EX_NOINHERITLAYOUT stops child
					// windows from inheriting the mirroring.
					parms.ExStyle |= WS_EX_LAYOUTRTL|WS_EX_NOINHERITLAYOUT;
				}
                return parms;
            }
        }
		#endregion
	}  
}
