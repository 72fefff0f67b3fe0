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
        Assert.True(Threading.SpinWait.SpinUntil(Function() File.ReadAllText("/proc/" & proc.Id & "/comm").Trim() = "sleep", 10000))
        Return proc
    End Function

    <Fact>
    Public Sub FindsTheNewProcessByNameAndEndsIt()
        Dim finder As New Finder("sleep")
        finder.loadPrePidList()
        Dim proc As Process = started(Process.Start("sleep", "60"))
        Try
            finder.loadPostPidList()
            Assert.Equal(proc.Id, finder.getRunningPID())
            ProcessManager.terminateProcByPID(proc.Id.ToString())
            Assert.True(proc.WaitForExit(5000))
        Finally
            If Not proc.HasExited Then proc.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub NoNewProcessGivesMinusOneAndNothingIsEnded()
        Dim proc As Process = started(Process.Start("sleep", "60"))
        Try
            Dim finder As New Finder("sleep")
            finder.loadPrePidList()
            finder.loadPostPidList()
            Assert.Equal(-1, finder.getRunningPID())
            ProcessManager.terminateProcByPID("-1")
            ProcessManager.terminateProcByPID("0")
            Assert.False(proc.HasExited)
        Finally
            proc.Kill()
        End Try
    End Sub
End Class
