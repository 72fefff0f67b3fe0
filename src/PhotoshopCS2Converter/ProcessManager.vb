' Finds the process ID of a newly started executable. It lists every running process whose WMI
' caption equals the given name, once before a launch and once after, and picks the first later ID
' that is missing from the earlier list. loadPrePidList and loadPostPidList must run in that order
' around the launch, and each also records its list as comma-separated text in a binder that
' reportToConsole prints. The found ID lives in a shared field, which the static dialog thread
' reads to walk that process's thread windows and dismiss visible dialogs with escalating
' messages. terminateProcByPID kills a process by ID through the Win32 API.
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Text
Imports System.Management
Imports System.Diagnostics

Public Class ProcessManager
    ''' <summary>
    ''' Trimmed executable name, compared with each process's WMI Caption.
    ''' </summary>
    Private m_exeName As String
    Private m_binder As New DataBinder
    ''' <summary>
    ''' Collections of PID strings, indexed from 1, holding the snapshots taken before and after the
    ''' launch.
    ''' </summary>
    Private m_prePid As New Collection
    Private m_postPid As New Collection
    ''' <summary>
    ''' Shared by all instances and by the dialog thread; it holds the last value findRunningPID
    ''' set, which is -1 when no new process was found and 0 before any search.
    ''' </summary>
    Private Shared m_pid As Integer

    <Flags()> _
    Public Enum PROCESS_ACCESS
        PROCESS_CREATE_THREAD = (&H2)
        PROCESS_DUP_HANDLE = (&H40)
        PROCESS_QUERY_INFORMATION = (&H400)
        PROCESS_SET_INFORMATION = (&H200)
        PROCESS_TERMINATE = (1)
        PROCESS_VM_OPERATION = (&H8)
        PROCESS_VM_READ = (&H10)
        PROCESS_VM_WRITE = (&H20)
        PROCESS_ALL_ACCESS = &H1F0FFF
        SYNCHRONIZE = &H100000
    End Enum

    <Flags()> _
    Public Enum NativeWIN32
        WM_SYSCOMMAND = &H112
        SC_CLOSE = &HF060

        VK_ESC = 27
        WM_KEYDOWN = &H100
        WM_KEYUP = &H101

        WM_COMMAND = &H111
        IDOK = 1
        IDCANCEL = 2
        IDABORT = 3
        IDRETRY = 4
        IDIGNORE = 5
        IDYES = 6
        IDNO = 7
        VK_N = 78
    End Enum
    Public Shared Sub terminateProcByPID(ByVal pidStr As String)
        ' CLng throws for non-numeric text, so callers pass a plain decimal PID.
        Dim pid As Long = CLng(pidStr)
        Dim hProcess As IntPtr = OpenProcess(PROCESS_ACCESS.PROCESS_ALL_ACCESS, False, pid)
        ' The killed process exits with code 99, and its handle is closed afterwards.
        TerminateProcess(hProcess, 99)
        CloseHandle(hProcess)
    End Sub
    Public Sub New(ByVal exeName As String)
        m_exeName = exeName.Trim
    End Sub
    Public Sub loadPrePidList()
        ' Replaces any earlier snapshot; this list is what findRunningPID treats as already
        ' running.
        m_prePid = pidList()
        Dim pidString As String = getPidString(m_prePid)
        ' getPidString returns Nothing for an empty list, so an empty string is stored instead;
        ' PIDs 100 and 240 would be stored as "100,240".
        If (pidString = Nothing) Then
            pidString = ""
        End If
        m_binder.putLocal("Before", pidString)
    End Sub
    Public Sub loadPostPidList()
        m_postPid = pidList()
        Dim pidString As String = getPidString(m_postPid)
        If (pidString = Nothing) Then
            pidString = ""
        End If
        m_binder.putLocal("After", pidString)
        ' The comparison runs only here, so loadPrePidList must come first; without it the pre
        ' list is empty and the first post PID is chosen.
        findRunningPID()
    End Sub
    Public Sub reportToConsole()
        Console.WriteLine(m_binder.ToString)
    End Sub
    Public Function getRunningPID() As Integer
        Return m_pid
    End Function
    ''' <summary>
    ''' m_pid is the first post-launch PID absent from the pre list, otherwise -1. With pre {100},
    ''' post {100, 240} and post {240, 100} both give 240. An empty post list leaves m_pid
    ''' unchanged.
    ''' </summary>
    Protected Sub findRunningPID()
        Dim pid As String
        Dim found As Boolean
        Dim matched As Boolean
        Dim postCount As Integer = m_postPid.Count
        Dim postIndex As Integer

        For postIndex = 1 To postCount
            pid = CStr(m_postPid.Item(postIndex))

            'Reset the counters.
            found = False
            ' Both flags restart for each post PID, and matched latches once an equal pre PID is
            ' seen so later unequal entries can't reset found. With pre {240, 300} and pid 240,
            ' index 1 sets both flags, index 2 is skipped, and found stays True.
            matched = False

            Dim preCount As Integer = m_prePid.Count
            Dim preIndex As Integer

            For preIndex = 1 To preCount
                Dim prePidStr As String = CStr(m_prePid.Item(preIndex))
                'See if the processID was in the first array.
                If Not matched Then
                    If (pid = prePidStr) Then
                        found = True
                        matched = True
                    Else
                        found = False
                    End If
                End If
            Next preIndex

            ' An empty pre list leaves found False, so the first post PID is taken.
            If (Not found) Then
                m_pid = CInt(pid)
                Exit For
            Else
                ' Set each time a post PID was already running, so if every post PID is old the
                ' final value is -1.
                m_pid = -1
            End If
        Next postIndex
    End Sub
    Public Sub test()
        pidList()
    End Sub
    Private Function pidList() As Collection
        Dim col As New Collection
        ' Queries all processes through WMI on every call; PIDs are kept as strings in WMI's
        ' enumeration order.
        Dim processClass As New ManagementClass("Win32_process")
        For Each proc As ManagementObject In processClass.GetInstances()
            Dim caption As String = proc.GetPropertyValue("Caption").ToString()
            If (m_exeName = caption) Then
                Dim pid As String = proc.GetPropertyValue("ProcessId").ToString()
                col.Add(pid)
            End If
        Next
        Return col
    End Function
    Private Function getPidString(ByVal pids As Collection) As String
        Dim str As String = Nothing
        ' Joins the PIDs with commas in collection order and returns Nothing for an empty
        ' collection.
        For Each pid As String In pids
            If str = Nothing Then
                str = pid
            Else
                str &= "," & pid
            End If
        Next
        Return str
    End Function
    ''' <summary>
    ''' A background thread won't keep the converter alive at exit; this call returns at once, and
    ''' the thread makes a single pass.
    ''' </summary>
    Public Shared Sub startclearDialogThread()
        ' start the clear dialog thread
        Dim thread As New Thread(AddressOf clearDialogs) With {
                              .IsBackground = True,
                              .Name = "ClearDialogThread"
                          }
        thread.Start()
    End Sub
    Public Shared Sub clearDialogs()

        ' The half-second wait gives the process time to show a dialog before the single pass;
        ' windows created after this pass are not visited.
        Threading.Thread.Sleep(500)
        Try
            ' Reads the shared m_pid, so findRunningPID must have set it beforehand.
            Dim appProcess As Process = Process.GetProcessById(m_pid)
            For Each thd As ProcessThread In appProcess.Threads
                ' EnumThreadWindows visits the top-level windows of each thread of the process and
                ' calls EnumThreadCallback for each one.
                EnumThreadWindows(CUInt(thd.Id), AddressOf EnumThreadCallback, IntPtr.Zero)
            Next
        Catch ex As Exception
            ' No such process, or it has ended: there are no dialogs to clear, and an exception
            ' left on this thread would end the converter.
        End Try
    End Sub

    ''' <summary>
    ''' Signature of the callback EnumThreadWindows calls for each window; returning True continues
    ''' the enumeration.
    ''' </summary>
    Delegate Function EnumThreadDelegate(hWnd As IntPtr, lParam As IntPtr) As Boolean


    Private Declare Auto Function GetWindowThreadProcessId Lib "user32.dll" (ByVal hwnd As IntPtr, ByRef lpdwProcessId As Integer) As Integer


    Private Declare Auto Function FindWindow Lib "user32.dll" (ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr


    Private Declare Auto Function SendMessage Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr

    Private Declare Auto Function GetWindowText Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal lpString As StringBuilder, ByVal nMaxCount As Integer) As Integer
    Private Declare Auto Function RealGetWindowClass Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal lpString As StringBuilder, ByVal nMaxCount As Integer) As Integer
    Private Declare Auto Function IsWindowVisible Lib "user32.dll" (ByVal hWnd As IntPtr) As Boolean
    Private Declare Auto Function IsWindow Lib "user32.dll" (ByVal hWnd As IntPtr) As Boolean
    Private Declare Auto Function EnumThreadWindows Lib "user32.dll" (ByVal dwThreadId As UInteger, ByVal lpfn As EnumThreadDelegate, ByVal lParam As IntPtr) As Boolean
    ''' <summary>
    ''' Only visible windows whose class is #32770 or starts with bosa_sdm are touched. The
    ''' escalation sends a close command, then Cancel, then No, then command 4800, and after each
    ''' message waits 250 ms and continues only while the window still exists. It always returns
    ''' True, so every window of the thread is visited.
    ''' </summary>
    Shared Function EnumThreadCallback(hWnd As IntPtr, lParam As IntPtr) As Boolean
        ' Title and class are read, truncated to 256 characters, only for the trace line and the
        ' class test.
        Dim sbTitle As StringBuilder = New StringBuilder(256)
        GetWindowText(hWnd, sbTitle, 256)
        Dim sbClass As StringBuilder = New StringBuilder(256)
        RealGetWindowClass(hWnd, sbClass, 256)
        Dim dlgClass As String = sbClass.ToString
        CommunicationUtils.trace("Found window named " & sbTitle.ToString & " with class " & dlgClass)
        If (IsWindowVisible(hWnd) And (dlgClass.Equals("#32770") Or dlgClass.StartsWith("bosa_sdm"))) Then
            CommunicationUtils.trace("  Sending WM_SYSCOMMAND CLOSE")
            ' SendMessage waits for the target window to process the message, so a window that
            ' doesn't respond holds up this thread.
            SendMessage(hWnd, NativeWIN32.WM_SYSCOMMAND, NativeWIN32.SC_CLOSE, System.IntPtr.Zero)
            Thread.Sleep(250)
            If (IsWindow(hWnd)) Then
                CommunicationUtils.trace("   Sending WM_COMMAND CANCEL")
                SendMessage(hWnd, NativeWIN32.WM_COMMAND, NativeWIN32.IDCANCEL, System.IntPtr.Zero)
                Thread.Sleep(250)
                If (IsWindow(hWnd)) Then
                    CommunicationUtils.trace("   Sending WM_COMMAND NO")
                    SendMessage(hWnd, NativeWIN32.WM_COMMAND, NativeWIN32.IDNO, System.IntPtr.Zero)
                    Thread.Sleep(250)
                    If (IsWindow(hWnd)) Then
                        CommunicationUtils.trace("   Sending VB END")
                        SendMessage(hWnd, NativeWIN32.WM_COMMAND, CType(4800, IntPtr), System.IntPtr.Zero)
                        Thread.Sleep(250)
                    End If
                End If
            End If
        End If
        Return True
    End Function
    Private Declare Auto Function OpenProcess Lib "kernel32.dll" (ByVal dwDesiredAccess As PROCESS_ACCESS, ByVal bInheritHandle As Boolean, ByVal dwProcessId As Integer) As IntPtr
    Private Declare Auto Function TerminateProcess Lib "kernel32" (ByVal hProcess As IntPtr, ByVal uExitCode As UInt32) As Boolean
    Private Declare Auto Function CloseHandle Lib "kernel32" (ByVal hProcess As IntPtr) As Long
End Class
