''' <summary>
''' The hidden form that holds the Outside In viewer control; OIXConverterCls uses only m_oix and
''' never shows the form.
''' </summary>
Public Class OIXForm
    Inherits System.Windows.Forms.Form

    Public m_oix As AxOUTSIDEXLib.Axoixctrl

    Public Sub New()
        m_oix = New AxOUTSIDEXLib.Axoixctrl()
    End Sub
End Class
