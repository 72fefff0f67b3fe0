' Reads, writes and checks registry values under a base hive chosen by RegistryHive value.
' registryKeyExists and getOrSetRegistryValue both map the hive to a base key with the same Select
' Case. getRegistryValue and setRegistryValue are thin wrappers over getOrSetRegistryValue, which
' opens the subkey read-only for a get and creates it with write access for a set. The HKEY_ and
' REG_ constants alias the .NET enum values under their Win32 names.
Imports Microsoft.Win32

Module RegistryUtils

    ' HKEY related constants
    Public Const HKEY_CLASSES_ROOT As Microsoft.Win32.RegistryHive = RegistryHive.ClassesRoot
    Public Const HKEY_CURRENT_USER As Microsoft.Win32.RegistryHive = RegistryHive.CurrentUser
    Public Const HKEY_LOCAL_MACHINE As Microsoft.Win32.RegistryHive = RegistryHive.LocalMachine

    ' REG_ constants
    Public Const REG_SZ As Microsoft.Win32.RegistryValueKind = RegistryValueKind.String
    Public Const REG_EXPAND_SZ As Microsoft.Win32.RegistryValueKind = RegistryValueKind.ExpandString
    Public Const REG_DWORD As Microsoft.Win32.RegistryValueKind = RegistryValueKind.DWord

    ''' <summary>
    ''' Returns False for a hive value outside the listed cases. Otherwise it opens subKey read-only
    ''' and closes it at once, returning True exactly when OpenSubKey found the key.
    ''' </summary>
    Public Function registryKeyExists(ByVal regRoot As RegistryHive, ByVal subKey As String) As Boolean
        Dim regKey As RegistryKey
        Select Case regRoot

            Case RegistryHive.ClassesRoot
                regKey = Registry.ClassesRoot

            Case RegistryHive.CurrentConfig
                regKey = Registry.CurrentConfig

            Case RegistryHive.CurrentUser
                regKey = Registry.CurrentUser

            Case RegistryHive.DynData
                regKey = Registry.DynData

            Case RegistryHive.LocalMachine
                regKey = Registry.LocalMachine

            Case RegistryHive.PerformanceData
                regKey = Registry.PerformanceData

            Case RegistryHive.Users
                regKey = Registry.Users

            Case Else
                Return False
        End Select

        Dim subKeyObj As RegistryKey = regKey.OpenSubKey(subKey)
        If Not IsNothing(subKeyObj) Then subKeyObj.Close()
        registryKeyExists = Not IsNothing(subKeyObj)
    End Function

    ''' <summary>
    ''' Opens subKey read-only and never creates it. Returns Nothing when subKey is missing or
    ''' keyName has no value.
    ''' </summary>
    Public Function getRegistryValue(ByVal regRoot As Microsoft.Win32.RegistryHive, _
             ByVal subKey As String, _
             ByVal keyName As String) As Object

        ' val and vType only fill the shared ByRef signature; they are ignored on a get.
        Dim isGet As Boolean = True
        Dim val As Object = Nothing
        Dim vType As Microsoft.Win32.RegistryValueKind = RegistryValueKind.Unknown

        getRegistryValue = getOrSetRegistryValue(isGet, regRoot, subKey, keyName, val, vType)
    End Function

    ''' <summary>
    ''' Creates subKey, including any missing parent keys, before writing. Because outObj is
    ''' assigned only on a get, this returns Nothing.
    ''' </summary>
    Public Function setRegistryValue(ByVal regRoot As RegistryHive, _
             ByVal subKey As String, _
             ByVal keyName As String, _
             ByVal keyValue As Object, _
             ByVal keyType As Microsoft.Win32.RegistryValueKind) As Object

        Dim isGet As Boolean = False
        setRegistryValue = getOrSetRegistryValue(isGet, regRoot, subKey, keyName, keyValue, keyType)
    End Function

    ''' <summary>
    ''' The parameters are ByRef but are never assigned inside, so the callers' variables stay
    ''' unchanged.
    ''' </summary>
    Private Function getOrSetRegistryValue(ByRef isGet As Boolean, _
                 ByRef regRoot As RegistryHive, _
                 ByRef subKey As String, _
                 ByRef keyName As String, _
                 ByRef keyValue As Object, _
                 ByRef keyType As Microsoft.Win32.RegistryValueKind) As Object

        Dim outObj As Object = Nothing
        Dim rk As RegistryKey = Nothing
        Dim regKey As RegistryKey

        Select Case regRoot

            Case RegistryHive.ClassesRoot
                regKey = Registry.ClassesRoot

            Case RegistryHive.CurrentConfig
                regKey = Registry.CurrentConfig

            Case RegistryHive.CurrentUser
                regKey = Registry.CurrentUser

            Case RegistryHive.DynData
                regKey = Registry.DynData

            Case RegistryHive.LocalMachine
                regKey = Registry.LocalMachine

            Case RegistryHive.PerformanceData
                regKey = Registry.PerformanceData

            Case RegistryHive.Users
                regKey = Registry.Users

            Case Else
                ' An unlisted hive prints this message and returns Nothing, for sets as well as
                ' gets.
                Console.WriteLine("Invalid parameter passed to getRegistryValue")
                Exit Function

        End Select

        'Open a subKey read-only to get, with write permission to set.
        rk = If(isGet, regKey.OpenSubKey(subKey), regKey.CreateSubKey(subKey, RegistryKeyPermissionCheck.ReadWriteSubTree))
        ' Only OpenSubKey on a get yields Nothing here, for a missing subkey, and the function
        ' then returns Nothing.
        If IsNothing(rk) Then Exit Function
        If (isGet) Then
            outObj = rk.GetValue(keyName)
        Else
            rk.SetValue(keyName, keyValue, keyType)
        End If
        ' Reached only when no exception occurred in GetValue or SetValue.
        rk.Close()

        getOrSetRegistryValue = outObj
    End Function

End Module
