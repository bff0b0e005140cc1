' Provides the settings dialog for the upload program, along with test buttons for its SMS and
' credit services. On Load, each control is filled from MainForm's fields. OK copies the controls
' back to those fields, then xConfig rebuilds an XML tree from MainForm, not from the controls,
' and saves it to MainForm.IniFileName. So the copy must come before serialization. Passwords and
' the PIN go through MainForm.EncryptData only when written. The SMS buttons fill a single shared
' FrmSMS with template text, and the test buttons append the service replies to a local text file.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Xml
Imports RestSharp
Imports Dillo.Sms
Public Class FrmSettings
    Dim pdfPassword As String
    Private SenderName As String = "DEC_Sistemi"
    Private CustomerCode As String = "<CUSTOMER_CODE>"
    Private ApiKey As String = "<API_KEY>"
    ''' <summary>
    ''' A single FrmSMS instance is reused by both preview buttons. A form shown with ShowDialog is
    ''' hidden rather than disposed when closed, so text typed into its password and account boxes
    ''' is still there the next time either button opens it.
    ''' </summary>
    Dim FrmSMS As New FrmSMS()


    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' Close ends the dialog and keeps the form and its controls alive. Nothing typed before
        ' Cancel is copied to MainForm or saved.
        Me.Close()
    End Sub

    ''' <summary>
    ''' Copies every control into MainForm's fields before writing the file, because xConfig reads
    ''' only MainForm. If the copy were moved after serialization, the file would hold the previous
    ''' values.
    ''' </summary>
    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        With MainForm
            .flagEmailNoPw = chkEmailNoPw.Checked
            .flagSignText = chkSignText.Checked
            .signText = txtSignText.Text
            .flagSC = chkSC.Checked
            .flagNoUpload = chkNoUpload.Checked
            .flagArchPdf = ChkArch.Checked
            .FtpServerName = txtFTPServer.Text
            .FtpUsername = txtFTPUsername.Text
            .FtpPassword = txtFTPPassword.Text
            .PdfPath = TxtPdfFolder.Text
            .PathAllegati = txtAllegati.Text
            .PathArchPdf = txtPathArch.Text
            .UploadSigned = ChkSigned.Checked
            .SignedString = TxtSigned.Text
            .DeleteFiles = ChkDeleteFiles.Checked
            .DeleteAfterEmail = chkDeleteAfterEmail.Checked
            .DigitalSign = ChkSign.Checked
            .CName = TxtCN.Text
            .PIN = TxtPIN.Text
            '========Email==========================
            .emailEnabled = ChkEmail.Checked
            ' Mirrors the choice onto MainForm's own email checkbox, so the main window shows the
            ' new state without reloading the file.
            .ChkEmail.Checked = ChkEmail.Checked
            .smtpServerName = txtSmtp.Text
            .smtpPort = txtPort.Text
            .smtpSSL = chkSSL.Checked
            ' An empty or non-numeric timeout is kept as 0, which MainForm reads as its default.
            .smtpTimeout = CLng(Val(txtTimeout.Text))
            .emailSender = txtEmail.Text
            .emailSenderName = txtEmailName.Text
            .emailUsername = TxtUsername.Text
            .emailPassword = txtEmailPassword.Text
            .emailObject = txtEmailObj.Text
            .emailBody = txtBody.Text
            .smsService = cbxService.SelectedIndex
            .smsSender = txtSender.Text
            .smsUsername = txtSmsUser.Text
            .smsPassword = txtSmsPassword.Text
            .smsEmail = txtSMSEmail.Text
            .smsWeb = txtSMSWeb.Text
            .emailObject2 = TxtEmailObj2.Text
            .emailBody2 = txtBody2.Text
            .emailObject3 = TxtEmailObj3.Text
            .emailBody3 = TxtBody3.Text
            .emailCC = txtCC.Text
            .emailCCN = txtCCN.Text
            ' goSanital is set to False on this line, so the test below always takes the Else
            ' branch and re-enables MainForm's email checkbox.
            .goSanital = False
            If .goSanital = True Then
                .ChkEmail.Checked = False
                .ChkEmail.Enabled = False
            Else
                .ChkEmail.Enabled = True
            End If
        End With
        Dim xmlDoc As New XmlDocument()

        Dim configDoc As New XDocument()
        ' xConfig returns the Settings element, which becomes the document root here.
        configDoc.Add(xConfig)
        ' imposta lo stream da caricare
        xmlDoc.LoadXml("<?xml version='1.0' encoding='UTF-8'?>" & configDoc.ToString)
        ' salva il documento XML su disco
        xmlDoc.Save(MainForm.IniFileName)
        Me.Close()
    End Sub

    ''' <summary>
    ''' One handler serves three browse buttons, picking the target text box by the button's Name
    ''' through late binding. On Error Resume Next lets any failing statement be skipped, and
    ''' execution carries on with the next one.
    ''' </summary>
    Private Sub btnFolder_Click(sender As Object, e As EventArgs) Handles btnFolder.Click, btnAllegati.Click, btnArch.Click
        On Error Resume Next
        Select Case sender.name
            Case "btnFolder"
                ' Starting the dialog at the field's current path means a Cancel leaves
                ' SelectedPath unchanged, so the field is simply rewritten with its own value.
                DlgFolder.SelectedPath = TxtPdfFolder.Text
            Case "btnAllegati"
                DlgFolder.SelectedPath = txtAllegati.Text
            Case "btnArch"
                DlgFolder.SelectedPath = txtPathArch.Text
        End Select
        DlgFolder.ShowDialog()
        If DlgFolder.SelectedPath <> "" Then
            Select Case sender.name
                Case "btnFolder"
                    TxtPdfFolder.Text = DlgFolder.SelectedPath
                Case "btnAllegati"
                    txtAllegati.Text = DlgFolder.SelectedPath
                Case "btnArch"
                    ' The archive folder is compared with the report folder case-insensitively.
                    ' For example, "C:\Referti" against "c:\referti" is rejected, and the archive
                    ' field keeps its old value.
                    If DlgFolder.SelectedPath.ToLower = TxtPdfFolder.Text.ToLower Then
                        MsgBox("Scegliere una cartella diversa da quella dei Referti")
                        Exit Sub
                    End If
                    txtPathArch.Text = DlgFolder.SelectedPath
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Builds a Settings element with four children, Ftp, CNS, Email and SMS, all taken from
    ''' MainForm's fields. The XNames use an empty namespace, so elements are written unqualified.
    ''' Booleans and numbers added to an XElement are written in XmlConvert form, such as "true" or
    ''' "false". A field that is Nothing adds no content and leaves an empty element.
    ''' </summary>
    Public Function xConfig() As XElement
        Dim fpMain As MainForm = MainForm
        Dim xns As XNamespace = ""

        Dim xSettings As XName = xns.GetName("Settings")
        Dim xFtp As XName = xns.GetName("Ftp")
        Dim xFtpServerName As XName = xns.GetName("ServerName")
        Dim xFtpUsername As XName = xns.GetName("Username")
        Dim xFtpPassword As XName = xns.GetName("Password")
        Dim xPdfPath As XName = xns.GetName("PdfPath")
        Dim xPathAllegati As XName = xns.GetName("PathAllegati")
        Dim xPathArchPdf As XName = xns.GetName("PathArchPdf")
        Dim xUploadSigned As XName = xns.GetName("UploadSigned")
        Dim xSignedString As XName = xns.GetName("SignedString")
        Dim xDeleteFiles As XName = xns.GetName("DeleteFiles")
        Dim xDeleteAfterEmail As XName = xns.GetName("DeleteAfterEmail")
        Dim xUploadList As XName = xns.GetName("UploadList")
        Dim xSC As XName = xns.GetName("FlagSC")
        Dim xNoUpload As XName = xns.GetName("NoUpload")
        Dim xArchFlag As XName = xns.GetName("FlagArchPdf")
        Dim xDigitalSign As XName = xns.GetName("DigitalSign")
        Dim xPartIVA As XName = xns.GetName("PartIVA")
        Dim xCNS As XName = xns.GetName("CNS")
        Dim xCName As XName = xns.GetName("CName")
        Dim xPIN As XName = xns.GetName("PIN")
        Dim xFlagText As XName = xns.GetName("FlagText")
        Dim xSignText As XName = xns.GetName("SignText")
        '=========================Email============================
        Dim xEmail As XName = xns.GetName("Email")
        Dim xEmailNoPassword As XName = xns.GetName("EmailNoPassword")
        Dim xEmailEnabled As XName = xns.GetName("EmailEnabled")
        Dim xSmtpServer As XName = xns.GetName("SmtpServer")
        Dim xSmtpPort As XName = xns.GetName("SmtpPort")
        Dim xSmtpSSL As XName = xns.GetName("SmtpSSL")
        Dim xSmtpTimeout As XName = xns.GetName("SmtpTimeout")
        Dim xEmailSender As XName = xns.GetName("EmailSender")
        Dim xEmailUsername As XName = xns.GetName("EmailUsername")
        Dim xEmailPassword As XName = xns.GetName("EmailPassword")
        Dim xEmailSenderName As XName = xns.GetName("EmailSenderName")
        Dim xEmailCC As XName = xns.GetName("EmailCC")
        Dim xEmailCCN As XName = xns.GetName("EmailCCN")
        Dim xEmailObject As XName = xns.GetName("EmailObject")
        Dim xEmailBody As XName = xns.GetName("EmailBody")
        Dim xEmailObject2 As XName = xns.GetName("EmailObject2")
        Dim xEmailBody2 As XName = xns.GetName("EmailBody2")
        Dim xEmailObject3 As XName = xns.GetName("EmailObject3")
        Dim xEmailBody3 As XName = xns.GetName("EmailBody3")
        '=========================SMS============================
        Dim xSMS As XName = xns.GetName("SMS")
        Dim xSMSService As XName = xns.GetName("Service")
        Dim xSMSSender As XName = xns.GetName("Sender")
        Dim xSMSEmailMsg As XName = xns.GetName("EmailMsg")
        Dim xSMSWebMsg As XName = xns.GetName("WebMsg")
        '=========================================================
        Dim sett As XElement = New XElement(xSettings)
        Dim ftp As XElement = New XElement(xFtp)
        Dim s As XElement = New XElement(xFtpServerName)
        s.Add(fpMain.FtpServerName)
        ftp.Add(s)
        s = New XElement(xFtpUsername)
        s.Add(fpMain.FtpUsername)
        ftp.Add(s)
        s = New XElement(xFtpPassword)
        ' Only the passwords and the PIN are encrypted before storage. The other values are
        ' written as plain text.
        s.Add(MainForm.EncryptData(fpMain.FtpPassword))
        ftp.Add(s)
        s = New XElement(xPdfPath)
        s.Add(fpMain.PdfPath)
        ftp.Add(s)

        s = New XElement(xPathAllegati)
        s.Add(fpMain.PathAllegati)
        ftp.Add(s)
        s = New XElement(xPathArchPdf)
        s.Add(fpMain.PathArchPdf)
        ftp.Add(s)
        s = New XElement(xUploadSigned)
        s.Add(fpMain.UploadSigned)
        ftp.Add(s)

        s = New XElement(xSignedString)
        s.Add(fpMain.SignedString)
        ftp.Add(s)
        s = New XElement(xDeleteFiles)
        s.Add(fpMain.DeleteFiles)
        ftp.Add(s)
        s = New XElement(xDeleteAfterEmail)
        s.Add(fpMain.DeleteAfterEmail)
        ftp.Add(s)
        ' UploadList and PartIVA, written below, have no control in this dialog. They carry into
        ' the file whatever MainForm currently holds.
        s = New XElement(xUploadList)
        s.Add(fpMain.UploadList)
        ftp.Add(s)
        s = New XElement(xSC)
        s.Add(fpMain.flagSC)
        ftp.Add(s)
        s = New XElement(xNoUpload)
        s.Add(fpMain.flagNoUpload)
        ftp.Add(s)
        s = New XElement(xArchFlag)
        s.Add(fpMain.flagArchPdf)
        ftp.Add(s)
        s = New XElement(xDigitalSign)
        s.Add(fpMain.DigitalSign)
        ftp.Add(s)
        s = New XElement(xPartIVA)
        s.Add(fpMain.pIva)
        ftp.Add(s)
        sett.Add(ftp)
        '==================================
        'Firma Digitale
        '==================================
        s = New XElement(xCNS)
        ' The CNS block groups the signing certificate name, the encrypted PIN and the optional
        ' signature text.
        Dim s1 As XElement = New XElement(xCName)
        s1.Add(fpMain.CName)
        s.Add(s1)
        s1 = New XElement(xPIN)
        s1.Add(MainForm.EncryptData(fpMain.PIN))
        s.Add(s1)
        s1 = New XElement(xFlagText)
        s1.Add(fpMain.flagSignText)
        s.Add(s1)
        s1 = New XElement(xSignText)
        s1.Add(fpMain.signText)
        s.Add(s1)
        sett.Add(s)

        '==================================
        'Email
        '==================================
        s = New XElement(xEmail)
        s1 = New XElement(xEmailNoPassword)
        s1.Add(fpMain.flagEmailNoPw)
        s.Add(s1)
        s1 = New XElement(xEmailEnabled)
        s1.Add(fpMain.emailEnabled)
        s.Add(s1)
        s1 = New XElement(xSmtpServer)
        s1.Add(fpMain.smtpServerName)
        s.Add(s1)
        s1 = New XElement(xSmtpPort)
        s1.Add(fpMain.smtpPort)
        s.Add(s1)
        s1 = New XElement(xSmtpSSL)
        s1.Add(fpMain.smtpSSL)
        s.Add(s1)
        s1 = New XElement(xSmtpTimeout)
        s1.Add(fpMain.smtpTimeout)
        s.Add(s1)
        s1 = New XElement(xEmailSender)
        s1.Add(fpMain.emailSender)
        s.Add(s1)
        s1 = New XElement(xEmailUsername)
        s1.Add(fpMain.emailUsername)
        s.Add(s1)
        s1 = New XElement(xEmailPassword)
        s1.Add(MainForm.EncryptData(fpMain.emailPassword))
        s.Add(s1)
        s1 = New XElement(xEmailSenderName)
        s1.Add(fpMain.emailSenderName)
        s.Add(s1)
        s1 = New XElement(xEmailCC)
        s1.Add(fpMain.emailCC)
        s.Add(s1)
        s1 = New XElement(xEmailCCN)
        s1.Add(fpMain.emailCCN)
        s.Add(s1)
        s1 = New XElement(xEmailObject)
        s1.Add(fpMain.emailObject)
        s.Add(s1)
        s1 = New XElement(xEmailBody)
        s1.Add(fpMain.emailBody)
        s.Add(s1)
        s1 = New XElement(xEmailObject2)
        s1.Add(fpMain.emailObject2)
        s.Add(s1)
        s1 = New XElement(xEmailBody2)
        s1.Add(fpMain.emailBody2)
        s.Add(s1)
        s1 = New XElement(xEmailObject3)
        s1.Add(fpMain.emailObject3)
        s.Add(s1)
        s1 = New XElement(xEmailBody3)
        s1.Add(fpMain.emailBody3)
        s.Add(s1)
        sett.Add(s)
        '================================
        'SMS
        '================================
        s = New XElement(xSMS)
        s1 = New XElement(xSMSService)
        s1.Add(fpMain.smsService)
        s.Add(s1)
        s1 = New XElement(xSMSSender)
        s1.Add(fpMain.smsSender)
        s.Add(s1)
        ' The SMS section reuses the Ftp XNames, so elements named Username and Password appear
        ' under both Ftp and SMS. Code reading the file must select them by parent element.
        s1 = New XElement(xFtpUsername)
        s1.Add(fpMain.smsUsername)
        s.Add(s1)
        s1 = New XElement(xFtpPassword)
        s1.Add(MainForm.EncryptData(fpMain.smsPassword))
        s.Add(s1)
        s1 = New XElement(xSMSEmailMsg)
        s1.Add(fpMain.smsEmail)
        s.Add(s1)
        s1 = New XElement(xSMSWebMsg)
        s1.Add(fpMain.smsWeb)
        s.Add(s1)
        sett.Add(s)


        Return sett
    End Function

    ''' <summary>
    ''' Fills each control from MainForm, showing passwords and the PIN as MainForm holds them in
    ''' memory.
    ''' </summary>
    Private Sub FrmSettings_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim fpMain As MainForm = MainForm
        chkEmailNoPw.Checked = fpMain.flagEmailNoPw
        txtFTPServer.Text = fpMain.FtpServerName
        txtFTPUsername.Text = fpMain.FtpUsername
        txtFTPPassword.Text = fpMain.FtpPassword
        TxtPdfFolder.Text = fpMain.PdfPath
        txtAllegati.Text = fpMain.PathAllegati
        txtPathArch.Text = fpMain.PathArchPdf
        ChkSigned.Checked = fpMain.UploadSigned
        TxtSigned.Text = fpMain.SignedString
        ChkDeleteFiles.Checked = fpMain.DeleteFiles
        chkDeleteAfterEmail.Checked = fpMain.DeleteAfterEmail
        chkSC.Checked = fpMain.flagSC
        chkNoUpload.Checked = fpMain.flagNoUpload
        ChkArch.Checked = fpMain.flagArchPdf
        ' Setting Checked to a value it already has raises no CheckedChanged event. Calling the
        ' handler directly makes sure the archive path controls match the loaded flag either way.
        ChkArch_CheckedChanged(ChkArch, Nothing)
        '==========================Firma Digitale===========================================
        ChkSign.Checked = fpMain.DigitalSign
        TxtCN.Text = fpMain.CName
        TxtPIN.Text = fpMain.PIN
        chkSignText.Checked = fpMain.flagSignText
        txtSignText.Text = fpMain.signText
        '==========================Email===========================================
        ChkEmail.Checked = fpMain.emailEnabled
        txtEmail.Text = fpMain.emailSender
        TxtUsername.Text = fpMain.emailUsername
        txtEmailPassword.Text = fpMain.emailPassword
        txtEmailName.Text = fpMain.emailSenderName
        txtSmtp.Text = fpMain.smtpServerName
        txtPort.Text = fpMain.smtpPort
        chkSSL.Checked = fpMain.smtpSSL
        ' The Long timeout is converted to text implicitly, so a stored 0 appears as "0".
        txtTimeout.Text = fpMain.smtpTimeout
        txtEmailObj.Text = fpMain.emailObject
        txtBody.Text = fpMain.emailBody
        TxtEmailObj2.Text = fpMain.emailObject2
        txtBody2.Text = fpMain.emailBody2
        TxtEmailObj3.Text = fpMain.emailObject3
        TxtBody3.Text = fpMain.emailBody3
        '==========================SMS===========================================
        cbxService.SelectedIndex = fpMain.smsService
        txtSender.Text = fpMain.smsSender
        txtSmsUser.Text = fpMain.smsUsername
        txtSmsPassword.Text = fpMain.smsPassword
        txtSMSEmail.Text = fpMain.smsEmail
        txtSMSWeb.Text = fpMain.smsWeb
        '==========================Email per fatture/copia notifica===========================================
        txtCC.Text = fpMain.emailCC
        txtCCN.Text = fpMain.emailCCN
    End Sub


    Private Sub txtFTPPassword_TextChanged(sender As Object, e As EventArgs) Handles txtFTPPassword.TextChanged

    End Sub

    Private Sub Label3_Click(sender As Object, e As EventArgs) Handles Label3.Click

    End Sub

    Private Sub ChkSigned_CheckedChanged(sender As Object, e As EventArgs) Handles ChkSigned.CheckedChanged

    End Sub

    ''' <summary>
    ''' Loads a fixed XML file and walks the child elements of every node named "SANITA:incarico".
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim xdoc As XmlDocument = New XmlDocument
        xdoc.Load("c:\Temp\xmlresponse0.xml")
        ' GetElementsByTagName matches the qualified name including its prefix, so the same
        ' element under another prefix is not found.
        Dim iNodeList As XmlNodeList = xdoc.GetElementsByTagName("SANITA:incarico")

        For Each iNode As XmlNode In iNodeList
            For Each iElement As XmlElement In iNode
                ' Neither case has a body, so a matching element leads to no action.
                Select Case iElement.Name
                    Case "SANITA:codAmministrazione"
                    Case "SANITA:codRuoloIstituzionale"
                End Select
            Next
        Next


    End Sub

    Private Sub ChkSign_CheckedChanged(sender As Object, e As EventArgs) Handles ChkSign.CheckedChanged
        Me.PanelSign.Enabled = ChkSign.Checked
    End Sub

    ''' <summary>
    ''' Reads Checked from sender through late binding, which works both for real clicks and for the
    ''' direct call in Load that passes ChkArch.
    ''' </summary>
    Private Sub ChkArch_CheckedChanged(sender As Object, e As EventArgs) Handles ChkArch.CheckedChanged
        txtPathArch.Enabled = sender.Checked
        btnArch.Enabled = sender.Checked
    End Sub

    Private Sub ChkDeleteFiles_CheckedChanged(sender As Object, e As EventArgs) Handles ChkDeleteFiles.CheckedChanged

    End Sub

    Private Sub TxtSigned_TextChanged(sender As Object, e As EventArgs) Handles TxtSigned.TextChanged

    End Sub

    ''' <summary>
    ''' Checks that both SMS user and password are filled, sends a test message, shows the reply and
    ''' appends it to dillo.txt in the startup folder.
    ''' </summary>
    Private Async Sub btnSMS_Click(sender As Object, e As EventArgs) Handles btnSMS.Click
        Dim writer As StreamWriter
        Dim result As SmsResult
        ' Or evaluates both comparisons, which does no harm here because both only read text.
        If txtSmsUser.Text = "" Or txtSmsPassword.Text = "" Then
            MsgBox("Inserire utenza SMS e password")
            Exit Sub
        End If

        result = Await Dillo.Sms.SendSms("3337654321", "Buongiorno, questo è un ", "AppNotifica")
        MsgBox(result.Content.ToString)
        ' File.AppendText creates the file if it does not exist. Each reply is appended without a
        ' separator.
        writer = File.AppendText(Application.StartupPath + "\dillo.txt")
        writer.Write(result.Content.ToString)
        writer.Close()

    End Sub

    Private Async Sub btnTest_Click(sender As Object, e As EventArgs) Handles btnTest.Click
        Dim writer As StreamWriter
        Dim result As SmsResult
        ' This overload passes the credentials typed in the dialog. Replies are logged as the
        ' content, then a timestamp line, then the returned Id.
        result = Await Dillo.Sms.SendSms("MITTENTE", "3331234567", "Messaggio di prova", txtSmsUser.Text, txtSmsPassword.Text)

        writer = File.AppendText(Application.StartupPath + "\dillo.txt")
        writer.Write(result.Content.ToString)
        writer.WriteLine(DateTime.Now)
        writer.WriteLine(CStr(result.Id))
        writer.Close()
    End Sub

    Private Async Sub btnTestStatus_Click(sender As Object, e As EventArgs) Handles btnTestStatus.Click
        Dim result As SmsResult
        Dim writer As StreamWriter

        ' Queries delivery status for the Id typed in txtId, using the dialog's credentials.
        result = Await SmsStatus(txtId.Text, txtSmsUser.Text, txtSmsPassword.Text)
        ' This relative path resolves against the current directory, not the startup folder used
        ' by the other SMS buttons.
        writer = File.AppendText("dillo.txt")
        writer.Write(result.Content.ToString)
        writer.WriteLine(DateTime.Now)
        writer.WriteLine(CStr(result.Id))
        writer.Close()
    End Sub

    Private Sub btnCredit_Click(sender As Object, e As EventArgs) Handles btnCredit.Click
        ' ServicePointManager settings are process-wide, so every later request in the application
        ' gets these protocols too.
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12 Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls

        Using Client As New WebClient()


            Try
                Dim jsonResponse As String
                ' Require UTF8 Encoding
                Client.Encoding = Encoding.UTF8
                'Headers to send on the Json Request
                Client.Headers.Add("CustomerCode", txtSmsUser.Text)
                ' The SMS user box carries the customer code and the password box carries the API
                ' key. The request uses the credentials typed in the dialog, even before OK is
                ' pressed.
                Client.Headers.Add("ApiKey", txtSmsPassword.Text)
                Client.Headers.Set(HttpRequestHeader.ContentType, "application/json")
                'Sending the Get Request
                jsonResponse = Client.DownloadString(MainForm.DilloUrl() & "customercredit")

                ' A whole credit drops its ".0", so 125.0 shows as 125.
                MsgBox(If(jsonResponse.EndsWith(".0"), jsonResponse.Substring(0, jsonResponse.Length - 2), jsonResponse))
            Catch ex As WebException
                Dim response As HttpWebResponse = CType(ex.Response, HttpWebResponse)
                ' When no reply arrived, ex.Response is Nothing, and the null-conditional leaves
                ' statusCode empty instead of throwing.
                Dim statusCode As HttpStatusCode? = response?.StatusCode

                ' The service's error body is read from the failed response and shown as it is;
                ' with no reply (no network, a timeout), the error itself.
                MsgBox("Errore SMS Query: " & MainForm.ReplyText(ex))
                ' Leaving the sub from inside the Using block still disposes the WebClient.
                Exit Sub

            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Tag keeps the raw template with its placeholders, while Text gets the preview. §PW is
    ''' replaced only if FrmSMS already holds a password, possibly from an earlier opening.
    ''' </summary>
    Private Sub btnSMSEmail_Click(sender As Object, e As EventArgs) Handles btnSMSEmail.Click
        FrmSMS.txtMsg.Tag = txtSMSEmail.Text
        FrmSMS.txtMsg.Text = txtSMSEmail.Text
        If FrmSMS.txtPw.Text <> "" Then
            FrmSMS.txtMsg.Text = FrmSMS.txtMsg.Text.Replace("§PW", FrmSMS.txtPw.Text)
        End If
        ' This template receives no §NA substitution, so the account number input is disabled.
        FrmSMS.TxtNumAcc.Enabled = False
        FrmSMS.lblNumAcc.Enabled = False
        FrmSMS.ShowDialog()

    End Sub

    ''' <summary>
    ''' Like the email preview, but this one substitutes both §PW and §NA and enables the account
    ''' number input.
    ''' </summary>
    Private Sub btnSMSWeb_Click(sender As Object, e As EventArgs) Handles btnSMSWeb.Click
        FrmSMS.txtMsg.Tag = txtSMSWeb.Text
        FrmSMS.txtMsg.Text = txtSMSWeb.Text
        If FrmSMS.txtPw.Text <> "" Then
            FrmSMS.txtMsg.Text = FrmSMS.txtMsg.Text.Replace("§PW", FrmSMS.txtPw.Text)
        End If
        If FrmSMS.TxtNumAcc.Text <> "" Then
            FrmSMS.txtMsg.Text = FrmSMS.txtMsg.Text.Replace("§NA", FrmSMS.TxtNumAcc.Text)
        End If
        FrmSMS.TxtNumAcc.Enabled = True
        FrmSMS.lblNumAcc.Enabled = True

        FrmSMS.ShowDialog()

    End Sub

    Private Sub txtSMSEmail_TextChanged(sender As Object, e As EventArgs) Handles txtSMSEmail.TextChanged
        ' The label shows the text length plus 5 when §PW is present and plus 4 when §NA is
        ' present. For example, "Code §PW" counts as 8 + 5 = 13. Contains counts each placeholder
        ' only once, however often it appears.
        lblTotEmail.Text = txtSMSEmail.Text.Length + IIf(txtSMSEmail.Text.Contains("§PW"), 5, 0) + IIf(txtSMSEmail.Text.Contains("§NA"), 4, 0)
    End Sub

    Private Sub txtSMSWeb_TextChanged(sender As Object, e As EventArgs) Handles txtSMSWeb.TextChanged
        ' Same count as the email template, applied to the web template.
        lblTotWeb.Text = txtSMSWeb.Text.Length + IIf(txtSMSWeb.Text.Contains("§PW"), 5, 0) + IIf(txtSMSWeb.Text.Contains("§NA"), 4, 0)

    End Sub

    Private Sub ChkEmail_CheckedChanged(sender As Object, e As EventArgs) Handles ChkEmail.CheckedChanged

    End Sub
End Class
