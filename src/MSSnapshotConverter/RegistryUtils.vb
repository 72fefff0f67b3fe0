Option Strict On
Option Explicit On

Imports Microsoft.Win32

''' <summary>
''' Exposes Win32-style names for a subset of the .NET registry hives and value kinds, plus helpers
''' that read, write and test keys.
''' </summary>
Module RegistryUtils

    Public Const HKEY_CLASSES_ROOT As RegistryHive = RegistryHive.ClassesRoot
    ' Undone (practically) MS: HKEY_CURRENT_CONFIG
    '                          HKEY_DYN_DATA (note REG_DYN_DATA)
    Public Const HKEY_CURRENT_USER As RegistryHive = RegistryHive.CurrentUser
    Public Const HKEY_LOCAL_MACHINE As RegistryHive = RegistryHive.LocalMachine
    ' Undone (practically) MS: HKEY_PERFORMANCE_DATA
    ' Undone (practically) MS: HKEY_USERS

    Public Const REG_SZ As RegistryValueKind = RegistryValueKind.String
    Public Const REG_EXPAND_SZ As RegistryValueKind = RegistryValueKind.ExpandString
    Public Const REG_DWORD As RegistryValueKind = RegistryValueKind.DWord
    ' Undone (practically) MS: REG_BINARY
    ' Undone (practically) MS: REG_MULTI_SZ
    ' Undone (practically) MS: REG_LINK
    ' Undone (practically) MS: REG_NONE


    Public Function registryKeyExists(ByVal regRoot As RegistryHive, ByVal subKey As String) As Boolean
        Dim ourKey As RegistryKey = Nothing
        Dim currRegKey As RegistryKey = Nothing
        Select Case regRoot
            Case RegistryHive.ClassesRoot : currRegKey = Registry.ClassesRoot : Exit Select
            Case RegistryHive.CurrentConfig : currRegKey = Registry.CurrentConfig : Exit Select
            Case RegistryHive.CurrentUser : currRegKey = Registry.CurrentUser : Exit Select
            Case RegistryHive.DynData : currRegKey = Registry.DynData : Exit Select
            Case RegistryHive.LocalMachine : currRegKey = Registry.LocalMachine : Exit Select
            Case RegistryHive.PerformanceData : currRegKey = Registry.PerformanceData : Exit Select
            Case RegistryHive.Users : currRegKey = Registry.Users : Exit Select
            ' An unrecognised hive value reports False instead of throwing.
            Case Else : Return False
        End Select


        ' OpenSubKey never creates the key, so a missing subkey comes back as Nothing and is
        ' reported as not existing.
        ourKey = currRegKey.OpenSubKey(subKey)
        If Not IsNothing(ourKey) Then ourKey.Close()
        Return Not IsNothing(ourKey)
    End Function

    ''' <summary>
    ''' Returns the stored value, or Nothing when the subkey or the value name is absent or the
    ''' hive is unrecognised.
    ''' </summary>
    Public Function getRegistryValue(ByVal regRoot As RegistryHive, ByVal subKey As String, ByVal keyName As String) As Object
        ' This is a getter
        Dim initGetOrSet As Boolean = True ' isGet = True, setting = False
        Dim initValue As Object = Nothing
        Dim initType As RegistryValueKind = RegistryValueKind.Unknown

        Return getOrSetRegistryValue(initGetOrSet, regRoot, subKey, keyName, initValue, initType)
    End Function

    ''' <summary>
    ''' Writes keyValue with the given kind. The return value is always Nothing, because only the
    ''' read path assigns retObj.
    ''' </summary>
    Public Function setRegistryValue(ByVal regRoot As RegistryHive, ByVal subKey As String, ByVal keyName As String, ByVal keyValue As Object, ByVal keyType As RegistryValueKind) As Object
        ' This is a setter
        Dim isGet As Boolean = False

        Return getOrSetRegistryValue(isGet, regRoot, subKey, keyName, keyValue, keyType)
    End Function

    ''' <summary>
    ''' Shared body for the getter and setter. isGet selects a read or a write, and any other hive
    ''' value logs a message and returns Nothing.
    ''' </summary>
    Private Function getOrSetRegistryValue(ByRef isGet As Boolean, ByRef regRoot As RegistryHive, ByRef subKey As String, ByRef keyName As String, ByRef keyValue As Object, ByRef keyType As RegistryValueKind) As Object
        Dim retObj As Object = Nothing

        Dim ourKey As RegistryKey = Nothing
        Dim currRegKey As RegistryKey = Nothing
        Select Case regRoot
            Case RegistryHive.ClassesRoot : currRegKey = Registry.ClassesRoot : Exit Select
            Case RegistryHive.CurrentConfig : currRegKey = Registry.CurrentConfig : Exit Select
            Case RegistryHive.CurrentUser : currRegKey = Registry.CurrentUser : Exit Select
            Case RegistryHive.DynData : currRegKey = Registry.DynData : Exit Select
            Case RegistryHive.LocalMachine : currRegKey = Registry.LocalMachine : Exit Select
            Case RegistryHive.PerformanceData : currRegKey = Registry.PerformanceData : Exit Select
            Case RegistryHive.Users : currRegKey = Registry.Users : Exit Select
            Case Else
                Console.WriteLine("Invalid parameter passed to getRegistryValue")
                Return retObj
        End Select

        ' A read opens the subkey read-only and never creates it; a set creates the subkey when it
        ' is missing, which needs write access to the parent key.
        ourKey = If(isGet, currRegKey.OpenSubKey(subKey), currRegKey.CreateSubKey(subKey, RegistryKeyPermissionCheck.ReadWriteSubTree))
        If IsNothing(ourKey) Then Return retObj
        If isGet Then
            ' GetValue yields Nothing when keyName is not present under the subkey.
            retObj = ourKey.GetValue(keyName)
        Else
            ourKey.SetValue(keyName, keyValue, keyType)
        End If
        ourKey.Close()

        Return retObj
    End Function

End Module
