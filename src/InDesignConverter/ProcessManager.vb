' Finds the process ID of an application the converter starts and acts on that process. WMI
' snapshots of the processes whose name equals the executable name are taken before and after the
' start and stored in the binder as Before and After. The first PID found only in the after
' snapshot becomes the shared m_pid. terminateProcByPID kills a process by PID, and clearDialogs,
' run on a background thread, closes visible dialog windows that belong to m_pid's process.
' loadPrePidList must run before the start and loadPostPidList after it, because only the latter
' computes m_pid.
Imports System
Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.Management
Imports System.Text
Imports System.Threading

Public Class ProcessManager
    Private m_exeName As String
    Private m_binder As New DataBinder()
    Private m_prePid As New Collection()
    Private m_postPid As New Collection()
    ''' <summary>
    ''' Shared, so every instance and the shared clearDialogs see the last PID found by any
    ''' instance; it is 0 until findRunningPID first sets it.
    ''' </summary>
    Private Shared m_pid As Integer

    Private Declare Auto Function GetWindowThreadProcessId Lib "user32.dll" (ByVal hwnd As IntPtr, ByRef lpdwProcessId As Integer) As Integer
    Private Declare Auto Function FindWindow Lib "user32.dll" (ByVal lpClassName As [String], ByVal lpWindowName As [String]) As IntPtr
    Private Declare Auto Function SendMessage Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
    Private Declare Auto Function GetWindowText Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal lpString As StringBuilder, ByVal nMaxCount As Integer) As Integer
    Private Declare Auto Function RealGetWindowClass Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal lpString As StringBuilder, ByVal nMaxCount As Integer) As Integer
    Private Declare Auto Function IsWindowVisible Lib "user32.dll" (ByVal hWnd As IntPtr) As Boolean
    Private Declare Auto Function IsWindow Lib "user32.dll" (ByVal hWnd As IntPtr) As Boolean
    Private Declare Auto Function EnumThreadWindows Lib "user32.dll" (ByVal dwThreadId As UInteger, ByVal lpfn As EnumThreadDelegate, ByVal lParam As IntPtr) As Boolean
    Private Declare Auto Function OpenProcess Lib "kernel32.dll" (ByVal dwDesiredAccess As PROCESS_ACCESS, ByVal bInheritHandle As Boolean, ByVal dwProcessId As Integer) As IntPtr
    Private Declare Auto Function TerminateProcess Lib "kernel32" (ByVal hProcess As IntPtr, ByVal uExitCode As UInteger) As Boolean
    Private Declare Auto Function CloseHandle Lib "kernel32" (ByVal hProcess As IntPtr) As Long

    Public Delegate Function EnumThreadDelegate(ByVal hWnd As IntPtr, ByVal lParam As IntPtr) As Boolean
 
    ''' <summary>
    ''' Window message, system command, virtual key and dialog button values as Windows defines
    ''' them; EnumThreadCallback uses WM_SYSCOMMAND with SC_CLOSE, and WM_COMMAND with IDCANCEL and
    ''' IDNO.
    ''' </summary>
    <FlagsAttribute()> _
   Public Enum NativeWIN32 As Integer
        WM_SYSCOMMAND = &H112
        SC_CLOSE = &HF060

        WM_KEYDOWN = &H100
        WM_KEYUP = &H101
        WM_COMMAND = &H111

        VK_ESC = &H1B
        VK_N = &H4E

        IDOK = 1
        IDCANCEL = 2
        IDABORT = 3
        IDRETRY = 4
        IDIGNORE = 5
        IDYES = 6
        IDNO = 7
    End Enum

    'Process Specific Access Rights
    <FlagsAttribute()> _
    Public Enum PROCESS_ACCESS As Integer
        ''' <summary>
        ''' terminateProcByPID opens processes with this combined mask.
        ''' </summary>
        PROCESS_ALL_ACCESS = &H1F0FFF
        PROCESS_CREATE_THREAD = &H2
        PROCESS_DUP_HANDLE = &H40
        PROCESS_QUERY_INFORMATION = &H400
        PROCESS_SET_INFORMATION = &H200
        PROCESS_TERMINATE = &H1
        PROCESS_VM_OPERATION = &H8
        PROCESS_VM_READ = &H10
        PROCESS_VM_WRITE = &H20
        SYNCHRONIZE = &H100000
    End Enum


    ''' <summary>
    ''' Trimmed because pidList compares it exactly, and case-sensitively, with each process's
    ''' Caption.
    ''' </summary>
    Public Sub New(exeName As [String])
        m_exeName = exeName.Trim()
    End Sub
    ''' <summary>
    ''' Stores the "Before" snapshot as a comma-joined string, empty when no matching process is
    ''' running; m_pid is not changed here.
    ''' </summary>
    Public Sub loadPrePidList()
        m_prePid = pidList()
        Dim tmpPidStr As [String] = getPidString(m_prePid)
        If tmpPidStr = Nothing Then
            tmpPidStr = ""
        End If
        m_binder.putLocal("Before", tmpPidStr)
    End Sub
    ''' <summary>
    ''' Takes the "After" snapshot and then derives m_pid from both lists, so loadPrePidList must
    ''' have run first; without it the pre list is empty and the first matching process is chosen
    ''' whatever its age.
    ''' </summary>
    Public Sub loadPostPidList()
        m_postPid = pidList()
        Dim tmpPidStr As [String] = getPidString(m_postPid)
        If tmpPidStr = Nothing Then
            tmpPidStr = ""
        End If
        m_binder.putLocal("After", tmpPidStr)
        findRunningPID()
    End Sub
    ''' <summary>
    ''' Prints the binder that holds the Before and After strings.
    ''' </summary>
    Public Sub reportToConsole()
        [Console].WriteLine(m_binder.ToString())
    End Sub
    Public Function getRunningPID() As Integer
        Return m_pid
    End Function

    ''' <summary>
    ''' m_pid is set to the first post PID absent from the pre list, otherwise to -1. With pre {100}
    ''' and post {200, 100} the result is 200. With an empty post list, m_pid keeps its previous
    ''' value.
    ''' </summary>
    Protected Sub findRunningPID()
        Dim inPreList As Boolean, alreadyInList As Boolean

        For postIndex As Integer = 1 To m_postPid.Count
            ' PIDs are compared as strings, in the form pidList stored them.
            Dim postPid As [String] = CStr(m_postPid.Item(postIndex))
            'search for a pid in the post pid list that is not in the
            'pre pid list
            inPreList = False
            alreadyInList = False
            For preIndex As Integer = 1 To m_prePid.Count
                Dim prePid As [String] = CStr(m_prePid.Item(preIndex))
                ' Once a match is found, later pre entries can no longer reset inPreList to
                ' False.
                If (alreadyInList = False) Then
                    If (postPid = prePid) Then
                        inPreList = True
                        alreadyInList = True
                    Else
                        inPreList = False
                    End If
                End If
            Next
            If (inPreList = False) Then
                m_pid = CInt(postPid)
                Exit For
            Else
                m_pid = -1
            End If

        Next
    End Sub
    Public Sub test()

        pidList()
    End Sub
    ''' <summary>
    ''' Queries every Win32_Process instance through WMI and keeps the ProcessId, as a string, of
    ''' each one whose Caption equals m_exeName, in enumeration order.
    ''' </summary>
    Private Function pidList() As Collection
        Dim pidLst As New Collection()
        Dim allProcsClass As New ManagementClass("Win32_process")
        For Each mgtObjInst As ManagementObject In allProcsClass.GetInstances()

            Dim tmpCaption As [String] = mgtObjInst.GetPropertyValue("Caption").ToString()
            If (m_exeName = tmpCaption) Then
                Dim tmpPId As [String] = mgtObjInst.GetPropertyValue("ProcessId").ToString()
                pidLst.Add(tmpPId)
            End If
        Next
        Return pidLst
    End Function
    ''' <summary>
    ''' Joins the PIDs with commas, so {"100", "200"} gives "100,200"; an empty collection gives
    ''' Nothing, which both callers turn into an empty string.
    ''' </summary>
    Private Function getPidString(ByVal pids As Collection) As [String]
        Dim toRet As [String] = Nothing
        For Each pid As [String] In pids
            If (toRet = Nothing) Then
                toRet = pid
            Else
                'We should never end up with more than two processes, but
                'in case someone switches the order so the last startup is first
                'then we process this
                toRet += "," + pid
            End If
        Next
        Return toRet
    End Function
    ''' <summary>
    ''' Opens the process with full access, ends it with exit code 99 and closes the handle; a
    ''' non-numeric pidStr makes CLng throw.
    ''' </summary>
    Public Shared Sub terminateProcByPID(ByVal pidStr As [String])
        Dim pid As Long = CLng(pidStr)
        Dim hProcess As IntPtr = OpenProcess(PROCESS_ACCESS.PROCESS_ALL_ACCESS, False, pid)
        TerminateProcess(hProcess, 99)
        CloseHandle(hProcess)
    End Sub

    ''' <summary>
    ''' A background thread does not keep the process alive, so the converter can exit while this
    ''' thread is still running.
    ''' </summary>
    Public Shared Sub startclearDialogThread()
        Dim clearDialogThread = New Thread(AddressOf ProcessManager.clearDialogs)

        ' Run the worker thread in background.
        clearDialogThread.IsBackground = True

        ' Name the worker thread.
        clearDialogThread.Name = "ClearDialogThread"

        ' Start worker thread.
        clearDialogThread.Start()
    End Sub
    ''' <summary>
    ''' Waits 500 ms, then makes a single pass over every thread of m_pid's process and enumerates
    ''' its top-level windows through EnumThreadCallback; dialogs that appear after this pass are
    ''' not handled.
    ''' </summary>
    Public Shared Sub clearDialogs()

        Thread.Sleep(500)
        Try
            Dim appProcess As Process = Process.GetProcessById(ProcessManager.m_pid)
            For Each myAppThread As ProcessThread In appProcess.Threads
                EnumThreadWindows(CUInt(myAppThread.Id), New EnumThreadDelegate(AddressOf EnumThreadCallback), IntPtr.Zero)
            Next
        Catch ex As Exception
            ' No such process, or it has ended: there are no dialogs to clear, and an exception
            ' left on this thread would end the converter.
        End Try
    End Sub
    ''' <summary>
    ''' Called once per window; returning True keeps the enumeration going through all of the
    ''' thread's windows. Window text and class are read into 256-character buffers, so longer
    ''' values are cut.
    ''' </summary>
    Public Shared Function EnumThreadCallback(hWnd As IntPtr, lParam As IntPtr) As Boolean
        Dim screenText As [String]
        Dim builder As New System.Text.StringBuilder(256)
        Dim classBuilder As New System.Text.StringBuilder(256)
        Dim windowClass As [String]

        GetWindowText(hWnd, builder, 256)
        RealGetWindowClass(hWnd, classBuilder, 256)
        windowClass = classBuilder.ToString()

        screenText = builder.ToString()
        CommunicationUtils.trace("Found window named " & screenText & " with class " & windowClass)

        ' Only visible windows of the standard dialog class #32770, or with a class starting with
        ' bosa_sdm, are acted on. After each message the code waits 250 ms and sends the next one
        ' only while IsWindow still finds the window: close first, then Cancel, then No, then
        ' command 4800.
        If (IsWindowVisible(hWnd) And (windowClass.Equals("#32770") Or windowClass.StartsWith("bosa_sdm"))) Then
            CommunicationUtils.trace("  Sending WM_SYSCOMMAND CLOSE")
            SendMessage(hWnd, NativeWIN32.WM_SYSCOMMAND, New IntPtr(NativeWIN32.SC_CLOSE), IntPtr.Zero)
            Thread.Sleep(250)
            If (IsWindow(hWnd)) Then
                CommunicationUtils.trace("   Sending WM_COMMAND CANCEL")
                SendMessage(hWnd, NativeWIN32.WM_COMMAND, New IntPtr(NativeWIN32.IDCANCEL), IntPtr.Zero)
                Thread.Sleep(250)
                If (IsWindow(hWnd)) Then
                    CommunicationUtils.trace("   Sending WM_COMMAND NO")
                    SendMessage(hWnd, NativeWIN32.WM_COMMAND, New IntPtr(NativeWIN32.IDNO), IntPtr.Zero)
                    Thread.Sleep(250)
                    If (IsWindow(hWnd)) Then
                        CommunicationUtils.trace("   Sending VB END")
                        SendMessage(hWnd, NativeWIN32.WM_COMMAND, New IntPtr(4800), IntPtr.Zero)
                        Thread.Sleep(250)
                    End If
                End If
            End If

        End If

        Return True
    End Function

End Class
