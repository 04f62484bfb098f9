Imports System.IO
Imports ValneLin.PririRex
Imports Newtonsoft.Json.Linq

Public Class Service1

    ''' <summary>
    ''' Retries every five minutes while offline; its Enabled flag tells OnStart whether to keep
    ''' running.
    ''' </summary>
    Dim chktimer As New System.Timers.Timer
    ''' <summary>
    ''' Reports only whether any network connection is up, not whether the update server can be
    ''' reached.
    ''' </summary>
    Private Function CheckConnection() As Boolean
        If My.Computer.Network.IsAvailable = True Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Checks at once on a background task, or, when offline, arms the timer to retry later.
    ''' </summary>
    Protected Overrides Sub OnStart(ByVal args() As String)
        Try
            If CheckConnection() Then
                ' The check runs beside OnStart, which must return within the service start
                ' timeout; the service stops when the check ends.
                Threading.Tasks.Task.Run(Sub()
                                             CheckUpdates()
                                             Me.Stop()
                                         End Sub)
                Return
            Else

                chktimer.Enabled = True
                chktimer.Interval = 300000 '5 min
                AddHandler chktimer.Elapsed, AddressOf CheckConnectionTimer
                chktimer.Start()

            End If

        Catch ex As Exception
            Common.logfunctions.clog.Log_Err("UpdateService: " & ex.Message)
        End Try
        ' Reached only on the offline path or after an exception; without an enabled timer no
        ' check would ever run, so the service stops.
        If Not chktimer.Enabled Then
            Me.Stop()
        End If
    End Sub

    Private Sub CheckConnectionTimer(sender As Object, e As System.Timers.ElapsedEventArgs)
        If CheckConnection() Then
            ' Stopped before the check so the timer cannot fire again and start a second,
            ' overlapping update while this one runs.
            chktimer.Stop()
            CheckUpdates()
            chktimer.Enabled = False
            Me.Stop()
        End If
    End Sub

    ''' <summary>
    ''' Reads the published version and compares it with the file version of pririrex.common.dll; if
    ''' they differ, it downloads and installs the MSI, and every failure is logged and stops the
    ''' service.
    ''' </summary>
    Private Sub CheckUpdates()
        Dim CurrentVersion As String
        Dim LatestVersion As String
        Dim FilePath As String

        Try
            Common.logfunctions.clog.Update_Log("Update Service Checking for updates...")
            LatestVersion = Common.webfunctions.httpWebRequest.getLatestAvailableVersion

            Common.logfunctions.clog.Update_Log("Latest: " & LatestVersion)

            LatestVersion = Parse_Version(LatestVersion)

            If LatestVersion = "" Then
                Exit Sub

            End If

            Dim FileVerInfo = FileVersionInfo.GetVersionInfo(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "pririrex.common.dll"))
            CurrentVersion = FileVerInfo.FileMajorPart & "." & FileVerInfo.FileMinorPart & "." & FileVerInfo.FileBuildPart

            Common.logfunctions.clog.Update_Log("Current: " & CurrentVersion)

            If CurrentVersion = "" Then
                Exit Sub
            End If

            ' Plain string comparison, so any difference triggers an install: "1.3.0" against
            ' "1.2.9" installs, and both sides must share the major.minor.build form to match.
            If LatestVersion <> CurrentVersion Then

                Try

                    Common.logfunctions.clog.Update_Log("Update starting...")
                    Common.logfunctions.clog.Update_Log($"Current version is {CurrentVersion} - new release version is {LatestVersion}")
                    'Get new MSI installer File
                    FilePath = Common.webfunctions.httpWebRequest.DownloadNewMSI()
                    If FilePath = "" Then
                        Exit Sub
                    End If

                    Common.logfunctions.clog.Update_Log("Downloaded new MSI Installer: " & FilePath)

                    ' Quotes keep paths with spaces intact; /passive shows progress without asking
                    ' the user anything.
                    Dim updateProc As Process = Process.Start("msiexec.exe", "/i """ & FilePath & """ /passive")
                    updateProc.WaitForExit()
                    ' A nonzero exit code is turned into an exception so the catch below logs it
                    ' and stops the service.
                    If updateProc.ExitCode <> 0 Then Throw New Exception("msiexec.exe exited with code " & updateProc.ExitCode)
                    Common.logfunctions.clog.Update_Log("DalroRia PririRex Update Success")

                    Me.Stop()

                Catch ex As Exception
                    Common.logfunctions.clog.Log_Err("UpdateService: " & ex.Message)
                    Me.Stop()
                End Try

            End If


        Catch ex As Exception
            Common.logfunctions.clog.Log_Err("UpdateService: " & ex.Message)
            Me.Stop()
        End Try

    End Sub

    ''' <summary>
    ''' Expects a JSON object whose "version" field holds the version text; malformed input is
    ''' logged and yields an empty string, which makes CheckUpdates give up.
    ''' </summary>
    Private Function Parse_Version(stringreader As String) As String
        Try
            Dim obj As JObject = JObject.Parse(stringreader)
            Return CStr(obj("version"))
        Catch ex As Exception
            Common.logfunctions.clog.Log_Err("Could not parse version")
            Common.logfunctions.clog.Log_Err(ex.Message)
            Return ""
        End Try

    End Function

    Protected Overrides Sub OnStop()
    End Sub


End Class
