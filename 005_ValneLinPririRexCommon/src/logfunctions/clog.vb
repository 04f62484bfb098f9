' Provides append-only text logging: each call opens its target file in append mode, writes one
' line prefixed with the bracketed current time, and closes the file. Three logs sit in the TEMP
' folder and one at a fixed path on C:.
Namespace logfunctions
Public Module clog

    Public Sub Log_Write(strData As String)
        Try
            Dim objWriter As System.IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(Environ("temp") & "\pririrex.log", True)
            objWriter.WriteLine("[" & Now & "]" & strData)
            objWriter.Close()
        Catch ex As Exception
            ' A failed write is sent to the error log instead of being raised, so it does not
            ' reach the caller.
            Log_Err("Error Writing Log_Write: " & ex.Message)
        End Try
    End Sub

    Public Sub Update_Log(strData As String)
        Try
            Dim objWriter As System.IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(Environ("temp") & "\pririrex_update.log", True)
            objWriter.WriteLine("[" & Now & "]" & strData)
            objWriter.Close()
        Catch ex As Exception
            Log_Err("Error Writing Log_Write: " & ex.Message)
        End Try
    End Sub

    Public Sub Log_Err(strData As String)
        Try
            Dim objWriter As System.IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(Environ("temp") & "\pririrex_errors.log", True)
            objWriter.WriteLine("[" & Now & "]" & strData)
            objWriter.Close()
        Catch ex As Exception
            ' The error log cannot record its own failure, so the message goes to debug output,
            ' which avoids recursion.
            Debug.WriteLine(ex.Message)
        End Try
    End Sub

    Public Sub Debug_Log(strData As String)
        Try
            Dim objWriter As System.IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter("C:\pririrex.log", True)
            objWriter.WriteLine("[" & Now & "]" & strData)
            objWriter.Close()
        Catch ex As Exception
            Log_Err("Error Writing Log_Write: " & ex.Message)
        End Try
    End Sub
End Module
End Namespace
