'This module contains utility functions for accessing the Windows registry.
Imports Microsoft.Win32
''' <summary>
''' Maps RegistryHive values onto the matching Registry root keys.
''' </summary>
Module RegistryUtils
   Public Const HKEY_CLASSES_ROOT As RegistryHive = RegistryHive.ClassesRoot
   Public Const HKEY_CURRENT_USER As RegistryHive = RegistryHive.CurrentUser
   Public Const HKEY_LOCAL_MACHINE As RegistryHive = RegistryHive.LocalMachine

   ' Standard registry key types
   Public Const REG_SZ As RegistryValueKind = RegistryValueKind.String
   Public Const REG_EXPAND_SZ As RegistryValueKind = RegistryValueKind.ExpandString
   Public Const REG_DWORD As RegistryValueKind = RegistryValueKind.DWord

   '------------------------------------------------------------------
   ' Determine whether or not the specified registry subkey exists
   ' under the specified root key
   ' Inputs:
   '      regRoot      the root key, eg. HKEY_LOCAL_MACHINE
   '      subKey       the subkey to check, eg. "Software\Window"
   ' Returns: True if the subkey exists, False otherwise
   '------------------------------------------------------------------
   Public Function registryKeyExists(ByVal regRoot As RegistryHive, ByVal subKey As String) As Boolean
      Dim root As RegistryKey
      Select Case (regRoot)
         Case (HKEY_CLASSES_ROOT)
            root = Registry.ClassesRoot
         Case RegistryHive.CurrentConfig
            root = Registry.CurrentConfig
         Case (HKEY_CURRENT_USER)
            root = Registry.CurrentUser
         Case RegistryHive.DynData
            root = Registry.DynData
         Case (HKEY_LOCAL_MACHINE)
            root = Registry.LocalMachine
         Case RegistryHive.PerformanceData
            root = Registry.PerformanceData
         Case RegistryHive.Users
            root = Registry.Users
         ' Any hive outside the listed cases counts as absent rather than throwing.
         Case Else
            Return False
      End Select
      ' OpenSubKey returns Nothing when the subkey does not exist.
      Dim subKeyObj As RegistryKey = root.OpenSubKey(subKey)
      If Not IsNothing(subKeyObj) Then subKeyObj.Close()
      Return Not IsNothing(subKeyObj)
   End Function
   Public Function getRegistryValue(ByVal regRoot As RegistryHive, ByVal subKey As String, ByVal keyName As String) As Object
      Dim isGet As Boolean = True
      Dim val As Object = Nothing
      Dim type As RegistryValueKind = RegistryValueKind.Unknown
      ' Nothing and Unknown only fill the shared signature and are ignored on a get.
      Return getOrSetRegistryValue(isGet, regRoot, subKey, keyName, val, type)
   End Function
   Public Function setRegistryValue(ByVal regRoot As RegistryHive, ByVal subKey As String, ByVal keyName As String, ByVal keyValue As Object, ByVal keyType As RegistryValueKind) As Object
      Dim isGet As Boolean = False
      ' Always returns Nothing after a set.
      Return getOrSetRegistryValue(isGet, regRoot, subKey, keyName, keyValue, keyType)
   End Function
   ''' <summary>
   ''' Parameters are ByRef, but the public wrappers pass their own locals, so their callers'
   ''' variables are never changed.
   ''' </summary>
   Private Function getOrSetRegistryValue(ByRef isGet As Boolean, ByRef regRoot As RegistryHive, ByRef subKey As String, ByRef keyName As String, ByRef keyValue As Object, ByRef keyType As RegistryValueKind) As Object
      Dim ret As Object = Nothing
      Dim key As RegistryKey = Nothing

      Dim root As RegistryKey
      Select Case (regRoot)
         Case (HKEY_CLASSES_ROOT)
            root = Registry.ClassesRoot
         Case RegistryHive.CurrentConfig
            root = Registry.CurrentConfig
         Case (HKEY_CURRENT_USER)
            root = Registry.CurrentUser
         Case RegistryHive.DynData
            root = Registry.DynData
         Case (HKEY_LOCAL_MACHINE)
            root = Registry.LocalMachine
         Case RegistryHive.PerformanceData
            root = Registry.PerformanceData
         Case RegistryHive.Users
            root = Registry.Users
         Case Else
            ' Reached for either operation. Nothing is returned and nothing is read or written.
            Console.WriteLine("Invalid parameter passed to getRegistryValue")
            Return ret
      End Select

      ' A read opens the key read-only and returns Nothing if it is missing; a set opens it or
      ' creates it if missing. GetValue returns Nothing for a missing value.
      key = If(isGet, root.OpenSubKey(subKey), root.CreateSubKey(subKey, RegistryKeyPermissionCheck.ReadWriteSubTree))
      If IsNothing(key) Then Return ret
      If isGet Then
         ' retrieve the value
         ret = key.GetValue(keyName)
      Else
         ' set the value
         key.SetValue(keyName, keyValue, keyType)
      End If
      key.Close()
      Return ret
   End Function
End Module
