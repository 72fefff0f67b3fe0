/*
 * Hosts a COM control as a Windows Forms control. AxHost creates the COM object, AttachInterfaces
 * casts it to ISnapshotViewer and stores it in ocx, and each property and method of
 * AxSnapshotViewer checks ocx and forwards the call to it. Events flow the other way. CreateSink
 * registers an AxSnapshotViewerEventMulticaster with the COM object's connection point for
 * DSnapshotViewerEvents. Each callback on it builds an argument object and calls an internal Raise
 * method on the owning AxSnapshotViewer, which invokes the handlers stored by the matching public
 * event. Until ocx is set, or if attaching failed, every forwarding member throws
 * AxHost.InvalidActiveXStateException.
 */
namespace AxSnapshotViewerControl {
    using System;
    using System.ComponentModel;
    using System.Runtime.InteropServices;
    using System.Windows.Forms;
    
    
    /// <summary>
    /// The CLSID here and the string passed to the base constructor are the same value, and AxHost
    /// creates the COM object from the constructor's copy, so change both together;
    /// DesignTimeVisible(true) lets the control appear in the designer toolbox.
    /// </summary>
    [AxHost.ClsidAttribute("{f0e42d50-368c-11d0-ad81-00a0c90dc8d9}")]
    [DesignTimeVisibleAttribute(true)]
    public class AxSnapshotViewer : AxHost {
        /// <summary>
        /// Typed reference to the COM object, written only by AttachInterfaces; it is null before
        /// the control is created or if the cast there failed, which is why every property and
        /// method checks it first.
        /// </summary>
        private SnapshotViewerControl.ISnapshotViewer ocx;
        
        /// <summary>
        /// Sink handed to the connection point in CreateSink; holding it in a field keeps it
        /// reachable while the COM object may still call it.
        /// </summary>
        private AxSnapshotViewerEventMulticaster eventMulticaster;
        
        /// <summary>
        /// Connection handle from CreateSink that DetachSink needs to unregister the sink; it stays
        /// null if CreateSink failed.
        /// </summary>
        private System.Windows.Forms.AxHost.ConnectionPointCookie cookie;
        
        /// <summary>
        /// Backing delegates for the public events, one field per event; null means no handler is
        /// attached, and the matching Raise method then does nothing.
        /// </summary>
        private EventHandler onFirstPageEvent;
        
        private EventHandler onPrevPageEvent;
        
        private EventHandler onNextPageEvent;
        
        private EventHandler onLastPageEvent;
        
        /// <summary>
        /// These two take the argument classes defined below as their second parameter, as the
        /// Raise methods show, instead of EventArgs.
        /// </summary>
        private DSnapshotViewerEvents_ProgressEventHandler onProgressEvent;
        
        private DSnapshotViewerEvents_ReadyStateChangeEventHandler onReadyStateChangeEvent;
        
        public AxSnapshotViewer() : 
                base("f0e42d50-368c-11d0-ad81-00a0c90dc8d9") {
            // Routes AxHost's About box request to AboutBox, which throws
            // InvalidActiveXStateException if ocx is not yet set.
            this.SetAboutBoxDelegate(new AboutBoxDelegate(this.AboutBox));
        }
        
        /// <summary>
        /// Each property below has the same shape: if ocx is null it throws
        /// InvalidActiveXStateException naming the property and whether a get or a set was tried,
        /// otherwise it reads or writes the same-named member of ocx. Hidden serialization
        /// visibility means the form designer does not save values for these properties.
        /// </summary>
        [BindableAttribute(true)]
        [DispIdAttribute(100)]
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        public virtual string SnapshotPath {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("SnapshotPath", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.SnapshotPath;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("SnapshotPath", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.SnapshotPath = value;
            }
        }
        
        /// <summary>
        /// Browsable(false) hides CompressedPath from the property grid, but code can still get and
        /// set it through ocx like the others.
        /// </summary>
        [BrowsableAttribute(false)]
        [BindableAttribute(true)]
        [DispIdAttribute(105)]
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        public virtual string CompressedPath {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("CompressedPath", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.CompressedPath;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("CompressedPath", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.CompressedPath = value;
            }
        }
        
        /// <summary>
        /// The SnapZoom value passes to and from ocx unchanged; no range check happens in this
        /// wrapper.
        /// </summary>
        [BindableAttribute(true)]
        [DispIdAttribute(101)]
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        public virtual SnapshotViewerControl.SnapZoom Zoom {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("Zoom", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Zoom;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("Zoom", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Zoom = value;
            }
        }
        
        [BindableAttribute(true)]
        [DispIdAttribute(102)]
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        public virtual bool AllowContextMenu {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("AllowContextMenu", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.AllowContextMenu;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("AllowContextMenu", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.AllowContextMenu = value;
            }
        }
        
        [BindableAttribute(true)]
        [DispIdAttribute(103)]
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        public virtual bool ShowNavigationButtons {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("ShowNavigationButtons", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.ShowNavigationButtons;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("ShowNavigationButtons", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.ShowNavigationButtons = value;
            }
        }
        
        /// <summary>
        /// PageCount and CurrentPage are plain ints with no bounds checks here; for example,
        /// setting CurrentPage to 0 or to a value above PageCount goes straight to ocx, and what
        /// happens then is decided by the COM object.
        /// </summary>
        [BindableAttribute(true)]
        [DispIdAttribute(106)]
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        public virtual int PageCount {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("PageCount", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.PageCount;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("PageCount", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.PageCount = value;
            }
        }
        
        [BindableAttribute(true)]
        [DispIdAttribute(107)]
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        public virtual int CurrentPage {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("CurrentPage", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.CurrentPage;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("CurrentPage", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.CurrentPage = value;
            }
        }
        
        [BindableAttribute(true)]
        [DispIdAttribute(-525)]
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        public virtual int ReadyState {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("ReadyState", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.ReadyState;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("ReadyState", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.ReadyState = value;
            }
        }
        
        [BindableAttribute(true)]
        [DispIdAttribute(108)]
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        public virtual int Error {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("Error", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Error;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("Error", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Error = value;
            }
        }
        
        /// <summary>
        /// FirstPageEvent is raised when the COM object calls the sink's FirstPage callback. It is
        /// separate from the FirstPage() method, which asks the control to move. The accessors
        /// install a new delegate through a compare-and-swap loop, so concurrent add and remove
        /// calls do not lose a handler.
        /// </summary>
        public event EventHandler FirstPageEvent {
            add {
                EventHandler eventHandler;
                EventHandler prev;
                eventHandler = this.onFirstPageEvent;
                do {
                    prev = eventHandler;
                    // If prev is null, Combine returns value itself. The first handler added
                    // becomes the whole invocation list.
                    // CompareExchange returns the value that was actually in the field. The loop
                    // ends only when that equals prev, which means the swap took effect.
                    eventHandler = System.Threading.Interlocked.CompareExchange(ref this.onFirstPageEvent, (EventHandler)System.Delegate.Combine(prev, value), prev);
                }
                while ((eventHandler != prev));
            }
            // Remove mirrors add. Delegate.Remove drops the last occurrence of value from the
            // list. If value is not in the list, the same delegate comes back and the swap
            // succeeds with no change. Removing the only handler sets the field back to null.
            remove {
                EventHandler eventHandler;
                EventHandler prev;
                eventHandler = this.onFirstPageEvent;
                do {
                    prev = eventHandler;
                    eventHandler = System.Threading.Interlocked.CompareExchange(ref this.onFirstPageEvent, (EventHandler)System.Delegate.Remove(prev, value), prev);
                }
                while ((eventHandler != prev));
            }
        }
        
        /// <summary>
        /// PrevPage is the event raised by the sink's PrevPage callback through RaiseOnPrevPage;
        /// the method that asks the control to move back is PreviousPage.
        /// </summary>
        public event EventHandler PrevPage {
            add {
                EventHandler eventHandler;
                EventHandler prev;
                eventHandler = this.onPrevPageEvent;
                do {
                    prev = eventHandler;
                    eventHandler = System.Threading.Interlocked.CompareExchange(ref this.onPrevPageEvent, (EventHandler)System.Delegate.Combine(prev, value), prev);
                }
                while ((eventHandler != prev));
            }
            remove {
                EventHandler eventHandler;
                EventHandler prev;
                eventHandler = this.onPrevPageEvent;
                do {
                    prev = eventHandler;
                    eventHandler = System.Threading.Interlocked.CompareExchange(ref this.onPrevPageEvent, (EventHandler)System.Delegate.Remove(prev, value), prev);
                }
                while ((eventHandler != prev));
            }
        }
        
        public event EventHandler NextPageEvent {
            add {
                EventHandler eventHandler;
                EventHandler prev;
                eventHandler = this.onNextPageEvent;
                do {
                    prev = eventHandler;
                    eventHandler = System.Threading.Interlocked.CompareExchange(ref this.onNextPageEvent, (EventHandler)System.Delegate.Combine(prev, value), prev);
                }
                while ((eventHandler != prev));
            }
            remove {
                EventHandler eventHandler;
                EventHandler prev;
                eventHandler = this.onNextPageEvent;
                do {
                    prev = eventHandler;
                    eventHandler = System.Threading.Interlocked.CompareExchange(ref this.onNextPageEvent, (EventHandler)System.Delegate.Remove(prev, value), prev);
                }
                while ((eventHandler != prev));
            }
        }
        
        public event EventHandler LastPageEvent {
            add {
                EventHandler eventHandler;
                EventHandler prev;
                eventHandler = this.onLastPageEvent;
                do {
                    prev = eventHandler;
                    eventHandler = System.Threading.Interlocked.CompareExchange(ref this.onLastPageEvent, (EventHandler)System.Delegate.Combine(prev, value), prev);
                }
                while ((eventHandler != prev));
            }
            remove {
                EventHandler eventHandler;
                EventHandler prev;
                eventHandler = this.onLastPageEvent;
                do {
                    prev = eventHandler;
                    eventHandler = System.Threading.Interlocked.CompareExchange(ref this.onLastPageEvent, (EventHandler)System.Delegate.Remove(prev, value), prev);
                }
                while ((eventHandler != prev));
            }
        }
        
        /// <summary>
        /// Progress handlers receive a DSnapshotViewerEvents_ProgressEvent whose amount field holds
        /// the int the COM object passed to the sink.
        /// </summary>
        public event DSnapshotViewerEvents_ProgressEventHandler Progress {
            add {
                DSnapshotViewerEvents_ProgressEventHandler eventHandler;
                DSnapshotViewerEvents_ProgressEventHandler prev;
                eventHandler = this.onProgressEvent;
                do {
                    prev = eventHandler;
                    eventHandler = System.Threading.Interlocked.CompareExchange(ref this.onProgressEvent, (DSnapshotViewerEvents_ProgressEventHandler)System.Delegate.Combine(prev, value), prev);
                }
                while ((eventHandler != prev));
            }
            remove {
                DSnapshotViewerEvents_ProgressEventHandler eventHandler;
                DSnapshotViewerEvents_ProgressEventHandler prev;
                eventHandler = this.onProgressEvent;
                do {
                    prev = eventHandler;
                    eventHandler = System.Threading.Interlocked.CompareExchange(ref this.onProgressEvent, (DSnapshotViewerEvents_ProgressEventHandler)System.Delegate.Remove(prev, value), prev);
                }
                while ((eventHandler != prev));
            }
        }
        
        /// <summary>
        /// ReadyStateChange handlers receive a DSnapshotViewerEvents_ReadyStateChangeEvent carrying
        /// the int from the sink's callback; the ReadyState property is not read to build it.
        /// </summary>
        public event DSnapshotViewerEvents_ReadyStateChangeEventHandler ReadyStateChange {
            add {
                DSnapshotViewerEvents_ReadyStateChangeEventHandler eventHandler;
                DSnapshotViewerEvents_ReadyStateChangeEventHandler prev;
                eventHandler = this.onReadyStateChangeEvent;
                do {
                    prev = eventHandler;
                    eventHandler = System.Threading.Interlocked.CompareExchange(ref this.onReadyStateChangeEvent, (DSnapshotViewerEvents_ReadyStateChangeEventHandler)System.Delegate.Combine(prev, value), prev);
                }
                while ((eventHandler != prev));
            }
            remove {
                DSnapshotViewerEvents_ReadyStateChangeEventHandler eventHandler;
                DSnapshotViewerEvents_ReadyStateChangeEventHandler prev;
                eventHandler = this.onReadyStateChangeEvent;
                do {
                    prev = eventHandler;
                    eventHandler = System.Threading.Interlocked.CompareExchange(ref this.onReadyStateChangeEvent, (DSnapshotViewerEvents_ReadyStateChangeEventHandler)System.Delegate.Remove(prev, value), prev);
                }
                while ((eventHandler != prev));
            }
        }
        
        /// <summary>
        /// Shows the control's About box through ocx; the constructor also registers this method
        /// with AxHost.
        /// </summary>
        public virtual void AboutBox() {
            if ((this.ocx == null)) {
                throw new AxHost.InvalidActiveXStateException("AboutBox", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.AboutBox();
        }
        
        /// <summary>
        /// The parameterless overload is the same as PrintSnapshot(true): it passes fShowDialog =
        /// true to ocx.
        /// </summary>
        public virtual void PrintSnapshot() {
            if ((this.ocx == null)) {
                throw new AxHost.InvalidActiveXStateException("PrintSnapshot", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.PrintSnapshot(true);
        }
        
        public virtual void PrintSnapshot(bool fShowDialog) {
            if ((this.ocx == null)) {
                throw new AxHost.InvalidActiveXStateException("PrintSnapshot", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.PrintSnapshot(fShowDialog);
        }
        
        public virtual void FirstPage() {
            if ((this.ocx == null)) {
                throw new AxHost.InvalidActiveXStateException("FirstPage", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.FirstPage();
        }
        
        public virtual void PreviousPage() {
            if ((this.ocx == null)) {
                throw new AxHost.InvalidActiveXStateException("PreviousPage", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.PreviousPage();
        }
        
        public virtual void NextPage() {
            if ((this.ocx == null)) {
                throw new AxHost.InvalidActiveXStateException("NextPage", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.NextPage();
        }
        
        public virtual void LastPage() {
            if ((this.ocx == null)) {
                throw new AxHost.InvalidActiveXStateException("LastPage", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.LastPage();
        }
        
        /// <summary>
        /// Both out values come straight from ocx with no unit conversion; if ocx is null the
        /// exception is thrown before either is assigned.
        /// </summary>
        public virtual void GetDesiredExtents(out int pdxDesired, out int pdyDesired) {
            if ((this.ocx == null)) {
                throw new AxHost.InvalidActiveXStateException("GetDesiredExtents", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.GetDesiredExtents(out pdxDesired, out pdyDesired);
        }
        
        public virtual void NotifyDataChanged() {
            if ((this.ocx == null)) {
                throw new AxHost.InvalidActiveXStateException("NotifyDataChanged", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.NotifyDataChanged();
        }
        
        /// <summary>
        /// The three strings go to ocx as given; null or empty values are not checked here.
        /// </summary>
        public virtual void PrintSnapshotDirect(string bstrDriverName, string bstrPrinterName, string bstrPortName) {
            if ((this.ocx == null)) {
                throw new AxHost.InvalidActiveXStateException("PrintSnapshotDirect", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.PrintSnapshotDirect(bstrDriverName, bstrPrinterName, bstrPortName);
        }
        
        /// <summary>
        /// AxHost calls this to hook up events. It builds the multicaster, then a
        /// ConnectionPointCookie that connects it to ocx's connection point for
        /// DSnapshotViewerEvents. It reads ocx, so it depends on AttachInterfaces having set it
        /// first. Any exception is caught and dropped. The control still accepts calls, but the COM
        /// object has no sink to call, so no event handler is raised, and cookie stays null.
        /// </summary>
        protected override void CreateSink() {
            try {
                this.eventMulticaster = new AxSnapshotViewerEventMulticaster(this);
                this.cookie = new System.Windows.Forms.AxHost.ConnectionPointCookie(this.ocx, this.eventMulticaster, typeof(SnapshotViewerControl.DSnapshotViewerEvents));
            }
            catch (System.Exception ) {
            }
        }
        
        /// <summary>
        /// AxHost calls this to unregister the sink through the cookie. If CreateSink never set
        /// cookie, the call on the null field throws and the catch absorbs it, so detaching then
        /// has no effect.
        /// </summary>
        protected override void DetachSink() {
            try {
                this.cookie.Disconnect();
            }
            catch (System.Exception ) {
            }
        }
        
        /// <summary>
        /// AxHost calls this once the COM object exists: GetOcx returns it and the cast fills ocx.
        /// If the object does not support ISnapshotViewer the cast throws, the exception is
        /// dropped, and ocx stays null, so later member calls throw InvalidActiveXStateException.
        /// </summary>
        protected override void AttachInterfaces() {
            try {
                this.ocx = ((SnapshotViewerControl.ISnapshotViewer)(this.GetOcx()));
            }
            catch (System.Exception ) {
            }
        }
        
        /// <summary>
        /// The Raise methods are internal and are called from the multicaster. Each checks its
        /// delegate field for null, so with no subscribers the callback does nothing. Otherwise it
        /// invokes the whole invocation list in order with the given sender and args. An exception
        /// from a handler propagates out to the multicaster method that called it.
        /// </summary>
        internal void RaiseOnFirstPageEvent(object sender, System.EventArgs e) {
            if ((this.onFirstPageEvent != null)) {
                this.onFirstPageEvent(sender, e);
            }
        }
        
        internal void RaiseOnPrevPage(object sender, System.EventArgs e) {
            if ((this.onPrevPageEvent != null)) {
                this.onPrevPageEvent(sender, e);
            }
        }
        
        internal void RaiseOnNextPageEvent(object sender, System.EventArgs e) {
            if ((this.onNextPageEvent != null)) {
                this.onNextPageEvent(sender, e);
            }
        }
        
        internal void RaiseOnLastPageEvent(object sender, System.EventArgs e) {
            if ((this.onLastPageEvent != null)) {
                this.onLastPageEvent(sender, e);
            }
        }
        
        /// <summary>
        /// e was built by the multicaster and carries the amount the COM object sent.
        /// </summary>
        internal void RaiseOnProgress(object sender, DSnapshotViewerEvents_ProgressEvent e) {
            if ((this.onProgressEvent != null)) {
                this.onProgressEvent(sender, e);
            }
        }
        
        internal void RaiseOnReadyStateChange(object sender, DSnapshotViewerEvents_ReadyStateChangeEvent e) {
            if ((this.onReadyStateChangeEvent != null)) {
                this.onReadyStateChangeEvent(sender, e);
            }
        }
    }
    
    /// <summary>
    /// Argument object for the Progress event; its public field is set once by the constructor from
    /// the callback's amount and can be reassigned by any handler.
    /// </summary>
    public class DSnapshotViewerEvents_ProgressEvent {
        
        public int amount;
        
        public DSnapshotViewerEvents_ProgressEvent(int amount) {
            this.amount = amount;
        }
    }
    
    /// <summary>
    /// Argument object for ReadyStateChange, holding the readyState int from the callback as a
    /// public field.
    /// </summary>
    public class DSnapshotViewerEvents_ReadyStateChangeEvent {
        
        public int readyState;
        
        public DSnapshotViewerEvents_ReadyStateChangeEvent(int readyState) {
            this.readyState = readyState;
        }
    }
    
    /// <summary>
    /// ClassInterfaceType.None means COM sees this object only through the interfaces it
    /// implements, here DSnapshotViewerEvents, the same interface type CreateSink passes to the
    /// connection point.
    /// </summary>
    [ClassInterfaceAttribute(ClassInterfaceType.None)]
    public class AxSnapshotViewerEventMulticaster : SnapshotViewerControl.DSnapshotViewerEvents {
        
        /// <summary>
        /// Owning control, set once in the constructor; it is both the target of each Raise call
        /// and the sender handed to handlers.
        /// </summary>
        private AxSnapshotViewer parent;
        
        public AxSnapshotViewerEventMulticaster(AxSnapshotViewer parent) {
            this.parent = parent;
        }
        
        /// <summary>
        /// Each callback below turns a COM event into a .NET one: it builds the argument object and
        /// passes parent, not the COM object, as the sender. FirstPage, NextPage and LastPage raise
        /// the events whose names end in Event, and PrevPage raises PrevPage.
        /// </summary>
        public virtual void FirstPage() {
            System.EventArgs e = new System.EventArgs();
            this.parent.RaiseOnFirstPageEvent(parent, e);
        }
        
        public virtual void PrevPage() {
            System.EventArgs e = new System.EventArgs();
            this.parent.RaiseOnPrevPage(parent, e);
        }
        
        public virtual void NextPage() {
            System.EventArgs e = new System.EventArgs();
            this.parent.RaiseOnNextPageEvent(parent, e);
        }
        
        public virtual void LastPage() {
            System.EventArgs e = new System.EventArgs();
            this.parent.RaiseOnLastPageEvent(parent, e);
        }
        
        /// <summary>
        /// amount is wrapped unchanged; for example a callback of Progress(75) reaches handlers of
        /// AxSnapshotViewer.Progress as e.amount == 75.
        /// </summary>
        public virtual void Progress(int amount) {
            DSnapshotViewerEvents_ProgressEvent e = new DSnapshotViewerEvents_ProgressEvent(amount);
            this.parent.RaiseOnProgress(parent, e);
        }
        
        /// <summary>
        /// readyState is wrapped unchanged and passed to RaiseOnReadyStateChange; the parent's
        /// ReadyState property is neither read nor updated here.
        /// </summary>
        public virtual void ReadyStateChange(int readyState) {
            DSnapshotViewerEvents_ReadyStateChangeEvent e = new DSnapshotViewerEvents_ReadyStateChangeEvent(readyState);
            this.parent.RaiseOnReadyStateChange(parent, e);
        }
    }
}
