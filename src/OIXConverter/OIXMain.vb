Module OIXMain
    ''' <summary>
    ''' Required for hosting the ActiveX control on a Windows Forms form.
    ''' </summary>
    <STAThread>
    Sub Main()
        ' The converter runs only when the engine initialises; finish is skipped if convert
        ' throws.
        Dim helper As ConversionHelper
        ' create a new conversion helper
        helper = New ConversionHelper()
        ' initialize the conversion helper
        If helper.initEngine() Then
            ' create the new OIX converter
            Dim converter As New OIXConverterCls(helper)
            ' convert directly
            converter.convert()
            'shut down converter 
            converter.finish()
        End If
    End Sub
End Module
