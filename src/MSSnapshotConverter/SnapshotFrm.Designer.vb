<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SnapshotFrm
	Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Form Designer
    'It can be modified using the Form Designer.  Do not modify it
    'using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(SnapshotFrm))
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.m_viewerCtrl = New AxSnapshotViewerControl.AxSnapshotViewer()
        Me.SuspendLayout()
        '
        'ToolTip1
        '
        Me.ToolTip1.Active = True
        CType(Me.m_viewerCtrl, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Form1
        '
        Me.Text = "Form1"
        Me.ClientSize = New System.Drawing.Size(783, 454)
        Me.Location = New System.Drawing.Point(4, 23)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.WindowsDefaultLocation
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.ControlBox = True
        Me.Enabled = True
        Me.KeyPreview = False
        Me.MaximizeBox = True
        Me.MinimizeBox = True
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = True
        Me.HelpButton = False
        Me.WindowState = System.Windows.Forms.FormWindowState.Normal
        Me.Name = "Form1"
        Me.m_viewerCtrl.OcxState = CType(resources.GetObject("m_viewerCtrl.OcxState"), System.Windows.Forms.AxHost.State)
        Me.m_viewerCtrl.Size = New System.Drawing.Size(665, 425)
        Me.m_viewerCtrl.Location = New System.Drawing.Point(32, 16)
        Me.m_viewerCtrl.TabIndex = 0
        Me.m_viewerCtrl.Name = "m_viewerCtrl"
        Me.Controls.Add(m_viewerCtrl)
        CType(Me.m_viewerCtrl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents m_viewerCtrl As AxSnapshotViewerControl.AxSnapshotViewer
End Class
