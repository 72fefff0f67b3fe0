/*
 * Bridges a COM snapshot viewer control into .NET. ISnapshotViewer and the two ComImport classes
 * describe calls into the control, and DSnapshotViewerEvents, the six delegates, the sink and the
 * event provider carry the control's events back out. When a handler is added, the provider finds
 * the control's connection point on first use, creates a sink that holds that one delegate,
 * advises it, and records the sink with its cookie in a list. The control then calls every advised
 * sink through the event dispinterface, and each sink invokes its delegate only when it holds one
 * for that event. Removing a handler unadvises its sink, and removing the last one also releases
 * the connection point and clears the list, so the next add starts again from Init.
 */
namespace SnapshotViewerControl
{
    /// <summary>
    /// COM sink that the connection point calls back on. ClassInterface.None means COM reaches it
    /// only through DSnapshotViewerEvents, so the method signatures must match that interface
    /// exactly.
    /// </summary>
    [global::System.Runtime.InteropServices.TypeLibType((global::System.Int16) ((global::System.Runtime.InteropServices.TypeLibTypeFlags.FHidden)))]
    [global::System.Runtime.InteropServices.ClassInterface(global::System.Runtime.InteropServices.ClassInterfaceType.None)]
    public sealed class DSnapshotViewerEvents_SinkHelper : global::SnapshotViewerControl.DSnapshotViewerEvents
    {
        /// <summary>
        /// Each sink is advised for a single handler, so only one delegate field is non-null.
        /// Callbacks for the other five events arrive here too and are ignored by the null checks.
        /// </summary>
        public void FirstPage()
        {
            // This check runs on every FirstPage callback. When the slot is empty, the call
            // returns without effect. An exception thrown by the handler is not caught here, so it
            // leaves this method.
            if ((m_FirstPageDelegate != null))
            {
                // Invoking a delegate runs every method in its invocation list. A combined
                // delegate passed to add_FirstPage therefore fires all of its parts from this one
                // sink, under one cookie.
                m_FirstPageDelegate();
            }
        }
        /// <summary>
        /// Reached when the control fires DispId 501. Every advised sink receives it, and only a
        /// sink whose PrevPage slot is filled turns it into a handler call.
        /// </summary>
        public void PrevPage()
        {
            if ((m_PrevPageDelegate != null))
            {
                m_PrevPageDelegate();
            }
        }
        /// <summary>
        /// Reached through DispId 502. A sink added through add_NextPage has this slot set and the
        /// other five null.
        /// </summary>
        public void NextPage()
        {
            if ((m_NextPageDelegate != null))
            {
                m_NextPageDelegate();
            }
        }
        /// <summary>
        /// Reached through DispId 503, with the same null-slot filter as the other page callbacks.
        /// </summary>
        public void LastPage()
        {
            if ((m_LastPageDelegate != null))
            {
                m_LastPageDelegate();
            }
        }
        /// <summary>
        /// The amount is passed to the handler unchanged; this wrapper does not check its range.
        /// </summary>
        public void Progress(
                    int amount)
        {
            // Example: a sink advised through add_Progress receives Progress(40) and calls its
            // handler with 40. A sink advised for any other event receives the same call and does
            // nothing.
            if ((m_ProgressDelegate != null))
            {
                m_ProgressDelegate(amount);
            }
        }
        /// <summary>
        /// The ready-state value is forwarded as a raw int, and its meaning is left to the handler.
        /// </summary>
        public void ReadyStateChange(
                    int readyState)
        {
            // Reached through DispId -609. Like every callback here, it returns nothing, so a
            // handler cannot send a result back to the control.
            if ((m_ReadyStateChangeDelegate != null))
            {
                m_ReadyStateChangeDelegate(readyState);
            }
        }
        /// <summary>
        /// Only this assembly can create sinks. The cookie stays 0 until the provider has advised
        /// the sink and stored the cookie the connection point returned.
        /// </summary>
        internal DSnapshotViewerEvents_SinkHelper()
        {
            // These assignments restate the values new fields already get from the runtime. A sink
            // therefore stays inert until its add_ method fills one slot after Advise returns.
            m_dwCookie = 0;
            m_FirstPageDelegate = null;
            m_PrevPageDelegate = null;
            m_NextPageDelegate = null;
            m_LastPageDelegate = null;
            m_ProgressDelegate = null;
            m_ReadyStateChangeDelegate = null;
        }
        /// <summary>
        /// These fields are public so the provider can fill them after Advise and compare them when
        /// removing. An add_ method sets exactly one of them.
        /// </summary>
        public global::SnapshotViewerControl.DSnapshotViewerEvents_FirstPageEventHandler m_FirstPageDelegate;
        /// <summary>
        /// add_PrevPage fills this slot, and remove_PrevPage matches handlers against it.
        /// </summary>
        public global::SnapshotViewerControl.DSnapshotViewerEvents_PrevPageEventHandler m_PrevPageDelegate;
        /// <summary>
        /// add_NextPage fills this slot, and remove_NextPage matches handlers against it.
        /// </summary>
        public global::SnapshotViewerControl.DSnapshotViewerEvents_NextPageEventHandler m_NextPageDelegate;
        /// <summary>
        /// add_LastPage fills this slot, and remove_LastPage matches handlers against it.
        /// </summary>
        public global::SnapshotViewerControl.DSnapshotViewerEvents_LastPageEventHandler m_LastPageDelegate;
        /// <summary>
        /// add_Progress fills this slot. Its delegate takes the int amount that arrives through the
        /// sink's Progress method.
        /// </summary>
        public global::SnapshotViewerControl.DSnapshotViewerEvents_ProgressEventHandler m_ProgressDelegate;
        /// <summary>
        /// add_ReadyStateChange fills this slot. Its delegate takes the int state that arrives
        /// through the sink's ReadyStateChange method.
        /// </summary>
        public global::SnapshotViewerControl.DSnapshotViewerEvents_ReadyStateChangeEventHandler m_ReadyStateChangeDelegate;
        /// <summary>
        /// Cookie from IConnectionPoint.Advise. Unadvise needs this exact value to detach the sink.
        /// </summary>
        public int m_dwCookie;
    }
    internal sealed partial class DSnapshotViewerEvents_EventProvider : global::SnapshotViewerControl.DSnapshotViewerEvents_Event, global::System.IDisposable
    {
        /// <summary>
        /// The COM control this provider was built over. Nothing is connected until the first
        /// handler is added.
        /// </summary>
        private global::System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
        /// <summary>
        /// One sink per added handler, in the order they were added. It is null before the first
        /// add and again after the last handler is removed.
        /// </summary>
        private global::System.Collections.ArrayList m_aEventSinkHelpers;
        /// <summary>
        /// Acts as the "initialized" flag. Every add_ method checks it for null and calls Init only
        /// then.
        /// </summary>
        private global::System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;
        /// <summary>
        /// Looks up the connection point and creates the sink list. It runs under the provider
        /// lock, and again whenever the last handler has been removed.
        /// </summary>
        private void Init()
        {
            // Holds the connection point locally, so the field is written only after
            // FindConnectionPoint has returned through its out parameter.
            global::System.Runtime.InteropServices.ComTypes.IConnectionPoint pCP = null;
            // Selects the outgoing interface whose connection point is requested. Advise on that
            // point accepts only sinks that implement the interface it names.
            global::System.Guid g = new global::System.Guid(new byte[] {
                        128,
                        129,
                        175,
                        239,
                        140,
                        54,
                        208,
                        17,
                        173,
                        129,
                        0,
                        160,
                        201,
                        13,
                        200,
                        217});
            // A failed lookup throws, which leaves both fields null. The next add_ call then
            // retries Init from scratch.
            this.m_ConnectionPointContainer.FindConnectionPoint(ref g, out pCP);
            // The container reference is never cleared here or in the remove_ methods. After a
            // full teardown, Init therefore asks the same container again for a fresh connection
            // point.
            this.m_ConnectionPoint = pCP;
            // The list is created only after the connection point was obtained. The remove_
            // methods rely on this when they treat a null list as "nothing advised".
            this.m_aEventSinkHelpers = new global::System.Collections.ArrayList();
        }
        /// <summary>
        /// Every added handler gets its own sink and its own Advise cookie. Adding the same handler
        /// twice creates two COM subscriptions, and each needs its own remove.
        /// </summary>
        public void add_FirstPage(
                    global::SnapshotViewerControl.DSnapshotViewerEvents_FirstPageEventHandler handler)
        {
            global::SnapshotViewerControl.DSnapshotViewerEvents_SinkHelper sinkHelper;
            int cookie;
            // The flag must start false. If Monitor.Enter throws before it takes the lock, the
            // flag stays false and the finally block skips Exit, which would otherwise throw for a
            // lock this thread does not hold.
            bool fLockTaken = false;
            try
            {
                // Locks on this provider so that adds and removes for all six events are
                // serialized. The flag makes sure the finally block exits only a lock that was
                // actually taken.
                global::System.Threading.Monitor.Enter(this, ref fLockTaken);
                // A null point means either no handler has been added yet or the last one was
                // removed. In both cases the list is null too, and Init rebuilds both before the
                // new sink is advised.
                if ((this.m_ConnectionPoint == null))
                {
                    // Init runs while the lock is held. Two threads adding their first handlers at
                    // once therefore cannot both look up the connection point and overwrite each
                    // other's list.
                    this.Init();
                }
                // The sink is built before any COM call. If Advise then fails, nothing refers to
                // the sink and it is left for the garbage collector.
                sinkHelper = new global::SnapshotViewerControl.DSnapshotViewerEvents_SinkHelper();
                cookie = 0;
                // Advise runs before the sink is listed. If it throws, nothing is stored and the
                // provider state is unchanged. A callback that arrives before the handler is
                // assigned finds a null delegate and does nothing.
                this.m_ConnectionPoint.Advise(sinkHelper, out cookie);
                // The cookie is the only link between this sink and its COM subscription.
                // remove_FirstPage later passes it back to Unadvise.
                sinkHelper.m_dwCookie = cookie;
                // Example: after add_FirstPage(h) and add_Progress(p), the list holds two sinks.
                // The first has only m_FirstPageDelegate = h, and the second has only
                // m_ProgressDelegate = p. A FirstPage callback reaches both sinks, and only the
                // first invokes anything.
                sinkHelper.m_FirstPageDelegate = handler;
                // Appending keeps add order, and the remove_ methods scan from the front. When one
                // handler was added twice, the earlier sink is therefore removed first.
                this.m_aEventSinkHelpers.Add(sinkHelper);
            }
            finally
            {
                // Runs on both success and failure, so an exception from Init or Advise reaches
                // the caller only after the lock has been released.
                if (fLockTaken)
                {
                    global::System.Threading.Monitor.Exit(this);
                }
            }
        }
        /// <summary>
        /// Removing a handler that was never added, or removing one after everything was torn down,
        /// does nothing.
        /// </summary>
        public void remove_FirstPage(
                    global::SnapshotViewerControl.DSnapshotViewerEvents_FirstPageEventHandler handler)
        {
            // Uses the same lock as every add_ method, so a remove cannot interleave with an add
            // that is still initializing or advising.
            bool fLockTaken = false;
            try
            {
                global::System.Threading.Monitor.Enter(this, ref fLockTaken);
                // A null list means nothing is advised and there is no connection point to call
                // Unadvise on. The method then returns without any COM call.
                if ((this.m_aEventSinkHelpers != null))
                {
                    // The count is read once. The loop exits right after RemoveAt, so it never
                    // visits the indices that removal shifted.
                    int count = this.m_aEventSinkHelpers.Count;
                    // The index advances only past sinks that do not match. Every match ends the
                    // loop, so at most one sink is removed per call.
                    int index = 0;
                    // The list can be empty but non-null when Init succeeded and the first Advise
                    // threw. This guard keeps the do-while from reading index 0 of that empty
                    // list.
                    if ((0 < count))
                    {
                        do
                        {
                            // Each add_ method stores a sink object in this list, so the cast
                            // holds for every element they added.
                            global::SnapshotViewerControl.DSnapshotViewerEvents_SinkHelper sinkHelper = ((global::SnapshotViewerControl.DSnapshotViewerEvents_SinkHelper)(this.m_aEventSinkHelpers[index]));
                            // Delegate equality compares the target and the method. Only the first
                            // matching sink is removed, even if the same handler was added more
                            // than once.
                            if (((sinkHelper.m_FirstPageDelegate != null)
                                        && sinkHelper.m_FirstPageDelegate.Equals(handler)))
                            {
                                // The sink leaves the list before Unadvise. If Unadvise throws,
                                // the sink is already gone from the list.
                                this.m_aEventSinkHelpers.RemoveAt(index);
                                // Unadvise uses the cookie recorded at add time. It stops the
                                // control from calling this one sink, while the remaining sinks
                                // keep their subscriptions.
                                this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                                // The count was taken before RemoveAt, so a value above 1 means
                                // other sinks are still advised and the connection point must
                                // stay.
                                if ((count > 1))
                                {
                                    // Example: with three sinks and the match at index 1, count is
                                    // 3. The sink at index 1 is removed and unadvised, 3 > 1, and
                                    // the loop ends with two sinks still advised on the same
                                    // point.
                                    break;
                                }
                                // The last sink is gone. The point is released and both fields are
                                // reset, so the next add_ call looks up the connection point again
                                // through Init.
                                global::System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                // ReleaseComObject drops the runtime callable wrapper's reference
                                // to the connection point. The field is nulled right after, so no
                                // later call goes through the released wrapper.
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                // Example: a list holding one sink gives count 1. After RemoveAt
                                // the list is empty, and since 1 is not above 1, execution reaches
                                // the teardown above before it leaves the loop.
                                break;
                            }
                            // Sinks for other events, and sinks that hold a different handler,
                            // fall through to here and are skipped. A null handler matches
                            // nothing, because Equals(null) on a delegate returns false.
                            index = (index + 1);
                        }
                        while ((index < count));
                    }
                }
            }
            finally
            {
                if (fLockTaken)
                {
                    global::System.Threading.Monitor.Exit(this);
                }
            }
        }
        /// <summary>
        /// Same pattern as add_FirstPage, storing the handler in the PrevPage slot.
        /// </summary>
        public void add_PrevPage(
                    global::SnapshotViewerControl.DSnapshotViewerEvents_PrevPageEventHandler handler)
        {
            global::SnapshotViewerControl.DSnapshotViewerEvents_SinkHelper sinkHelper;
            int cookie;
            bool fLockTaken = false;
            try
            {
                global::System.Threading.Monitor.Enter(this, ref fLockTaken);
                // Any of the six add_ methods can be the one that runs Init, because all events
                // share one connection point and one sink list.
                if ((this.m_ConnectionPoint == null))
                {
                    this.Init();
                }
                sinkHelper = new global::SnapshotViewerControl.DSnapshotViewerEvents_SinkHelper();
                cookie = 0;
                // The connection point receives the same sink type for every event, so it cannot
                // tell which event a sink was added for. The single filled slot decides that.
                this.m_ConnectionPoint.Advise(sinkHelper, out cookie);
                sinkHelper.m_dwCookie = cookie;
                // Only the PrevPage slot is set, so this sink answers PrevPage callbacks and
                // ignores the other five.
                sinkHelper.m_PrevPageDelegate = handler;
                this.m_aEventSinkHelpers.Add(sinkHelper);
            }
            finally
            {
                if (fLockTaken)
                {
                    global::System.Threading.Monitor.Exit(this);
                }
            }
        }
        /// <summary>
        /// Same pattern as remove_FirstPage. It matches only sinks whose PrevPage slot holds an
        /// equal delegate.
        /// </summary>
        public void remove_PrevPage(
                    global::SnapshotViewerControl.DSnapshotViewerEvents_PrevPageEventHandler handler)
        {
            bool fLockTaken = false;
            try
            {
                global::System.Threading.Monitor.Enter(this, ref fLockTaken);
                // The list is shared by all six events, so it may hold only sinks for other
                // events. The scan then finds no PrevPage match and leaves every subscription in
                // place.
                if ((this.m_aEventSinkHelpers != null))
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    int index = 0;
                    if ((0 < count))
                    {
                        do
                        {
                            global::SnapshotViewerControl.DSnapshotViewerEvents_SinkHelper sinkHelper = ((global::SnapshotViewerControl.DSnapshotViewerEvents_SinkHelper)(this.m_aEventSinkHelpers[index]));
                            // A sink added for FirstPage has a null PrevPage slot, so it never
                            // matches here, whatever handler it holds.
                            if (((sinkHelper.m_PrevPageDelegate != null)
                                        && sinkHelper.m_PrevPageDelegate.Equals(handler)))
                            {
                                this.m_aEventSinkHelpers.RemoveAt(index);
                                // Each Advise returns its own cookie, so this call detaches
                                // exactly the sink just removed, even when another sink holds an
                                // equal handler.
                                this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                                if ((count > 1))
                                {
                                    break;
                                }
                                // The point released here may have been obtained by an add for a
                                // different event. Whichever remove empties the list tears the
                                // point down, regardless of its event.
                                global::System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                            index = (index + 1);
                        }
                        while ((index < count));
                    }
                }
            }
            finally
            {
                if (fLockTaken)
                {
                    global::System.Threading.Monitor.Exit(this);
                }
            }
        }
        /// <summary>
        /// Same pattern as add_FirstPage, for NextPage.
        /// </summary>
        public void add_NextPage(
                    global::SnapshotViewerControl.DSnapshotViewerEvents_NextPageEventHandler handler)
        {
            global::SnapshotViewerControl.DSnapshotViewerEvents_SinkHelper sinkHelper;
            int cookie;
            bool fLockTaken = false;
            try
            {
                global::System.Threading.Monitor.Enter(this, ref fLockTaken);
                // The point, not the list, decides whether to initialize. Init sets both, and the
                // teardown in the remove_ methods clears both.
                if ((this.m_ConnectionPoint == null))
                {
                    this.Init();
                }
                sinkHelper = new global::SnapshotViewerControl.DSnapshotViewerEvents_SinkHelper();
                cookie = 0;
                // If Advise throws here, the handler is never stored, and the exception leaves
                // only after the finally block releases the lock. The caller's subscription then
                // did not happen.
                this.m_ConnectionPoint.Advise(sinkHelper, out cookie);
                sinkHelper.m_dwCookie = cookie;
                // This sink now answers NextPage callbacks (DispId 502). Calling NextPage on
                // ISnapshotViewer is a separate outgoing call with DispId 203.
                sinkHelper.m_NextPageDelegate = handler;
                this.m_aEventSinkHelpers.Add(sinkHelper);
            }
            finally
            {
                if (fLockTaken)
                {
                    global::System.Threading.Monitor.Exit(this);
                }
            }
        }
        /// <summary>
        /// Same pattern as remove_FirstPage, for NextPage.
        /// </summary>
        public void remove_NextPage(
                    global::SnapshotViewerControl.DSnapshotViewerEvents_NextPageEventHandler handler)
        {
            bool fLockTaken = false;
            try
            {
                global::System.Threading.Monitor.Enter(this, ref fLockTaken);
                // Runs under the lock, so the count read below cannot change during the scan
                // because of another add or remove.
                if ((this.m_aEventSinkHelpers != null))
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    int index = 0;
                    if ((0 < count))
                    {
                        do
                        {
                            global::SnapshotViewerControl.DSnapshotViewerEvents_SinkHelper sinkHelper = ((global::SnapshotViewerControl.DSnapshotViewerEvents_SinkHelper)(this.m_aEventSinkHelpers[index]));
                            if (((sinkHelper.m_NextPageDelegate != null)
                                        && sinkHelper.m_NextPageDelegate.Equals(handler)))
                            {
                                this.m_aEventSinkHelpers.RemoveAt(index);
                                // Unadvise runs while the lock is still held, so no add_ method
                                // can touch the list between the removal and the detach.
                                this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                                if ((count > 1))
                                {
                                    break;
                                }
                                // Reached only when the removed sink was the last one in the list,
                                // whichever event it served.
                                global::System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                            index = (index + 1);
                        }
                        while ((index < count));
                    }
                }
            }
            finally
            {
                if (fLockTaken)
                {
                    global::System.Threading.Monitor.Exit(this);
                }
            }
        }
        /// <summary>
        /// Same pattern as add_FirstPage, for LastPage.
        /// </summary>
        public void add_LastPage(
                    global::SnapshotViewerControl.DSnapshotViewerEvents_LastPageEventHandler handler)
        {
            global::SnapshotViewerControl.DSnapshotViewerEvents_SinkHelper sinkHelper;
            int cookie;
            bool fLockTaken = false;
            try
            {
                global::System.Threading.Monitor.Enter(this, ref fLockTaken);
                // A LastPage handler added after every other handler was removed finds the point
                // null here and starts over with a fresh lookup.
                if ((this.m_ConnectionPoint == null))
                {
                    this.Init();
                }
                sinkHelper = new global::SnapshotViewerControl.DSnapshotViewerEvents_SinkHelper();
                cookie = 0;
                this.m_ConnectionPoint.Advise(sinkHelper, out cookie);
                sinkHelper.m_dwCookie = cookie;
                // Example: adding the same LastPage handler twice leaves two sinks with two
                // cookies. The control then calls the handler twice per LastPage event until one
                // of them is removed.
                sinkHelper.m_LastPageDelegate = handler;
                this.m_aEventSinkHelpers.Add(sinkHelper);
            }
            finally
            {
                if (fLockTaken)
                {
                    global::System.Threading.Monitor.Exit(this);
                }
            }
        }
        /// <summary>
        /// Same pattern as remove_FirstPage, for LastPage.
        /// </summary>
        public void remove_LastPage(
                    global::SnapshotViewerControl.DSnapshotViewerEvents_LastPageEventHandler handler)
        {
            bool fLockTaken = false;
            try
            {
                global::System.Threading.Monitor.Enter(this, ref fLockTaken);
                if ((this.m_aEventSinkHelpers != null))
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    int index = 0;
                    if ((0 < count))
                    {
                        do
                        {
                            global::SnapshotViewerControl.DSnapshotViewerEvents_SinkHelper sinkHelper = ((global::SnapshotViewerControl.DSnapshotViewerEvents_SinkHelper)(this.m_aEventSinkHelpers[index]));
                            if (((sinkHelper.m_LastPageDelegate != null)
                                        && sinkHelper.m_LastPageDelegate.Equals(handler)))
                            {
                                // Removing by index keeps the remaining sinks in their add order
                                // for later scans.
                                this.m_aEventSinkHelpers.RemoveAt(index);
                                this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                                if ((count > 1))
                                {
                                    break;
                                }
                                global::System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                            index = (index + 1);
                        }
                        while ((index < count));
                    }
                }
            }
            finally
            {
                if (fLockTaken)
                {
                    global::System.Threading.Monitor.Exit(this);
                }
            }
        }
        /// <summary>
        /// Same pattern as add_FirstPage. The handler receives the int amount the control reports.
        /// </summary>
        public void add_Progress(
                    global::SnapshotViewerControl.DSnapshotViewerEvents_ProgressEventHandler handler)
        {
            global::SnapshotViewerControl.DSnapshotViewerEvents_SinkHelper sinkHelper;
            int cookie;
            bool fLockTaken = false;
            try
            {
                global::System.Threading.Monitor.Enter(this, ref fLockTaken);
                if ((this.m_ConnectionPoint == null))
                {
                    this.Init();
                }
                sinkHelper = new global::SnapshotViewerControl.DSnapshotViewerEvents_SinkHelper();
                cookie = 0;
                this.m_ConnectionPoint.Advise(sinkHelper, out cookie);
                sinkHelper.m_dwCookie = cookie;
                // The stored delegate later receives the Amount argument from the sink's Progress
                // method, unchanged.
                sinkHelper.m_ProgressDelegate = handler;
                this.m_aEventSinkHelpers.Add(sinkHelper);
            }
            finally
            {
                if (fLockTaken)
                {
                    global::System.Threading.Monitor.Exit(this);
                }
            }
        }
        /// <summary>
        /// Same pattern as remove_FirstPage, for Progress.
        /// </summary>
        public void remove_Progress(
                    global::SnapshotViewerControl.DSnapshotViewerEvents_ProgressEventHandler handler)
        {
            bool fLockTaken = false;
            try
            {
                global::System.Threading.Monitor.Enter(this, ref fLockTaken);
                if ((this.m_aEventSinkHelpers != null))
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    int index = 0;
                    if ((0 < count))
                    {
                        do
                        {
                            global::SnapshotViewerControl.DSnapshotViewerEvents_SinkHelper sinkHelper = ((global::SnapshotViewerControl.DSnapshotViewerEvents_SinkHelper)(this.m_aEventSinkHelpers[index]));
                            // Example: remove_Progress(h) on the list [FirstPage sink, Progress
                            // sink holding h] skips index 0 and matches index 1. Because count is
                            // 2, it leaves the FirstPage sink and the connection point in place.
                            if (((sinkHelper.m_ProgressDelegate != null)
                                        && sinkHelper.m_ProgressDelegate.Equals(handler)))
                            {
                                this.m_aEventSinkHelpers.RemoveAt(index);
                                this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                                if ((count > 1))
                                {
                                    break;
                                }
                                global::System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                            index = (index + 1);
                        }
                        while ((index < count));
                    }
                }
            }
            finally
            {
                if (fLockTaken)
                {
                    global::System.Threading.Monitor.Exit(this);
                }
            }
        }
        /// <summary>
        /// Same pattern as add_FirstPage. The handler receives the int ready state.
        /// </summary>
        public void add_ReadyStateChange(
                    global::SnapshotViewerControl.DSnapshotViewerEvents_ReadyStateChangeEventHandler handler)
        {
            global::SnapshotViewerControl.DSnapshotViewerEvents_SinkHelper sinkHelper;
            int cookie;
            bool fLockTaken = false;
            try
            {
                global::System.Threading.Monitor.Enter(this, ref fLockTaken);
                if ((this.m_ConnectionPoint == null))
                {
                    this.Init();
                }
                sinkHelper = new global::SnapshotViewerControl.DSnapshotViewerEvents_SinkHelper();
                cookie = 0;
                this.m_ConnectionPoint.Advise(sinkHelper, out cookie);
                sinkHelper.m_dwCookie = cookie;
                // The stored delegate receives the ReadyState int from the sink's ReadyStateChange
                // method.
                sinkHelper.m_ReadyStateChangeDelegate = handler;
                this.m_aEventSinkHelpers.Add(sinkHelper);
            }
            finally
            {
                if (fLockTaken)
                {
                    global::System.Threading.Monitor.Exit(this);
                }
            }
        }
        /// <summary>
        /// Same pattern as remove_FirstPage, for ReadyStateChange.
        /// </summary>
        public void remove_ReadyStateChange(
                    global::SnapshotViewerControl.DSnapshotViewerEvents_ReadyStateChangeEventHandler handler)
        {
            bool fLockTaken = false;
            try
            {
                global::System.Threading.Monitor.Enter(this, ref fLockTaken);
                if ((this.m_aEventSinkHelpers != null))
                {
                    // The count is taken once, before any removal, for the same reasons as in
                    // remove_FirstPage.
                    int count = this.m_aEventSinkHelpers.Count;
                    int index = 0;
                    if ((0 < count))
                    {
                        do
                        {
                            global::SnapshotViewerControl.DSnapshotViewerEvents_SinkHelper sinkHelper = ((global::SnapshotViewerControl.DSnapshotViewerEvents_SinkHelper)(this.m_aEventSinkHelpers[index]));
                            if (((sinkHelper.m_ReadyStateChangeDelegate != null)
                                        && sinkHelper.m_ReadyStateChangeDelegate.Equals(handler)))
                            {
                                this.m_aEventSinkHelpers.RemoveAt(index);
                                this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                                if ((count > 1))
                                {
                                    break;
                                }
                                // If this ReadyStateChange sink was the only one left, the release
                                // here also ends every other event's ability to fire until some
                                // add_ method runs Init again.
                                global::System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                            index = (index + 1);
                        }
                        while ((index < count));
                    }
                }
            }
            finally
            {
                if (fLockTaken)
                {
                    global::System.Threading.Monitor.Exit(this);
                }
            }
        }
        /// <summary>
        /// The container must implement IConnectionPointContainer, or this cast throws
        /// InvalidCastException. No COM call is made here.
        /// </summary>
        public DSnapshotViewerEvents_EventProvider(object container)
        {
            // A null container passes this cast without error. The failure then surfaces later, as
            // a NullReferenceException when Init calls FindConnectionPoint.
            this.m_ConnectionPointContainer = ((global::System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)(container));
        }
        /// <summary>
        /// Runs the same teardown as finalization, then suppresses the finalizer so that teardown
        /// does not run a second time.
        /// </summary>
        public void Dispose()
        {
            // If Finalize throws, the next line never runs, so the finalizer stays registered and
            // can run again later.
            this.Finalize();
            global::System.GC.SuppressFinalize(this);
        }
    }
    /// <summary>
    /// Outgoing dispinterface: the control calls these members by DispId through IDispatch.
    /// Declaration order does not matter here, but each DispId must match what the control fires.
    /// </summary>
    [global::System.Runtime.InteropServices.ComImport()]
    [global::System.Runtime.InteropServices.Guid("EFAF8180-368C-11D0-AD81-00A0C90DC8D9")]
    [global::System.Runtime.InteropServices.TypeLibType((global::System.Int16) ((global::System.Runtime.InteropServices.TypeLibTypeFlags.FHidden | global::System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)))]
    [global::System.Runtime.InteropServices.InterfaceType(((global::System.Int16) ((global::System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch))))]
    public interface DSnapshotViewerEvents
    {
        /// <summary>
        /// PreserveSig keeps the calls as raw dispatches, with no HRESULT-to-exception mapping.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl((global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall))]
        [global::System.Runtime.InteropServices.DispId(500)]
        void FirstPage();
        /// <summary>
        /// DispId 501. The sink's PrevPage method is reached through this entry.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl((global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall))]
        [global::System.Runtime.InteropServices.DispId(501)]
        void PrevPage();
        /// <summary>
        /// DispId 502, delivered to the sink's NextPage method.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl((global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall))]
        [global::System.Runtime.InteropServices.DispId(502)]
        void NextPage();
        /// <summary>
        /// DispId 503, delivered to the sink's LastPage method.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl((global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall))]
        [global::System.Runtime.InteropServices.DispId(503)]
        void LastPage();
        /// <summary>
        /// Progress and ReadyStateChange sit outside the 500–503 range used by the page events.
        /// Keep each ID exactly as the control fires it.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl((global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall))]
        [global::System.Runtime.InteropServices.DispId(1958)]
        void Progress(
                int Amount);
        /// <summary>
        /// Negative DispIds such as -609 lie in the range COM reserves for standard members, unlike
        /// the 500-series and 1958 used by the other events.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl((global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall))]
        [global::System.Runtime.InteropServices.DispId(-609)]
        void ReadyStateChange(
                int ReadyState);
    }
    /// <summary>
    /// The delegates are ComVisible(false) because COM never calls them directly; only the sink
    /// invokes them.
    /// </summary>
    [global::System.Runtime.InteropServices.ComVisible(false)]
    public delegate void DSnapshotViewerEvents_FirstPageEventHandler();
    /// <summary>
    /// Each delegate signature mirrors its event interface method. The four page events take no
    /// arguments and return nothing.
    /// </summary>
    [global::System.Runtime.InteropServices.ComVisible(false)]
    public delegate void DSnapshotViewerEvents_LastPageEventHandler();
    [global::System.Runtime.InteropServices.ComVisible(false)]
    public delegate void DSnapshotViewerEvents_NextPageEventHandler();
    [global::System.Runtime.InteropServices.ComVisible(false)]
    public delegate void DSnapshotViewerEvents_PrevPageEventHandler();
    /// <summary>
    /// Takes the int that Progress passes, under the same parameter name, Amount.
    /// </summary>
    [global::System.Runtime.InteropServices.ComVisible(false)]
    public delegate void DSnapshotViewerEvents_ProgressEventHandler(
                int Amount);
    /// <summary>
    /// Takes the int that ReadyStateChange passes, under the same parameter name, ReadyState.
    /// </summary>
    [global::System.Runtime.InteropServices.ComVisible(false)]
    public delegate void DSnapshotViewerEvents_ReadyStateChangeEventHandler(
                int ReadyState);
    /// <summary>
    /// Dual interface with no InterfaceType attribute, so it binds as InterfaceIsDual. The
    /// declaration order defines the vtable slots, and reordering members would call the wrong
    /// native methods.
    /// </summary>
    [global::System.Runtime.InteropServices.ComImport()]
    [global::System.Runtime.InteropServices.Guid("EE7C5CD0-368C-11D0-AD81-00A0C90DC8D9")]
    [global::System.Runtime.InteropServices.TypeLibType(((global::System.Int16) ((global::System.Runtime.InteropServices.TypeLibTypeFlags.FHidden | global::System.Runtime.InteropServices.TypeLibTypeFlags.FDual | global::System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable))))]
    public interface ISnapshotViewer
    {
        /// <summary>
        /// These accessors lack PreserveSig, so a failing HRESULT from the control surfaces as a
        /// COMException on get or set. Strings cross as BSTRs.
        /// </summary>
        [global::System.Runtime.InteropServices.DispId(100)]
        string SnapshotPath
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [param: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
            set;
        }
        /// <summary>
        /// DispId 105 is declared second, between 100 and 101. Vtable slots follow this declaration
        /// order, while late-bound callers use the id.
        /// </summary>
        [global::System.Runtime.InteropServices.DispId(105)]
        string CompressedPath
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [param: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
            set;
        }
        /// <summary>
        /// SnapZoom travels as its underlying int. A value cast from an int outside 0–8 still
        /// reaches the control unchanged.
        /// </summary>
        [global::System.Runtime.InteropServices.DispId(101)]
        global::SnapshotViewerControl.SnapZoom Zoom
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }
        /// <summary>
        /// A bool on a COM interface is marshaled by default as VARIANT_BOOL, so true and false
        /// cross as the COM boolean values.
        /// </summary>
        [global::System.Runtime.InteropServices.DispId(102)]
        bool AllowContextMenu
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }
        [global::System.Runtime.InteropServices.DispId(103)]
        bool ShowNavigationButtons
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }
        /// <summary>
        /// A plain int with a setter. This wrapper neither bounds it nor relates it to CurrentPage.
        /// </summary>
        [global::System.Runtime.InteropServices.DispId(106)]
        int PageCount
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }
        /// <summary>
        /// No check against PageCount happens here. Any int is passed to the control as it is.
        /// </summary>
        [global::System.Runtime.InteropServices.DispId(107)]
        int CurrentPage
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }
        /// <summary>
        /// Uses a negative, reserved DispId instead of one from the control's 100-series, so
        /// late-bound callers must ask for -525.
        /// </summary>
        [global::System.Runtime.InteropServices.DispId(-525)]
        int ReadyState
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }
        /// <summary>
        /// Reading Error is an ordinary property call. It throws only when the get itself returns a
        /// failing HRESULT, not because of the value it returns.
        /// </summary>
        [global::System.Runtime.InteropServices.DispId(108)]
        int Error
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }
        /// <summary>
        /// PreserveSig means a failing HRESULT from AboutBox is not turned into an exception, so
        /// failures pass silently.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl((global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall))]
        [global::System.Runtime.InteropServices.DispId(-552)]
        void AboutBox();
        /// <summary>
        /// Without PreserveSig, a failing HRESULT surfaces as a COMException. Calling this with no
        /// argument shows the print dialog, because the default is true.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(200)]
        void PrintSnapshot(
                    [global::System.Runtime.InteropServices.In()]
                bool fShowDialog = true);
        /// <summary>
        /// DispIds 201–204 drive navigation from the caller's side. The event interface uses
        /// 500–503 for its page events, and the two sets of ids cannot be swapped.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(201)]
        void FirstPage();
        /// <summary>
        /// Named PreviousPage here, while the matching event is PrevPage. Each name is fixed by its
        /// own interface.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(202)]
        void PreviousPage();
        /// <summary>
        /// DispId 203. Its position after PreviousPage fixes its vtable slot on the dual interface.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(203)]
        void NextPage();
        /// <summary>
        /// DispId 204, the last of the four navigation calls.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(204)]
        void LastPage();
        /// <summary>
        /// A TypeLibFunc value of 64 is TypeLibFuncFlags.FHidden, which hides the member from
        /// browsers. The two out values are filled by the control.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(205)]
        [global::System.Runtime.InteropServices.TypeLibFuncAttribute(((global::System.Int16)(64)))]
        void GetDesiredExtents(
                    out int pdxDesired,
                    out int pdyDesired);
        /// <summary>
        /// Uses PreserveSig like AboutBox, so errors are not raised as exceptions.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl((global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall))]
        [global::System.Runtime.InteropServices.DispId(206)]
        [global::System.Runtime.InteropServices.TypeLibFuncAttribute(((global::System.Int16)(64)))]
        void NotifyDataChanged();
        /// <summary>
        /// Prints without a dialog to the printer named by the three strings. Each is marshaled as
        /// a BSTR and passed through unchecked, and a null string is sent as a null BSTR.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(207)]
        void PrintSnapshotDirect(
                    [global::System.Runtime.InteropServices.In()]
                [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
                string bstrDriverName,
                    [global::System.Runtime.InteropServices.In()]
                [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
                string bstrPrinterName,
                    [global::System.Runtime.InteropServices.In()]
                [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
                string bstrPortName);
    }
    /// <summary>
    /// The numbers are the codes the control expects. They run from fit and fill down through
    /// decreasing percentages, not in size order, so renumbering or reordering changes which zoom
    /// is applied.
    /// </summary>
    public enum SnapZoom
    {
        /// <summary>
        /// 0 is default(SnapZoom), so an unset SnapZoom field or variable means fit.
        /// </summary>
        snapZoomToFit = 0,
        snapZoomToFill = 1,
        /// <summary>
        /// Example: larger zooms get smaller codes here, with 200 percent at 2 and 10 percent at 8.
        /// </summary>
        snapZoom200Percent = 2,
        snapZoom150Percent = 3,
        /// <summary>
        /// Example: setting Zoom to snapZoom100Percent sends 4 to the control, not 100.
        /// </summary>
        snapZoom100Percent = 4,
        snapZoom75Percent = 5,
        snapZoom50Percent = 6,
        snapZoom25Percent = 7,
        /// <summary>
        /// The highest named code. The enum names nothing above 8.
        /// </summary>
        snapZoom10Percent = 8,
    }
    /// <summary>
    /// ComImport class: creating it activates the COM class with this GUID, and the extern members
    /// dispatch to that object. The source-interfaces string lists interface names separated by NUL
    /// and ends with a double NUL; the runtime uses it to wire up events.
    /// </summary>
    [global::System.Runtime.InteropServices.ComImport()]
    [global::System.Runtime.InteropServices.Guid("F0E42D50-368C-11D0-AD81-00A0C90DC8D9")]
    [global::System.Runtime.InteropServices.ClassInterface(((global::System.Int16)(0)))]
    [global::System.Runtime.InteropServices.ComSourceInterfaces("SnapshotViewerControl.DSnapshotViewerEvents\0\0")]
    [global::System.Runtime.InteropServices.TypeLibType(((global::System.Int16) ((global::System.Runtime.InteropServices.TypeLibTypeFlags.FCanCreate))))]
    public class SnapshotViewerClass : global::SnapshotViewerControl.ISnapshotViewer, global::SnapshotViewerControl.SnapshotViewer, global::SnapshotViewerControl.DSnapshotViewerEvents_Event
    {
        /// <summary>
        /// ClassInterface 0 is ClassInterfaceType.None, so no class interface is generated. Each
        /// extern member has no managed body, and the runtime forwards every call to the COM
        /// object.
        /// </summary>
        [global::System.Runtime.InteropServices.DispId(100)]
        public virtual extern string SnapshotPath
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [param: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
            set;
        }
        /// <summary>
        /// DispId 105 again. It must equal the value on ISnapshotViewer.CompressedPath.
        /// </summary>
        [global::System.Runtime.InteropServices.DispId(105)]
        public virtual extern string CompressedPath
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [param: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
            set;
        }
        /// <summary>
        /// The class property carries the same SnapZoom type as the interface, so the enum-to-int
        /// marshaling is the same on both paths.
        /// </summary>
        [global::System.Runtime.InteropServices.DispId(101)]
        public virtual extern global::SnapshotViewerControl.SnapZoom Zoom
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }
        [global::System.Runtime.InteropServices.DispId(102)]
        public virtual extern bool AllowContextMenu
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }
        [global::System.Runtime.InteropServices.DispId(103)]
        public virtual extern bool ShowNavigationButtons
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }
        [global::System.Runtime.InteropServices.DispId(106)]
        public virtual extern int PageCount
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }
        [global::System.Runtime.InteropServices.DispId(107)]
        public virtual extern int CurrentPage
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }
        /// <summary>
        /// DispId -525 repeats the interface's value, so early-bound and late-bound access reach
        /// the same control property.
        /// </summary>
        [global::System.Runtime.InteropServices.DispId(-525)]
        public virtual extern int ReadyState
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }
        [global::System.Runtime.InteropServices.DispId(108)]
        public virtual extern int Error
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }
        /// <summary>
        /// A C# class cannot have an event and a method with the same name. This class has
        /// FirstPage, NextPage and LastPage methods, so those three events carry an Event suffix.
        /// </summary>
        public virtual extern event global::SnapshotViewerControl.DSnapshotViewerEvents_FirstPageEventHandler FirstPageEvent;
        /// <summary>
        /// PrevPage keeps its plain name because the class's navigation method is called
        /// PreviousPage, so nothing clashes.
        /// </summary>
        public virtual extern event global::SnapshotViewerControl.DSnapshotViewerEvents_PrevPageEventHandler PrevPage;
        public virtual extern event global::SnapshotViewerControl.DSnapshotViewerEvents_NextPageEventHandler NextPageEvent;
        public virtual extern event global::SnapshotViewerControl.DSnapshotViewerEvents_LastPageEventHandler LastPageEvent;
        /// <summary>
        /// Progress and ReadyStateChange also keep their plain names. The class has a ReadyState
        /// property but no other member called ReadyStateChange.
        /// </summary>
        public virtual extern event global::SnapshotViewerControl.DSnapshotViewerEvents_ProgressEventHandler Progress;
        public virtual extern event global::SnapshotViewerControl.DSnapshotViewerEvents_ReadyStateChangeEventHandler ReadyStateChange;
        /// <summary>
        /// PreserveSig is kept in step with ISnapshotViewer. AboutBox and NotifyDataChanged return
        /// without throwing on failure.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl((global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall))]
        [global::System.Runtime.InteropServices.DispId(-552)]
        public virtual extern void AboutBox();
        /// <summary>
        /// Every DispId here must match the one on ISnapshotViewer for the same member.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(200)]
        public virtual extern void PrintSnapshot(
                    [global::System.Runtime.InteropServices.In()]
                bool fShowDialog = true);
        /// <summary>
        /// DispId 201, the same id as ISnapshotViewer.FirstPage. This method is distinct from the
        /// FirstPageEvent event above.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(201)]
        public virtual extern void FirstPage();
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(202)]
        public virtual extern void PreviousPage();
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(203)]
        public virtual extern void NextPage();
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(204)]
        public virtual extern void LastPage();
        /// <summary>
        /// Both out ints are assigned from the control's reply. On a failing HRESULT the call
        /// throws instead of returning them.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(205)]
        [global::System.Runtime.InteropServices.TypeLibFuncAttribute(((global::System.Int16)(64)))]
        public virtual extern void GetDesiredExtents(
                    out int pdxDesired,
                    out int pdyDesired);
        /// <summary>
        /// Uses PreserveSig like ISnapshotViewer, so a failure here returns quietly instead of
        /// throwing.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl((global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall))]
        [global::System.Runtime.InteropServices.DispId(206)]
        [global::System.Runtime.InteropServices.TypeLibFuncAttribute(((global::System.Int16)(64)))]
        public virtual extern void NotifyDataChanged();
        /// <summary>
        /// Three BSTR strings in driver, printer, port order. Swapped arguments are not detected
        /// here and reach the control as they are.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(207)]
        public virtual extern void PrintSnapshotDirect(
                    [global::System.Runtime.InteropServices.In()]
                [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
                string bstrDriverName,
                    [global::System.Runtime.InteropServices.In()]
                [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
                string bstrPrinterName,
                    [global::System.Runtime.InteropServices.In()]
                [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
                string bstrPortName);
    }
    /// <summary>
    /// Same members, DispIds and event source as SnapshotViewerClass, bound to a different class
    /// GUID. Changes to one class must be mirrored in the other.
    /// </summary>
    [global::System.Runtime.InteropServices.ComImport()]
    [global::System.Runtime.InteropServices.Guid("F0E42D60-368C-11D0-AD81-00A0C90DC8D9")]
    [global::System.Runtime.InteropServices.TypeLibType(((global::System.Int16)(2)))]
    [global::System.Runtime.InteropServices.ClassInterface(((global::System.Int16)(0)))]
    [global::System.Runtime.InteropServices.ComSourceInterfaces("SnapshotViewerControl.DSnapshotViewerEvents\0\0")]
    public class SnapshotViewerDeprecatedClass : global::SnapshotViewerControl.ISnapshotViewer, global::SnapshotViewerControl.SnapshotViewerDeprecated, global::SnapshotViewerControl.DSnapshotViewerEvents_Event
    {
        /// <summary>
        /// TypeLibType 2 on this class is TypeLibTypeFlags.FCanCreate, the flag SnapshotViewerClass
        /// names directly. Its class GUID and the SnapshotViewerDeprecated interface are what set
        /// it apart.
        /// </summary>
        [global::System.Runtime.InteropServices.DispId(100)]
        public virtual extern string SnapshotPath
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [param: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
            set;
        }
        [global::System.Runtime.InteropServices.DispId(105)]
        public virtual extern string CompressedPath
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [param: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
            set;
        }
        /// <summary>
        /// Zoom has the same SnapZoom type and DispId 101 as in SnapshotViewerClass, so the same
        /// codes apply here.
        /// </summary>
        [global::System.Runtime.InteropServices.DispId(101)]
        public virtual extern global::SnapshotViewerControl.SnapZoom Zoom
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }
        [global::System.Runtime.InteropServices.DispId(102)]
        public virtual extern bool AllowContextMenu
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }
        [global::System.Runtime.InteropServices.DispId(103)]
        public virtual extern bool ShowNavigationButtons
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }
        [global::System.Runtime.InteropServices.DispId(106)]
        public virtual extern int PageCount
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }
        [global::System.Runtime.InteropServices.DispId(107)]
        public virtual extern int CurrentPage
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }
        /// <summary>
        /// DispId -525 again, kept equal to the interface and to the other class.
        /// </summary>
        [global::System.Runtime.InteropServices.DispId(-525)]
        public virtual extern int ReadyState
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }
        [global::System.Runtime.InteropServices.DispId(108)]
        public virtual extern int Error
        {
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }
        /// <summary>
        /// The event names match SnapshotViewerClass, including the Event suffix on the three names
        /// that clash with navigation methods.
        /// </summary>
        public virtual extern event global::SnapshotViewerControl.DSnapshotViewerEvents_FirstPageEventHandler FirstPageEvent;
        public virtual extern event global::SnapshotViewerControl.DSnapshotViewerEvents_PrevPageEventHandler PrevPage;
        public virtual extern event global::SnapshotViewerControl.DSnapshotViewerEvents_NextPageEventHandler NextPageEvent;
        public virtual extern event global::SnapshotViewerControl.DSnapshotViewerEvents_LastPageEventHandler LastPageEvent;
        public virtual extern event global::SnapshotViewerControl.DSnapshotViewerEvents_ProgressEventHandler Progress;
        public virtual extern event global::SnapshotViewerControl.DSnapshotViewerEvents_ReadyStateChangeEventHandler ReadyStateChange;
        /// <summary>
        /// Must keep the same PreserveSig choices as ISnapshotViewer.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl((global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall))]
        [global::System.Runtime.InteropServices.DispId(-552)]
        public virtual extern void AboutBox();
        /// <summary>
        /// PrintSnapshot also defaults fShowDialog to true here, so a call with no argument shows
        /// the dialog on either class.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(200)]
        public virtual extern void PrintSnapshot(
                    [global::System.Runtime.InteropServices.In()]
                bool fShowDialog = true);
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(201)]
        public virtual extern void FirstPage();
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(202)]
        public virtual extern void PreviousPage();
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(203)]
        public virtual extern void NextPage();
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(204)]
        public virtual extern void LastPage();
        /// <summary>
        /// TypeLibFunc 64 keeps this member hidden, as on the interface. The two out values come
        /// back from the control.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(205)]
        [global::System.Runtime.InteropServices.TypeLibFuncAttribute(((global::System.Int16)(64)))]
        public virtual extern void GetDesiredExtents(
                    out int pdxDesired,
                    out int pdyDesired);
        /// <summary>
        /// Uses PreserveSig, matching ISnapshotViewer and SnapshotViewerClass, so a failure does
        /// not throw.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl((global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall))]
        [global::System.Runtime.InteropServices.DispId(206)]
        [global::System.Runtime.InteropServices.TypeLibFuncAttribute(((global::System.Int16)(64)))]
        public virtual extern void NotifyDataChanged();
        /// <summary>
        /// Any member added to ISnapshotViewer must also be implemented here and in
        /// SnapshotViewerClass, with the same DispId, or these classes no longer implement the
        /// interface.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [global::System.Runtime.InteropServices.DispId(207)]
        public virtual extern void PrintSnapshotDirect(
                    [global::System.Runtime.InteropServices.In()]
                [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
                string bstrDriverName,
                    [global::System.Runtime.InteropServices.In()]
                [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
                string bstrPrinterName,
                    [global::System.Runtime.InteropServices.In()]
                [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
                string bstrPortName);
    }
}
