Imports System.Diagnostics
Imports Microsoft.Win32

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs a converter the way the README starts it (mono X.exe params.hda) and reads its results.
''' The test run's registry (HOME, MONO_REGISTRY_PATH) is a temporary folder set by the README's
''' test command; the converters started here share it.
''' </summary>
Public Module ConverterRun
    Public ReadOnly BinDir As String = AppDomain.CurrentDomain.BaseDirectory

    Public Function NewWorkDir() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "conv-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir & "/"
    End Function

    ''' <summary>Writes a parameter file holding the given keys, plus outputhdaFile and dataExchangePath.</summary>
    Public Function WriteParams(ByVal dir As String, ByVal values As Dictionary(Of String, String)) As String
        Dim text As String = "<?hda version=""11"" jcharset=UTF8 encoding=utf-8?>" & vbLf & "@Properties LocalData" & vbLf
        If Not values.ContainsKey("outputhdaFile") Then values("outputhdaFile") = dir & "result.hda"
        If Not values.ContainsKey("dataExchangePath") Then values("dataExchangePath") = dir
        For Each kv As KeyValuePair(Of String, String) In values
            text &= kv.Key & "=" & kv.Value & vbLf
        Next
        File.WriteAllText(dir & "params.hda", text & "@end" & vbLf)
        Return dir & "params.hda"
    End Function

    ''' <summary>Starts the converter on the parameter file, waits, and returns its results file's values.</summary>
    Public Function Run(ByVal exe As String, ByVal paramFile As String, Optional ByVal timeoutMs As Integer = 120000) As Dictionary(Of String, String)
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(BinDir, exe) & """ """ & paramFile & """")
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Dim proc As Process = Process.Start(info)
        Dim output As Threading.Tasks.Task(Of String) = proc.StandardOutput.ReadToEndAsync()
        Assert.True(proc.WaitForExit(timeoutMs), exe & " did not end")
        Console.WriteLine(output.Result)
        Dim params As Dictionary(Of String, String) = ReadHda(paramFile)
        Return ReadHda(params("outputhdaFile"))
    End Function

    Public Function ReadHda(ByVal file As String) As Dictionary(Of String, String)
        Dim values As New Dictionary(Of String, String)
        If Not IO.File.Exists(file) Then Return values
        For Each line As String In IO.File.ReadAllLines(file)
            Dim eq As Integer = line.IndexOf("="c)
            If eq > 0 Then values(line.Substring(0, eq).Trim(ChrW(&HFEFF))) = line.Substring(eq + 1)
        Next
        Return values
    End Function

    ''' <summary>Installs a printer as Windows keeps it in the registry, optionally as the default.
    ''' Mono writes a key's values later unless flushed, and re-reads a key only once it is closed:
    ''' both are done at once, so the converters and the test see each other's values.</summary>
    Public Sub AddPrinter(ByVal name As String, Optional ByVal makeDefault As Boolean = False)
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey("SYSTEM\CurrentControlSet\Control\Print\Printers\" & name)
            key.SetValue("Name", name)
            key.SetValue("Port", "LPT1:")
            key.Flush()
        End Using
        If makeDefault Then
            Using key As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Microsoft\Windows NT\CurrentVersion\Windows")
                key.SetValue("Device", name & ",winspool,LPT1:")
                key.Flush()
            End Using
        End If
    End Sub

    Public Function RegistryValue(ByVal root As RegistryKey, ByVal subKey As String, ByVal name As String) As Object
        Using key As RegistryKey = root.OpenSubKey(subKey)
            If key Is Nothing Then Return Nothing
            Return key.GetValue(name)
        End Using
    End Function

    Public Function DefaultPrinterDevice() As String
        Return CStr(RegistryValue(Registry.CurrentUser, "Software\Microsoft\Windows NT\CurrentVersion\Windows", "Device"))
    End Function
End Module
