using System;
using System.Windows.Forms;
using System.Threading;
using TalveRa.DataStructures;
using TalveRa.Define;

using GarsaVik.DataProvider.Data;

using Talvato.SourceFiles;

namespace Talvato.GridCtrl
{
    /// <summary>
    /// Base for a conflict dialog shown modally on its own thread. The caller passes data in
    /// through a Set...Data method and blocks there until the user closes the dialog.
    /// </summary>
    abstract public class CUserFormThread
    {
        /// <summary>
        /// The close form delegate       
        /// </summary> 
        public delegate void CloseFormDelegate();

        /// <summary>
        /// The managed ManualResetEvent used to notify when the form has been 
        /// initialized and is ready to receive data messages.
        /// </summary>
        protected System.Threading.ManualResetEvent m_oInitialized;

        protected IWin32Window m_pHwndParent;
        protected CContext m_oContext;
        protected SessionCtx m_oSessionctx;
        protected ManualResetEvent m_oUIEvent;

        /// <summary>
        /// Stays 1 until the dialog hands back its own code, and becomes 25003 if showing the
        /// dialog throws.
        /// </summary>
        protected int m_nErrorRet = 1;

        // Define a lock object to protect m_oForm   
        protected object m_oLock = new Object();

        /// <summary>
        /// Shutdown the form
        /// </summary>
        public abstract void CloseForm();

        /// <summary>
        /// Form thread proc wrapper       
        /// </summary>     
        public abstract void ThreadProc();

        public int RetCode
        {
            get { return m_nErrorRet; }
            set { m_nErrorRet = value; }
        }

        public virtual void SetCategoryConflictData(ref GarsaVik.DataProvider.Data.MetadataDataObject[] catDataObj) { }

        public virtual void SetWorkflowConflictData(ref WorkflowDataObject objWorkflowData) { }

        /// <summary>
        /// Blocks the calling thread until ThreadProc sets m_oUIEvent after the dialog closes. A
        /// new event is created on every call, and any failure while waiting returns at once.
        /// </summary>
        protected void WaitForUserInput(string strServiceName)
        {
            try
            {
                m_oUIEvent = new ManualResetEvent(false);
                WaitHandle.WaitAny((new WaitHandle[] { m_oUIEvent }));
            }
            catch (Exception)
            {
            }
        }
    }

    public class CMetadataConflictThread : CUserFormThread
    {
        // declear as handle delegate pointing to member function of Parent form.
        public delegate void SetMetaDataInfo(ref MetadataDataObject[] objCatData);

        /// <summary>
        /// The MainForm instance
        /// </summary>
        private MetadataConflictForm m_oForm;

        public CMetadataConflictThread(ref ManualResetEvent oInitFinished, IWin32Window pHwndParent, ref CContext cContext, ref SessionCtx ctx)
        {
            this.m_pHwndParent = pHwndParent;
            this.m_oInitialized = oInitFinished;

            this.m_oContext = cContext;
            this.m_oSessionctx = ctx;
            this.m_oUIEvent = null;
        }

        public override void SetCategoryConflictData(ref GarsaVik.DataProvider.Data.MetadataDataObject[] catDataObj)
        {
            // Returns without waiting when the dialog is not open yet or has already closed.
            if (m_oForm == null)
                return;

            // The lock is held across the wait, so CloseForm and further data calls from other
            // threads block until the dialog closes.
            lock (m_oLock)
            {
                // Call delegate to handling array categorydata.

                m_oForm.BeginInvoke(new SetMetaDataInfo(m_oForm.SetCategoryConflictData), new Object[] { catDataObj });

                WaitForUserInput(m_oContext.SERVICENAME);
            }
        }

        public override void CloseForm()
        {
            if (m_oForm == null)
                return;

            lock (m_oLock)
            {
                // SendMessage returns only after the dialog's own thread has handled WM_CLOSE.
                Win32Calls.SendMessage(m_oForm.Handle, Macro.WM_CLOSE, System.IntPtr.Zero, System.IntPtr.Zero);
            }
        }

        public override void ThreadProc()
        {
            try
            {
                // The form receives m_oInitialized, through which it signals that it is ready to
                // receive data.
                m_oForm = new MetadataConflictForm(ref m_oInitialized, ref m_oContext, ref m_oSessionctx);

                // ShowDialog blocks this thread until the dialog closes.
                m_oForm.ShowDialog(m_pHwndParent);

                RetCode = m_oForm.RetCode;

                // Releases a caller waiting in WaitForUserInput.
                if (m_oUIEvent != null)
                {
                    m_oUIEvent.Set();
                    m_oUIEvent.Close();
                }

                // With the form cleared, later data and close calls return at once.
                m_oForm = null;
            }
            catch (Exception oException)
            {
                string strMessage = oException.Message;
                m_nErrorRet = ErrorCode.WSF_UNKNOWNERROR;

                // Releases a caller waiting in WaitForUserInput also when the dialog failed.
                if (m_oUIEvent != null)
                    m_oUIEvent.Set();
            }
        }
    }

    public class CWorkflowConflictThread : CUserFormThread
    {
        // declear as handle delegate pointing to member function of Parent form.
        public delegate void SetWorkflowDataInfo(ref WorkflowDataObject objWorkFlow);

        /// <summary>
        /// The MainForm instance
        /// </summary>
        private WorkflowConflictForm m_oForm;

        public CWorkflowConflictThread(ref ManualResetEvent oInitFinished, IWin32Window pHwndParent, ref CContext cContext, ref SessionCtx ctx)
        {
            this.m_pHwndParent = pHwndParent;
            this.m_oInitialized = oInitFinished;

            this.m_oContext = cContext;
            this.m_oSessionctx = ctx;
            this.m_oUIEvent = null;
        }

        public override void SetWorkflowConflictData(ref WorkflowDataObject objWorkflowData)
        {
            if (m_oForm == null)
                return;

            lock (m_oLock)
            {
                // Call delegate to handling array workflowdata.
                m_oForm.BeginInvoke(new SetWorkflowDataInfo(m_oForm.SetWorkFlowConflictData), new Object[] { objWorkflowData });

                WaitForUserInput(m_oContext.SERVICENAME);
            }
        }

        public override void CloseForm()
        {
            if (m_oForm == null)
                return;

            lock (m_oLock)
            {
                // Invoke runs Close on the dialog thread and waits for it to finish.
                m_oForm.Invoke(new CloseFormDelegate(m_oForm.Close), null);
            }
        }

        public override void ThreadProc()
        {
            try
            {
                m_oForm = new WorkflowConflictForm(ref m_oInitialized, ref m_oContext, ref m_oSessionctx);

                m_oForm.ShowDialog(m_pHwndParent);

                RetCode = m_oForm.RetCode;

                if (m_oUIEvent != null)
                {
                    m_oUIEvent.Set();
                    m_oUIEvent.Close();
                }

                m_oForm = null;
            }
            catch (Exception oException)
            {
                string strMessage = oException.Message;
                m_nErrorRet = ErrorCode.WSF_UNKNOWNERROR;

                // Releases a caller waiting in WaitForUserInput also when the dialog failed.
                if (m_oUIEvent != null)
                    m_oUIEvent.Set();
            }
        }
    }
}
