' Stand-in for FtpUpload's two SMS providers, answering the calls MainForm.Sms.vb, FrmSMS.vb,
' FrmSettings.vb and the Dillo.Sms stand-in make:
' - service 0, api.dillo.cloud, here under /dillo/api/: POST sendaction, GET sendaction/sms/<id>,
'   GET customercredit (CustomerCode/ApiKey headers);
' - service 1, the Aruba REST API (adminsms.aruba.it and sms.arubabusiness.it), here under
'   /adminsms/API/v1.0/REST/ and /arubabusiness/API/v1.0/REST/: GET login, POST sms, GET status.
' It keeps every message it is sent under a new id, tells its status by id (both services' ids)
' and counts one credit down per message.
Imports System.Globalization
Imports Newtonsoft.Json.Linq

Module SmsProviders
    Private ReadOnly Messages As New Dictionary(Of String, JObject)
    Private Credit As Integer = 500

    Public Function Handle(ctx As HttpListenerContext, body As String) As Boolean
        Dim path = ctx.Request.Url.AbsolutePath, h = ctx.Request.Headers
        If path = "/dillo/api/sendaction" Then
            Dim sms = JObject.Parse(CStr(JObject.Parse(body)("MessagePayload")))
            Reply(ctx, 200, "application/json", New JObject(New JProperty("id", Store(path, h("CustomerCode"), sms("SmsSender"), sms("TelephoneNumber"), sms("Message")))).ToString(Newtonsoft.Json.Formatting.None))
        ElseIf path.StartsWith("/dillo/api/sendaction/sms/") Then
            Dim id = path.Substring(26), m As JObject = Nothing
            If Not Messages.TryGetValue(id, m) Then
                Reply(ctx, 404, "application/json", New JObject(New JProperty("message", "SMS " & id & " non trovato")).ToString())
            Else
                Dim status = New JObject(New JProperty("statusCode", 200),
                                         New JProperty("primaryStatus", New JObject(New JProperty("code", "200"), New JProperty("description", "Delivered"))),
                                         New JProperty("secondaryStatus", New JObject(New JProperty("code", "1"), New JProperty("description", "Delivered to " & CStr(m("telephoneNumber"))))))
                Reply(ctx, 200, "application/json", New JObject(New JProperty("id", id), New JProperty("status", status), New JProperty("sms", m)).ToString())
            End If
        ElseIf path = "/dillo/api/customercredit" Then
            Reply(ctx, 200, "application/json", Credit.ToString("0.0", CultureInfo.InvariantCulture))
        ElseIf path.EndsWith("/API/v1.0/REST/login") Then
            ' user_key;session_key
            Reply(ctx, 200, "text/plain", ctx.Request.QueryString("username") & ";" & Guid.NewGuid().ToString("N"))
        ElseIf path.EndsWith("/API/v1.0/REST/sms") Then
            Dim sms = JObject.Parse(body)
            Dim ids = sms("recipient").Select(Function(r) Store(path, h("user_key"), sms("sender"), r, sms("message"))).ToList()
            Reply(ctx, 201, "application/json", New JObject(New JProperty("result", "OK"), New JProperty("order_id", ids(0)), New JProperty("total_sent", ids.Count),
                                                            New JProperty("remaining_credits", Credit), New JProperty("internal_order_id", ids(0))).ToString())
        ElseIf path.EndsWith("/API/v1.0/REST/status") Then
            Reply(ctx, 200, "application/json", "{""money"":null,""sms"":[{""type"":""N"",""quantity"":" & Credit & "}]}")
        Else
            Return False
        End If
        Return True
    End Function

    Private Function Store(path As String, user As String, sender As JToken, number As JToken, text As JToken) As String
        Dim id = Guid.NewGuid().ToString()
        Messages(id) = New JObject(New JProperty("path", path), New JProperty("user", user), New JProperty("sender", sender),
                                   New JProperty("telephoneNumber", number), New JProperty("message", text), New JProperty("sent", DateTime.Now))
        Credit -= 1
        Return id
    End Function
End Module
