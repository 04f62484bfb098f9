Imports System.Net
Imports System.IO
Imports ValneLin.PririRex.Common.logfunctions
Imports ValneLin.PririRex.Culture
Imports ValneLin.PririRex.Common.filefunctions
Imports System.Net.Security

Namespace webfunctions
Public Module httpWebRequest
    ''' <summary>
    ''' Used only by DownloadNewMSI, and unlike WebPanel it is not changed by CheckIfTesting.
    ''' </summary>
    Private Const BinaryURL As String = "https://download.example/pririrex/binary/ValneLin-PririRex.msi"

    ''' <summary>
    ''' Module state rather than a local, so it holds the body built by the most recent getRESTApi
    ''' call.
    ''' </summary>
    Dim postData As String
    ''' <summary>
    ''' Base address for every request in this module. CheckIfTesting can replace it with TestPanel,
    ''' and no code sets it back, so the switch lasts for the rest of the process.
    ''' </summary>
    Private WebPanel As String = "https://panel-backup.example"
    Private TestPanel As String = "https://panel-testing.example"
    ''' <summary>
    ''' Sent by getRESTApi in the body and by getP9AccountTag and GetClientInfo in the query string;
    ''' CheckIfTesting can overwrite it.
    ''' </summary>
    Private API_KEY As String = "YOUR_API_KEY"
    Private DEBUG As Boolean = False

    Public JSON_TEXT As String = ""

    ''' <summary>
    ''' Assigned as the certificate callback by each network method. It accepts the server
    ''' certificate only when no SSL policy error was reported, so a name mismatch or an untrusted
    ''' chain makes the request throw and the caller's catch runs.
    ''' </summary>
    Public Function AcceptValidCertificates(sender As Object, certification As System.Security.Cryptography.X509Certificates.X509Certificate, chain As System.Security.Cryptography.X509Certificates.X509Chain, sslPolicyErrors As Net.Security.SslPolicyErrors) As Boolean
        Return sslPolicyErrors = Net.Security.SslPolicyErrors.None
    End Function

    ''' <summary>
    ''' The marker file C:\asttesting switches the panel, key and debug flag to the test values and
    ''' makes this return True. It runs at the start of each network method, but no branch restores
    ''' the normal values once the marker is removed.
    ''' </summary>
    Private Function CheckIfTesting() As Boolean
        Try
            If (System.IO.File.Exists("C:\asttesting")) Then
                WebPanel = TestPanel
                API_KEY = "YOUR_TEST_API_KEY"
                DEBUG = True
                Return True
            End If

            Return False
        Catch ex As Exception
            clog.Log_Err("CheckIfTesting - " & ex.Message)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Maps api_type to an HTTP method and a path under /api/v1/clients/{device_id}, builds a form
    ''' body whose fields depend on api_type, and returns the raw response text. Any exception is
    ''' turned into a returned status string instead (INVALID_CHECK, INVALID_REGISTER,
    ''' ALERT_NOT_SENT or getRESTApi prefix), so callers must inspect the text.
    ''' </summary>
    Public Function getRESTApi(
      device_id As String,
      api_type As String,
      Optional email As String = "",
      Optional discode As String = "",
      Optional message As String = "") As String

        Try

            CheckIfTesting()

            Dim api_method As String = "/check"
            Dim method As String = "POST"
            Dim alert_type As String = ""
            Dim alert_program As String = ""
            Dim os_name As String = ""

            Try
                os_name = My.Computer.Info.OSFullName
            Catch ex As Exception
                os_name = ""
            End Try

            ' When OSFullName could not be read, the name still gets built with a leading slash,
            ' e.g. "/PC01".
            Dim device_name As String = os_name & "/" & Environment.MachineName

            ' GetVersionInfo throws when the dll is missing from the base directory, which sends
            ' the whole call to the catch before any request is made.
            Dim fileInfo_active As FileVersionInfo = FileVersionInfo.GetVersionInfo(AppDomain.CurrentDomain.BaseDirectory & "pririrex.common.dll")
            ' Mixes product major and minor parts with the file build part, e.g. product 2.3 and
            ' file build 15 give "2.3.15".
            Dim app_version As String = fileInfo_active.ProductMajorPart & "." & fileInfo_active.ProductMinorPart & "." & fileInfo_active.FileBuildPart

            ' A register call returns an empty string here only when both the email argument and
            ' the OS name are empty. The email file fallback further down is not considered at
            ' this point.
            If api_type = "register" AndAlso email = "" AndAlso os_name = "" Then
                Return ""
            End If

            Dim geo As String = ""

            Try
                geo = CultureInformation.CultureUITwoLetter()
            Catch ex As Exception
                geo = ""
            End Try

            ' POST to /check is the default, so an unrecognised api_type still posts to /check
            ' with only the common fields. "code" uses GET, and "delete" uses DELETE on the client
            ' URL itself.
            If api_type = "register" Then
                api_method = "/register"
            ElseIf api_type = "check" Then
                api_method = "/check"
            ElseIf api_type = "code" Then
                method = "GET"
                api_method = "/code"
            ElseIf api_type = "delete" Then
                method = "DELETE"
                api_method = ""
            ElseIf api_type = "enable" Then
                api_method = "/enable"
            ElseIf api_type = "cancel_jobs" Then
                api_method = "/cancel_jobs"
            ElseIf api_type = "disable" Then
                api_method = "/disable"
            ElseIf api_type = "uninstall" Then
                api_method = "/uninstall"
            ElseIf api_type.Contains("alert") Then
                api_method = "/alert"
                Dim parts() As String = Split(api_type, "|")
                alert_type = parts(1)
                Try
                    alert_program = parts(2)
                Catch ex As Exception
                    clog.Debug_Log("Something happened to alert")
                End Try
            ElseIf api_type.Contains("check_anydesk") Then
                api_method = "/check_anydesk"
            ElseIf api_type.Contains("unforce_updating") Then
                api_method = "/unforce_updating"
            End If

            ' These settings are process-wide and are reset on every call, so they also apply to
            ' other ServicePointManager requests in the process.
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
            ServicePointManager.ServerCertificateValidationCallback = AddressOf AcceptValidCertificates

            ' device_id is inserted unencoded, e.g. device_id "abc" with api_type "enable" gives
            ' WebPanel & "/api/v1/clients/abc/enable".
            Dim url As String = WebPanel & "/api/v1/clients/" & device_id & api_method
            Dim req As WebRequest = WebRequest.Create(url)

            ' Without an email argument, the content of a temp file is used. ReadFile already
            ' returns an empty string on failure, so this catch is a second guard.
            If (email = "") Then
                Try
                    email = ReadFile("C:\Windows\Temp\email.txt")
                Catch ex As Exception
                    email = ""
                End Try
            End If

            ' Every field ends with "&" except email, which is appended last. Without an email,
            ' the body keeps a trailing "&", e.g. disable with code 1234 gives
            ' "api_key=...&code=1234&".
            postData = "api_key=" & WebUtility.UrlEncode(API_KEY) & "&"
            If api_type = "register" Then
                postData = postData & "device_name=" & WebUtility.UrlEncode(device_name) & "&version=" & WebUtility.UrlEncode(app_version) & "&geo=" & WebUtility.UrlEncode(geo) & "&"
            End If

            If api_type = "check" Then
                postData = postData & "device_name=" & WebUtility.UrlEncode(device_name) & "&version=" & WebUtility.UrlEncode(app_version) & "&"
            End If

            If api_type = "disable" Then
                postData = postData & "code=" & WebUtility.UrlEncode(discode) & "&"
            End If

            If api_type = "uninstall" Then
                postData = postData & "code=" & WebUtility.UrlEncode(discode) & "&"
            End If

            If api_type.Contains("alert") Then
                postData = postData & "alert=" & WebUtility.UrlEncode(alert_type) & "&"
            End If

            ' The program field is only sent when the alert string had a non-empty third part.
            If api_type.Contains("alert") AndAlso alert_program <> "" Then
                postData = postData & "program=" & WebUtility.UrlEncode(alert_program) & "&"
            End If

            If message <> "" Then
                postData = postData & "message=" & WebUtility.UrlEncode(message) & "&"
            End If

            If email <> "" Then
                postData = postData & "email=" & WebUtility.UrlEncode(email)
            End If

            ' ContentLength comes from the UTF-8 byte count, which differs from the string length
            ' when the text has non-ASCII characters.
            Dim byteArray As Byte() = System.Text.Encoding.UTF8.GetBytes(postData)
            req.Method = method
            req.ContentType = "application/x-www-form-urlencoded"
            ' Only "code" skips writing the body, because a GET request cannot open a request
            ' stream; DELETE and the POST types all send the form body.
            If (api_type <> "code") Then
                req.ContentLength = byteArray.Length
                Dim reqst As IO.Stream
                reqst = req.GetRequestStream()
                reqst.Write(byteArray, 0, byteArray.Length())
                reqst.Close()
            End If

            ' A non-success status makes GetResponse throw a WebException whose message carries
            ' the status code, which the catch below inspects.
            Dim resp As HttpWebResponse = req.GetResponse()

            Dim sr As StreamReader = New StreamReader(resp.GetResponseStream())
            Dim responseString As String = sr.ReadToEnd()
            resp.Close()

            Return responseString

        Catch ex As Exception
            ' Closes the error response, when there is one, before the message is examined.
            TryCast(ex, WebException)?.Response?.Close()
            ' Status codes are found by substring search in the message, e.g. "(404) Not Found"
            ' matches "404". Every alert failure returns "ALERT_NOT_SENT: " plus the message,
            ' whatever the code, including a malformed alert string.
            If api_type.Contains("alert") Then
                If ex.Message.Contains("403") Then
                    clog.Log_Err("Could not send alert, device ID not found in database.")
                ElseIf ex.Message.Contains("422") Then
                    clog.Log_Err("Could not send alert, the POST alert parameter was not set.")
                ElseIf ex.Message.Contains("404") Then
                    clog.Log_Err("Could not send alert, the intercom user by email could not be found.")
                ElseIf ex.Message.Contains("500") Then
                    clog.Log_Err("Could not send alert, the email has multiple contacts in intercom, they need to be merged.")
                End If
                Return "ALERT_NOT_SENT: " & ex.Message
            End If
            ' For check, only 404 (returning DOES_NOT_EXIST, the cue to register) and 429 get
            ' distinct results. Codes 403, 422 and 409 only log and then fall through to the
            ' generic INVALID_CHECK result.
            If api_type = "check" Then
                If ex.Message.Contains("404") Then
                    clog.Log_Write("Device ID not found, client not registered, proceed to register.")
                    Return "INVALID_CHECK - DOES_NOT_EXIST - " & ex.Message
                ElseIf ex.Message.Contains("403") Then
                    clog.Log_Write("Could not register client, invalid api key.")
                ElseIf ex.Message.Contains("422") Then
                    clog.Log_Err("Could not register client a POST parameter is missing (device_id, device_name or version).")
                ElseIf ex.Message.Contains("429") Then
                    clog.Log_Err("API has received too many request in the last 60 minutes for the device_id.")
                    Return "Too Many Requests."
                ElseIf ex.Message.Contains("409") Then
                    clog.Log_Err("Device already exists or is in uninstalled list.")
                End If
                clog.Log_Err("INVALID_CHECK - " & ex.Message)
                Return "INVALID_CHECK - " & ex.Message
            ElseIf api_type = "register" Then
                ' A 404 returns the device_id message only when device_id is empty; otherwise it
                ' falls through to the generic INVALID_REGISTER result, as 403 does.
                If ex.Message.Contains("404") Then
                    clog.Log_Write("May have tried to register with empty deviceid. Server returned 404.")
                    If device_id = "" Then
                        Return "INVALID_REGISTER - Failed to generate device_id for this device, cannot perform register."
                    End If
                ElseIf ex.Message.Contains("403") Then
                    clog.Log_Write("Could not register client, invalid api key.")
                ElseIf ex.Message.Contains("422") Then
                    clog.Log_Err("Could not register client a POST parameter is missing (device_id, device_name or version).")
                    Return "INVALID_REGISTER - " & ex.Message
                ElseIf ex.Message.Contains("429") Then
                    clog.Log_Err("API has received too many request in the last 60 minutes for the device_id.")
                    Return "Too Many Requests."
                ElseIf ex.Message.Contains("409") Then
                    clog.Log_Err("Device already exists or is in uninstalled list.")
                    Return "INVALID_REGISTER - Device already exists or is in uninstalled list."
                End If
                clog.Log_Err("INVALID_REGISTER - " & ex.Message)
                Return "INVALID_REGISTER - " & ex.Message
            Else
                clog.Log_Err(ex.Message)
                Return "getRESTApi - " & ex.Message
            End If
        End Try
    End Function


    ''' <summary>
    ''' Builds a GET query holding the key, device id and cid without encoding. It returns the
    ''' response body, a fixed token for a 403, 422 or 500 message, or the raw exception message, so
    ''' callers tell them apart only by the string value.
    ''' </summary>
    Public Function getP9AccountTag(device_id As String, cid As String) As String
        Try
            CheckIfTesting()

            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
            ServicePointManager.ServerCertificateValidationCallback = AddressOf AcceptValidCertificates

            Dim url As String = WebPanel & "/api/v1/p9_details?api_key=" & API_KEY & "&p9_device_id=" & device_id & "&p9_ci=" & cid
            Dim req As WebRequest = WebRequest.Create(url)

            req.Method = "GET"
            req.ContentType = "application/x-www-form-urlencoded"

            Dim resp As HttpWebResponse = req.GetResponse()
            Dim sr As StreamReader = New StreamReader(resp.GetResponseStream())
            Dim responseString As String = sr.ReadToEnd()
            resp.Close()

            Return responseString
        Catch ex As Exception
            TryCast(ex, WebException)?.Response?.Close()
            clog.Log_Err("getP9AccountTag: " & ex.Message)

            If ex.Message.Contains("403") Then
                clog.Log_Err("getP9AccountTag: error_invalid_api")
                Return "error_invalid_api"
            ElseIf ex.Message.Contains("422") Then
                clog.Log_Err("getP9AccountTag: error_params_missing")
                Return "error_params_missing"
            ElseIf ex.Message.Contains("500") Then
                clog.Log_Err("getP9AccountTag: error_unkown")
                Return "error_unkown"
            Else
                Return ex.Message
            End If
        End Try
    End Function

    ''' <summary>
    ''' Reads the version text without an API key, and returns an empty string after logging when
    ''' anything fails.
    ''' </summary>
    Public Function getLatestAvailableVersion() As String
        Try
            CheckIfTesting()

            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

            ServicePointManager.ServerCertificateValidationCallback = AddressOf AcceptValidCertificates

            Dim url As String = WebPanel & "/api/v1/version"

            Dim myWebClient As New WebClient()

            Return myWebClient.DownloadString(url)
        Catch ex As Exception
            clog.Log_Err("getLatestAvailableVersion: " + ex.Message)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Plain GET on the client's /code path without an API key. On failure the exception message is
    ''' returned in place of a body.
    ''' </summary>
    Public Function SendDisableCode(device_id As String) As String
        Try
            CheckIfTesting()

            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

            ServicePointManager.ServerCertificateValidationCallback = AddressOf AcceptValidCertificates

            Dim url As String = WebPanel & "/api/v1/clients/" & device_id & "/code"

            Dim myWebClient As New WebClient()

            Return myWebClient.DownloadString(url)
        Catch ex As Exception
            clog.Log_Err("SendDisableCode: " + ex.Message)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Fetches the client record with the key in the query string. The debug lines on failure log
    ''' the URL without the key, and the returned text starts with "INVALID_INFO -".
    ''' </summary>
    Public Function GetClientInfo(device_id As String) As String
        Try
            CheckIfTesting()

            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

            ServicePointManager.ServerCertificateValidationCallback = AddressOf AcceptValidCertificates

            Dim url As String = WebPanel & "/api/v1/clients/" & device_id & "?api_key=" & API_KEY

            Dim myWebClient As New WebClient()

            Return myWebClient.DownloadString(url)
        Catch ex As Exception
            clog.Debug_Log("getRESTApi ERROR: " & WebPanel & "/api/v1/clients/" & device_id)
            clog.Debug_Log("getRESTApi ERROR: " & ex.Message)
            clog.Log_Err("GetClientInfo: " + ex.Message)
            Return "INVALID_INFO -" + ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Saves the installer under a fixed name in the user's temp folder, replacing any file already
    ''' there. It returns that full path, or an empty string after logging a failure.
    ''' </summary>
    Public Function DownloadNewMSI() As String
        Try
            'Downloading new MSI
            Dim filename As String
            ' GetTempPath ends with a directory separator, so plain concatenation yields a valid
            ' file path.
            Dim strTempPath As String = System.IO.Path.GetTempPath()
            filename = strTempPath & "ValneLin-PririRex.msi"

            Using Client As New System.Net.WebClient()
                Client.DownloadFile(BinaryURL, filename)
            End Using

            Return filename
        Catch ex As Exception
            clog.Log_Err("DownloadNewMSI: " + ex.Message)
            Return ""
        End Try
    End Function


End Module
End Namespace
