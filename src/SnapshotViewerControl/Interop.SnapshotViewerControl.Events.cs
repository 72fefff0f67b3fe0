/*
 * Connects the viewer control's outgoing COM events to .NET subscribers and tears those
 * connections down again. The explicit event accessors of DSnapshotViewerEvents_EventProvider
 * forward each += and -= to the provider's add_ and remove_ methods for the matching event. Both
 * coclass interfaces join ISnapshotViewer with the event interface, so one object offers the
 * control's methods and its events. Teardown locks the provider, unadvises every sink helper it
 * holds by its cookie, releases the connection point and clears both fields, so a later run finds
 * nothing to undo.
 */
namespace SnapshotViewerControl
{
    /// <summary>
    /// The events of DSnapshotViewerEvents as .NET events; the runtime hands them to
    /// DSnapshotViewerEvents_EventProvider. FirstPage, NextPage and LastPage carry an Event suffix,
    /// as in the AxHost wrapper, because the coclasses already have methods of those names.
    /// </summary>
    [global::System.Runtime.InteropServices.ComEventInterface(typeof(global::SnapshotViewerControl.DSnapshotViewerEvents), typeof(global::SnapshotViewerControl.DSnapshotViewerEvents_EventProvider))]
    [global::System.Runtime.InteropServices.TypeLibType(((global::System.Int16)(16)))]
    [global::System.Runtime.InteropServices.ComVisible(false)]
    public interface DSnapshotViewerEvents_Event
    {
        event global::SnapshotViewerControl.DSnapshotViewerEvents_FirstPageEventHandler FirstPageEvent;
        /// <summary>
        /// PrevPage, Progress and ReadyStateChange keep their plain names because no method of the
        /// coclasses clashes with them.
        /// </summary>
        event global::SnapshotViewerControl.DSnapshotViewerEvents_PrevPageEventHandler PrevPage;
        event global::SnapshotViewerControl.DSnapshotViewerEvents_NextPageEventHandler NextPageEvent;
        event global::SnapshotViewerControl.DSnapshotViewerEvents_LastPageEventHandler LastPageEvent;
        event global::SnapshotViewerControl.DSnapshotViewerEvents_ProgressEventHandler Progress;
        event global::SnapshotViewerControl.DSnapshotViewerEvents_ReadyStateChangeEventHandler ReadyStateChange;
    }
    /// <summary>
    /// Coclass interface: "new SnapshotViewer()" creates SnapshotViewerClass.
    /// </summary>
    [global::System.Runtime.InteropServices.ComImport()]
    [global::System.Runtime.InteropServices.Guid("EE7C5CD0-368C-11D0-AD81-00A0C90DC8D9")]
    [global::System.Runtime.InteropServices.CoClass(typeof(global::SnapshotViewerControl.SnapshotViewerClass))]
    public interface SnapshotViewer : global::SnapshotViewerControl.ISnapshotViewer, global::SnapshotViewerControl.DSnapshotViewerEvents_Event
    {
    }
    /// <summary>
    /// Coclass interface of the deprecated class id: "new SnapshotViewerDeprecated()" creates
    /// SnapshotViewerDeprecatedClass.
    /// </summary>
    [global::System.Runtime.InteropServices.ComImport()]
    [global::System.Runtime.InteropServices.Guid("EE7C5CD0-368C-11D0-AD81-00A0C90DC8D9")]
    [global::System.Runtime.InteropServices.CoClass(typeof(global::SnapshotViewerControl.SnapshotViewerDeprecatedClass))]
    public interface SnapshotViewerDeprecated : global::SnapshotViewerControl.ISnapshotViewer, global::SnapshotViewerControl.DSnapshotViewerEvents_Event
    {
    }
    internal sealed partial class DSnapshotViewerEvents_EventProvider
    {
        /// <summary>
        /// Each explicit accessor pair maps an interface event back to the unsuffixed provider
        /// method. For example, handler += on FirstPageEvent reaches add_FirstPage(handler), and -=
        /// reaches remove_FirstPage(handler).
        /// </summary>
        event global::SnapshotViewerControl.DSnapshotViewerEvents_FirstPageEventHandler global::SnapshotViewerControl.DSnapshotViewerEvents_Event.FirstPageEvent
        {
            add { this.add_FirstPage(value); }
            remove { this.remove_FirstPage(value); }
        }
        event global::SnapshotViewerControl.DSnapshotViewerEvents_PrevPageEventHandler global::SnapshotViewerControl.DSnapshotViewerEvents_Event.PrevPage
        {
            add { this.add_PrevPage(value); }
            remove { this.remove_PrevPage(value); }
        }
        event global::SnapshotViewerControl.DSnapshotViewerEvents_NextPageEventHandler global::SnapshotViewerControl.DSnapshotViewerEvents_Event.NextPageEvent
        {
            add { this.add_NextPage(value); }
            remove { this.remove_NextPage(value); }
        }
        event global::SnapshotViewerControl.DSnapshotViewerEvents_LastPageEventHandler global::SnapshotViewerControl.DSnapshotViewerEvents_Event.LastPageEvent
        {
            add { this.add_LastPage(value); }
            remove { this.remove_LastPage(value); }
        }
        event global::SnapshotViewerControl.DSnapshotViewerEvents_ProgressEventHandler global::SnapshotViewerControl.DSnapshotViewerEvents_Event.Progress
        {
            add { this.add_Progress(value); }
            remove { this.remove_Progress(value); }
        }
        event global::SnapshotViewerControl.DSnapshotViewerEvents_ReadyStateChangeEventHandler global::SnapshotViewerControl.DSnapshotViewerEvents_Event.ReadyStateChange
        {
            add { this.add_ReadyStateChange(value); }
            remove { this.remove_ReadyStateChange(value); }
        }
        /// <summary>
        /// The teardown Dispose runs: every sink still advised is unadvised and the connection
        /// point released, so the control stops calling into this process. C# reserves the
        /// destructor for the runtime's own Finalize, so this one is called only by Dispose.
        /// </summary>
#pragma warning disable CS0465
        private void Finalize()
#pragma warning restore CS0465
        {
            // Monitor.Enter(object, ref bool) sets this flag only once the lock is really held, so
            // the finally block releases only a lock that was taken.
            bool fLockTaken = false;
            // Every exception raised inside is caught and dropped, so teardown never throws. If an
            // Unadvise throws, the loop stops at that sink and both fields keep their current
            // values.
            try
            {
                // Locking on the provider instance serializes teardown with any other code that
                // locks the same object.
                global::System.Threading.Monitor.Enter(this, ref fLockTaken);
                // A null connection point means teardown has already cleared the fields or nothing
                // was connected. A second call therefore does nothing.
                if ((this.m_ConnectionPoint != null))
                {
                    // The count is read once before the loop, so each helper present at this point
                    // is unadvised exactly once, in list order.
                    int count = this.m_aEventSinkHelpers.Count;
                    int index = 0;
                    while ((index < count))
                    {
                        global::SnapshotViewerControl.DSnapshotViewerEvents_SinkHelper sinkHelper = ((global::SnapshotViewerControl.DSnapshotViewerEvents_SinkHelper)(this.m_aEventSinkHelpers[index]));
                        // The cookie is the one stored in the helper when its sink was advised.
                        // The connection point identifies the sink only by this cookie.
                        this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                        index = (index + 1);
                    }
                    // This drops the runtime wrapper's reference to the COM connection point at
                    // once, without waiting for garbage collection.
                    global::System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                    this.m_ConnectionPoint = null;
                    // Both fields are cleared together, and the null check above relies on this to
                    // skip a repeated teardown.
                    this.m_aEventSinkHelpers = null;
                }
            }
            catch (global::System.Exception)
            {
            }
            finally
            {
                // Monitor.Exit throws SynchronizationLockException when the calling thread does
                // not hold the lock, so Exit runs only if Enter succeeded.
                if (fLockTaken)
                {
                    global::System.Threading.Monitor.Exit(this);
                }
            }
        }
    }
}
