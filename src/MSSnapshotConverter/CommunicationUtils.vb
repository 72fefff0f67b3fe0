' Handles logging and status reporting for the conversion. initCommunications copies the log
' directory and the status-file path from a DataBinder, and only its first call does so.
' writeLogEntry echoes each entry to the console and appends it to templog.txt in that directory.
' updateStatus rewrites the status file as a binder that holds only StatusMsg. Both paths stay
' Nothing until initCommunications runs, so it must be called first.
Option Strict On
Imports System.IO
Friend Module CommunicationUtils
    Private m_dataExchangePath As String ' the path to which the log writes
    Private m_statusHdaPath As String ' the file to write status


    ''' <summary>
    ''' Set on the first call, so later calls keep the paths taken from the first binder and ignore
    ''' the new one.
    ''' </summary>
    Private m_inited As Boolean = False
    Public Sub initCommunications(ByVal binder As DataBinder)
        If Not m_inited Then
            m_inited = True
            m_dataExchangePath = binder.getLocal("dataExchangePath") ' the path to which the log writes
            m_statusHdaPath = binder.getLocal("outputhdaFile") ' the file to write status
        End If
    End Sub

    Public Sub writeLogEntry(ByVal entry As String)
        System.Console.WriteLine(entry)
        Dim fs As FileStream = Nothing
        Dim writer As StreamWriter = Nothing
        ' The path is plain concatenation, so dataExchangePath needs a trailing separator. A
        ' Nothing path yields a bare templog.txt in the current directory.
        Dim logPath As String = m_dataExchangePath & "templog.txt"
        Try
            'build the log entry path
            'open and write
            fs = New FileStream(logPath, FileMode.Append, FileAccess.Write, FileShare.None)
            writer = New StreamWriter(fs)
            ' Write adds no line break, so callers must supply their own or entries run together.
            writer.Write(entry)
            writer.Flush()
        Catch e As Exception
            System.Console.WriteLine("Error writing to log:" & e.ToString())
        Finally
            If Not (IsNothing(fs)) AndAlso fs.CanWrite Then
                writer.Close()
                fs.Close()
            End If
        End Try
    End Sub

    Public Sub updateStatus(ByVal msg As String)
        Dim binder As DataBinder = New DataBinder()
        binder.putLocal("StatusMsg", msg)
        ' Each call replaces the whole status file, so only the latest message survives.
        DataBinderSerializer.serializeDataBinder(m_statusHdaPath, binder)

    End Sub

    Public Sub trace(ByVal msg As String)
        System.Console.WriteLine("[" & Threading.Thread.CurrentThread.Name & "] :: " & msg)
    End Sub

End Module
