' Finds which process of one executable started between two snapshots, then closes its dialogs or
' kills a process by ID. Each snapshot asks WMI for every Win32_process instance and keeps the IDs
' whose Caption equals the exe name. Both ID lists are written to a DataBinder for reporting. The
' first ID in the later list that is missing from the earlier list goes into the shared m_pid. The
' static clearDialogs, run on a background thread, reads m_pid, so loadPrePidList, then
' loadPostPidList, must run before startclearDialogThread or getRunningPID.
Imports System.Runtime.InteropServices
Imports System.Text

Public Class ProcessManager
	Private m_exeName As String
	Private m_binder As DataBinder = New DataBinder
	Private m_prePid As Collection = New Collection
	Private m_postPid As Collection = New Collection
	''' <summary>
	''' Shared by every instance and by the static dialog thread, so the latest findRunningPID call
	''' on any instance decides which process clearDialogs targets.
	''' </summary>
	Private Shared m_pid As Integer


	Public Sub New(ByVal exeName As String)
		' Trimmed because pidList compares it with the WMI Caption using plain string equality.
		m_exeName = exeName.Trim()
	End Sub

	Public Sub loadPrePidList()
		m_prePid = pidList()
		Dim pidStr As String
		pidStr = getPidString(m_prePid)
		' getPidString gives Nothing for an empty list, so the binder gets an empty string
		' instead.
		If pidStr = Nothing Then
			pidStr = ""
		End If
		m_binder.putLocal("Before", pidStr)
	End Sub

	Public Sub loadPostPidList()
		m_postPid = pidList()
		Dim pidStr As String
		pidStr = getPidString(m_postPid)
		If pidStr = Nothing Then
			pidStr = ""
		End If
		m_binder.putLocal("After", pidStr)

		' Runs only after the post snapshot. If loadPrePidList was never called, the pre list is
		' empty and the first post ID is taken.
		findRunningPID()

	End Sub

	Public Sub reportToConsole()
		Console.WriteLine(m_binder.toString())
	End Sub

	Public Function getRunningPID() As Integer
		getRunningPID = m_pid
	End Function

	''' <summary>
	''' Collections are 1-based. Example: pre {100, 200} and post {100, 200, 300}: 100 and 200 each
	''' match and set m_pid to -1, then 300 matches nothing, so m_pid becomes 300 and the loop
	''' exits. If every post ID matches, m_pid ends at -1. An empty post list leaves m_pid as it
	''' was.
	''' </summary>
	Protected Sub findRunningPID()
		Dim postNum, preSize, postSize, preNum As Integer
		Dim postStr, preStr As String
		Dim foundit, alreadyFoundIt As Boolean
		postSize = m_postPid.Count
		preSize = m_prePid.Count
		For postNum = 1 To postSize
			postStr = m_postPid(postNum)
			foundit = False
			alreadyFoundIt = False
			For preNum = 1 To preSize
				preStr = m_prePid(preNum)
				' Once a match is seen, later non-matching pre entries can no longer reset foundit
				' to False.
				If Not alreadyFoundIt Then
					If postStr = preStr Then
						foundit = True
						alreadyFoundIt = True
					Else
						foundit = False
					End If
				End If
			Next
			If Not foundit Then
				' The ID string is converted implicitly to Integer here.
				m_pid = postStr
				Exit For
			Else
				m_pid = -1
			End If
		Next
	End Sub

	Public Sub test()
		pidList()
	End Sub

	Private Function pidList() As Collection
		Dim pidColl As Collection = New Collection

		' Enumerates every process on the machine. Filtering by name happens in the loop, not in
		' the query.
		Dim objClass As System.Management.ManagementClass = New System.Management.ManagementClass("Win32_process")
		' Creates a ManagementClass object
		Dim objCol As System.Management.ManagementObjectCollection = objClass.GetInstances()
		' Collects all instances of the specified WMI object
		Dim objItem As System.Management.ManagementObject
		For Each objItem In objCol
			' Gets the specific property value
			Dim caption As String = objItem.GetPropertyValue("Caption").ToString()
			If (m_exeName = caption) Then
				Dim pid As String = objItem.GetPropertyValue("ProcessId").ToString()
				pidColl.Add(pid)
			End If
		Next
		pidList = pidColl
	End Function


	''' <summary>
	''' Joins IDs with commas, e.g. {"12", "34"} becomes "12,34". An empty collection returns
	''' Nothing.
	''' </summary>
	Private Function getPidString(ByVal pids As Collection) As String
		Dim returnStr As String = Nothing
		Dim pidstr As String

		For Each pidstr In pids
			If (returnStr = Nothing) Then
				returnStr = pidstr
			Else
				returnStr = returnStr & "," & pidstr
			End If
		Next
		getPidString = returnStr
	End Function

	''' <summary>
	''' CLng throws on a non-numeric string. The process is ended with exit code 99 and its handle
	''' is then closed.
	''' </summary>
	Public Shared Sub terminateProcByPID(ByVal pidStr As String)
		' String pid as long pid for terminateProcess call.
		Dim pid As Long
		Dim proc As IntPtr
		pid = CLng(pidStr)

		proc = OpenProcess(PROCESS_ACCESS.PROCESS_ALL_ACCESS, False, pid)
		TerminateProcess(proc, 99)
		CloseHandle(proc) ' Close handle

	End Sub


	Public Shared Sub startclearDialogThread()
		Dim clearProcessDialogs As System.Threading.Thread
		clearProcessDialogs = New System.Threading.Thread(AddressOf clearDialogs)
		' A background thread does not keep the tool running once Main returns.
		clearProcessDialogs.IsBackground = True
		clearProcessDialogs.Name = "ClearDialogThread"
		clearProcessDialogs.Start()
	End Sub

	Public Shared Sub clearDialogs()
		' Waits 500 ms, then reads m_pid, so findRunningPID must have set it before this point.
		System.Threading.Thread.Sleep(500)
		Try
			Dim process As System.Diagnostics.Process = System.Diagnostics.Process.GetProcessById(m_pid)
			Dim processThread As System.Diagnostics.ProcessThread
			Dim enumCBDelegate As EnumThreadDelegate
			enumCBDelegate = AddressOf EnumThreadCallback
			' EnumThreadWindows runs synchronously, calling EnumThreadCallback for each window
			' owned by each thread of the target process.
			For Each processThread In process.Threads
				EnumThreadWindows(processThread.Id, enumCBDelegate, IntPtr.Zero)
			Next
		Catch ex As Exception
			' No such process, or it has ended: there are no dialogs to clear, and an exception
			' left on this thread would end the tool.
		End Try
	End Sub

	''' <summary>
	''' Closes matching dialogs in escalating steps: SC_CLOSE, then IDCANCEL, then IDNO, then
	''' command 4800. Each step waits 250 ms and IsWindow checks whether the handle still exists, so
	''' the next step is sent only if the dialog survived. Returning True keeps the enumeration
	''' going.
	''' </summary>
	Public Shared Function EnumThreadCallback(ByVal hWnd As IntPtr, ByVal lParam As IntPtr) As Boolean
		Dim windowText As StringBuilder = New StringBuilder(256)
		GetWindowText(hWnd, windowText, 256)

		Dim className As StringBuilder = New StringBuilder(256)
		Dim clsname As String
		RealGetWindowClass(hWnd, className, 256)
		clsname = className.ToString
		CommunicationUtils.trace("Found window named " + windowText.ToString + " with class " + clsname)
		' Only visible windows of the standard dialog class "#32770", or with a class starting
		' with "bosa_sdm", are acted on. Other windows are traced and skipped.
		If (IsWindowVisible(hWnd) And (clsname.Equals("#32770") Or clsname.StartsWith("bosa_sdm"))) Then
			CommunicationUtils.trace("  Sending WM_SYSCOMMAND CLOSE")
			SendMessage(hWnd, NativeWIN32.WM_SYSCOMMAND, NativeWIN32.SC_CLOSE, 0)
			System.Threading.Thread.Sleep(250)
			If (IsWindow(hWnd)) Then
				CommunicationUtils.trace("   Sending WM_COMMAND CANCEL")
				SendMessage(hWnd, NativeWIN32.WM_COMMAND, NativeWIN32.IDCANCEL, 0)
				System.Threading.Thread.Sleep(250)

				If (IsWindow(hWnd)) Then
					CommunicationUtils.trace("   Sending WM_COMMAND NO")
					SendMessage(hWnd, NativeWIN32.WM_COMMAND, NativeWIN32.IDNO, 0)
					System.Threading.Thread.Sleep(250)


					If (IsWindow(hWnd)) Then
						' This only happens if the dialog is in a WM_TIMER handler, which are not affected by the above messages.
						CommunicationUtils.trace("   Sending VB END")
						SendMessage(hWnd, NativeWIN32.WM_COMMAND, 4800, 0)
						System.Threading.Thread.Sleep(250)

					End If
				End If
			End If
		End If
		Return True
	End Function

	''' <summary>
	''' These are Win32 process access rights. PROCESS_ALL_ACCESS is the combined mask passed to
	''' OpenProcess.
	''' </summary>
	<Flags()> Public Enum PROCESS_ACCESS As Integer
		PROCESS_CREATE_THREAD = &H2
		PROCESS_DUP_HANDLE = &H40
		PROCESS_QUERY_INFORMATION = &H400
		PROCESS_SET_INFORMATION = &H200
		PROCESS_TERMINATE = &H1
		PROCESS_VM_OPERATION = &H8
		PROCESS_VM_READ = &H10
		PROCESS_VM_WRITE = &H20
		SYNCHRONIZE = &H100000
		PROCESS_ALL_ACCESS = &H1F0FFF
	End Enum

	''' <summary>
	''' Window message, system command, virtual key and dialog result IDs. They are used one at a
	''' time, despite the Flags attribute.
	''' </summary>
	<Flags()> Public Enum NativeWIN32 As Integer
		WM_SYSCOMMAND = &H112
		SC_CLOSE = &HF060
		WM_KEYDOWN = &H100
		WM_KEYUP = &H101
		WM_COMMAND = &H111
		' Dialog messages
		VK_ESC = &H1B
		VK_N = &H4E
		IDOK = &H1
		IDCANCEL = &H2
		IDABORT = &H3
		IDRETRY = &H4
		IDIGNORE = &H5
		IDYES = &H6
		IDNO = &H7
	End Enum

	<DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)> _
	Private Shared Function GetWindowThreadProcessId(ByVal hwnd As IntPtr, ByRef lpdwProcessId As Integer) As Integer
	End Function
	Private Declare Auto Function FindWindow Lib "user32.dll" (ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr
	<DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)> _
	Private Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
	End Function

	''' <summary>
	''' Matches the native window-enumeration callback: a window handle and the caller's lParam in,
	''' True to continue out.
	''' </summary>
	Public Delegate Function EnumThreadDelegate(ByVal hWnd As IntPtr, ByVal lParam As IntPtr) As Boolean

	<DllImport("user32.dll", SetLastError:=True, CharSet:=CharSet.Auto)> _
	Private Shared Function GetWindowText(ByVal hWnd As IntPtr, ByVal lpString As StringBuilder, ByVal nMaxCount As Int32) As Int32
	End Function
	<DllImport("user32.dll", SetLastError:=True, CharSet:=CharSet.Auto)> _
	Private Shared Function RealGetWindowClass(ByVal hWnd As IntPtr, ByVal lpString As StringBuilder, ByVal nMaxCount As Int32) As Int32
	End Function
	<DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)> _
	Private Shared Function IsWindowVisible(ByVal hWnd As IntPtr) As Boolean
	End Function
	<DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)> _
	Private Shared Function IsWindow(ByVal hWnd As IntPtr) As Boolean
	End Function

	''' <summary>
	''' The thread ID is unsigned here, so the Integer ProcessThread.Id is converted at the call.
	''' </summary>
	<DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)> _
	Private Shared Function EnumThreadWindows(ByVal dwThreadId As UInt32, ByVal lpfn As EnumThreadDelegate, ByVal lParam As IntPtr) As Boolean
	End Function


	<DllImport("kernel32.dll", ExactSpelling:=False, CharSet:=CharSet.Auto, SetLastError:=True)> _
	Private Shared Function OpenProcess(ByVal dwDesiredAccess As PROCESS_ACCESS, ByVal bInheritHandle As Boolean, ByVal dwProcessId As Integer) As IntPtr
	End Function


	<DllImport("kernel32", SetLastError:=True, CharSet:=CharSet.Auto)> _
	Private Shared Function TerminateProcess(ByVal hProcess As IntPtr, ByVal uExitCode As UInt32) As Boolean

	End Function

	<DllImport("kernel32", CharSet:=CharSet.Auto, SetLastError:=True)> _
	Private Shared Function CloseHandle(ByVal hProcess As IntPtr) As Long
	End Function

End Class
