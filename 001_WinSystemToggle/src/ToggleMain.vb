Module ToggleMain
	<STAThread()> _
	Public Sub Main()
		Dim helper As New ConversionHelper
		' finish runs only after a successful initEngine.
		If (helper.initEngine()) Then
			Dim systemTogglee As New SystemToggleCls(helper)
			systemTogglee.convert()
			systemTogglee.finish()
		End If
	End Sub
End Module
