Imports Microsoft.Win32
Imports ValneLin.PririRex.Common.DeviceIDFunctions
Imports Xunit

''' <summary>005 cDeviceID: the device ID from the processor data the WMI stand-in reads.</summary>
Public Class DeviceIdTests
    ''' <summary>
    ''' HKLM path that ReadDeviceID checks first; both tests here delete and recreate it.
    ''' </summary>
    Private Const KeyPath As String = "SOFTWARE\ValneLin PririRex"

    ''' <summary>
    ''' Passing False makes deleting a missing key a no-op, so this can run before and after a test
    ''' without checking whether the key exists.
    ''' </summary>
    Private Shared Sub DropKey()
        Registry.LocalMachine.DeleteSubKeyTree(KeyPath, False)
    End Sub

    <Fact>
    Public Sub DeviceIdIsTheStableHashOfTheProcessorId()
        Dim cpu As String = cDeviceID.getCPU_ID()
        ' A non-empty processor ID is required, otherwise the hash comparison below would only
        ' prove that an empty input is hashed.
        Assert.NotEqual("", cpu)
        Dim id As String = cDeviceID.GenerateDeviceID()
        ' 64 uppercase hex digits is a 32-byte digest written two characters per byte.
        Assert.Matches("^[0-9A-F]{64}$", id)
        Assert.Equal(cDeviceID.CreateSHA(cpu), id)
        ' A second call gives the same value, so the ID depends only on the processor data, not on
        ' time or randomness.
        Assert.Equal(id, cDeviceID.GenerateDeviceID())
    End Sub

    <Fact>
    Public Sub ReadDeviceIdPrefersTheStoredValue()
        Try
            DropKey()
            Assert.Equal(cDeviceID.GenerateDeviceID(), cDeviceID.ReadDeviceID())

            Registry.LocalMachine.CreateSubKey(KeyPath).Close()
            ' Once the key exists, its missing "params" value reads back as an empty string; the
            ' generated ID is used only when the key itself is absent.
            Assert.Equal("", cDeviceID.ReadDeviceID())

            Registry.LocalMachine.CreateSubKey(KeyPath).SetValue("params", "STORED-ID")
            Assert.Equal("STORED-ID", cDeviceID.ReadDeviceID())
        Finally
            DropKey()
        End Try
    End Sub
End Class
