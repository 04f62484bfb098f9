Imports System.IO
Imports System.ServiceProcess
Imports PririRex.Tests
Imports Xunit

''' <summary>008 pririrex.updaterservice.exe, started as the service under mono-service against the panel stand-in.</summary>
Public Class UpdaterServiceTests
    ''' <summary>
    ''' Stops any running instance so each start does a fresh check against the version and MSI path
    ''' set here, and returns only the update-log text written during this run.
    ''' </summary>
    Private Shared Function RunService(version As String, msi As String) As String
        Dim sc As ServiceController = ServiceSideTests.RegisterUpdateService()
        ServiceSideTests.StopIfRunning(sc)
        PanelStub.Set("version=" & version & "&msi=" & msi)
        Dim before As Integer = PanelStub.ReadLog("pririrex_update.log").Length
        Try
            sc.Start()
            sc.WaitForStatus(ServiceControllerStatus.Running, TimeSpan.FromSeconds(20))
            ' Done once the update log has grown and shows the "Current:" line, or the errors log
            ' has an UpdateService entry.
            PanelStub.WaitFor(Function() PanelStub.ReadLog("pririrex_update.log").Length > before AndAlso
                              (PanelStub.ReadLog("pririrex_update.log").Contains("Current:") OrElse PanelStub.ReadLog("pririrex_errors.log").Contains("UpdateService")))
            ' Gives the rest of the run time to write its entries before the service is stopped.
            Threading.Thread.Sleep(1500)
        Finally
            ' Stopped in Finally so a failed wait does not leave the service running into the next
            ' test.
            ServiceSideTests.StopIfRunning(sc)
        End Try
        Return PanelStub.ReadLog("pririrex_update.log").Substring(before)
    End Function

    <Fact>
    Public Sub NewerVersionIsDownloadedAndInstalled()
        ' Unique content, so comparing files proves this run did the download.
        Dim msi As String = Path.Combine(PanelStub.Temp, "release.msi")
        File.WriteAllText(msi, "release " & Guid.NewGuid().ToString())
        Dim log As String = RunService("9.9.9", msi)

        ' The installed version reads as 1.0.0, so 9.9.9 counts as newer.
        Assert.Contains("Current version is 1.0.0 - new release version is 9.9.9", log)
        Assert.Contains("Update Success", log)
        ' The download always lands under this fixed name in the temp path.
        Dim downloaded As String = Path.Combine(Path.GetTempPath(), "ValneLin-PririRex.msi")
        Assert.Equal(File.ReadAllText(msi), File.ReadAllText(downloaded))
        ' The install must run msiexec with /passive on the downloaded file.
        Assert.Contains("msiexec.exe /i " & downloaded & " /passive", PanelStub.ReadLog("stand-ins.log"))
    End Sub

    <Fact>
    Public Sub StartReturnsBeforeTheUpdateRuns()
        Dim msi As String = Path.Combine(PanelStub.Temp, "release.msi")
        File.WriteAllText(msi, "release " & Guid.NewGuid().ToString())
        ServiceSideTests.RegisterUpdateService()
        PanelStub.Set("version=9.9.9&msi=" & msi)
        Dim before As Integer = PanelStub.ReadLog("pririrex_update.log").Length
        ' Loads the service class from the built program and calls its protected OnStart through
        ' reflection, with no service host involved.
        Dim service As Object = Activator.CreateInstance(Reflection.Assembly.LoadFrom(Path.Combine(PanelStub.BuildDir, "pririrex.updaterservice.exe")).GetType("ValneLin.PririRex.UpdaterService.Service1"))
        service.GetType().GetMethod("OnStart", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(service, New Object() {New String() {}})

        ' The service start timeout allows no download and install inside OnStart.
        Assert.DoesNotContain("Update Success", PanelStub.ReadLog("pririrex_update.log").Substring(before))
        ' The update still finishes later with no further call, so it runs after OnStart has
        ' returned.
        Assert.True(PanelStub.WaitFor(Function() PanelStub.ReadLog("pririrex_update.log").Substring(before).Contains("Update Success")))
    End Sub

    <Fact>
    Public Sub SameVersionDownloadsNothing()
        ' With equal versions only the "Current:" line is logged and no update starts.
        Dim log As String = RunService("1.0.0", "")
        Assert.Contains("Current: 1.0.0", log)
        Assert.DoesNotContain("Update starting", log)
    End Sub

    <Fact>
    Public Sub FailedDownloadInstallsNothing()
        ' Length of the command log before the run; an unchanged length means no install command
        ' ran.
        Dim installs As Integer = PanelStub.ReadLog("stand-ins.log").Length
        Dim log As String = RunService("9.9.9", "/nonexistent.msi")
        Assert.Contains("Update starting", log)
        Assert.DoesNotContain("Update Success", log)
        ' The failed download is reported under DownloadNewMSI.
        Assert.Contains("DownloadNewMSI: ", PanelStub.ReadLog("pririrex_errors.log"))
        Assert.Equal(installs, PanelStub.ReadLog("stand-ins.log").Length)
    End Sub

    <Fact>
    Public Sub UnreachablePanelGivesNoVersion()
        Dim errorsBefore As Integer = PanelStub.ReadLog("pririrex_errors.log").Length
        Dim sc As ServiceController = ServiceSideTests.RegisterUpdateService()
        ' With the panel stopped, the version request fails.
        PanelStub.Stop()
        Try
            sc.Start()
            sc.WaitForStatus(ServiceControllerStatus.Running, TimeSpan.FromSeconds(20))
            ' The missing reply is logged as a version that could not be parsed.
            Assert.True(PanelStub.WaitFor(Function() PanelStub.ReadLog("pririrex_errors.log").Substring(errorsBefore).Contains("Could not parse version")))
        Finally
            ServiceSideTests.StopIfRunning(sc)
            ' Restarts the panel for the tests that follow.
            PanelStub.Ensure()
        End Try
    End Sub
End Class
