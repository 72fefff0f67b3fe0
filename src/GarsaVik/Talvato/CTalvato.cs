/*
 * Hosts a conflict user form on its own thread. The constructor picks a metadata or workflow
 * conflict thread object by conflict type, runs its ThreadProc on a new thread, and shares a
 * ManualResetEvent with it. Each public method first waits on that event. It then forwards data or
 * a close request to the thread object, and the data setters return its RetCode.
 */
using System.Windows.Forms;
using TalveRa.DataStructures;
using GarsaVik.DataProvider.Data;
using System.Threading;

namespace Talvato
{
    public enum ConflictType 
    { 
        CONFLICT_METADATA = 0, 
        CONFLICT_WORKFLOW = 1
    };

    public class CTalvato
    {
        /// <summary>
        /// Returned by both data setters when no conflict thread object exists, as happens for an
        /// unknown conflict type.
        /// </summary>
        private const int RETCODE_DEFAULT = 25000;

        private Talvato.GridCtrl.CUserFormThread m_oConflictThread = null;
        
        private System.Threading.Thread m_oThread;
        /// <summary>
        /// Holds a ConflictType value as an int; any value outside the enum takes the default
        /// branch in Initialize.
        /// </summary>
        private int m_nConflictType = (int)ConflictType.CONFLICT_METADATA;
        
        protected ManualResetEvent m_oInitialized = null;

        public CTalvato(IWin32Window pHwndParent, int nConflictType, ref CContext cContext, ref SessionCtx ctx)
        {
            // The parent window argument is replaced by null, so every conflict thread object is
            // built with a null parent.
            pHwndParent = null;
            m_nConflictType = nConflictType;

            Initialize(pHwndParent, ref cContext, ref ctx);
        }

        private void Initialize(IWin32Window pHwndParent, ref CContext cContext, ref SessionCtx ctx)
        {
            // Created unsignalled before the thread object is built, so it can be handed over by
            // reference; the public methods block on it in WaitOne until it is set.
            m_oInitialized   = new ManualResetEvent(false);

            switch(m_nConflictType)
            {
                case (int)ConflictType.CONFLICT_METADATA:
                    m_oConflictThread   = new Talvato.GridCtrl.CMetadataConflictThread(ref m_oInitialized, pHwndParent, ref cContext, ref ctx);
                    break;
                case (int)ConflictType.CONFLICT_WORKFLOW:
                    m_oConflictThread   = new Talvato.GridCtrl.CWorkflowConflictThread(ref m_oInitialized, pHwndParent, ref cContext, ref ctx);
                    break;
                // For an unknown type no thread is started and both conflict fields stay null;
                // the event is set, so the public methods return at once.
                default:
                    m_oInitialized.Set();
                    return;
            }

            // Reached only after the switch has assigned a thread object, so ThreadProc is never
            // bound to a null reference.
            m_oThread           = new System.Threading.Thread(new System.Threading.ThreadStart(m_oConflictThread.ThreadProc));
            m_oThread.Start();
        }

        public int SetCategoryConflictData(ref MetadataDataObject[] catDataObj)
        {
            int nRetCode = RETCODE_DEFAULT;
            
            if (m_oInitialized != null)
            {
                // Blocks until the event is signalled; for an unknown type Initialize has already
                // set it, so this returns immediately.
                m_oInitialized.WaitOne();

                if (m_oConflictThread != null)
                {
                    m_oConflictThread.SetCategoryConflictData(ref catDataObj);
                    // RetCode is read on the caller's thread right after the data call returns.
                    nRetCode   = m_oConflictThread.RetCode;
                }
            }
            return nRetCode;
        }

        public int SetWorkFlowConflictData(ref WorkflowDataObject objWorkflowData)
        {
            int nRetCode = RETCODE_DEFAULT;

            if (m_oInitialized != null)
            {
                m_oInitialized.WaitOne();

                if (m_oConflictThread != null)
                {
                    m_oConflictThread.SetWorkflowConflictData(ref objWorkflowData);
                    nRetCode   = m_oConflictThread.RetCode;
                }
            }
            return nRetCode;
        }

        public void CloseUserForm()
        {
            if (m_oInitialized != null)
            {
                m_oInitialized.WaitOne();

                // Both references stay null for an unknown type, leaving nothing to close.
                if (m_oThread != null)
                {
                    if (m_oConflictThread != null)
                    {
                        m_oConflictThread.CloseForm();
                    }
                }
            }
        }
    }
}
