' Tracks the process ids of one executable through WMI snapshots and finds the instance that
' started between two of them; it can also close that instance's dialogs or end a process. Callers
' run loadPrePidList before a launch and loadPostPidList after it. The second call compares the
' two lists and stores the first new id in the shared m_pid. clearDialogs, which
' startclearDialogThread runs on a background thread, reads that shared id and walks every thread
' of the process with EnumThreadWindows. EnumThreadCallback then escalates close requests against
' visible dialog windows.
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Management

Public Class ProcessManager
    ' External DLL function for closing dialogs
    Private Declare Auto Function GetWindowThreadProcessId Lib "user32.dll" (ByVal hwnd As IntPtr, ByRef lpdwProcessId As Int32) As Integer

    Private Declare Auto Function FindWindow Lib "user32.dll" (ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr

    Private Declare Auto Function SendMessage Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal msg As Int32, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr

    Private Declare Auto Function GetWindowText Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal lpString As System.Text.StringBuilder, ByVal nMaxCount As Int32) As Int32

    Private Declare Auto Function RealGetWindowClass Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal lpString As System.Text.StringBuilder, ByVal nMaxCount As Int32) As Int32

    Private Declare Auto Function IsWindowVisible Lib "user32.dll" (ByVal hWnd As IntPtr) As Boolean

    Private Declare Auto Function IsWindow Lib "user32.dll" (ByVal hWnd As IntPtr) As Boolean

    ''' <summary>
    ''' Win32 message, system-command, virtual-key and dialog-result ids passed to SendMessage;
    ''' EnumThreadCallback uses WM_SYSCOMMAND, SC_CLOSE, WM_COMMAND, IDCANCEL and IDNO.
    ''' </summary>
    <Flags()> _
    Public Enum NativeWIN32
        WM_SYSCOMMAND = &H112
        SC_CLOSE = &HF060
        WM_KEYDOWN = &H100
        WM_KEYUP = &H101
        WM_COMMAND = &H111
        VK_ESC = 27
        VK_N = 78
        IDOK = 1
        IDCANCEL = 2
        IDABORT = 3
        IDRETRY = 4
        IDIGNORE = 5
        IDYES = 6
        IDNO = 7
    End Enum

    ''' <summary>
    ''' Callback signature for EnumThreadWindows, which keeps calling it for each window until it
    ''' returns False.
    ''' </summary>
    Public Delegate Function EnumThreadDelegate(ByVal hWnd As IntPtr, ByVal lParam As IntPtr) As Boolean

    Private Declare Auto Function EnumThreadWindows Lib "user32.dll" (ByVal dwThreadId As UInt32, ByVal lpfn As EnumThreadDelegate, _
      ByVal lParam As IntPtr) As Boolean

    ''' <summary>
    ''' Compared for exact, case-sensitive equality with each process's WMI Caption.
    ''' </summary>
    Dim m_exeName As String
    Private m_binder As New DataBinder
    ''' <summary>
    ''' Id strings from the latest snapshots; findRunningPID compares the two lists by string
    ''' equality.
    ''' </summary>
    Private m_prePid As New Collection
    Private m_postPid As New Collection
    ''' <summary>
    ''' Shared by all instances, so the last loadPostPidList call on any instance decides which
    ''' process clearDialogs targets.
    ''' </summary>
    Private Shared m_pid As Integer
    Public Sub New(ByVal exeName As String)
        ' Trimmed because pidList compares it with Caption for exact equality.
        m_exeName = exeName.Trim()
    End Sub

    Public Sub loadPrePidList()
        m_prePid = pidList()
        Dim outstr As String = getPidString(m_prePid)
        ' getPidString returns Nothing for an empty snapshot, so an empty string is stored under
        ' "Before" instead.
        If outstr = vbNullString Then
            outstr = ""
        End If
        m_binder.putLocal("Before", outstr)
    End Sub

    Public Sub loadPostPidList()
        m_postPid = pidList()
        Dim outstr As String = getPidString(m_postPid)
        If outstr = vbNullString Then
            outstr = ""
        End If
        m_binder.putLocal("After", outstr)
        ' This must run after both snapshots, because it compares m_postPid against m_prePid.
        findRunningPID()
    End Sub

    Public Sub reportToConsole()
        ' Prints the binder with the Before and After id lists.
        Console.WriteLine(m_binder.ToString())
    End Sub

    Public Function getRunningPID() As Integer
        getRunningPID = m_pid
    End Function

    ''' <summary>
    ''' Takes the first post-launch id that is absent from the pre-launch list. For example, with
    ''' pre {100, 200} and post {100, 200, 300}: 100 and 200 each match and set m_pid to -1, then
    ''' 300 matches nothing, so m_pid becomes 300 and the loop ends. If every post id was already
    ''' present, m_pid ends as -1; with an empty post list the loop does not run and m_pid keeps its
    ''' earlier value, 0 before any assignment.
    ''' </summary>
    Protected Sub findRunningPID()
        Dim postCount As Integer = m_postPid.Count
        Dim preCount As Integer = m_prePid.Count
        Dim preVal, postVal As String
        Dim i, j As Integer
        Dim found, done As Boolean
        For i = 1 To postCount
            postVal = m_postPid.Item(i)
            found = False
            done = False
            For j = 1 To preCount
                preVal = m_prePid.Item(j)
                ' Once done is set by a match, found stays True for the rest of the inner loop,
                ' even though the remaining items are still visited.
                If (Not done) Then
                    If (postVal = preVal) Then
                        found = True
                        done = True
                    Else
                        found = False
                    End If
                End If
            Next
            If found = False Then
                m_pid = CInt(postVal)
                Exit For
            Else
                m_pid = -1
            End If
        Next
    End Sub

    Public Sub test()
        ' Runs the WMI query and discards the list.
        pidList()
    End Sub

    ''' <summary>
    ''' Queries every Win32_process instance through WMI and collects the ProcessId, as a string, of
    ''' each one whose Caption equals m_exeName; several running copies give several ids.
    ''' </summary>
    Private Function pidList() As Collection
        Dim myInstance As ManagementClass = New ManagementClass("Win32_process")
        Dim myMOC As ManagementObjectCollection = myInstance.GetInstances()
        Dim myMO As ManagementObject
        Dim exename, pid As String
        Dim out As New Collection

        For Each myMO In myMOC
            exename = myMO.GetPropertyValue("Caption").ToString()
            If (m_exeName = exename) Then
                pid = myMO.GetPropertyValue("ProcessId").ToString()
                out.Add(pid)
            End If
        Next

        pidList = out
    End Function

    ''' <summary>
    ''' Joins ids with commas, e.g. {"100", "200"} gives "100,200"; an empty collection gives
    ''' Nothing.
    ''' </summary>
    Private Function getPidString(ByVal pids As Collection) As String
        Dim output As String = Nothing
        Dim val As String
        For Each val In pids
            If (output = vbNullString) Then
                output = val
            Else
                output = output + "," + val
            End If
        Next

        getPidString = output
    End Function

    Public Shared Sub terminateProcByPID(ByVal pidStr As String)
        ' TerminateProcess
        Dim pid As Long = CLng(pidStr)
        Dim hProcess As IntPtr = OpenProcess(PROCESS_ACCESS.PROCESS_ALL_ACCESS, False, pid)
        ' Ends the process with exit code 99, then releases the handle from OpenProcess.
        TerminateProcess(hProcess, 99)
        CloseHandle(hProcess)
    End Sub

    Public Shared Sub startclearDialogThread()
        Dim dialogThread As Thread = New Thread(New ThreadStart(AddressOf ProcessManager.clearDialogs))
        ' As a background thread it does not keep the converter process alive once the main thread
        ' finishes.
        dialogThread.IsBackground = True
        dialogThread.Name = "ClearDialogThread"
        dialogThread.Start()
    End Sub

    ''' <summary>
    ''' Needs the running id found by loadPostPidList; GetProcessById throws when no process has
    ''' that id, such as -1, and the thread then ends, as it does with no host process found (0):
    ''' there are no windows to clear.
    ''' </summary>
    Public Shared Sub clearDialogs()
        ' When detaching from a non-UI thread, give time for the real dialog to show
        Thread.Sleep(500)

        If m_pid = 0 Then Return
        Dim winThreads As IEnumerator
        Try
            Dim appProcess As Process = Process.GetProcessById(m_pid)

            ' Every thread of the target process is visited, because a dialog belongs to whichever
            ' thread created it.
            winThreads = appProcess.Threads.GetEnumerator()
            While winThreads.MoveNext()
                Dim appThread As ProcessThread = winThreads.Current
                'Now all we have to do is to enumerate the thread
                'windows that DON'T have a parent and that are visible.
                EnumThreadWindows(CType(appThread.Id, UInt32), _
                       New EnumThreadDelegate(AddressOf EnumThreadCallback), _
                       IntPtr.Zero)

            End While
        Catch ex As Exception
            ' An exception left on this thread would end the converter.
        End Try
    End Sub

    ''' <summary>
    ''' Logs each window's title and class, and then escalates through close requests for visible
    ''' windows of class "#32770" or whose class starts with "bosa_sdm". The order is SC_CLOSE, then
    ''' IDCANCEL, then IDNO, then command &amp;H12C0. Before each later step it waits 250 ms and
    ''' proceeds only if IsWindow shows the window still exists, so one stubborn dialog costs up to
    ''' about one second. Both buffers hold 256 characters, so longer titles or class names are cut
    ''' off.
    ''' </summary>
    Public Shared Function EnumThreadCallback(ByVal hWnd As IntPtr, ByVal lParam As IntPtr) _
        As Boolean
        Dim stringBuilder As New System.Text.StringBuilder(256)
        Dim classBuilder As New System.Text.StringBuilder(256)
        Dim windowClass As String
        GetWindowText(hWnd, stringBuilder, 256)
        RealGetWindowClass(hWnd, classBuilder, 256)
        windowClass = classBuilder.ToString()
        CommunicationUtils.trace("Found window named " + stringBuilder.ToString() + " with class " + windowClass)

        ' And and Or evaluate both sides, so the class tests run even for hidden windows.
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
                        SendMessage(hWnd, NativeWIN32.WM_COMMAND, New IntPtr(&H12C0), IntPtr.Zero)
                        Thread.Sleep(250)
                    End If
                End If
            End If

        End If

        ' Returning True lets EnumThreadWindows go on to the thread's remaining windows.
        Return True
    End Function

    ''' <summary>
    ''' Access rights for OpenProcess; terminateProcByPID passes only PROCESS_ALL_ACCESS.
    ''' </summary>
    <Flags()> _
    Public Enum PROCESS_ACCESS
        PROCESS_CREATE_THREAD = (&H2)
        PROCESS_DUP_HANDLE = &H40
        PROCESS_ALL_ACCESS = &H1F0FFF
        PROCESS_QUERY_INFORMATION = &H400
        PROCESS_SET_INFORMATION = &H200
        PROCESS_TERMINATE = &H1
        PROCESS_VM_OPERATION = &H8
        PROCESS_VM_READ = &H10
        PROCESS_VM_WRITE = &H20
        SYNCHRONIZE = &H100000
    End Enum

    ' The OpenProcess function opens an existing local process object.
    '
    ' HANDLE OpenProcess( 
    '   DWORD dwDesiredAccess, // access flag
    '   BOOL bInheritHandle,   // handle inheritance flag
    '   DWORD dwProcessId      // process identifier
    ');
    Private Declare Auto Function OpenProcess Lib "kernel32.dll" (ByVal dwDesiredAccess As PROCESS_ACCESS, _
       ByVal bInheritHandle As Boolean, _
       ByVal dwProcessId As Integer) As IntPtr

    ' The TerminateProcess function is used to unconditionally cause a 
    ' process to exit. Use it only in extreme circumstances. The state 
    ' of global data maintained by dynamic-link libraries (DLLs) may be 
    ' compromised if TerminateProcess is used rather than ExitProcess. 
    '
    ' BOOL TerminateProcess(
    '   HANDLE hProcess,   // handle to the process
    '   UINT uExitCode     // exit code for the process
    ');

    Private Declare Auto Function TerminateProcess Lib "kernel32" (ByVal hProcess As IntPtr, ByVal uExitCode As UInt32) _
       As Boolean

    ''' <summary>
    ''' Releases the process handle obtained from OpenProcess.
    ''' </summary>
    Private Declare Auto Function CloseHandle Lib "kernel32" (ByVal hProcess As IntPtr) As Long

End Class
