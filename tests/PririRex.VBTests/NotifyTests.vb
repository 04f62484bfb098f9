Imports Microsoft.Win32
Imports PririRex.Tests
Imports ValneLin.PririRex.Culture
Imports Xunit

''' <summary>011 pririrex.notify.exe, started with a blocked program's command line as the system starts it.</summary>
Public Class NotifyTests
    Private Const UserKey As String = "SOFTWARE\ValneLin PririRex"
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test reports against a fresh device whose
    ''' attempt count starts at zero.
    ''' </summary>
    Private ReadOnly id As String = RegisterDevice()

    ''' <summary>Starts the program and returns once it logged the block (or ended); the alert window is then closed.</summary>
    Private Function Notify(commandLine As String) As Process
        ' Log length before the start, so the wait below can see a new entry.
        Dim logged As Integer = PanelStub.ReadLog("pririrex.log").Length
        Dim p As Process = Process.Start(New ProcessStartInfo("mono", """" & IO.Path.Combine(PanelStub.BuildDir, "pririrex.notify.exe") & """ " & commandLine) With {.UseShellExecute = False})
        ' Service command lines make the program exit without logging, so exiting also ends the
        ' wait.
        PanelStub.WaitFor(Function() p.HasExited OrElse PanelStub.ReadLog("pririrex.log").Length > logged)
        Threading.Thread.Sleep(3500)   ' Mono writes registry changes out within 3 s
        Return p
    End Function

    ''' <summary>
    ''' A blocked program leaves its alert window open; killing it and waiting keeps the runs from
    ''' overlapping.
    ''' </summary>
    Private Shared Sub Finish(p As Process)
        If Not p.HasExited Then p.Kill()
        p.WaitForExit()
    End Sub

    Private Function Attempts() As Integer
        Return DeviceInfo(id)("blocked_attempts").Count()
    End Function

    ''' <summary>
    ''' Nothing removes the key entirely; a value is written as the Notify counter and flushed so
    ''' the separate mono process can read it.
    ''' </summary>
    Private Shared Sub SetCounter(value As Integer?)
        Registry.CurrentUser.DeleteSubKeyTree(UserKey, False)
        If value.HasValue Then
            Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(UserKey)
                key.SetValue("Notify", value.Value)
                key.Flush()
            End Using
        End If
    End Sub

    <Fact>
    Public Sub BlockedProgramIsLoggedAndReported()
        SetCounter(Nothing)
        Dim p As Process = Notify("C:\\tools\\remote.exe")   ' Mono reads backslashes in arguments as escapes
        ' Still running because the alert window stays open.
        Assert.False(p.HasExited)
        ' The panel report may arrive after the log entry, so this polls.
        PanelStub.WaitFor(Function() Attempts() = 1)
        Finish(p)
        Assert.EndsWith("]ValneLin PririRex blocked blacklisted program: C:\tools\remote.exe", PanelStub.ReadLog("pririrex.log").TrimEnd())
        Dim attempt = DeviceInfo(id)("blocked_attempts").Single()
        Assert.Equal("C:\tools\remote.exe", CStr(attempt("program")))
        ' The reported message is culture string 14 followed by the program path in brackets.
        Assert.Equal(CultureInformation.LoadStrings()(14) & " [Program Detected: C:\tools\remote.exe]", CStr(attempt("message")))
    End Sub

    <Fact>
    Public Sub WithTheUserKeyOnlyEveryThirdBlockIsReported()
        ' Starting from 2, the first block sends nothing and the second is reported.
        SetCounter(2)
        Finish(Notify("remote.exe"))
        Assert.Equal(0, Attempts())
        Dim again As Process = Notify("remote.exe")
        Dim reported As Boolean = PanelStub.WaitFor(Function() Attempts() = 1)
        Finish(again)
        Assert.True(reported)
        ' Removes the counter again so the other tests run without it.
        SetCounter(Nothing)
    End Sub

    <Fact>
    Public Sub ServiceCommandLinesEndWithoutAnAlert()
        Dim logged As Integer = PanelStub.ReadLog("pririrex.log").Length
        ' For this svchost-style line, the program exits within 10 s, writes no log entry and
        ' reports nothing.
        Dim p As Process = Notify("svchost.exe -k netsvcs service")
        Assert.True(p.WaitForExit(10000))
        Assert.Equal(logged, PanelStub.ReadLog("pririrex.log").Length)
        Assert.Equal(0, Attempts())
    End Sub
End Class
