' Wraps the .NET registry API with Win32-style constants and three helpers: an existence check, a
' read and a write. Each helper maps a RegistryHive value to its root RegistryKey; an unrecognised
' hive ends the call without touching the registry. Reads and writes share getOrSetRegistryValue,
' which opens the subkey, does one GetValue or SetValue, and closes it again.
Imports Microsoft.Win32
Imports Microsoft.VisualBasic
Module RegistryUtils
	''' <summary>
	''' Win32-style aliases for the .NET hive and value-kind enums.
	''' </summary>
	Public Const HKEY_CLASSES_ROOT As RegistryHive = RegistryHive.ClassesRoot
	Public Const HKEY_CURRENT_USER As RegistryHive = RegistryHive.CurrentUser
	Public Const HKEY_LOCAL_MACHINE As RegistryHive = RegistryHive.LocalMachine

	Public Const REG_SZ As RegistryValueKind = RegistryValueKind.String
	Public Const REG_EXPAND_SZ As RegistryValueKind = RegistryValueKind.ExpandString
	Public Const REG_DWORD As RegistryValueKind = RegistryValueKind.DWord

	''' <summary>
	''' Returns False for an unrecognised hive or a missing subkey. The opened subkey is closed
	''' straight after the check.
	''' </summary>
	Public Function registryKeyExists(ByVal regRoot As RegistryHive, ByVal subKey As String) As Boolean
		Dim returnValue As Boolean
		Dim key As RegistryKey
		Select Case regRoot
			Case RegistryHive.ClassesRoot
				key = Registry.ClassesRoot
			Case RegistryHive.CurrentConfig
				key = Registry.CurrentConfig
			Case RegistryHive.CurrentUser
				key = Registry.CurrentUser
			Case RegistryHive.DynData
				key = Registry.DynData
			Case RegistryHive.LocalMachine
				key = Registry.LocalMachine
			Case RegistryHive.PerformanceData
				key = Registry.PerformanceData
			Case RegistryHive.Users
				key = Registry.Users
			Case Else
				Return False
		End Select

		Dim subKeyObj As RegistryKey
		subKeyObj = key.OpenSubKey(subKey)
		returnValue = Not IsNothing(subKeyObj)
		If Not IsNothing(subKeyObj) Then subKeyObj.Close()

		Return returnValue
	End Function


	''' <summary>
	''' Returns Nothing when the value or its subkey is absent; the subkey is opened read-only.
	''' </summary>
	Public Function getRegistryValue(ByVal regRoot As RegistryHive, ByVal subKey As String, ByVal keyName As String) As Object
		Dim isget As Boolean = True
		Dim keyValue As Object = Nothing
		Dim keyType As Microsoft.Win32.RegistryValueKind = Microsoft.Win32.RegistryValueKind.Unknown

		getRegistryValue = getOrSetRegistryValue(isget, regRoot, subKey, keyName, keyValue, keyType)

	End Function

	''' <summary>
	''' Always returns Nothing, whether or not the write happens. Errors from creating the subkey or
	''' writing, such as denied access, surface as exceptions.
	''' </summary>
	Public Function setRegistryValue(ByVal regRoot As RegistryHive, ByVal subKey As String, ByVal keyName As String, _
		ByVal keyValue As Object, ByVal keyType As Microsoft.Win32.RegistryValueKind) As Object
		Dim isget As Boolean = False

		setRegistryValue = getOrSetRegistryValue(isget, regRoot, subKey, keyName, keyValue, keyType)
	End Function

	''' <summary>
	''' Parameters are ByRef, but none is reassigned, so callers' variables are never changed.
	''' </summary>
	Private Function getOrSetRegistryValue(ByRef isGet As Boolean, ByRef regRoot As RegistryHive, _
				ByRef subKey As String, ByRef keyName As String, ByRef keyValue As Object, _
				ByRef keyType As Microsoft.Win32.RegistryValueKind) As Object
		Dim returnValue As Object = Nothing

		Dim key As RegistryKey
		Select Case regRoot
			Case RegistryHive.ClassesRoot
				key = Registry.ClassesRoot
			Case RegistryHive.CurrentConfig
				key = Registry.CurrentConfig
			Case RegistryHive.CurrentUser
				key = Registry.CurrentUser
			Case RegistryHive.DynData
				key = Registry.DynData
			Case RegistryHive.LocalMachine
				key = Registry.LocalMachine
			Case RegistryHive.PerformanceData
				key = Registry.PerformanceData
			Case RegistryHive.Users
				key = Registry.Users
			Case Else
				' The same message is printed for writes too. The function returns Nothing.
				Console.WriteLine("Invalid parameter passed to getRegistryValue")
				Exit Function
		End Select

		Dim subKeyObj As RegistryKey = Nothing
		' A read opens the subkey read-only and gives Nothing when it is missing; a write creates a
		' missing subkey, which needs write access to the hive.
		subKeyObj = If(isGet, key.OpenSubKey(subKey), key.CreateSubKey(subKey, RegistryKeyPermissionCheck.ReadWriteSubTree))
		If IsNothing(subKeyObj) Then Exit Function
		If isGet Then
			returnValue = subKeyObj.GetValue(keyName)
		Else
			' keyType controls how the value is stored, e.g. callers pass "0" or "1" with DWord.
			subKeyObj.SetValue(keyName, keyValue, keyType)
		End If
		subKeyObj.Close()

		getOrSetRegistryValue = returnValue
	End Function
End Module
