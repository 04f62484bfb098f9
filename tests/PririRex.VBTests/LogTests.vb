Imports System.IO
Imports ValneLin.PririRex.Common.logfunctions
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>005 clog: each logger appends its own file in TEMP.</summary>
Public Class LogTests
    <Fact>
    Public Sub EachLoggerAppendsToItsOwnFile()
        ' A fresh GUID keeps entries from earlier runs, which stay in the same appended files,
        ' from satisfying these checks.
        Dim marker As String = Guid.NewGuid().ToString()
        clog.Log_Write("write " & marker)
        clog.Update_Log("update " & marker)
        clog.Log_Err("error " & marker)
        clog.Log_Write("again " & marker)

        ' All three log files live in the folder named by the TEMP environment variable.
        Dim folder As String = Environ("temp")
        Dim log As String = File.ReadAllText(Path.Combine(folder, "pririrex.log"))
        ' The "]" before the message shows each entry follows a bracketed prefix that the logger
        ' writes.
        Assert.Contains("]write " & marker, log)
        Assert.Contains("]again " & marker, log)
        ' Update_Log writes only to its own file.
        Assert.DoesNotContain("update " & marker, log)
        Assert.Contains("]update " & marker, File.ReadAllText(Path.Combine(folder, "pririrex_update.log")))
        Assert.Contains("]error " & marker, File.ReadAllText(Path.Combine(folder, "pririrex_errors.log")))
    End Sub
End Class
