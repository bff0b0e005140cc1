' Stand-in for the SMS provider's client library Dillo.Sms: it calls the provider's web API in the
' shape FtpUpload's MainForm uses for the same provider (CustomerCode/ApiKey headers, JSON send
' action). The base URL comes from the appSettings key "DilloApiUrl" of the running program's
' .config, with the provider's URL when the key is absent.
Imports System.Configuration
Imports System.IO
Imports System.Net
Imports System.Text
Imports Newtonsoft.Json.Linq

Namespace Dillo.Sms
    Public Class SmsResult
        Public Property Content As Object
        Public Property Id As String
    End Class

    Public Module DilloClient
        Public Function DilloApiUrl() As String
            Return If(ConfigurationManager.AppSettings("DilloApiUrl"), "https://api.dillo.cloud/api/")
        End Function

        Public Function SendSms(numTel As String, message As String, sender As String) As Task(Of SmsResult)
            Return SendSms(sender, numTel, message, "", "")
        End Function

        Public Function SendSms(sender As String, numTel As String, message As String, user As String, password As String) As Task(Of SmsResult)
            Dim payload As New JObject(New JProperty("SmsSender", sender), New JProperty("Message", message), New JProperty("TelephoneNumber", numTel))
            Dim request As New JObject(New JProperty("SendActionType", "Sms"), New JProperty("MessagePayload", payload.ToString(Newtonsoft.Json.Formatting.None)))
            Return CallApi("sendaction", "POST", request.ToString(), user, password, Nothing)
        End Function

        Public Function SmsStatus(id As String, user As String, password As String) As Task(Of SmsResult)
            Return CallApi("sendaction/sms/" & id, "GET", Nothing, user, password, id)
        End Function

        Private Async Function CallApi(path As String, method As String, body As String, user As String, password As String, id As String) As Task(Of SmsResult)
            Using client As New WebClient()
                client.Encoding = Encoding.UTF8
                client.Headers.Add("CustomerCode", user)
                client.Headers.Add("ApiKey", password)
                client.Headers.Set(HttpRequestHeader.ContentType, "application/json")
                Dim answer As String
                Try
                    If body Is Nothing Then
                        answer = Await client.DownloadStringTaskAsync(DilloApiUrl() & path)
                    Else
                        answer = Await client.UploadStringTaskAsync(DilloApiUrl() & path, method, body)
                    End If
                Catch ex As WebException When ex.Response IsNot Nothing
                    answer = New StreamReader(ex.Response.GetResponseStream()).ReadToEnd()
                End Try
                ' The send action answers JSON holding the id of the message it queued (as MainForm reads it).
                Return New SmsResult With {.Content = answer, .Id = If(method = "POST" AndAlso answer.StartsWith("{"), CStr(JObject.Parse(answer)("id")), id)}
            End Using
        End Function
    End Module
End Namespace
