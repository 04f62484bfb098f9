' Derives an identifier for this machine by hashing hardware identity read through WMI with
' SHA-256, rendered as 64 uppercase hex characters. GenerateDeviceID prefers the processor id,
' falls back to the first IP-enabled adapter's MAC, and passes the chosen string to CreateSHA.
' ReadDeviceID returns the value stored under the product's HKLM key when that key exists, and
' otherwise computes a new one. Failures are logged through Log_Err and come back as an empty
' string or a sentinel rather than as exceptions.
Imports System.Security.Cryptography
Imports System.Text
Imports System.Management
Imports ValneLin.PririRex.Common.logfunctions

Namespace DeviceIDFunctions
Public Module cDeviceID
    ''' <summary>
    ''' Hashes two fresh GUIDs around the machine name, so each call yields a different value, then
    ''' stores it as "params" under the HKLM key, creating the key first if it is absent.
    ''' </summary>
    Public Function OLD_GenerateDeviceID() As String
        Try
            Dim prov As New UTF8Encoding()


            Dim sha256 As New SHA256CryptoServiceProvider
            Dim hashdata() As Byte = sha256.ComputeHash(prov.GetBytes(Guid.NewGuid().ToString & Environment.MachineName & Guid.NewGuid.ToString))
            Dim strResult As New StringBuilder()
            Dim strLen As Integer = hashdata.Length

            For i = 0 To strLen - 1
                ' ToString("x") gives one digit for bytes below 16, so the leading zero keeps two
                ' characters per byte; for example, byte 10 becomes "0a", and 32 bytes give 64
                ' characters.
                If (hashdata(i) < 16) Then
                    strResult.Append("0")
                End If
                strResult.Append(hashdata(i).ToString("x"))
            Next

            Dim DevKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64)
            If DevKey.OpenSubKey("SOFTWARE\ValneLin PririRex") Is Nothing Then DevKey.CreateSubKey("SOFTWARE\ValneLin PririRex")
            Dim DevID As Microsoft.Win32.RegistryKey = DevKey.OpenSubKey("SOFTWARE\ValneLin PririRex", True)
            DevID.SetValue("params", strResult.ToString.ToUpper, Microsoft.Win32.RegistryValueKind.String)
            Return strResult.ToString.ToUpper

        Catch ex As Exception
            Log_Err("Failing to compute SHA Hash: " & ex.GetBaseException().Message & " (" & ex.GetBaseException().StackTrace & ")")
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' A given CPU id or MAC always hashes to the same value. The result is "NO_DEVICE_ID" when
    ''' neither source yields text, and an empty string if the hashing itself fails.
    ''' </summary>
    Public Function GenerateDeviceID() As String
        Try
            Dim cpuid As String = getCPU_ID() 'Generate a DevID based on processor id
            Dim macid As String = ""

            Dim MasterID As String = ""

            ' The MAC is used only when the processor query returns empty, which includes a logged
            ' WMI failure inside getCPU_ID.
            If cpuid = "" Then
                macid = getMacAddress() 'If no CPU ID available, grab the MAC address
                MasterID = macid
            Else
                MasterID = cpuid
            End If



            If MasterID = "" Then
                Log_Err("Cannot generate DeviceID based on CPU nor MAC - maybe WMI broken.")
                Return "NO_DEVICE_ID"
            Else
                Return CreateSHA(MasterID)
            End If
        Catch ex As Exception
            Log_Err("GenerateNewDeviceID - Failed generating device ID " & ex.Message)
            Return "NO_DEVICE_ID"
        End Try
    End Function

    ''' <summary>
    ''' Returns the MacAddress of the first adapter, in WMI enumeration order, whose IPEnabled is
    ''' true, or empty when none qualifies.
    ''' </summary>
    Public Function getMacAddress() As String
        Try
            Dim mac As String = String.Empty
            Dim mc As System.Management.ManagementClass = New System.Management.ManagementClass("Win32_NetworkAdapterConfiguration")
            Dim instances As System.Management.ManagementObjectCollection = mc.GetInstances()
            For Each instance As System.Management.ManagementObject In instances
                If mac = String.Empty Then
                    If CBool(instance.Properties("IPEnabled").Value) Then
                        mac = instance.Properties("MacAddress").Value.ToString()
                        Return mac
                    End If
                End If
            Next
            Return mac
        Catch ex As Exception
            Log_Err("Failed to get Mac Address for Client.")
            Log_Err(ex.GetBaseException().Message & " (" & ex.GetBaseException().StackTrace & ")")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Keeps the ProcessorId of the first Win32_Processor instance; later instances are iterated
    ''' but ignored. A null ProcessorId throws on ToString and returns empty through the Catch.
    ''' </summary>
    Public Function getCPU_ID() As String
        Try
            Dim procID As String = String.Empty

            Dim mc As System.Management.ManagementClass = New System.Management.ManagementClass("Win32_Processor")
            Dim instances As System.Management.ManagementObjectCollection = mc.GetInstances()
            For Each instance As System.Management.ManagementObject In instances
                If procID = String.Empty Then
                    procID = instance.Properties("ProcessorId").Value.ToString()
                End If
            Next
            Return procID
        Catch ex As Exception
            Log_Err("Failed to get Processor ID for Client.")
            Log_Err(ex.GetBaseException().Message & " (" & ex.GetBaseException().StackTrace & ")")
            Return ""
        End Try
    End Function

    Public Function CreateSHA(strenc As String) As String
        ' Empty input returns empty instead of a hash of the empty string, so "" keeps meaning "no
        ' value" for callers.
        If strenc = "" Then
            Return ""
        End If
        Try
            'convert
            Dim prov As New UTF8Encoding()


            Dim sha256 As New SHA256CryptoServiceProvider
            Dim hashdata() As Byte = sha256.ComputeHash(prov.GetBytes(strenc))
            Dim strResult As New StringBuilder()
            Dim strLen As Integer = hashdata.Length

            For i = 0 To strLen - 1
                If (hashdata(i) < 16) Then
                    strResult.Append("0")
                End If
                strResult.Append(hashdata(i).ToString("x"))
            Next

            Return strResult.ToString.ToUpper
        Catch ex As Exception
            Log_Err("Failing to compute SHA Hash: " & ex.GetBaseException().Message & " (" & ex.GetBaseException().StackTrace & ")")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' If the key is absent, a new ID is computed but not stored. If the key exists without
    ''' "params", GetValue returns Nothing and ToString throws, which gives an empty string.
    ''' </summary>
    Public Function ReadDeviceID() As String
        Try
            Dim DevKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64)
            If DevKey.OpenSubKey("SOFTWARE\ValneLin PririRex") Is Nothing Then
                Return GenerateDeviceID()
            Else
                Return DevKey.OpenSubKey("SOFTWARE\ValneLin PririRex").GetValue("params").ToString
            End If
        Catch ex As Exception
            Log_Err("ReadDeviceID Failed: " & ex.Message)
            Return ""
        End Try
    End Function

End Module
End Namespace
