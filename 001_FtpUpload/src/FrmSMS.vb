' Lets the user send an SMS through MainForm.SMSSend, then query its delivery status. The message
' text is rebuilt from a template kept in txtMsg.Tag whenever the password or account-number box
' changes. A successful send fills txtId, which btnStatus_Click adds to the status URL. ParseJson
' turns the JSON reply into readable text, and the SMS credentials are read from FrmSettings at
' query time.
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json
Imports System.Net
Imports System.IO

Public Class FrmSMS
    ''' <summary>
    ''' Set just before a send and cleared by the next Activated event.
    ''' </summary>
    Private fNoUpdateTxt As Boolean

    Private Sub txtPw_TextChanged(sender As Object, e As EventArgs) Handles txtPw.TextChanged
        ' Starts from the Tag template each time, so earlier substitutions never pile up; e.g. Tag
        ' "PW §PW NA §NA", password "abc", account "12" gives "PW abc NA 12".
        txtMsg.Text = txtMsg.Tag.ToString.Replace("§PW", txtPw.Text)
        txtMsg.Text = txtMsg.Text.Replace("§NA", TxtNumAcc.Text)
    End Sub
    Private Sub TxtNumAcc_TextChanged(sender As Object, e As EventArgs) Handles TxtNumAcc.TextChanged
        ' Same rebuild as txtPw_TextChanged with the two replacements in the other order, so both
        ' placeholders are filled either way.
        txtMsg.Text = txtMsg.Tag.ToString.Replace("§NA", TxtNumAcc.Text)
        txtMsg.Text = txtMsg.Text.Replace("§PW", txtPw.Text)
    End Sub

    Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click
        ' Closing the dialog keeps this instance and its fields alive for the next showing.
        Me.Close()
    End Sub

    Private Sub FrmSMS_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        With Me
            If fNoUpdateTxt = True Then
                fNoUpdateTxt = False
                Exit Sub
            End If
        End With
    End Sub

    Private Sub btnSend_Click(sender As Object, e As EventArgs) Handles btnSend.Click
        If MsgBox("L'invio dell'SMS sarà scalato dal credito disponibile ... Conferma?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
            Exit Sub
        End If
        fNoUpdateTxt = True
        Dim sendResult As SMSSent = MainForm.SMSSend(txtNumTel.Text, txtMsg.Text)
        ' Only for service 0 is the message id (the "id" of order_id's JSON) shown. Any other case
        ' shows the result text instead.
        If sendResult.result = "OK" And MainForm.smsService = 0 Then
            ' order_id is itself JSON text; its "id" field is the value btnStatus_Click later uses
            ' to query the status.
            txtId.Text = JObject.Parse(sendResult.order_id)("id").ToString
        Else
            txtId.Text = sendResult.result
        End If
        ' Lets the form repaint the new id before the handler returns.
        Application.DoEvents()
    End Sub

    Private Function ParseJson(json) As String
        Dim status As String
        Dim primaryStatusCode As String
        Dim primaryStatusDescription As String
        Dim secondaryStatusCode As String
        Dim secondaryStatusDescription As String
        Dim Sms_esito As JObject
        Sms_esito = JObject.Parse(json)
        status = Sms_esito("status")("statusCode")
        primaryStatusCode = Sms_esito("status")("primaryStatus")("code")
        primaryStatusDescription = Sms_esito("status")("primaryStatus")("description")
        ParseJson = "Primary Status: " & primaryStatusCode.ToString & " (" & primaryStatusDescription.ToString & ")" & vbCrLf
        ' The secondary status is read only when the primary code is "200"; e.g. a primary 404
        ' gives just the primary line plus the raw JSON.
        If primaryStatusCode.ToString = "200" Then
            secondaryStatusCode = Sms_esito("status")("secondaryStatus")("code")
            secondaryStatusDescription = Sms_esito("status")("secondaryStatus")("description")
            ParseJson = ParseJson & "Secondary Status: " & secondaryStatusCode.ToString & " (" & secondaryStatusDescription & ")" & vbCrLf
        End If
        ParseJson = ParseJson & "Json Status:" & Sms_esito.ToString
    End Function

    Private Sub btnStatus_Click(sender As Object, e As EventArgs) Handles btnStatus.Click
        Dim User As String
        Dim Password As String
        ' Set for the whole process before the request, so the HTTPS call can use TLS 1.0, 1.1 or
        ' 1.2.
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls12
        ' Credentials are taken from the settings form at query time and sent as the CustomerCode
        ' and ApiKey headers.
        With FrmSettings
            User = .txtSmsUser.Text
            Password = .txtSmsPassword.Text

            Using wc As New WebClient()
                Try
                    wc.Encoding = System.Text.Encoding.UTF8
                    wc.Headers.Add("CustomerCode", User)
                    wc.Headers.Add("ApiKey", Password)
                    wc.Headers.Set(HttpRequestHeader.ContentType, "application/x-www-form-urlencoded")
                    ' A GET on the base URL plus "sendaction/sms/" and the id in txtId.
                    txtStatus.Text = ParseJson(wc.DownloadString(MainForm.DilloUrl() & "sendaction/sms/" & txtId.Text))
                Catch ex As WebException
                    Dim statusCode As HttpStatusCode? = DirectCast(ex.Response, HttpWebResponse)?.StatusCode
                    ' The body of the server's error reply is shown to the user; with no reply (no
                    ' network, a timeout), the error itself.
                    MsgBox("Errore SMS Query: " & MainForm.ReplyText(ex))
                End Try
            End Using
        End With
    End Sub

    Private Sub FrmSMS_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub
End Class
