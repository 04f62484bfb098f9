' Shows an alert for a blocked program, logs it and limits how often it is reported remotely. On
' load the form formats a localized message and builds the program text from the command line into
' the shared itemstr field. It then updates a per-user registry counter. The AlertSender worker
' sends a REST alert with the device ID and that same itemstr.
Imports System.ComponentModel
Imports System.Text
Imports ValneLin.PririRex.Common.DeviceIDFunctions
Imports ValneLin.PririRex.Common.webfunctions
Imports ValneLin.PririRex.Common.logfunctions
Imports Microsoft.Win32
Public Class frmAlert

    ''' <summary>
    ''' Fields initialize in declaration order, so loadedstrings must come before alert_message,
    ''' which reads index 14 from it.
    ''' </summary>
    Private loadedstrings() As String = Culture.CultureInformation.LoadStrings
    Dim itemstr = New StringBuilder
    Private alert_message As String = loadedstrings(14)

    Private Sub frmAlert_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = "ValneLin PririRex"
        Me.BackColor = System.Drawing.ColorTranslator.FromHtml("#ffffff")
        RichTextBox1.Left = RichTextBox1.Parent.Width \ 2 - RichTextBox1.Width \ 2
        Try
            My.Forms.FrmNotify.Close()
        Catch ex As Exception

        End Try

        Dim onScreenText As String = loadedstrings(13)

        ' The index 13 text must split into at least four period-separated parts, or sentences(3)
        ' is out of range.
        Dim sentences As String() = Split(onScreenText, ".")

        ' SelectionFont applies to the text appended after it, so the first sentence is bold and
        ' the rest regular. The periods removed by Split are added back.
        RichTextBox1.SelectionFont = New Font(RichTextBox1.Font, FontStyle.Bold)
        RichTextBox1.AppendText(sentences(0) + ".")
        RichTextBox1.SelectionFont = New Font(RichTextBox1.Font, FontStyle.Regular)
        RichTextBox1.AppendText(sentences(1) + "." + sentences(2) + "." + sentences(3) + ".")

        RichTextBox1.ReadOnly = True

        ' itemstr is filled before any RunWorkerAsync call below, because AlertSender_DoWork reads
        ' it.
        If Command() = "" Then
            For Each Item As String In Environment.GetCommandLineArgs()
                itemstr.Append(Item)
            Next
        Else
            itemstr.Append(Command())
        End If
        Log_Write("ValneLin PririRex blocked blacklisted program: " + itemstr.ToString)
        Try
            Dim Key As RegistryKey
            Dim softwareKey As RegistryKey

            softwareKey = RegistryKey.OpenBaseKey(RegistryHive.CurrentUser, RegistryView.Registry64)
            Key = softwareKey.OpenSubKey("SOFTWARE\ValneLin PririRex", True)

            If Key IsNot Nothing Then
                ' A missing value converts to 0, and 1 is written without sending. A stored 3
                ' sends and writes 1, so from then on every third alert is sent.
                Dim notificationcount As Integer = CInt(Key.GetValue("Notify"))
                If notificationcount >= 3 Then
                    AlertSender.RunWorkerAsync()
                    notificationcount = 0
                End If
                Key.SetValue("Notify", notificationcount + 1)
                Key.Close()
            Else
                ' With no key there is no counter, so every alert is sent.
                AlertSender.RunWorkerAsync()
            End If
            softwareKey.Close()
        Catch ex As Exception
            ' Registry errors also fall back to sending.
            AlertSender.RunWorkerAsync()
        End Try

    End Sub

    Private Sub AlertSender_DoWork(sender As Object, e As DoWorkEventArgs) Handles AlertSender.DoWork
        ' Runs on the worker thread. The message appends the program text to alert_message, and
        ' the second argument prefixes that text with "alert|open|".
        Common.webfunctions.httpWebRequest.getRESTApi(Common.DeviceIDFunctions.cDeviceID.ReadDeviceID, "alert|open|" + itemstr.ToString, "", "", alert_message + " [Program Detected: " + itemstr.ToString + "]")
    End Sub
End Class
