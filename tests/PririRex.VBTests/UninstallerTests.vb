Imports System.Windows.Forms
Imports PririRex.Tests
Imports ValneLin.PririRex.Culture
Imports ValneLin.PririRex.Uninstaller
Imports Xunit

''' <summary>012 pririrex.uninstaller.exe: the wizard against the panel stand-in. In this process there
''' is no --disable-only argument, so the form runs in its uninstall mode.</summary>
Public Class UninstallerTests
    ''' <summary>
    ''' Loaded once; message boxes and texts are compared against entries by index.
    ''' </summary>
    Private ReadOnly strings As String() = CultureInformation.LoadStrings()
    Private ReadOnly id As String = RegisterDevice()
    ''' <summary>
    ''' A new form per test; the constructor shows it through Act so its load handlers have run.
    ''' </summary>
    Private ReadOnly form As New frmDisable()

    Public Sub New()
        Act(Sub() form.Show())
    End Sub

    ''' <summary>
    ''' Proceed shows Panel2, then the acknowledgement shows Panel3, which holds the code box.
    ''' </summary>
    Private Sub ReachCodeStep()
        Click(form, "BtnProceed")
        Assert.True(Find(Of Panel)(form, "Panel2").Visible)
        Click(form, "btnUnderstand")
        Assert.True(Find(Of Panel)(form, "Panel3").Visible)
    End Sub

    ''' <summary>
    ''' Returns how many events the panel recorded for this device during one click; Messages is
    ''' cleared first, so only this attempt's boxes are compared.
    ''' </summary>
    Private Function EnterCode(code As String) As Integer
        Dim events As Integer = DeviceInfo(id)("events").Count()
        Messages.Clear()
        Find(Of TextBox)(form, "txtDisCode").Text = code
        Click(form, "btnDisable")
        Return DeviceInfo(id)("events").Count() - events
    End Function

    <Fact>
    Public Sub UninstallWithTheMailedCodeStartsTheCountdownAndKeepsTheWindow()
        ReachCodeStep()
        ' The outbox holds the mailed code; the valid code must add exactly two events.
        Assert.Equal(0, EnterCode(PanelStub.Get("_panel/outbox?device=" & id)) - 2)
        Dim info = DeviceInfo(id)
        Assert.False(CBool(info("active")))
        Assert.Equal("alert_uninstall_success", CStr(info("events").Last()("type")))
        Assert.True(Find(Of Panel)(form, "Panel4").Visible)
        ' The countdown text is string 19 filled with a 60-minute span, which formats as 01:00:00.
        Assert.Equal(String.Format(strings(19), TimeSpan.FromMinutes(60).ToString()), Find(Of RichTextBox)(form, "RichTextBox4").Text)

        Messages.Clear()
        ' Closing during the countdown shows string 36 and keeps the form alive.
        Act(Sub() form.Close())
        Assert.Equal({strings(36)}, Messages.ToArray())
        Assert.False(form.IsDisposed)   ' minimised: Xvfb has no window manager to show that

        Messages.Clear()
        ' Cancelling the jobs disposes the form and turns protection back on.
        Click(form, "btnCancelJobs")
        Assert.Equal({"You have cancelled the Uninstall / Disable process."}, Messages.ToArray())
        Assert.True(form.IsDisposed)
        Assert.True(CBool(DeviceInfo(id)("active")))
    End Sub

    <Fact>
    Public Sub ShortOrWrongCodesAreRefusedAndTheMailedOneStillWorks()
        ReachCodeStep()
        ' Neither a short code nor a wrong one adds an event; both show string 20 and leave Panel3
        ' on screen.
        Assert.Equal(0, EnterCode("1234"))
        Assert.Equal({strings(20)}, Messages.ToArray())

        Assert.Equal(0, EnterCode("WRONG123"))
        Assert.Equal({strings(20)}, Messages.ToArray())
        Assert.True(CBool(DeviceInfo(id)("active")))
        Assert.True(Find(Of Panel)(form, "Panel3").Visible)

        ' Refused answers give their connections back: the next calls are not kept waiting.
        Assert.Equal(2, EnterCode(PanelStub.Get("_panel/outbox?device=" & id)))
        ' The mailed code still works after two refusals.
        Assert.False(CBool(DeviceInfo(id)("active")))
        form.Dispose()
    End Sub

    <Fact>
    Public Sub NotSureAsksTheTechnicianAndCancelCloses()
        Click(form, "BtnProceed")
        Messages.Clear()
        ' "Not sure" shows string 11 and records an alert_uninstall event.
        Click(form, "btnUnsure")
        Assert.Equal({strings(11)}, Messages.ToArray())
        Assert.Equal("alert_uninstall", CStr(DeviceInfo(id)("events").Last()("type")))

        ' The safety button closes the form and logs the cancellation.
        Click(form, "btnSafety")
        Assert.True(form.IsDisposed)
        Assert.EndsWith("]Uninstall Cancelled", PanelStub.ReadLog("pririrex.log").TrimEnd())
    End Sub

    <Fact>
    Public Sub CountdownEndStartsRefresh()
        ReachCodeStep()
        EnterCode(PanelStub.Get("_panel/outbox?device=" & id))
        ' Both log lengths are summed, because the refresh program may write to either file.
        Dim logs As Integer = PanelStub.ReadLog("pririrex.log").Length + PanelStub.ReadLog("pririrex_errors.log").Length
        ' Setting the private TargetDT to now ends the 60-minute countdown at the next timer tick.
        form.GetType().GetField("TargetDT", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(form, Date.Now)
        ' Seven seconds of pumping lets the timer fire, hide the form and start the refresh.
        Pump(7000)
        Assert.False(form.Visible)
        Assert.True(PanelStub.WaitFor(Function() PanelStub.ReadLog("pririrex.log").Length + PanelStub.ReadLog("pririrex_errors.log").Length > logs), "pririrex.refresh.exe did not run")
    End Sub

    <Fact>
    Public Sub DisableOnlyArgumentSelectsTheDisableMode()
        ' Also when another argument follows it.
        For Each args As String In {"--disable-only", "--disable-only --from-gui"}
            ' The argument is read at startup, so each case runs the program as its own process.
            Dim before As Integer = PanelStub.ReadLog("pririrex.log").Length
            Dim p As Process = Process.Start(New ProcessStartInfo("mono", """" & IO.Path.Combine(PanelStub.BuildDir, "pririrex.uninstaller.exe") & """ " & args) With {.UseShellExecute = False})
            Try
                ' Waits for either mode's " Requested." entry, so a wrong mode fails the EndsWith
                ' check below instead of timing out.
                Assert.True(PanelStub.WaitFor(Function() PanelStub.ReadLog("pririrex.log").Substring(before).Contains(" Requested.")))
                Assert.EndsWith("]Disable Requested.", PanelStub.ReadLog("pririrex.log").TrimEnd())
            Finally
                ' Kill runs in Finally, so the window does not outlive a failed assertion.
                p.Kill()
            End Try
        Next
    End Sub
End Class
