Option Strict On
Imports System.Text
Imports System.Reflection
Public Class ConversionHelper

    Public m_procMgr As ProcessManager
    Public m_binder As DataBinder
    Public m_results As StepResult = New StepResult()
    Public m_inFile As String
    Public m_outFile As String
    Public m_printerName As String
    Public m_printerPortPath As String
    Public m_resetPrinter As Boolean = True  ' whether or not we must set printer back after running
    Private m_orgPrinter As String ' we save the printer that was set so we can return it, if need be

    ''' <summary>
    ''' The default printer is captured here, before any step can change it, so unloadConversion
    ''' can restore it.
    ''' </summary>
    Public Sub New()
        m_orgPrinter = PrinterUtils.getCurrentDefaultPrinter()
        m_binder = New DataBinder()
    End Sub

    Public Function initEngine() As Boolean
        Dim cmdArgs() As String
        ' If running with VB560, to set the command line use the command line to the left of the "-cp" option in VB IDE:Project -> Properties -> Debug
        cmdArgs = System.Environment.GetCommandLineArgs()
        ' Argument 0 is the executable; argument 1 is the parameter file. Without it the
        ' process shows a message box and ends at once.
        If cmdArgs.Length < 2 Then

            MsgBox("Fatal Error; No data passed to the conversion engine")
            End
        End If
        Dim inPath As String = cmdArgs(1)
        System.Console.WriteLine("Started: " & System.Reflection.Assembly.GetExecutingAssembly().ToString() & " -- with parameter: " & inPath)
        Dim isLoaded As Boolean = DataBinderSerializer.loadBinder(m_binder, inPath)
        If isLoaded Then
            ' This setting can only switch native encoding on; it never clears a choice
            ' already made from the hda version.
            Dim setForce As Boolean = m_binder.getBoolSetting("ForceUseWinNativeEncoding", False)
            If setForce Then
                DataBinderSerializer.m_useNativeWinEncoding = True
            End If
            System.Console.WriteLine("use native win encoding for output: " & DataBinderSerializer.m_useNativeWinEncoding.ToString() & "; was forced: " & setForce.ToString())
            ''read the parameters from drStepParameters and put the name value
            ''pairs into the local data portion of m_binder
            Dim dataStr As String = CType(m_binder.getLocalData()("drStepParameters"), String)
            Dim dashPos As Integer
            Dim quotePos1 As Integer
            Dim quotePos2 As Integer
            Dim strName As String
            Dim strValue As String
            ' Expects entries of the form -Name"Value": the name runs from the first "-" to
            ' the next quote, the value to the quote after it. Example: -InPath"c:\a.snp"
            ' -OutPath"c:\b.ps" gives InPath=c:\a.snp and OutPath=c:\b.ps. The remainder keeps
            ' the closing quote, less any white space after the last value, and the loop ends once
            ' at most that one character is left. A missing drStepParameters gives Nothing, whose
            ' Len is 0, so nothing is added.
            While Len(dataStr) > 1
                'assumed the first chracter is a "-", the parameter name  are in the first ""
                dashPos = dataStr.IndexOf("-")
                quotePos1 = dataStr.IndexOf("""", dashPos + 1)
                quotePos2 = dataStr.IndexOf("""", quotePos1 + 1)
                strName = dataStr.Substring(dashPos + 1, quotePos1 - dashPos - 1).Trim
                strValue = dataStr.Substring(quotePos1 + 1, quotePos2 - quotePos1 - 1).Trim
                dataStr = dataStr.Substring(quotePos2).Trim
                ' Step parameters replace any key of the same name already loaded from the
                ' file.
                m_binder.putLocal(strName, strValue)
            End While

            m_inFile = m_binder.getLocal("InPath")
            m_outFile = m_binder.getLocal("OutPath")
            m_printerName = m_binder.getLocal("PostscriptPrinterName")
            m_printerPortPath = m_binder.getLocal("PrinterPortPath")
            ' Only a non-empty port path is converted, and it is written back so later readers
            ' of the binder get the DOS form.
            If Len(m_printerPortPath) > 0 Then
                m_printerPortPath = FileUtils.convertToDosPath(m_printerPortPath)
                m_binder.putLocal("PrinterPortPath", m_printerPortPath)
            End If

            'communications is needed by most methods for printing status diagnistics
            CommunicationUtils.initCommunications(m_binder)
        Else
            System.Console.WriteLine("Unable to init engine")
        End If
        Return isLoaded

    End Function


    Public Sub unloadConversion()
        ' The printer is restored before results are published; clearing m_resetPrinter leaves
        ' the changed default in place.
        If m_resetPrinter Then
            PrinterUtils.setDefaultPrinter(m_orgPrinter) ' set the printer back to what it was
        End If
        m_results.publishResults(m_binder.getLocal("outputhdaFile"))

    End Sub

    Public Sub initProcessManager(ByVal exeName As String)
        m_procMgr = New ProcessManager(exeName)
    End Sub

    Public Sub loadPIDList(ByVal doPreList As Boolean)

        If (doPreList) Then
            m_procMgr.loadPrePidList()
        Else
            m_procMgr.loadPostPidList()
        End If

    End Sub

    Public Sub sendPIDsToConsole()
        m_procMgr.reportToConsole()
    End Sub

    Public Function getChildPid() As String
        Return m_procMgr.getRunningPID().ToString()
    End Function

    Public Sub terminateChildProcessAfterFatalError(ByVal ex As Exception)
        m_results.setFailure("!csNativeGeneralError," & ex.Message())
        System.Console.WriteLine(ex.StackTrace())
        ' Needs initProcessManager to have run first, because m_procMgr is otherwise Nothing.
        Dim pidStr As String = getChildPid()
        System.Console.WriteLine("terminating process: " & pidStr)
        ProcessManager.terminateProcByPID(pidStr)  ' immediately kill child processes
    End Sub

    Public Sub doDebugTimeoutPopup()
        Dim debugTimeout As Boolean = m_binder.getBoolSetting("DEBUGTestNativeTimeout", False)
        ' A missing or false setting skips this. Otherwise the modal box blocks the process
        ' until it is dismissed.
        If debugTimeout Then ' this is for testing timeouts in CI process
            Dim toLog As String = "***Doing Debug Timeout because the environment has DEBUGTestNativeTimeout = " & debugTimeout.ToString()
            Console.WriteLine(toLog)
            MsgBox(toLog, vbExclamation, "Native Debug")
        End If

    End Sub
End Class
