Imports System.IO
Imports System.Security.Permissions
Imports ValneLin.PririRex.Common.logfunctions
Imports Microsoft.VisualBasic.FileIO

Namespace filefunctions
Public Module mFiles
    ''' <summary>
    ''' Returns the whole text of the file, or an empty string when the file does not exist or when
    ''' opening or reading throws. A failure is logged with its message first, so callers cannot
    ''' tell a missing, unreadable or empty file apart by the result.
    ''' </summary>
    Public Function ReadFile(filepath As String) As String
        If File.Exists(filepath) Then
            Try
                Using Reader As StreamReader = My.Computer.FileSystem.OpenTextFileReader(filepath)
                    Return Reader.ReadToEnd
                End Using
            Catch ex As Exception
                clog.Log_Err(ex.Message)
            End Try
            Return ""
        Else
            Return ""
        End If
    End Function


    ''' <summary>
    ''' Replaces the file's content, or adds to the end of it when append is True. It returns True
    ''' after the writer is closed, or logs the exception message and returns False if opening or
    ''' writing throws.
    ''' </summary>
    Public Function WriteFile(filepath As String, value As String, Optional append As Boolean = False) As Boolean
        Try
            Dim Writer As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(filepath, append)
            Writer.Write(value)
            Writer.Close()
            Return True
        Catch ex As Exception
            clog.Log_Err(ex.Message)
            Return False
        End Try
    End Function

End Module
End Namespace
