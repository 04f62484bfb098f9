''' <summary>
''' Decides at load whether to show a blocked-program alert. It only acts when the high-resolution
''' timestamp divided by its frequency exceeds 120 seconds. It then reads the command line, using
''' Command() or, if that is empty, the joined GetCommandLineArgs. Empty text does nothing, and text
''' containing "service", "control" or "svcrun" in any case ends the process. Any other text shows
''' frmAlert. The form then closes itself, even after an exception.
''' </summary>
Public Class FrmNotify
    Private Sub FrmNotify_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            If GetSystemUptime() > 120 Then
                MainFunc()
            End If
            Me.Close()
        Catch ex As Exception
            Me.Close()
        End Try

    End Sub

    Private Function GetSystemUptime()
        Return Stopwatch.GetTimestamp() / Stopwatch.Frequency
    End Function

    Private Sub MainFunc()
        If Command() = "" Then
            Dim itemstr As New Text.StringBuilder
            Dim item As String
            For Each item In Environment.GetCommandLineArgs()
                itemstr.Append(item)
            Next

            If itemstr.ToString = "" Then
                Return
            End If
            If itemstr.ToString.ToLower.Contains("service") OrElse itemstr.ToString.ToLower.Contains("control") OrElse itemstr.ToString.ToLower.Contains("svcrun") Then
                End
            End If
            frmAlert.Show()
        Else
            If Command().ToLower.Contains("service") OrElse Command().ToLower.Contains("control") OrElse Command().ToLower.Contains("svcrun") Then
                End
            End If
            frmAlert.Show()
        End If
    End Sub

End Class
