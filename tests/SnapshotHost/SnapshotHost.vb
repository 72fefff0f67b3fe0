Imports System.Reflection

''' <summary>
''' Plays COM's part for the snapshot converter's tests: Mono's AxHost can't create the ActiveX
''' viewer, so the program started by itself never reaches its form's Load. This makes the
''' program's form, puts the viewer stand-in into its AxHost wrapper as COM creation would (AxHost's
''' instance, then the wrapper's AttachInterfaces), and raises the form's Load, which converts the
''' parameter file named on the command line and ends the process.
''' </summary>
Module SnapshotHost
    <STAThread()>
    Sub Main()
        Dim flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic
        Dim frm As Form = CType(Activator.CreateInstance(Assembly.Load("MSSnapshotConverter").GetType("MSSnapshotConverter.SnapshotFrm", True)), Form)
        Dim viewer As AxHost = CType(frm.Controls("m_viewerCtrl"), AxHost)
        GetType(AxHost).GetField("instance", flags).SetValue(viewer, New SnapshotViewerStandIn.SnapshotViewer())
        GetType(AxHost).GetMethod("AttachInterfaces", flags).Invoke(viewer, Nothing)
        GetType(Form).GetMethod("OnLoad", flags).Invoke(frm, New Object() {EventArgs.Empty})
    End Sub
End Module
