' Reads and writes Windows registry values and tests whether a key exists, through
' Microsoft.Win32. Each public function maps a RegistryHive value to the matching root key.
' getRegistryValue and setRegistryValue both delegate to getOrSetRegistryValue, with a flag
' choosing the direction. The constants give callers Win32 names for the hives and value kinds.
Imports System
Imports Microsoft.Win32
Module RegistryUtils
    Public Const HKEY_CLASSES_ROOT As RegistryHive = RegistryHive.ClassesRoot
    Public Const HKEY_CURRENT_USER As RegistryHive = RegistryHive.CurrentUser
    Public Const HKEY_LOCAL_MACHINE As RegistryHive = RegistryHive.LocalMachine

    Public Const REG_SZ As Microsoft.Win32.RegistryValueKind = RegistryValueKind.String
    Public Const REG_EXPAND_SZ As Microsoft.Win32.RegistryValueKind = RegistryValueKind.ExpandString
    Public Const REG_DWORD As Microsoft.Win32.RegistryValueKind = RegistryValueKind.DWord

    ''' <summary>
    ''' Opens the subkey read-only and closes it at once, returning only whether the open succeeded;
    ''' a hive not listed in the Select gives False.
    ''' </summary>
    Public Function registryKeyExists(ByVal regRoot As Microsoft.Win32.RegistryHive, ByVal subKey As String) As Boolean
        Dim theReg As Microsoft.Win32.RegistryKey

        Select Case regRoot
            Case RegistryHive.ClassesRoot
                theReg = Registry.ClassesRoot
            Case RegistryHive.CurrentConfig
                theReg = Registry.CurrentConfig
            Case RegistryHive.CurrentUser
                theReg = Registry.CurrentUser
            Case RegistryHive.DynData
                theReg = Registry.DynData
            Case RegistryHive.LocalMachine
                theReg = Registry.LocalMachine
            Case RegistryHive.PerformanceData
                theReg = Registry.PerformanceData
            Case RegistryHive.Users
                theReg = Registry.Users
            Case Else
                Return (False)
        End Select

        Dim subKeyReg As RegistryKey = theReg.OpenSubKey(subKey)
        If (Not IsNothing(subKeyReg)) Then subKeyReg.Close()
        Return (Not IsNothing(subKeyReg))

    End Function

    ''' <summary>
    ''' Gives Nothing when the value or its subkey is absent. The subkey is opened read-only, and a
    ''' missing one is not created.
    ''' </summary>
    Public Function getRegistryValue(ByVal regRoot As Microsoft.Win32.RegistryHive, ByVal subKey As String, ByVal keyName As String) As Object
        Dim isGet As Boolean = True
        Dim keyValue As Object = Nothing
        Dim keyType As Microsoft.Win32.RegistryValueKind = RegistryValueKind.Unknown
        Return getOrSetRegistryValue(isGet, regRoot, subKey, keyName, keyValue, keyType)
    End Function

    ''' <summary>
    ''' Always returns Nothing, because the result is set only on the read path. A missing subkey is
    ''' created before the value is written, and keyType decides how the value is stored, for
    ''' example REG_DWORD for a number.
    ''' </summary>
    Public Function setRegistryValue(ByVal regRoot As Microsoft.Win32.RegistryHive, ByVal subKey As String, ByVal keyName As String, ByVal keyValue As Object, ByVal keyType As Microsoft.Win32.RegistryValueKind) As Object
        Dim isGet As Boolean = False
        Return getOrSetRegistryValue(isGet, regRoot, subKey, keyName, keyValue, keyType)
    End Function

    ' Unified registry access function used both to read and to write a value.
    ' A read opens the subkey read-only; a write opens it for read/write access, and creates it if
    ' it does not exist.
    Private Function getOrSetRegistryValue(ByRef isGet As Boolean, ByRef regRoot As Microsoft.Win32.RegistryHive,
                                           ByRef subKey As String, ByRef keyName As String, ByRef keyValue As Object,
                                           ByRef keyType As Microsoft.Win32.RegistryValueKind) As Object
        Dim regKey As RegistryKey = Nothing
        Dim result As Object = Nothing
        Dim baseRegKey As RegistryKey = Nothing

        Select Case regRoot
            Case RegistryHive.ClassesRoot
                baseRegKey = Registry.ClassesRoot
            Case RegistryHive.CurrentConfig
                baseRegKey = Registry.CurrentConfig
            Case RegistryHive.CurrentUser
                baseRegKey = Registry.CurrentUser
            Case RegistryHive.DynData
                baseRegKey = Registry.DynData
            Case RegistryHive.LocalMachine
                baseRegKey = Registry.LocalMachine
            Case RegistryHive.PerformanceData
                baseRegKey = Registry.PerformanceData
            Case RegistryHive.Users
                baseRegKey = Registry.Users
            Case Else
                ' For an unlisted hive nothing is read or written, and Nothing is returned.
                [Console].WriteLine("Invalid parameter passed to getRegistryValue")
                Return (result)
        End Select

        ' On a read, a missing subkey ends the call here with Nothing, and keyName is never looked
        ' up.
        regKey = If(isGet, baseRegKey.OpenSubKey(subKey), baseRegKey.CreateSubKey(subKey, RegistryKeyPermissionCheck.ReadWriteSubTree))
        If (IsNothing(regKey)) Then Return (result)

        If (isGet) Then
            result = regKey.GetValue(keyName)
        Else
            regKey.SetValue(keyName, keyValue, keyType)
        End If
        ' Closes the opened subkey once its single read or write is done.
        regKey.Close()

        Return (result)

    End Function

End Module
