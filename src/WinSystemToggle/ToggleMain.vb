''' <summary>
''' Entry point: initializes the helper and, only if that succeeds, toggles the settings and
''' finishes.
''' </summary>
Module ToggleMain
	<STAThread()> _
	Public Sub Main()
		Dim helper As New ConversionHelper
		If (helper.initEngine()) Then
			Dim systemToggle As New SystemToggleCls(helper)
			systemToggle.convert()
			systemToggle.finish()
		End If
	End Sub
End Module
