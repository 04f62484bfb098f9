Imports System.Windows.Forms
Imports Microsoft.Win32
Imports PririRex.Tests
Imports ValneLin.PririRex.Common
Imports ValneLin.PririRex.GUI
Imports Xunit

''' <summary>009 pririrex.gui.exe: the main window filled from the panel stand-in.</summary>
Public Class MainWindowTests
    ''' <summary>
    ''' Service key for the module: without it the window refuses to open, and the other tests give
    ''' it a Start value first.
    ''' </summary>
    Private Const ModuleKey As String = "SYSTEM\CurrentControlSet\Services\ValneLin PririRex Module"

    ''' <summary>
    ''' Act shows the form while message boxes are answered, then pumps messages so the load
    ''' handlers have filled the lists before any assertion runs.
    ''' </summary>
    Private Shared Function Open() As frmMainGUI
        Dim form As New frmMainGUI()
        Act(Sub() form.Show())
        Return form
    End Function

    ''' <summary>
    ''' Takes the text of one sub-item column from every row; index 0 is the item's own text.
    ''' </summary>
    Private Shared Function Column(list As ListView, index As Integer) As String()
        Return list.Items.Cast(Of ListViewItem)().Select(Function(i) i.SubItems(index).Text).ToArray()
    End Function

    ''' <summary>
    ''' Asks the panel to mail a disable code, reads it from the device's outbox and sends it back
    ''' with "disable", so the device is inactive before the window opens.
    ''' </summary>
    Private Shared Sub DisableOnPanel(id As String)
        webfunctions.httpWebRequest.SendDisableCode(id)
        webfunctions.httpWebRequest.getRESTApi(id, "disable", "", PanelStub.Get("_panel/outbox?device=" & id))
    End Sub

    <Fact>
    Public Sub WithoutTheServiceKeyTheWindowDoesNotOpen()
        Registry.LocalMachine.DeleteSubKeyTree(ModuleKey, False)
        Open()
        ' TrimEnd drops the trailing newline, so EndsWith checks the newest entry of the errors
        ' log.
        Assert.EndsWith("]AST Services not yet setup, please run configure tool.", PanelStub.ReadLog("pririrex_errors.log").TrimEnd())
    End Sub

    <Fact>
    Public Sub OpeningFillsEveryPanelAndTheButtonsBringThemIntoView()
        ' 2 is the automatic start type in a Windows service key; any value here lets the window
        ' open.
        PanelStub.SetMachineValue(ModuleKey, "Start", 2)
        Dim id As String = RegisterDevice()
        PanelStub.Post("_panel/whitelist", "device=" & id & "&application=teamviewer.exe")
        ' A blocked "alert|open" event fills both the attempts list and the history, where its
        ' type is shown as alert_open.
        webfunctions.httpWebRequest.getRESTApi(id, "alert|open|anydesk.exe", "", "", "blocked")

        Dim form As frmMainGUI = Open()
        Assert.Equal(402, form.Height)
        Assert.Equal(480, form.Width)
        Dim status As ListView = Find(Of ListView)(form, "listStatus")
        ' Status has eight rows in this fixed order; column 1 holds the values, so row 0 is the
        ' ID, row 1 the email and row 3 protection.
        Assert.Equal({"DeviceID", "Email", "Device", "Protection Enabled", "Process Watcher", "Process Timer", "Version", "Install Date"}, Column(status, 0))
        Assert.Equal(id, Column(status, 1)(0))
        Assert.Equal("user@example.com", Column(status, 1)(1))
        Assert.Equal("True", Column(status, 1)(3))
        Assert.Equal({"teamviewer.exe"}, Column(Find(Of ListView)(form, "ListWhitelist"), 0))
        Assert.Equal({"anydesk.exe"}, Column(Find(Of ListView)(form, "listAttempts"), 1))
        Assert.Contains("alert_open", Column(Find(Of ListView)(form, "listHistory"), 1))
        Assert.True(Find(Of CheckBox)(form, "chkActive").Checked)

        ' Each navigation button must show its group at the same spot, left 135 and top 107; the
        ' second Assert argument names the group that failed.
        For Each pair In {("Button2", "groupApps"), ("Button3", "groupBlocked"), ("Button4", "groupSettings")}
            Click(form, pair.Item1)
            Dim group As Control = Find(Of Control)(form, pair.Item2)
            Assert.True(group.Visible AndAlso group.Top = 107 AndAlso group.Left = 135, pair.Item2)
        Next
        ' Switching views must not add the whitelist entry twice.
        Assert.Equal({"teamviewer.exe"}, Column(Find(Of ListView)(form, "ListWhitelist"), 0))
        Click(form, "Button1")
        Assert.True(Find(Of Control)(form, "groupStatus").Visible)
        Assert.Equal(8, status.Items.Count)

        ' A forced refresh is logged, and the status list still has eight rows, so refreshing
        ' replaces the rows instead of appending to them.
        Click(form, "Button5")
        Assert.EndsWith("]Client forced a refresh to API endpoint.", PanelStub.ReadLog("pririrex.log").TrimEnd())
        Assert.Equal(8, status.Items.Count)
        form.Dispose()
    End Sub

    <Fact>
    Public Sub TickingProtectionEnablesItAndTheDisableLinkStartsTheUninstaller()
        PanelStub.SetMachineValue(ModuleKey, "Start", 2)
        Dim id As String = RegisterDevice()
        DisableOnPanel(id)
        Dim form As frmMainGUI = Open()
        Dim active As CheckBox = Find(Of CheckBox)(form, "chkActive")
        Dim link As LinkLabel = Find(Of LinkLabel)(form, "LinkLabel1")
        Assert.False(active.Checked)
        Assert.False(link.Enabled)

        ' Raise calls the handler directly and skips the toggle a real click makes, so the box is
        ' ticked by hand first.
        active.Checked = True
        Raise(form, "chkActive_Click", EventArgs.Empty)
        ' Ticking re-enables the device on the panel, then locks the box and enables the disable
        ' link.
        Assert.True(CBool(DeviceInfo(id)("active")))
        Assert.False(active.Enabled)
        Assert.True(link.Enabled)

        ' The link starts the uninstaller as a separate process, so the test polls the log instead
        ' of checking at once.
        Raise(form, "LinkLabel1_LinkClicked", New LinkLabelLinkClickedEventArgs(Nothing))
        Assert.True(PanelStub.WaitFor(Function() PanelStub.ReadLog("pririrex.log").TrimEnd().EndsWith("]Disable Requested.")))
        ' Ends the uninstaller window that the link left running.
        Process.Start("pkill", "-f pririrex.uninstaller.exe").WaitForExit()
        form.Dispose()
    End Sub

    <Fact>
    Public Sub UnknownDeviceLeavesTheWindowAsItWas()
        PanelStub.SetMachineValue(ModuleKey, "Start", 2)
        PanelStub.Ensure()
        Dim id As String = PanelStub.SeedDeviceId()
        Dim form As frmMainGUI = Open()
        ' A seeded but unregistered ID gets a 404, and the first status row keeps the text "Device
        ' ID", unlike the "DeviceID" label a successful fill writes.
        Assert.Equal("Device ID", Find(Of ListView)(form, "listStatus").Items(0).Text)
        Assert.Contains("GetClientInfo: The remote server returned an error: (404) Not Found.", PanelStub.ReadLog("pririrex_errors.log"))
        form.Dispose()
    End Sub
End Class
