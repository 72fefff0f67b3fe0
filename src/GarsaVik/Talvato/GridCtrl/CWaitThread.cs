using System;
using System.Windows.Forms;
using System.Threading;
using System.Drawing;
using TalveRa.DataStructures;

using GarsaVik.DataProvider.Data;

using Talvato.SourceFiles;

namespace Talvato.GridCtrl
{
    /// <summary>
    /// This class is for wait thread. 
    /// </summary>
    public class CWaitThread
    {
        /// <summary>
        /// Wait Progress Control
        /// </summary>
        private ProgressCtrl WaitBar = null;

        /// <summary>
        /// Size of the parent form
        /// </summary>
        private Size szParent;

        /// <summary>
        /// Its true when waiting otherwise false
        /// </summary>
        private bool m_bWaiting;

        /// <summary>
        /// Progress Max length
        /// </summary>
        private int m_nProgMax;

        /// <summary>
        /// Constructor. Initialize all the default values
        /// </summary>
        /// <param name="oProgbar">ProgressBar component</param>
        /// <param name="szParentSize">Parent form Size</param>
        public CWaitThread(ProgressCtrl oProgbar, Size szParentSize)
        {
            WaitBar = oProgbar;
            szParent = szParentSize;
            m_bWaiting = true;

            // set default max length.
            m_nProgMax = 1000;
        }

        /// <summary>
        /// Set this before updateWaitBar starts. It must be a multiple of 10, because the bar turns
        /// back at ProgressMax - 10.
        /// </summary>
        public int ProgressMax
        {
            set { m_nProgMax = value; }
        }

        /// <summary>
        /// Setting false ends the bounce loop. The constructor sets the flag to true, so a false
        /// set before the loop starts ends it at once.
        /// </summary>
        public bool Wait
        {
            get { return m_bWaiting; }
            set
            {
                lock (this)
                {
                    m_bWaiting = value;
                }
            }
        }

        public void updateWaitBar()
        {
            bool bInc=true;

            WaitBar.Visible = true;
            WaitBar.Minimum = 10;
            WaitBar.Maximum = m_nProgMax;
            WaitBar.Value   = 10;

            int nIncVal = 10;
            // It will loop until receive then set.
            while (m_bWaiting)
            {
                if (bInc == true)
                {
                    WaitBar.Value += nIncVal; // 20...90      
                }
                else if (bInc == false)
                {
                    WaitBar.Value -= nIncVal; // 80...20

                }
                // 62 ms per step, so with the default maximum one sweep of 98 steps takes about
                // six seconds.
                Thread.Sleep(62);

                // Turning points are matched exactly, so steps of 10 starting at 10 must land on
                // them. With the default of 1000, the bar climbs to 990 and falls back to 10.
                if (WaitBar.Value == (m_nProgMax - WaitBar.Minimum))
                    bInc = false;
                else if (WaitBar.Value == WaitBar.Minimum)
                    bInc = true;
            }
            // Load until it is on 90 to prevent sudden change before move to full.
            for (int j = WaitBar.Value; j < m_nProgMax; j = j + 100)
            {
                Thread.Sleep(1);
                WaitBar.Value += nIncVal; // 90...100
            }
            WaitBar.Hide();
        }//updateWaitBar

        public void ThreadProc()
        {
            updateWaitBar();
        }
    }
}
