/*
 * Hosts a COM snapshot viewer control in Windows Forms by deriving from AxHost and forwarding
 * calls in both directions. Outgoing calls (properties and methods) go to the ocx interface, which
 * AttachInterfaces fetches from GetOcx; each member throws InvalidActiveXStateException while ocx
 * is null. Incoming COM events reach AxSnapshotViewerDeprecatedEventMulticaster through the
 * connection point set up in CreateSink. The multicaster re-raises each one as a .NET event on the
 * wrapper, with the wrapper as sender. CreateSink passes ocx to the connection point, so it can
 * only connect once AttachInterfaces has stored the interface.
 */
using System;
using System.ComponentModel;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace AxSnapshotViewerControl
{
	/// <summary>
	/// The CLSID here must match the string passed to the base constructor below, since both
	/// identify the same COM class.
	/// </summary>
	[System.ComponentModel.DesignTimeVisible(true)]
    [AxHost.ClsidAttribute("{f0e42d60-368c-11d0-ad81-00a0c90dc8d9}")]
    public class AxSnapshotViewerDeprecated : AxHost
    {
		
		// Ocx property SnapshotPath
        [DispId(100)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Bindable(BindableSupport.Yes)]
		public virtual System.String SnapshotPath
		{
			get
			{
				// Every member repeats this guard: ocx is null until AttachInterfaces succeeds,
				// and also stays null if that cast failed. The exception names the member and
				// whether it was a get, set or invoke.
				if(ocx == null)
					throw new  AxHost.InvalidActiveXStateException("SnapshotPath", AxHost.ActiveXInvokeKind.PropertyGet);
				return ocx.SnapshotPath;
			}
			set
			{
				if(ocx == null)
					throw new  AxHost.InvalidActiveXStateException("SnapshotPath", AxHost.ActiveXInvokeKind.PropertySet);
				ocx.SnapshotPath = value;
			}
		}
		
		// Ocx property CompressedPath
        [DispId(105)]
		[Bindable(true)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
		public virtual System.String CompressedPath
		{
			// Unlike the other properties, this one is hidden from the property grid by
			// Browsable(false), yet it can still be read and written in code.
			get
			{
				if(ocx == null)
					throw new  AxHost.InvalidActiveXStateException("CompressedPath", AxHost.ActiveXInvokeKind.PropertyGet);
				return ocx.CompressedPath;
			}
			set
			{
				if(ocx == null)
					throw new  AxHost.InvalidActiveXStateException("CompressedPath", AxHost.ActiveXInvokeKind.PropertySet);
				ocx.CompressedPath = value;
			}
		}
		
		// Ocx property Zoom
        [DispId(101)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Bindable(BindableSupport.Yes)]
		public virtual SnapshotViewerControl.SnapZoom Zoom
		{
			// The value is passed straight to the COM enum type, so its allowed values are
			// whatever SnapZoom defines.
			get
			{
				if(ocx == null)
					throw new  AxHost.InvalidActiveXStateException("Zoom", AxHost.ActiveXInvokeKind.PropertyGet);
				return ocx.Zoom;
			}
			set
			{
				if(ocx == null)
					throw new  AxHost.InvalidActiveXStateException("Zoom", AxHost.ActiveXInvokeKind.PropertySet);
				ocx.Zoom = value;
			}
		}
		
		// Ocx property AllowContextMenu
        [DispId(102)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Bindable(BindableSupport.Yes)]
		public virtual bool AllowContextMenu
		{
			get
			{
				if(ocx == null)
					throw new  AxHost.InvalidActiveXStateException("AllowContextMenu", AxHost.ActiveXInvokeKind.PropertyGet);
				return ocx.AllowContextMenu;
			}
			set
			{
				if(ocx == null)
					throw new  AxHost.InvalidActiveXStateException("AllowContextMenu", AxHost.ActiveXInvokeKind.PropertySet);
				ocx.AllowContextMenu = value;
			}
		}
		
		// Ocx property ShowNavigationButtons
        [DispId(103)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Bindable(BindableSupport.Yes)]
		public virtual bool ShowNavigationButtons
		{
			get
			{
				if(ocx == null)
					throw new  AxHost.InvalidActiveXStateException("ShowNavigationButtons", AxHost.ActiveXInvokeKind.PropertyGet);
				return ocx.ShowNavigationButtons;
			}
			set
			{
				if(ocx == null)
					throw new  AxHost.InvalidActiveXStateException("ShowNavigationButtons", AxHost.ActiveXInvokeKind.PropertySet);
				ocx.ShowNavigationButtons = value;
			}
		}
		
		// Ocx property PageCount
        [DispId(106)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Bindable(BindableSupport.Yes)]
		public virtual int PageCount
		{
			get
			{
				if(ocx == null)
					throw new  AxHost.InvalidActiveXStateException("PageCount", AxHost.ActiveXInvokeKind.PropertyGet);
				return ocx.PageCount;
			}
			// The wrapper checks nothing beyond ocx being set; whether the control accepts a
			// written page count is left to the COM object.
			set
			{
				if(ocx == null)
					throw new  AxHost.InvalidActiveXStateException("PageCount", AxHost.ActiveXInvokeKind.PropertySet);
				ocx.PageCount = value;
			}
		}
		
		// Ocx property CurrentPage
        [DispId(107)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Bindable(BindableSupport.Yes)]
		public virtual int CurrentPage
		{
			get
			{
				if(ocx == null)
					throw new  AxHost.InvalidActiveXStateException("CurrentPage", AxHost.ActiveXInvokeKind.PropertyGet);
				return ocx.CurrentPage;
			}
			set
			{
				if(ocx == null)
					throw new  AxHost.InvalidActiveXStateException("CurrentPage", AxHost.ActiveXInvokeKind.PropertySet);
				ocx.CurrentPage = value;
			}
		}
		
		// Ocx property ReadyState
        [DispId(-525)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Bindable(BindableSupport.Yes)]
		public virtual int ReadyState
		{
			// Read and write both go to ocx under its dispatch id; there is no caching, so each
			// read is a live COM call.
			get
			{
				if(ocx == null)
					throw new  AxHost.InvalidActiveXStateException("ReadyState", AxHost.ActiveXInvokeKind.PropertyGet);
				return ocx.ReadyState;
			}
			set
			{
				if(ocx == null)
					throw new  AxHost.InvalidActiveXStateException("ReadyState", AxHost.ActiveXInvokeKind.PropertySet);
				ocx.ReadyState = value;
			}
		}
		
		// Ocx property Error
        [DispId(108)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Bindable(BindableSupport.Yes)]
		public virtual int Error
		{
			get
			{
				if(ocx == null)
					throw new  AxHost.InvalidActiveXStateException("Error", AxHost.ActiveXInvokeKind.PropertyGet);
				return ocx.Error;
			}
			// Writing Error passes the value straight through like the other setters; the wrapper
			// keeps no local copy.
			set
			{
				if(ocx == null)
					throw new  AxHost.InvalidActiveXStateException("Error", AxHost.ActiveXInvokeKind.PropertySet);
				ocx.Error = value;
			}
		}
		// Ocx event FirstPageEvent
		
		public event System.EventHandler FirstPageEvent;
  			
		// Ocx event PrevPage
		
		public event System.EventHandler PrevPage;
		
		// Ocx event NextPageEvent
		
		public event System.EventHandler NextPageEvent;
		
		// Ocx event LastPageEvent
		
		public event System.EventHandler LastPageEvent;
		
		// Ocx event Progress
		
		public event DSnapshotViewerEvents_ProgressEventHandler Progress;
		
		// Ocx event ReadyStateChange
		
		public event DSnapshotViewerEvents_ReadyStateChangeEventHandler ReadyStateChange;
		
		
		// Ocx method AboutBox
		public virtual void AboutBox()
		{
			if(ocx == null)
				throw new  AxHost.InvalidActiveXStateException("AboutBox", AxHost.ActiveXInvokeKind.MethodInvoke);
			ocx.AboutBox();
		}
		
		// Ocx method PrintSnapshot
		public virtual void PrintSnapshot()
		{
			// The parameterless overload is shorthand for PrintSnapshot(true).
			if(ocx == null)
				throw new  AxHost.InvalidActiveXStateException("PrintSnapshot", AxHost.ActiveXInvokeKind.MethodInvoke);
			ocx.PrintSnapshot(true);
		}
		
		// Ocx method PrintSnapshot
		public virtual void PrintSnapshot(bool fShowDialog)
		{
			if(ocx == null)
				throw new  AxHost.InvalidActiveXStateException("PrintSnapshot", AxHost.ActiveXInvokeKind.MethodInvoke);
			ocx.PrintSnapshot(fShowDialog);
		}
		
		// Ocx method FirstPage
		public virtual void FirstPage()
		{
			if(ocx == null)
				throw new  AxHost.InvalidActiveXStateException("FirstPage", AxHost.ActiveXInvokeKind.MethodInvoke);
			ocx.FirstPage();
		}
		
		// Ocx method PreviousPage
		public virtual void PreviousPage()
		{
			if(ocx == null)
				throw new  AxHost.InvalidActiveXStateException("PreviousPage", AxHost.ActiveXInvokeKind.MethodInvoke);
			ocx.PreviousPage();
		}
		
		// Ocx method NextPage
		public virtual void NextPage()
		{
			if(ocx == null)
				throw new  AxHost.InvalidActiveXStateException("NextPage", AxHost.ActiveXInvokeKind.MethodInvoke);
			ocx.NextPage();
		}

		// Ocx method LastPage
		public virtual void LastPage()
		{
			if(ocx == null)
				throw new  AxHost.InvalidActiveXStateException("LastPage", AxHost.ActiveXInvokeKind.MethodInvoke);
			ocx.LastPage();
		}
		
		// Ocx method GetDesiredExtents
		public virtual void GetDesiredExtents(out int pdxDesired, out int pdyDesired)
		{
			if(ocx == null)
				throw new  AxHost.InvalidActiveXStateException("GetDesiredExtents", AxHost.ActiveXInvokeKind.MethodInvoke);
			// Both out values come straight from the COM call; the guard throws before they are
			// assigned when ocx is null.
			ocx.GetDesiredExtents(out pdxDesired, out pdyDesired);
		}
		
		// Ocx method NotifyDataChanged
		public virtual void NotifyDataChanged()
		{
			if(ocx == null)
				throw new  AxHost.InvalidActiveXStateException("NotifyDataChanged", AxHost.ActiveXInvokeKind.MethodInvoke);
			ocx.NotifyDataChanged();
		}
		
		// Ocx method PrintSnapshotDirect
		public virtual void PrintSnapshotDirect(string bstrDriverName, string bstrPrinterName, string bstrPortName)
		{
			if(ocx == null)
				throw new  AxHost.InvalidActiveXStateException("PrintSnapshotDirect", AxHost.ActiveXInvokeKind.MethodInvoke);
			// The three strings are passed unchanged; the wrapper does not check them for null or
			// empty.
			ocx.PrintSnapshotDirect(bstrDriverName, bstrPrinterName, bstrPortName);
		}
		
		/// <summary>
		/// Typed COM interface behind every property and method; it is set only in
		/// AttachInterfaces.
		/// </summary>
		private SnapshotViewerControl.ISnapshotViewer ocx = null;

		
		/// <summary>
		/// Sink object that COM calls back into; it is kept in a field so it stays referenced while
		/// connected.
		/// </summary>
		private AxSnapshotViewerDeprecatedEventMulticaster eventMulticaster = null;
		
		
		/// <summary>
		/// Handle for the connection point link, used by DetachSink to disconnect.
		/// </summary>
		private System.Windows.Forms.AxHost.ConnectionPointCookie cookie;
		
		
		public AxSnapshotViewerDeprecated() : 
				base("f0e42d60-368c-11d0-ad81-00a0c90dc8d9")
		{
			// Registers AboutBox as the callback AxHost uses for its about-box command, so that
			// command also passes through the ocx guard.
			SetAboutBoxDelegate(new System.Windows.Forms.AxHost.AboutBoxDelegate(AboutBox));
		}
		
		
		/// <summary>
		/// AxHost calls this to hook events. Any failure is caught, which leaves the wrapper
		/// running with no event connection, so no .NET events will fire.
		/// </summary>
		protected override void CreateSink() 
		{
			// Create the sink and register it with the ActiveX control
			try 
			{
				eventMulticaster = new AxSnapshotViewerDeprecatedEventMulticaster(this);
				// Connects the multicaster to the control's outgoing DSnapshotViewerEvents
				// interface; if ocx is still null at this point, this throws and the catch absorbs
				// it.
				cookie = new System.Windows.Forms.AxHost.ConnectionPointCookie(ocx, eventMulticaster, typeof(SnapshotViewerControl.DSnapshotViewerEvents));
			}
			catch(System.Exception ) 
			{
			}
		}
		
		protected override void DetachSink()
		{
			// Detach the event sink
			try 
			{
				// If CreateSink failed, cookie is null; the NullReferenceException from this call
				// is then caught like any other failure.
				cookie.Disconnect();
			}
			catch(System.Exception ) 
			{
			}
		}
		
		protected override void AttachInterfaces() 
		{
			// Attach the interfaces
			try 
			{
				// If the object does not implement ISnapshotViewer, the cast throws, the catch
				// absorbs it, and ocx stays null, so later member calls throw
				// InvalidActiveXStateException.
				this.ocx = (SnapshotViewerControl.ISnapshotViewer)GetOcx();
			}
			catch(System.Exception ) 
			{
			}
		}
		
	
        /// <summary>
        /// Called only by the multicaster; each Raise method raises the matching public event.
        /// </summary>
        internal void RaiseOnFirstPageEvent(object sender, System.EventArgs e)
		{
			// Copying the delegate first means an unsubscribe on another thread between the null
			// check and the call cannot make the call hit null.
			System.EventHandler handler = FirstPageEvent;
			if (handler != null)
			{
				handler(sender, e);
			}
		}
		
        internal void RaiseOnPrevPage(object sender, System.EventArgs e)
		{
			System.EventHandler handler = PrevPage;
			if (handler != null)
			{
				handler(sender, e);
			}
		}
		
        internal void RaiseOnNextPageEvent(object sender, System.EventArgs e)
		{
			System.EventHandler handler = NextPageEvent;
			if (handler != null)
			{
				handler(sender, e);
			}
		}
		
        internal void RaiseOnLastPageEvent(object sender, System.EventArgs e)
		{
			System.EventHandler handler = LastPageEvent;
			if (handler != null)
			{
				handler(sender, e);
			}
		}
		
        /// <summary>
        /// Same pattern as the EventArgs events, but with the custom argument type built by the
        /// multicaster.
        /// </summary>
        internal void RaiseOnProgress(object sender, DSnapshotViewerEvents_ProgressEvent e)
		{
			DSnapshotViewerEvents_ProgressEventHandler handler = Progress;
			if (handler != null)
			{
				handler(sender, e);
			}
		}
		
        internal void RaiseOnReadyStateChange(object sender, DSnapshotViewerEvents_ReadyStateChangeEvent e)
		{
			DSnapshotViewerEvents_ReadyStateChangeEventHandler handler = ReadyStateChange;
			if (handler != null)
			{
				handler(sender, e);
			}
		}
    }

    /// <summary>
    /// ClassInterfaceType.None means COM sees only the implemented DSnapshotViewerEvents interface,
    /// with no generated class interface.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
	public class AxSnapshotViewerDeprecatedEventMulticaster : SnapshotViewerControl.DSnapshotViewerEvents
    {			
		AxSnapshotViewerDeprecated parent;
		
		/// <summary>
		/// Holds the wrapper that receives every event; nothing here checks it for null.
		/// </summary>
		public AxSnapshotViewerDeprecatedEventMulticaster(AxSnapshotViewerDeprecated parent)
		{
			this.parent = parent;
		}
	
		/// <summary>
		/// COM calls these methods by their interface names; FirstPage maps to the wrapper's
		/// FirstPageEvent, whose name differs from the wrapper's FirstPage method.
		/// </summary>
		public virtual void FirstPage()
		{	
			// A fresh EventArgs is made for each callback, and parent rather than this is passed
			// as sender, so handlers see the control instance.
			System.EventArgs e = new System.EventArgs();
			parent.RaiseOnFirstPageEvent(parent, e);
		}
		
		public virtual void PrevPage()
		{	
			System.EventArgs e = new System.EventArgs();
			parent.RaiseOnPrevPage(parent, e);
		}
		
		public virtual void NextPage()
		{	
			System.EventArgs e = new System.EventArgs();
			parent.RaiseOnNextPageEvent(parent, e);
		}
		
		public virtual void LastPage()
		{	
			System.EventArgs e = new System.EventArgs();
			parent.RaiseOnLastPageEvent(parent, e);
		}
		
		/// <summary>
		/// The amount from COM is wrapped unchanged in the event object, so a callback of 40
		/// reaches Progress handlers as an argument built from 40.
		/// </summary>
		public virtual void Progress(int amount)
		{	
			DSnapshotViewerEvents_ProgressEvent e = new DSnapshotViewerEvents_ProgressEvent(amount);
			parent.RaiseOnProgress(parent, e);
		}
		
		public virtual void ReadyStateChange(int readyState)
		{	
			// The raw integer state is passed through without mapping or range checks.
			DSnapshotViewerEvents_ReadyStateChangeEvent e = new DSnapshotViewerEvents_ReadyStateChangeEvent(readyState);
			parent.RaiseOnReadyStateChange(parent, e);
		}
		
    }
}

namespace AxSnapshotViewerControl
{
	
	/// <summary>
	/// Handler signatures for the two events that carry data; the other four events use plain
	/// System.EventHandler.
	/// </summary>
	public delegate void  DSnapshotViewerEvents_ProgressEventHandler(object sender, DSnapshotViewerEvents_ProgressEvent e);
	public delegate void DSnapshotViewerEvents_ReadyStateChangeEventHandler(object sender, DSnapshotViewerEvents_ReadyStateChangeEvent e);
}
