' Switches the desktop between a refinery setup and a standalone setup, chosen by the "engine"
' value in the helper's binder. The constructor locates the FrameMaker folder, from the binder
' path or else the App Paths registry entry, then derives maker.ini and reads its major version.
' convert then writes per-user registry flags, edits the booktxt line of maker.ini, and sets or
' restores the system printer. The calls must run construct, convert, then finish, which unloads
' the helper's conversion.
Imports Microsoft.Win32

Public Class SystemToggleCls
	''' <summary>
	''' Supplies the settings binder, the results object and the printer state that this class reads
	''' and updates.
	''' </summary>
	Protected m_helper As ConversionHelper
	Protected m_frameRootPath As String 'fm root path
	Protected m_frameINIFile As String ' the fm maker.ini file
	Protected m_isFrameMaker7 As Boolean

	Private Const REG_ODMA_CONFIG_KEY As String = "Software\Milerel\Desktop\Milerel ODMA Client\Config"
	Private Const REG_ODMA_REFINERY_KEY As String = _
		"Software\Milerel\Desktop\Milerel ODMA Client\DocRefinery"
	Private Const REG_FMBOOKMAN_KEY As String = "Software\Milerel\Desktop\FMBookMan"


	''' <summary>
	''' Settings load at once, so the helper's binder must already hold its values when this runs.
	''' </summary>
	Public Sub New(ByRef helper As ConversionHelper)
		m_helper = helper
		loadPrivateSettings()
	End Sub

	Public Sub finish()
		m_helper.unloadConversion()
	End Sub

	Private Sub loadPrivateSettings()

		Dim fmPath As String
		' The binder holds the full path of the executable; only its directory is kept, in DOS
		' form.
		fmPath = m_helper.m_binder.getLocal("FrameMakerexePath")
		If Len(fmPath) > 0 Then
			m_frameRootPath = FileUtils.getDirectory(fmPath)
			m_frameRootPath = FileUtils.convertToDosPath(m_frameRootPath)
		Else
			' Fallback: the App Paths entry for the executable, whose directory becomes the root.
			fmPath = RegistryUtils.getRegistryValue(RegistryHive.LocalMachine, _
			 "SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\FrameMaker.exe", "")
			m_frameRootPath = FileUtils.getDirectory(fmPath)
		End If
		Console.WriteLine("FrameMaker path: " & m_frameRootPath)

		' Adds a separator only when one is missing: "C:\FM\" and "C:\FM" both give
		' "C:\FM\maker.ini".
		If (Right(m_frameRootPath, 1) = "\") Then
			m_frameINIFile = m_frameRootPath & "maker.ini"
		Else
			m_frameINIFile = m_frameRootPath & "\maker.ini"
		End If
		Console.WriteLine("FrameMaker INI: " & m_frameINIFile)

		' The version is read only when maker.ini is a writable file; otherwise m_isFrameMaker7
		' stays False.
		If (FileUtils.checkPath(m_frameINIFile) = FileUtils.PATH_IS_WRITABLE_FILE) Then
			Dim sBuff As New System.Text.StringBuilder(255)
			m_isFrameMaker7 = False
			GetPrivateProfileString("Frame", "Version", "", sBuff, sBuff.Capacity, m_frameINIFile)
			Dim versString As String
			versString = sBuff.ToString()
			Dim firstDot As Integer
			' Keeps the part before the first dot: "7.0p1" gives "7", so the flag is set, and
			' "10.0" gives 10. With no dot, or a dot at index 0, the flag stays False.
			firstDot = versString.IndexOf(".")
			If firstDot > 0 Then
				versString = Left(versString, firstDot)
				If CInt(versString) >= 7 Then
					m_isFrameMaker7 = True
				End If
			End If

		End If
		Console.WriteLine("IsFrameMaker 7.x: " & m_isFrameMaker7)

	End Sub


	Public Sub convert()
		' Upper-casing makes the match case-insensitive. An engine value not listed below does
		' nothing.
		Dim engineType As String = m_helper.m_binder.getLocal("engine").ToUpper
		Select Case engineType
			Case "ODMA-REFINERY-MODE"
				setODMAFlagForRefinery(True)
			Case "ODMA-STANDARD-MODE"
				setODMAFlagForRefinery(False)
			' Refinery mode switches the printer and turns the ODMA, BookMan and booktxt settings
			' on. The standalone case restores the printer and turns the same settings off.
			Case "FRAMEMAKER-REFINERY"
				prepPrinterSwitch()
				setODMAFlagForRefinery(True)
				setODMADocRefineryValues()
				setFMBookMan(True)
				setBooktxt(True)

			Case "FRAMEMAKER-STANDALONE"
				prepPrinterReset()
				setODMAFlagForRefinery(False)
				setFMBookMan(False)
				setBooktxt(False)
			Case "SET-IDC-PRINTER"
				prepPrinterSwitch()
			Case "RESET-DEFAULT-PRINTER"
				prepPrinterReset()
		End Select
	End Sub

	Private Sub setODMAFlagForRefinery(ByVal isRefineryMode As Boolean)
		Dim valstr As String
		' "1" or "0", stored as a DWORD under the current user.
		valstr = boolToStrInt(isRefineryMode)
		RegistryUtils.setRegistryValue( _
			RegistryHive.CurrentUser, _
			REG_ODMA_CONFIG_KEY, _
			"IsDocRefinery", _
			valstr, _
			RegistryValueKind.DWord)
	End Sub

	Private Sub prepPrinterSwitch()
		' Only a successful switch records the printer name in the results' AdditionalData and
		' clears the helper's reset flag.
		If (PrinterUtils.setSystemPrinterToRefine(m_helper)) Then
			m_helper.m_results.m_additionalData = m_helper.m_printerName
			m_helper.m_resetPrinter = False
		End If
	End Sub

	Private Sub setODMADocRefineryValues()
		' Both values come from the binder. The temp folder sits under the data exchange path and
		' is created when missing.
		Dim tempDir As String = m_helper.m_binder.getLocal("dataExchangePath") & "\fmtemp"
		Dim connectionDir As String = m_helper.m_binder.getLocal("BaseConnectionDir")
		' verify and create temp dir
		If (FileUtils.checkPath(tempDir) = FileUtils.PATH_NOT_EXIST) Then
			MkDir(tempDir)
		End If
		' set odma refinery values

		RegistryUtils.setRegistryValue( _
			RegistryHive.CurrentUser, _
			REG_ODMA_REFINERY_KEY, _
			"UserName", _
			"sysadmin", _
			RegistryValueKind.String)
		RegistryUtils.setRegistryValue( _
			RegistryHive.CurrentUser, _
			REG_ODMA_REFINERY_KEY, _
			"WorkingDir", _
			tempDir, _
			RegistryValueKind.String)
		RegistryUtils.setRegistryValue( _
			RegistryHive.CurrentUser, _
			REG_ODMA_REFINERY_KEY, _
			"TalratixDir", _
			connectionDir, _
			RegistryValueKind.String)
	End Sub

	''' <summary>
	''' The same 0 or 1 goes to both IsDocRefinery and "Automatic Save".
	''' </summary>
	Private Sub setFMBookMan(ByVal isRefineryMode As Boolean)
		Dim valstr As String
		valstr = boolToStrInt(isRefineryMode)
		RegistryUtils.setRegistryValue( _
			RegistryHive.CurrentUser, _
			REG_FMBOOKMAN_KEY, _
			"IsDocRefinery", _
			valstr, _
			RegistryValueKind.DWord)
		RegistryUtils.setRegistryValue( _
			RegistryHive.CurrentUser, _
			REG_FMBOOKMAN_KEY, _
			"Automatic Save", _
			valstr, _
			RegistryValueKind.DWord)
	End Sub

	''' <summary>
	''' Replaces the booktxt entry in the APIClients section. Nothing is written unless maker.ini is
	''' a writable file.
	''' </summary>
	Private Sub setBooktxt(ByVal enable As Boolean)
		Dim newValue As String
		If enable Then
			newValue = "TakeControl,Print a list of files to postscript, fminit\booktxt.dll"
		Else
			newValue = "Standard,Print a list of files to postscript, fminit\booktxt.dll,all"
		End If
		If (FileUtils.checkPath(m_frameINIFile) <> FileUtils.PATH_IS_WRITABLE_FILE) Then
			Console.WriteLine("Unable to update the FrameMaker APIClients section")
		Else
			WritePrivateProfileString("APIClients", "booktxt", newValue, m_frameINIFile)
		End If

	End Sub

	Private Sub prepPrinterReset()
		' Restores the printer named by OriginalPrinter in the binder and clears the helper's
		' reset flag.
		PrinterUtils.setDefaultPrinter(m_helper.m_binder.getLocal("OriginalPrinter"))
		m_helper.m_resetPrinter = False
	End Sub

	Private Function boolToStrInt(ByVal b As Boolean) As String
		' CInt(True) is -1 in VB, so Abs gives 1, which becomes "1"; False gives "0".
		boolToStrInt = Math.Abs(CInt(b))
	End Function

#Region " Win API Calls "
	''' <summary>
	''' Reads and writes maker.ini entries. A missing entry returns the "" default into the buffer,
	''' limited to its capacity.
	''' </summary>
	<Runtime.InteropServices.DllImport("kernel32.dll", SetLastError:=True)> _
	Private Shared Function GetPrivateProfileString(ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As System.Text.StringBuilder, ByVal nSize As Int32, ByVal lpFileName As String) As Int32
	End Function
	<Runtime.InteropServices.DllImport("kernel32.dll", SetLastError:=True)> _
	Private Shared Function WritePrivateProfileString(ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Boolean
	End Function
#End Region


End Class
