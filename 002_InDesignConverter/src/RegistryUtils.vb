Imports System
Imports Microsoft.Win32
''' <summary>
''' Maps a RegistryHive value to the matching Microsoft.Win32.Registry root key.
''' </summary>
Module RegistryUtils
    Public Const HKEY_CLASSES_ROOT As RegistryHive = RegistryHive.ClassesRoot
    Public Const HKEY_CURRENT_USER As RegistryHive = RegistryHive.CurrentUser
    Public Const HKEY_LOCAL_MACHINE As RegistryHive = RegistryHive.LocalMachine

    Public Const REG_SZ As Microsoft.Win32.RegistryValueKind = RegistryValueKind.String
    Public Const REG_EXPAND_SZ As Microsoft.Win32.RegistryValueKind = RegistryValueKind.ExpandString
    Public Const REG_DWORD As Microsoft.Win32.RegistryValueKind = RegistryValueKind.DWord

    ''' <summary>
    ''' Returns False for a hive not listed below, and also when the subkey is missing, because
    ''' OpenSubKey then gives Nothing.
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

        Return (Not IsNothing(theReg.OpenSubKey(subKey)))

    End Function

    ''' <summary>
    ''' Gives Nothing when the value is absent. Because the shared helper calls CreateSubKey,
    ''' reading also creates a missing subkey and needs write access.
    ''' </summary>
    Public Function getRegistryValue(ByVal regRoot As Microsoft.Win32.RegistryHive, ByVal subKey As String, ByVal keyName As String) As Object
        Dim result As Object

        Dim isGet As Boolean = True
        Dim keyValue As Object = Nothing
        Dim keyType As Microsoft.Win32.RegistryValueKind = RegistryValueKind.Unknown
        result = getOrSetRegistryValue(isGet, regRoot, subKey, keyName, keyValue, keyType)

        Return result
    End Function

    ''' <summary>
    ''' Always returns Nothing. keyType must fit keyValue, or RegistryKey.SetValue throws
    ''' ArgumentException.
    ''' </summary>
    Public Function setRegistryValue(ByVal regRoot As Microsoft.Win32.RegistryHive, ByVal subKey As String, ByVal keyName As String, ByVal keyValue As Object, ByVal keyType As Microsoft.Win32.RegistryValueKind) As Object
        Dim result As Object

        Dim isGet As Boolean = False
        result = getOrSetRegistryValue(isGet, regRoot, subKey, keyName, keyValue, keyType)

        Return result
    End Function

    ' Unified registry access function used both to read and to write a value.
    ' The subkey is opened for read/write access, and is created if it does not exist.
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
                ' This message is printed for set calls as well as get calls.
                [Console].WriteLine("Invalid parameter passed to getRegistryValue")
                Return (result)
        End Select

        regKey = baseRegKey.CreateSubKey(subKey, RegistryKeyPermissionCheck.ReadWriteSubTree)

        If (isGet) Then
            result = regKey.GetValue(keyName)
        Else
            regKey.SetValue(keyName, keyValue, keyType)
        End If

        Return (result)

    End Function

End Module
