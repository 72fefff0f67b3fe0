Imports System.Diagnostics
Imports WinSystemToggle

Public Class ProcessManagerTests
    Private Class Finder
        Inherits ProcessManager
        Public Sub New(ByVal exeName As String)
            MyBase.New(exeName)
        End Sub
    End Class

    ' Mono's Process.Start returns right after the fork: until the child has exec'd, its name is mono.
    Private Shared Function started(ByVal proc As Process) As Process
        ' Polls the process's /proc comm name for up to 10 seconds; the only name it waits for is
        ' sleep, so only sleep processes can be passed in.
        Assert.True(Threading.SpinWait.SpinUntil(Function() File.ReadAllText("/proc/" & proc.Id & "/comm").Trim() = "sleep", 10000))
        Return proc
    End Function

    <Fact>
    Public Sub FindsTheNewProcessByNameAndEndsIt()
        Dim finder As New Finder("sleep")
        ' The snapshot before is taken ahead of the start and the one after once the child runs;
        ' getRunningPID must return the one sleep that is new between them.
        finder.loadPrePidList()
        Dim proc As Process = started(Process.Start("sleep", "60"))
        Try
            finder.loadPostPidList()
            Assert.Equal(proc.Id, finder.getRunningPID())
            ' The PID is passed as a string, and ending it must let WaitForExit see an exit within
            ' 5 seconds.
            ProcessManager.terminateProcByPID(proc.Id.ToString())
            Assert.True(proc.WaitForExit(5000))
        Finally
            ' The child is still running only if a check failed before it was ended, so no sleep
            ' outlives the test.
            If Not proc.HasExited Then proc.Kill()
        End Try
    End Sub

    ' The copies of ProcessManager in 001, 002, 003 (also built into 005, 007 and 008) and 012.
    Private Shared Function copies() As Object()
        Return New Object() {New Finder("sleep"), New InDesignConverter.ProcessManager("sleep"),
                             New MSProject.ProcessManager("sleep"), New PhotoshopCS2Converter.ProcessManager("sleep")}
    End Function

    ' The shell started first (lower PID) becomes sleep only after the snapshot before, so it is
    ' listed ahead of the sleep that already ran.
    <Fact>
    Public Sub FindsTheNewProcessListedBeforeARunningOne()
        ' sh blocks on read until a line reaches its redirected input and then execs sleep, so it
        ' takes its PID before older but is not yet named sleep when the snapshots before are
        ' taken.
        Dim shell As Process = Process.Start(New ProcessStartInfo("sh", "-c ""read x; exec sleep 60""") With {.UseShellExecute = False, .RedirectStandardInput = True})
        Dim older As Process = started(Process.Start("sleep", "60"))
        Try
            Dim finders() As Object = copies()
            ' The copies are different types, so these calls are late bound on Object and each
            ' type must have members with exactly these names.
            For Each finder As Object In finders
                finder.loadPrePidList()
            Next
            shell.StandardInput.WriteLine()
            shell.StandardInput.Flush()
            started(shell)
            For Each finder As Object In finders
                finder.loadPostPidList()
                ' CInt makes the comparison independent of the type each copy's getRunningPID
                ' returns.
                Assert.Equal(shell.Id, CInt(finder.getRunningPID()))
            Next
        Finally
            ' Both children run sleep 60, so they are killed here whatever the outcome.
            shell.Kill()
            older.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub NoNewProcessGivesMinusOneAndNothingIsEnded()
        Dim proc As Process = started(Process.Start("sleep", "60"))
        Try
            Dim finder As New Finder("sleep")
            finder.loadPrePidList()
            ' Nothing starts between the two snapshots, so the running sleep is in both and no PID
            ' is new.
            finder.loadPostPidList()
            Assert.Equal(-1, finder.getRunningPID())
            ' Neither -1 nor 0 may end a process; the assertion below checks that the running
            ' sleep survives.
            ProcessManager.terminateProcByPID("-1")
            ProcessManager.terminateProcByPID("0")
            Assert.False(proc.HasExited)
        Finally
            proc.Kill()
        End Try
    End Sub

    ' The dialog-clearing thread's routine, with no new process found (-1), ends without an
    ' exception, which would end the converter.
    <Fact>
    Public Sub ClearDialogsWithNoNewProcessEndsQuietly()
        Dim proc As Process = started(Process.Start("sleep", "60"))
        Try
            For Each finder As Object In copies()
                finder.loadPrePidList()
                finder.loadPostPidList()
                Assert.Equal(-1, CInt(finder.getRunningPID()))
            Next
            ' Each routine is shared and takes no arguments; the test passes as long as none of
            ' them throws.
            ProcessManager.clearDialogs()
            InDesignConverter.ProcessManager.clearDialogs()
            MSProject.ProcessManager.clearDialogs()
            PhotoshopCS2Converter.ProcessManager.clearDialogs()
        Finally
            proc.Kill()
        End Try
    End Sub
End Class
