Imports System.Reflection
Imports System.Windows.Forms
Imports PririRex.Tests
Imports ValneLin.PririRex.Common

''' <summary>Drives the real forms in this process under Xvfb, as a user clicks them.</summary>
Public Module FormDriver
    ''' <summary>The texts of the message boxes the forms showed; each is answered with OK.</summary>
    Public ReadOnly Messages As New List(Of String)

    Private Sub AnswerMessageBoxes(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If f.GetType().Name = "MessageBoxForm" Then
                Messages.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                f.Close()
            End If
        Next
    End Sub

    ''' <summary>Runs an action while message boxes are answered, then lets the form settle.</summary>
    Public Sub Act(action As Action)
        Using closer As New Timer With {.Interval = 100}
            AddHandler closer.Tick, AddressOf AnswerMessageBoxes
            closer.Start()
            action()
            Pump()
        End Using
    End Sub

    Public Sub Pump(Optional milliseconds As Integer = 300)
        Dim until As Date = Date.Now.AddMilliseconds(milliseconds)
        While Date.Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
    End Sub

    Public Function Find(Of T As Control)(form As Form, name As String) As T
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    Public Sub Click(form As Form, name As String)
        Act(Sub() CType(Find(Of Control)(form, name), IButtonControl).PerformClick())
    End Sub

    ''' <summary>Calls one of the form's own event handlers, for controls that have no PerformClick.</summary>
    Public Sub Raise(form As Form, handler As String, e As EventArgs)
        Act(Sub() form.GetType().GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, New Object() {form, e}))
    End Sub

    Public Function Field(form As Form, name As String) As Object
        Return form.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form)
    End Function

    ''' <summary>Registers this machine with the panel under a fresh device ID, as the configure tool does.</summary>
    Public Function RegisterDevice() As String
        PanelStub.Ensure()
        Dim id As String = PanelStub.SeedDeviceId()
        webfunctions.httpWebRequest.getRESTApi(id, "register", "user@example.com")
        Return id
    End Function

    Public Function DeviceInfo(id As String) As Newtonsoft.Json.Linq.JObject
        Return Newtonsoft.Json.Linq.JObject.Parse(PanelStub.Get("api/v1/clients/" & id & "?api_key=YOUR_API_KEY"))
    End Function
End Module
