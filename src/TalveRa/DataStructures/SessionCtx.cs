namespace TalveRa.DataStructures
{
    /// <summary>
    /// This structure describes the various session context for a User Instance
    /// Like which file is selected in the tree
    /// Or which operation is the current operation
    /// </summary>
	public class SessionCtx
	{
		/// <summary>
		/// -1 marks each ID as not yet set; the window and input parameter start null, while the
		/// paths, type and operation are left at null.
		/// </summary>
		public SessionCtx()
		{
			lSelectionID = -1;
			lFileID = -1;
			lDocDefID = -1;
			lApplyID = -1;
			inputParam = null;
			disp = null;
		}

        /// <summary>
        /// For Let Create
        /// </summary>
		private object disp;
		/// <summary>
		/// Untyped, so callers must cast back to whatever type they stored.
		/// </summary>
		public object WINDOW { get { return disp; } set { disp = value; } }

        /// <summary>
        /// For Let Create
        /// </summary>
		private object inputParam;
		public object INPUTPARAM { get { return inputParam; } set { inputParam = value; } }

        /// <summary>
        /// The Session context's file type
        /// Like text pages or folder or files
        /// </summary>
        private string type;
        public string TYPE { get { return type; } set { type = value; } }

        /// <summary>
        /// For pasting operation
        /// this is the destination path
        /// </summary>
		private string strDstPath;
		public string DSTPATH { get { return strDstPath; } set { strDstPath = value; } }

        /// <summary>
        /// For the paste Operation
        /// this is the source file path
        /// </summary>
		private string strSrcPath;
		public string SRCPATH { get { return strSrcPath; } set { strSrcPath = value; } }

        /// <summary>
        /// The current operation
        /// this is one of move,copy,upload,delete
        /// </summary>
		private string operation;
		public string OPERATION { get { return operation; } set { operation = value; } }
		
        /// <summary>
        /// Selection ID of the current selected file for delete copy or move operations
        /// this is nothing but the handle to the item selected in the tree
        /// </summary>
		private long lApplyID;
		/// <summary>
		/// APPLYID and SELECTIONID below each have their own field;
		/// the constructor sets both to -1.
		/// </summary>
		public long APPLYID { get { return lApplyID; } set { lApplyID = value; } }

        /// <summary>
        /// Selection ID of the current selected file for delete copy or move operations
        /// this is nothing but the handle to the item selected in the tree
        /// </summary>
        private long lSelectionID;
        public long SELECTIONID { get { return lSelectionID; } set { lSelectionID = value; } }

        /// <summary>
        /// File ID
        /// </summary>
		private long lFileID;
		public long FILEID { get { return lFileID; } set { lFileID = value; } }

        /// <summary>
        /// Document definition ID
        /// </summary>
		private long lDocDefID;
		public long DOCDEFID { get { return lDocDefID; } set { lDocDefID = value; } }

        /// <summary>
        /// Used for logging high level logs
        /// </summary>
		public string LogStream;

        /// <summary>
        /// DSTUIPATH and SRCUIPATH are plain public fields with no default and stay null until
        /// assigned.
        /// </summary>
        public string DSTUIPATH;
        public string SRCUIPATH;
	}
}
