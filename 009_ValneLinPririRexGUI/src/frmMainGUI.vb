' Shows a desktop window that reports this device's protection state from a JSON document fetched
' for its device ID, and lets the user act on it. On load it checks for a service registry key and
' then calls ParseEverything, which fills the status, whitelist, blocked-attempt and event lists
' and sets the active and watcher checkboxes. Side buttons bring one panel to the front and reload
' everything. Activation goes through a REST call and refreshing goes through an external refresh
' executable; both end by reloading. The status field is shared between the activation checkbox
' logic and the status list.
Imports ValneLin.PririRex.Common
Imports ValneLin.PririRex.Culture
Imports ValneLin.PririRex.Common.logfunctions

Public Class frmMainGUI

    ' Translation Table
    Dim loadedstrings As String() = CultureInformation.LoadStrings()
    ''' <summary>
    ''' Holds the last "active" value read by ParseEverything; the status list shows it again as
    ''' "Protection Enabled".
    ''' </summary>
    Dim status As Boolean

    ''' <summary>
    ''' If the service key is absent, the error is logged and Application.Exit is called. Otherwise
    ''' the form is sized to 480 by 402, the five hover underlines are hidden and the data is
    ''' loaded. Any exception is only logged, and the form stays open.
    ''' </summary>
    Private Sub frmMainGUI_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try


            Dim master As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine
            ' OpenSubKey opens the key read-only and returns Nothing when the key does not exist,
            ' which is the case tested next.
            Dim software As Microsoft.Win32.RegistryKey = master.OpenSubKey("SYSTEM\CurrentControlSet\Services\ValneLin PririRex Module")

            If software Is Nothing Then
                clog.Log_Err("AST Services not yet setup, please run configure tool.")
                Application.Exit()
            Else
                Me.Text = "ValneLin PririRex"
                Me.Height = 402
                Me.Width = 480
                blueline1.Visible = False
                blueline2.Visible = False
                blueline3.Visible = False
                blueline4.Visible = False
                blueline5.Visible = False
                ParseEverything()
            End If
        Catch ex As Exception
            clog.Log_Err("PririRex GUI: Something happened while loading. " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Each section has its own Try, so a missing or malformed JSON field is logged and the later
    ''' sections still run. If parsing fails, parsedata stays the empty string, so every following
    ''' section fails on indexing and only logs.
    ''' </summary>
    Private Sub ParseEverything()
        Dim dataString As String = ""
        Dim parsedata As Object = ""
        Try
            dataString = webfunctions.httpWebRequest.GetClientInfo(DeviceIDFunctions.cDeviceID.ReadDeviceID())
            ' The response must mention this machine's name. If it does not, the method returns
            ' without touching any control, so the window keeps whatever it showed before.
            If dataString.Contains(Environment.MachineName) Then
                If dataString.Contains("INVALID_INFO") Then
                    clog.Log_Err("PririRex GUI: " + dataString)
                    MessageBox.Show("Err 0x0000CDFD", "ValneLin PririRex", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                Else
                    'GUI active
                End If
            Else
                Exit Sub
            End If


        Catch ex As Exception
            clog.Log_Err("ParseData - GetClientInfo - " + ex.Message)
        End Try
        Try
            parsedata = Newtonsoft.Json.Linq.JObject.Parse(dataString)
        Catch ex As Exception
            clog.Log_Err("ParseData - Error Parsing - " + ex.Message)
        End Try
        Try

            ' The "active" token is converted to Boolean late-bound. When it is false the checkbox
            ' is left enabled so the user can tick it, which triggers ActivateProtection through
            ' chkActive_Click.
            status = parsedata("active")


            If status Then
                chkActive.Checked = True
                LinkLabel1.Enabled = True
            Else
                chkActive.Checked = False
                LinkLabel1.Enabled = False
                chkActive.Enabled = True
            End If

        Catch ex As Exception
            clog.Log_Err("ParseData - Chceck_Active - " + ex.Message)
        End Try
        Try

            ' ListView.Clear removes the columns as well as the rows, so the columns are added
            ' again. An empty list is left alone and keeps its existing columns. For example, on a
            ' reload with 3 rows the rows go and "Date" (120) and "Application" (400) come back
            ' before the new rows are added.
            If Me.listAttempts.Items.Count <> 0 Then
                Me.listAttempts.Clear()
                Me.listAttempts.Columns.Add("Date").Width = 120
                Me.listAttempts.Columns.Add("Application").Width = 400
            End If
            Dim blockedAttempts = parsedata("blocked_attempts")

            ' Each array element is turned back into text and parsed as its own JObject. Its
            ' created_at value becomes the row text and its program value becomes the subitem.
            For Each item In blockedAttempts
                Dim attempt = Newtonsoft.Json.Linq.JObject.Parse(item.ToString())

                Dim date_ As String = attempt("created_at")
                Dim program_ As String = attempt("program")

                Me.listAttempts.Items.Add(date_).SubItems.Add(program_)
            Next


        Catch ex As Exception
            clog.Log_Err("ParseData - blocked_attempts - " + ex.Message)
        End Try
        Try

            If Me.listHistory.Items.Count <> 0 Then
                Me.listHistory.Clear()
                Me.listHistory.Columns.Add("Date").Width = 120
                Me.listHistory.Columns.Add("Event").Width = 180
            End If
            Dim history = parsedata("events")

            ' Same pattern as the blocked attempts: one row per event, using created_at and type.
            For Each item In history
                Dim historyEntry = Newtonsoft.Json.Linq.JObject.Parse(item.ToString())

                Dim date_ As String = historyEntry("created_at")
                Dim type_ As String = historyEntry("type")

                Me.listHistory.Items.Add(date_).SubItems.Add(type_)
            Next


        Catch ex As Exception
            clog.Log_Err("ParseData - events - " + ex.Message)
        End Try
        Try

            If Me.ListWhitelist.Items.Count <> 0 Then
                Me.ListWhitelist.Clear()
                Me.ListWhitelist.Columns.Add("Application").Width = 300
            End If
            Dim whitelistedApps = parsedata("whitelisted_apps")

            For Each item In whitelistedApps
                ' Each whitelist entry is indexed directly by "application", so every element must
                ' be an object that has that key.
                Me.ListWhitelist.Items.Add(item("application").ToString())
            Next

        Catch ex As Exception
            clog.Log_Err("ParseData - WhiteList - " + ex.Message)
        End Try

        Try
            Dim date_created As String = parsedata("created_at")
            Dim email As String = parsedata("email")
            Dim version As String = parsedata("version")
            ' If process_watcher is missing or not convertible to Boolean, the exception skips the
            ' whole status section, and the status list keeps its old contents.
            Dim processWatcherEnable As Boolean = parsedata("process_watcher")
            If processWatcherEnable = True Then
                chkWatcher.Checked = True
            Else
                chkWatcher.Checked = False
            End If
            Dim processWatcherTimer As String = parsedata("process_timer")

            ComboBox1.Text = processWatcherTimer
            If Me.listStatus.Items.Count <> 0 Then
                Me.listStatus.Clear()
                Me.listStatus.Columns.Add("Option").Width = 120
                Me.listStatus.Columns.Add("value").Width = 280
            End If
            ' The device ID is read locally again rather than taken from the response. The two
            ' Boolean values added below are shown as the text "True" or "False".
            Me.listStatus.Items.Add("DeviceID").SubItems.Add(DeviceIDFunctions.cDeviceID.ReadDeviceID())
            Me.listStatus.Items.Add("Email").SubItems.Add(email)
            Me.listStatus.Items.Add("Device").SubItems.Add(My.Computer.Info.OSFullName)
            Me.listStatus.Items.Add("Protection Enabled").SubItems.Add(status)
            Me.listStatus.Items.Add("Process Watcher").SubItems.Add(processWatcherEnable)
            Me.listStatus.Items.Add("Process Timer").SubItems.Add(processWatcherTimer)
            Me.listStatus.Items.Add("Version").SubItems.Add(version)
            Me.listStatus.Items.Add("Install Date").SubItems.Add(date_created)
        Catch ex As Exception
            clog.Log_Err("ParseData - Status - " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Starts the uninstaller from the application's base directory with --disable-only, the same
    ''' call LinkLabel1 makes.
    ''' </summary>
    Private Sub GotoDisableFrm(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Process.Start(AppDomain.CurrentDomain.BaseDirectory & "pririrex.uninstaller.exe", "--disable-only")
    End Sub

    ''' <summary>
    ''' Sends "enable" for this device. Only a reply of exactly "{}" counts as success. On success
    ''' the refresh tool runs, which itself reloads the data. The disable link is enabled and the
    ''' checkbox is locked, then the data is reloaded once more. Any other reply is only logged, and
    ''' the checkbox stays ticked.
    ''' </summary>
    Private Sub ActivateProtection()
        clog.Log_Write("Client sent request to activate protection.")
        Dim api As String = webfunctions.httpWebRequest.getRESTApi(DeviceIDFunctions.cDeviceID.ReadDeviceID(), "enable", "", "", "")
        If api = "{}" Then
            clog.Log_Write("Activation request success")
            RefreshProtection()
            LinkLabel1.Enabled = True
            chkActive.Enabled = False
            ParseEverything()

        Else
            clog.Log_Write("Activation request failed")
        End If
    End Sub

    Private Sub ExitToolStripMenuItem_Click(sender As Object, e As EventArgs)
        clog.Log_Write("Exit button for GUI was clicked.")
        End
    End Sub

    Private Sub ForceCheckRefresh(ByVal sender As System.Object, ByVal e As System.EventArgs)
        RefreshProtection()
    End Sub

    ''' <summary>
    ''' Blocks the UI thread until the refresh executable exits. If the executable cannot be
    ''' started, the failure is logged and no reload happens.
    ''' </summary>
    Private Sub RefreshProtection()
        Try
            clog.Log_Write("Client forced a refresh to API endpoint.")
            ' The reload below waits for the refresh tool, so it reads the refreshed data.
            Process.Start(IO.Path.Combine(Application.StartupPath, "pririrex.refresh.exe")).WaitForExit()
            ParseEverything()
        Catch ex As Exception
            clog.Log_Write("Failed to Refresh")
            clog.Log_Err(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Each button's hover shows the blue line with the same number and its MouseLeave hides it
    ''' again; there are five such pairs.
    ''' </summary>
    Private Sub btn1hover(sender As Object, e As EventArgs) Handles Button1.MouseHover
        blueline1.Visible = True
    End Sub

    Private Sub btn1leave(sender As Object, e As EventArgs) Handles Button1.MouseLeave
        blueline1.Visible = False
    End Sub
    Private Sub btn2hover(sender As Object, e As EventArgs) Handles Button2.MouseHover
        blueline2.Visible = True
    End Sub

    Private Sub btn2leave(sender As Object, e As EventArgs) Handles Button2.MouseLeave
        blueline2.Visible = False
    End Sub
    Private Sub btn3hover(sender As Object, e As EventArgs) Handles Button3.MouseHover
        blueline3.Visible = True
    End Sub

    Private Sub btn3leave(sender As Object, e As EventArgs) Handles Button3.MouseLeave
        blueline3.Visible = False
    End Sub
    Private Sub btn4hover(sender As Object, e As EventArgs) Handles Button4.MouseHover
        blueline4.Visible = True
    End Sub

    Private Sub btn4leave(sender As Object, e As EventArgs) Handles Button4.MouseLeave
        blueline4.Visible = False
    End Sub

    Private Sub btn5hover(sender As Object, e As EventArgs) Handles Button5.MouseHover
        blueline5.Visible = True
    End Sub

    Private Sub btn5leave(sender As Object, e As EventArgs) Handles Button5.MouseLeave
        blueline5.Visible = False
    End Sub

    ''' <summary>
    ''' This panel is brought forward without being repositioned, unlike the other three panels.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        groupStatus.Visible = True
        groupStatus.BringToFront()
        ParseEverything()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ' Clearing here means ParseEverything finds the list empty, skips its own clear and
        ' appends fresh rows under the columns added here.
        If Me.ListWhitelist.Items.Count <> 0 Then
            Me.ListWhitelist.Clear()
            Me.ListWhitelist.Columns.Add("Application").Width = 300
        End If
        groupApps.Visible = True
        ' Top 107 and Left 135 give all three switched panels the same place on the form.
        groupApps.Top = 107
        groupApps.Left = 135
        groupApps.BringToFront()
        ParseEverything()
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        If Me.listAttempts.Items.Count <> 0 Then
            Me.listAttempts.Clear()
            Me.listAttempts.Columns.Add("Date").Width = 120
            Me.listAttempts.Columns.Add("Application").Width = 400
        End If
        groupBlocked.Visible = True
        groupBlocked.Top = 107
        groupBlocked.Left = 135
        groupBlocked.BringToFront()
        ParseEverything()

    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        ' Clears the event history list, yet the panel shown next is groupSettings, so the Event
        ' columns are reset before the reload.
        If Me.listHistory.Items.Count <> 0 Then
            Me.listHistory.Clear()
            Me.listHistory.Columns.Add("Date").Width = 120
            Me.listHistory.Columns.Add("Event").Width = 180
        End If
        groupSettings.Visible = True
        groupSettings.Top = 107
        groupSettings.Left = 135
        groupSettings.BringToFront()
        ParseEverything()

    End Sub


    Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Process.Start(AppDomain.CurrentDomain.BaseDirectory & "pririrex.uninstaller.exe", "--disable-only")
    End Sub

    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        ' Same path as ForceCheckRefresh: run the refresh tool, then reload.
        RefreshProtection()
    End Sub

    Private Sub Button7_Click(sender As Object, e As EventArgs) Handles Button7.Click
        InputBox("Please enter your ValneLin Agent Code to continue")
    End Sub

    Private Sub chkActive_Click(sender As Object, e As EventArgs) Handles chkActive.Click
        ' Click fires after an auto-check box has toggled, so Checked being True means the user
        ' has just ticked it; unticking does nothing.
        If chkActive.Checked = True Then
            ActivateProtection()
        End If
    End Sub

    Private Sub LinkLabel2_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel2.LinkClicked
        ' Starts the debug tests executable that sits next to the application.
        Process.Start(AppDomain.CurrentDomain.BaseDirectory & "pririrex.debugtests.exe")
    End Sub
End Class
