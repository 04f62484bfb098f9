' Runs a step-by-step confirmation dialog that either uninstalls the product or only disables it,
' chosen by the --disable-only command-line switch. Load picks one set of localized texts and a
' request name, "Uninstall" or "Disable", which every later handler reuses in log lines and REST
' calls. Panels are shown one at a time: a warning, a risk notice whose button asks the server to
' send a verification code for the device ID, code entry, and a countdown. An accepted 8-character
' code starts a 60-minute countdown, during which closing the form only minimizes it. When the
' countdown ends, a refresh executable is launched and the application exits.
Imports System.Threading
Imports ValneLin.PririRex.Common.logfunctions
Imports ValneLin.PririRex.Common.webfunctions
Imports ValneLin.PririRex.Culture
Imports ValneLin.PririRex.Common.DeviceIDFunctions
Imports System.Drawing.Text

Public Class frmDisable

	''' <summary>
	''' Deadline set when the code is accepted; every timer tick measures the remaining time against
	''' it.
	''' </summary>
	Private TargetDT As DateTime
	''' <summary>
	''' Length of the wait, also formatted into both success texts, where TimeSpan.ToString inserts
	''' "01:00:00".
	''' </summary>
	Private CountDownFrom As TimeSpan = TimeSpan.FromMinutes(60)

	''' <summary>
	''' True until a code is accepted, so FormClosing lets the form close; it is cleared when the
	''' countdown starts and set back to True by btnCancelJobs_Click before it disposes the form.
	''' </summary>
	Dim dontminimize As Boolean = True
	Dim buninstall As Boolean
	''' <summary>
	''' Holds "Uninstall" or "Disable"; the REST calls send it lower-cased as the action, for
	''' example "uninstall" or "alert|uninstall_success".
	''' </summary>
	Dim requeststring As String = ""

	' Load Language Strings
	Dim LoadedStrings() As String = CultureInformation.LoadStrings

	'TextStrings from language file
	Dim deactivate_warning = LoadedStrings(4)
	''' <summary>
	''' The texts come from fixed positions in the loaded array, up to index 36. Field initializers
	''' run when the form is constructed, so a shorter language array makes construction throw.
	''' </summary>
	Dim deactivate_understand = LoadedStrings(5)
	Dim deactivate_code_enter = LoadedStrings(6)
	Dim deactivate_success = String.Format(LoadedStrings(7), CountDownFrom.ToString)
	Dim deactivate_code_wrong = LoadedStrings(8)
	Dim deactivate_intercom_safe = LoadedStrings(9)
	Dim deactivate_deactivated = LoadedStrings(10)
	Dim deactivate_messagebox = LoadedStrings(11)
	Dim deactivate_intercom_unsure = LoadedStrings(12)
	Dim deactivate_dont_close = LoadedStrings(35)

	Dim uninstall_warning = LoadedStrings(15)
	Dim uninstall_understand = LoadedStrings(17)
	Dim uninstall_code_enter = LoadedStrings(18)
	Dim uninstall_success = String.Format(LoadedStrings(19), CountDownFrom.ToString)
	Dim uninstall_code_wrong = LoadedStrings(20)
	Dim uninstall_intercom_safe = LoadedStrings(21)
	Dim uninstall_complete = LoadedStrings(22)
	Dim uninstall_intercom_unsure = LoadedStrings(23)
	Dim uninstall_dont_close = LoadedStrings(36)

	''' <summary>
	''' These hold whichever text set Load selects, so the handlers do not need to know which mode
	''' is active.
	''' </summary>
	Dim warning As String
	Dim understand As String
	Dim code_enter As String
	Dim msuccess As String
	Dim code_wrong As String
	Dim intercom_safe As String
	Dim mcomplete As String
	Dim intercom_unsure As String
	Dim dont_close As String
	''' <summary>
	''' Left as an empty string if reading fails; it is still passed to every server call.
	''' </summary>
	Dim deviceId As String

	Private Sub frmDisable_Load(sender As Object, e As EventArgs) Handles MyBase.Load

		Dim cmds() As String
		' The first element is the executable path, so only the later arguments can match the
		' switch.
		cmds = Environment.GetCommandLineArgs

		' Load strings from language file
		Dim deactivate_p = LoadedStrings(26)
		Dim proceed = LoadedStrings(29)
		Dim cancel = LoadedStrings(30)
		Dim safety = LoadedStrings(31)
		Dim understandBtn = LoadedStrings(32)
		Dim unsure = LoadedStrings(33)
		Dim close = LoadedStrings(34)

		' Read DeviceID
		Try
			deviceId = cDeviceID.ReadDeviceID
		Catch ex As Exception
			' A failed read is logged but does not stop the dialog from loading.
			deviceId = ""
			Log_Err("Could not read DeviceID")
		End Try

		'Uninstall check
		BtnProceed.Text = proceed
		btnCancel1.Text = cancel
		btnDisable.Text = deactivate_p
		BtnLastCancel.Text = cancel
		btnSafety.Text = safety
		btnUnderstand.Text = understandBtn
		btnUnsure.Text = unsure
		btnClose.Text = close
		btnCancelJobs.Text = cancel

		' Uninstall is the default; any argument exactly equal to "--disable-only"
		' (case-sensitive) switches to disable-only.
		buninstall = True
		For Each item In cmds
			If item = "--disable-only" Then buninstall = False
		Next

		If buninstall Then
			requeststring = "Uninstall"
			warning = uninstall_warning
			understand = uninstall_understand
			code_enter = uninstall_code_enter
			msuccess = uninstall_success
			code_wrong = uninstall_code_wrong
			intercom_safe = uninstall_intercom_safe
			mcomplete = uninstall_complete
			intercom_unsure = uninstall_intercom_unsure
			dont_close = uninstall_dont_close

		Else
			requeststring = "Disable"
			warning = deactivate_warning
			understand = deactivate_understand
			code_enter = deactivate_code_enter
			msuccess = deactivate_success
			code_wrong = deactivate_code_wrong
			intercom_safe = deactivate_intercom_safe
			' In disable mode the completion text is the same message-box text that
			' btnUnsure_Click shows.
			mcomplete = deactivate_messagebox
			intercom_unsure = deactivate_intercom_unsure
			dont_close = deactivate_dont_close
		End If

		Log_Write(String.Format("{0} Requested.", requeststring))

		'Icon/Title
		Me.Text = "ValneLin PririRex"

		RichTextBox1.Font = New Font("Segoe UI", 13, FontStyle.Regular)
		RichTextBox2.Font = New Font("Segoe UI", 13, FontStyle.Regular)
		RichTextBox3.Font = New Font("Segoe UI", 13, FontStyle.Regular)
		RichTextBox4.Font = New Font("Segoe UI", 13, FontStyle.Regular)

        ' Split warning to add bold
        Dim warningSplit() As String = Split(warning, ".")
		' The warning is split at periods: the text up to the first period is appended in bold,
		' then the next piece in regular weight. The warning text is expected to contain at least
		' one period.
		RichTextBox1.SelectionFont = New Font(RichTextBox1.Font, FontStyle.Bold)
		RichTextBox1.AppendText(warningSplit(0) + ".")
		RichTextBox1.SelectionFont = New Font(RichTextBox1.Font, FontStyle.Regular)
		RichTextBox1.AppendText(warningSplit(1))

        RichTextBox2.Text = understand
		RichTextBox3.Text = code_enter
		RichTextBox4.Text = msuccess

		'Background
		Me.BackColor = Drawing.ColorTranslator.FromHtml("#ffffff")
		RichTextBox1.BackColor = Drawing.ColorTranslator.FromHtml("#ffffff")
		RichTextBox2.BackColor = Drawing.ColorTranslator.FromHtml("#ffffff")
		RichTextBox3.BackColor = Drawing.ColorTranslator.FromHtml("#ffffff")
		RichTextBox4.BackColor = Drawing.ColorTranslator.FromHtml("#ffffff")
		lblCountdown.BackColor = Drawing.ColorTranslator.FromHtml("#ffffff")
		Panel1.BackColor = Drawing.ColorTranslator.FromHtml("#ffffff")
		Panel3.BackColor = Drawing.ColorTranslator.FromHtml("#ffffff")
		Panel3.BackColor = Drawing.ColorTranslator.FromHtml("#ffffff")
		Panel4.BackColor = Drawing.ColorTranslator.FromHtml("#ffffff")


		RichTextBox1.ReadOnly = True
		RichTextBox2.ReadOnly = True
		RichTextBox3.ReadOnly = True
		RichTextBox4.ReadOnly = True

		'Text center
		RichTextBox1.Left = RichTextBox1.Parent.Width \ 2 - RichTextBox1.Width \ 2
		' Each control is centred in its parent with integer division; a 400-pixel box in a
		' 600-pixel parent gets Left = 300 - 200 = 100.
		RichTextBox2.Left = RichTextBox2.Parent.Width \ 2 - RichTextBox2.Width \ 2
		RichTextBox3.Left = RichTextBox3.Parent.Width \ 2 - RichTextBox3.Width \ 2
		RichTextBox4.Left = RichTextBox4.Parent.Width \ 2 - RichTextBox4.Width \ 2
		lblCountdown.Left = lblCountdown.Parent.Width \ 2 - lblCountdown.Width \ 2
		txtDisCode.Left = txtDisCode.Parent.Width \ 2 - txtDisCode.Width \ 2
		firstBtns.Left = firstBtns.Parent.Width \ 2 - firstBtns.Width \ 2
		SecondBtns.Left = SecondBtns.Parent.Width \ 2 - SecondBtns.Width \ 2
		ThirdBtns.Left = ThirdBtns.Parent.Width \ 2 - ThirdBtns.Width \ 2
		ForthBtns.Left = ForthBtns.Parent.Width \ 2 - ForthBtns.Width \ 2

        ' Only Panel1 starts visible; each later step shows its panel at Panel1's location, so all
        ' steps appear in the same place.
        Panel2.Visible = False
        Panel3.Visible = False
        Panel4.Visible = False

	End Sub

    ''' <summary>
    ''' While the countdown runs, closing is cancelled and the window is minimized instead. Before a
    ''' code is accepted, and after jobs are cancelled, the form closes normally.
    ''' </summary>
    Private Sub FormClose(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If dontminimize Then
        Else
            If tmrCountdown.Enabled Then
                e.Cancel = True
                MessageBox.Show(dont_close)
                Me.WindowState = FormWindowState.Minimized
            End If
        End If
    End Sub

    'SAFETY FIRST (ENGLISH)
    Private Sub BtnProceed_Click(sender As Object, e As EventArgs) Handles BtnProceed.Click
        ' Step 1 to step 2: swap the warning panel for the risk panel.
        Panel1.Visible = False
		ChangeWindow()
		Panel2.Visible = True
		Panel2.Location = Panel1.Location

    End Sub

    'LAST CHANCE (RISK) (ENGLISH)
    Private Sub btnUnderstand_Click(sender As Object, e As EventArgs) Handles btnUnderstand.Click
		Panel2.Visible = False
		ChangeWindow()

        ' Request verification code
        Dim success As String
        ' The server is expected to answer "{}"; any other reply or an exception is logged, and
        ' the code-entry panel is shown either way.
        Try
            success = httpWebRequest.SendDisableCode(deviceId)
            If success <> "{}" Then
                Log_Err("SendCode function: " + success)
            End If
        Catch ex As Exception
            Log_Err("SendCode function: " + ex.Message)
        End Try

        Panel3.Visible = True
		Panel3.Location = Panel1.Location

    End Sub

    'ENTER CODE (ENGLISH)
    Private Sub btnDisable_Click(sender As Object, e As EventArgs) Handles btnDisable.Click
        Dim success As String

        ' The length is checked locally, so a code that is not exactly 8 characters never reaches
        ' the server.
        If txtDisCode.TextLength <> 8 Then
            Log_Write("A wrong 8 digit code was entered")
            MessageBox.Show(code_wrong, "ValneLin PririRex", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        'Get the response from Rest APi
        success = httpWebRequest.getRESTApi(deviceId, $"{requeststring}".ToLower(), "", txtDisCode.Text, "")
        ' Only the exact reply "{}" counts as an accepted code; any other reply is logged and
        ' rejected.
        If success = "{}" Then
            Log_Write($"8 digit code is correct... continue to {requeststring}...")

            Panel3.Visible = False
            ChangeWindow()
            Panel4.Visible = True
            Panel4.Location = Panel1.Location

            ' Ticking every 500 ms keeps the mm:ss display within half a second of the real
            ' remaining time.
            tmrCountdown.Interval = 500
            TargetDT = DateTime.Now.Add(CountDownFrom)
            tmrCountdown.Start()
            ' From here on, FormClose blocks closing for as long as the timer is enabled.
            dontminimize = False

            ' Sending Request to Support on Intercom
            httpWebRequest.getRESTApi(deviceId, $"alert|{requeststring}_success".ToLower, "", "", intercom_safe)
            Log_Write($"{requeststring} in process message sent to ValneLin Support.")

        Else
            Log_Write("A wrong 8 digit code was entered")
            Log_Write(success)

            MessageBox.Show(code_wrong, "ValneLin PririRex", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

    ''' <summary>
    ''' Sleeps in 10 ms steps while pumping messages so the UI stays responsive; seconds = 5 gives
    ''' 501 iterations, about 5 seconds.
    ''' </summary>
    Private Sub wait(ByVal seconds As Integer)
		For i As Integer = 0 To seconds * 100
			System.Threading.Thread.Sleep(10)
			Application.DoEvents()
		Next
    End Sub

    'CLOSE WINDOW AFTER DEACTIVATION
    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
		' Only minimizes, because closing is blocked while the countdown runs.
		Me.WindowState = FormWindowState.Minimized
    End Sub

    Private Sub tmrCountdown_Tick(sender As Object, e As EventArgs) Handles tmrCountdown.Tick
        Dim SplitTimeLeft As TimeSpan = TargetDT.Subtract(DateTime.Now)
        ' "mm\:ss" drops the hours part; for example, 12 minutes 5 seconds left shows "12:05".
        If SplitTimeLeft.TotalMilliseconds > 0 Then
            ' still not 60 minutes reached
            lblCountdown.Text = SplitTimeLeft.ToString("mm\:ss")
        Else
            ' Countdown is over
            lblCountdown.Text = "00:00"
            ' The timer is stopped first so no further ticks queue up during the 5-second sleep,
            ' which blocks the UI thread.
            tmrCountdown.Stop()

            ' Sleep for 5 seconds before refresh
            System.Threading.Thread.Sleep(5 * 1000)
            ' Refresh protection
            Try
                ' The executable is looked up next to the application; if it fails to start, the
                ' error is logged and the application still exits.
                Process.Start(System.AppDomain.CurrentDomain.BaseDirectory & "pririrex.refresh.exe")
            Catch ex As Exception
                Log_Err(ex.Message)
            End Try

            Application.Exit()
        End If
    End Sub

    ''' <summary>
    ''' Shared by the three cancel buttons. They appear only before a code is accepted, when
    ''' dontminimize is still True, so disposing closes the form without a prompt.
    ''' </summary>
    Private Sub Cancel(sender As Object, e As EventArgs) Handles btnCancel1.Click, btnSafety.Click, BtnLastCancel.Click
		Log_Write($"{requeststring} Cancelled")
		Me.Dispose()
	End Sub

	Private Sub ChangeWindow()

	End Sub

	'SAFETY FIRST (ENGLISH) - NOT SURE BTN
	Private Sub btnUnsure_Click(sender As Object, e As EventArgs) Handles btnUnsure.Click

		'send message to support on intercom
		httpWebRequest.getRESTApi(deviceId, $"alert|{requeststring}".ToLower, "", "", intercom_unsure)

		' The log line is written after the alert is sent, whatever the server replies.
		Log_Write(String.Format("Client is not sure if he wants to {0}, message sent to ValneLin Support on Intercom.", requeststring))
		MessageBox.Show(deactivate_messagebox)

		Try
			Dim path As String
			' On a 64-bit OS the 32-bit Program Files folder is used. Any failure to start the
			' helper is silently ignored.
			If Environment.Is64BitOperatingSystem Then path = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86) Else path = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)
			Process.Start(path & "\" & "Panorama9\Panorama9.IntelliGuard.exe", "--show-window")
		Catch
		End Try

	End Sub

    Private Sub btnCancelJobs_Click(sender As Object, e As EventArgs) Handles btnCancelJobs.Click
        ' A "{}" reply means the server cancelled the pending jobs. Setting dontminimize lets the
        ' form close even while the countdown timer is running.
        If httpWebRequest.getRESTApi(deviceId, "cancel_jobs", "", "", "") = "{}" Then
            MessageBox.Show("You have cancelled the Uninstall / Disable process.", "ValneLin PririRex", MessageBoxButtons.OK, MessageBoxIcon.Information)
            dontminimize = True
            Me.Dispose()
        Else
            MessageBox.Show("Could not cancel the Uninstall / Disable Process if you want to stay protected with ValneLin PririRex Feature contact your ValneLin Technician.", "ValneLin PririRex", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    Private Sub Panel1_Paint(sender As Object, e As PaintEventArgs) Handles Panel1.Paint

    End Sub
End Class
