' A settings dialog that edits configuration fields held on the owning FrmLABFtpEmail instance.
' Load copies those fields into the controls, and OK copies them back. OK also updates the main
' form's email checkbox and writes every field to MainForm.IniFileName as an XML document built by
' xConfig, with the FTP password, email password and PIN passed through MainForm.EncryptData.
' MainForm must be assigned before the form is shown, because Load and OK both dereference it.
Imports System.Xml
Imports System.Xml.Linq
Imports System.Security.Cryptography
Public Class FrmLABFtpEmailSettings
    Dim pdfPassword As String
    ''' <summary>
    ''' Set by the caller before Show; every handler here reads and writes settings through this
    ''' reference rather than keeping its own copy.
    ''' </summary>
    Public MainForm As FrmLABFtpEmail


    ''' <summary>
    ''' Close ends the dialog and keeps this instance alive. Load does not run again when it is
    ''' shown again, so edits left before Cancel stay in the controls.
    ''' </summary>
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Values must reach MainForm before xConfig runs, because xConfig reads MainForm's fields and
    ''' not the controls.
    ''' </summary>
    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        Dim xmlDoc As XmlDocument
        Dim Doc As System.Xml.Linq.XDocument 'xml
        With MainForm
            .flagSignText = chkSignText.Checked
            .signText = txtSignText.Text
            .flagSC = chkSC.Checked
            .FtpServerName = txtFTPServer.Text
            .FtpUsername = txtFTPUsername.Text
            .FtpPassword = txtFTPPassword.Text
            .PdfPath = TxtPdfFolder.Text
            .PathAllegati = txtAllegati.Text
            .UploadSigned = ChkSigned.Checked
            .SignedString = TxtSigned.Text
            .DeleteFiles = ChkDeleteFiles.Checked
            .DigitalSign = ChkSign.Checked
            .CName = TxtCN.Text
            .PIN = TxtPIN.Text
            .emailEnabled = ChkEmail.Checked
            ' Mirrors the dialog's choice onto the main form's own checkbox, so the main window
            ' reflects it immediately.
            .ChkEmail.Checked = ChkEmail.Checked
            .smtpServerName = txtSmtp.Text
            .smtpPort = txtPort.Text
            .smtpSSL = chkSSL.Checked
            .emailSender = txtEmail.Text
            .emailSenderName = txtEmailName.Text
            .emailUsername = TxtUsername.Text
            .emailPassword = txtEmailPassword.Text
            .emailObject = txtEmailObj.Text
            .emailBody = txtBody.Text
            .emailObject2 = TxtEmailObj2.Text
            .emailBody2 = txtBody2.Text
            .goSanital = chkGosanital.Checked
            ' With goSanital on, the main form's email checkbox is cleared and locked.
            ' emailEnabled still keeps the dialog's value, so only the checkbox is changed.
            If .goSanital Then
                .ChkEmail.Checked = False
                .ChkEmail.Enabled = False
            Else
                .ChkEmail.Enabled = True
            End If

            .pIva = txtPIva.Text

        End With

        ' ToString on an XDocument emits no XML declaration. A UTF-8 declaration is therefore
        ' prepended, and the text is re-parsed into an XmlDocument whose Save writes the file.
        xmlDoc = New XmlDocument
        Doc = New System.Xml.Linq.XDocument
        Doc.Add(xConfig())
        xmlDoc.LoadXml("<?xml version='1.0' encoding='UTF-8'?>" & Doc.ToString)
        xmlDoc.Save(MainForm.IniFileName)

        Me.Close()
    End Sub

    ''' <summary>
    ''' One handler serves both folder buttons and picks the target box by the late-bound
    ''' sender.name.
    ''' </summary>
    Private Sub btnFolder_Click(sender As Object, e As EventArgs) Handles btnFolder.Click, btnAllegati.Click
        ' Any runtime error in this handler moves on to the next statement instead of raising.
        On Error Resume Next
        Select Case sender.name
            Case "btnFolder"
                DlgFolder.SelectedPath = TxtPdfFolder.Text
            Case "btnAllegati"
                DlgFolder.SelectedPath = txtAllegati.Text
        End Select

        DlgFolder.ShowDialog()

        ' Cancelling the dialog leaves SelectedPath at its preset, so the box is rewritten with
        ' its own value. For example, with a preset of "D:\pdf", Cancel writes "D:\pdf" back; with
        ' an empty preset, nothing changes.
        If DlgFolder.SelectedPath <> "" Then
            Select Case sender.name
                Case "btnFolder"
                    TxtPdfFolder.Text = DlgFolder.SelectedPath
                Case "btnAllegati"
                    txtAllegati.Text = DlgFolder.SelectedPath
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Builds the Settings tree in three groups: Ftp, CNS and Email. GoSanital and PartIVA sit
    ''' under Ftp, and FlagText and SignText sit under CNS, so any reader of this file must look for
    ''' them there. UploadList is not edited by this dialog; it is written from whatever MainForm
    ''' currently holds. Booleans go through XElement's content conversion, which yields lowercase
    ''' true or false.
    ''' </summary>
    Function xConfig() As XElement
        With MainForm
            Return <Settings>
                       <Ftp>
                           <ServerName><%= .FtpServerName %></ServerName>
                           <Username><%= .FtpUsername %></Username>
                           <Password><%= MainForm.EncryptData(.FtpPassword) %></Password>
                           <PdfPath><%= .PdfPath %></PdfPath>
                           <PathAllegati><%= .PathAllegati %></PathAllegati>
                           <UploadSigned><%= .UploadSigned %></UploadSigned>
                           <SignedString><%= .SignedString %></SignedString>
                           <DeleteFiles><%= .DeleteFiles %></DeleteFiles>
                           <UploadList><%= .UploadList %></UploadList>
                           <FlagSC><%= .flagSC %></FlagSC>
                           <DigitalSign><%= .DigitalSign %></DigitalSign>
                           <GoSanital><%= .goSanital %></GoSanital>
                           <PartIVA><%= .pIva %></PartIVA>
                       </Ftp>
                       <CNS>
                           <CName><%= .CName %></CName>
                           <PIN><%= MainForm.EncryptData(.PIN) %></PIN>
                           <FlagText><%= .flagSignText %></FlagText>
                           <SignText><%= .signText %></SignText>
                       </CNS>
                       <Email>
                           <EmailEnabled><%= .emailEnabled %></EmailEnabled>
                           <SmtpServer><%= .smtpServerName %></SmtpServer>
                           <SmtpPort><%= .smtpPort %></SmtpPort>
                           <SmtpSSL><%= .smtpSSL %></SmtpSSL>
                           <EmailSender><%= .emailSender %></EmailSender>
                           <EmailUsername><%= .emailUsername %></EmailUsername>
                           <EmailPassword><%= MainForm.EncryptData(.emailPassword) %></EmailPassword>
                           <EmailSenderName><%= .emailSenderName %></EmailSenderName>
                           <EmailObject><%= .emailObject %></EmailObject>
                           <EmailBody><%= .emailBody %></EmailBody>
                           <EmailObject2><%= .emailObject2 %></EmailObject2>
                           <EmailBody2><%= .emailBody2 %></EmailBody2>
                       </Email>
                   </Settings>

        End With
    End Function

    ''' <summary>
    ''' Load runs once per instance. Password and PIN boxes show the values MainForm holds, which
    ''' are the inputs later handed to EncryptData.
    ''' </summary>
    Private Sub FrmLABFtpEmailSettings_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        With MainForm
            txtFTPServer.Text = .FtpServerName
            txtFTPUsername.Text = .FtpUsername
            txtFTPPassword.Text = .FtpPassword
            TxtPdfFolder.Text = .PdfPath
            TxtSigned.Text = .SignedString
            txtAllegati.Text = .PathAllegati
            ChkSigned.Checked = .UploadSigned
            ChkDeleteFiles.Checked = .DeleteFiles
            chkSC.Checked = .flagSC
            ChkSign.Checked = .DigitalSign
            TxtCN.Text = .CName
            TxtPIN.Text = .PIN
            chkSignText.Checked = .flagSignText
            txtSignText.Text = .signText
            ChkEmail.Checked = .emailEnabled
            txtEmail.Text = .emailSender
            TxtUsername.Text = .emailUsername
            txtEmailPassword.Text = .emailPassword
            txtEmailName.Text = .emailSenderName
            txtSmtp.Text = .smtpServerName
            txtPort.Text = .smtpPort
            chkSSL.Checked = .smtpSSL
            txtEmailObj.Text = .emailObject
            txtBody.Text = .emailBody
            TxtEmailObj2.Text = .emailObject2
            txtBody2.Text = .emailBody2
            chkGosanital.Checked = .goSanital
            txtPIva.Text = .pIva
        End With
    End Sub

    Private Sub txtFTPPassword_TextChanged(sender As Object, e As EventArgs) Handles txtFTPPassword.TextChanged

    End Sub

    Private Sub Label3_Click(sender As Object, e As EventArgs) Handles Label3.Click

    End Sub



    Private Sub ChkSigned_CheckedChanged(sender As Object, e As EventArgs) Handles ChkSigned.CheckedChanged

    End Sub

    ''' <summary>
    ''' Loads a fixed response file. On a load error it shows the message and returns. Otherwise it
    ''' walks the children of each SANITA:incarico element, matching on the prefixed Name, so the
    ''' same elements under a different prefix do not match.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim doc As New XmlDocument
        Try
            doc.Load("c:\Temp\xmlresponse0.xml")
        Catch ex As Exception
            MsgBox(ex.Message)
            Return
        End Try

        For Each el As XmlNode In doc.GetElementsByTagName("SANITA:incarico")
            For Each n As XmlNode In el
                Select Case n.Name
                    Case "SANITA:codAmministrazione"

                    Case "SANITA:codRuoloIstituzionale"

                End Select

            Next
        Next
    End Sub


    ''' <summary>
    ''' The panel follows the checkbox. When Load assigns ChkSign.Checked a value equal to the
    ''' designer default, this event does not fire, and the panel keeps its designer Enabled state.
    ''' </summary>
    Private Sub ChkSign_CheckedChanged(sender As Object, e As EventArgs) Handles ChkSign.CheckedChanged
        PanelSign.Enabled = ChkSign.Checked
    End Sub

    Private Sub txtFTPUsername_TextChanged(sender As Object, e As EventArgs) Handles txtFTPUsername.TextChanged

    End Sub

    Private Sub Label2_Click(sender As Object, e As EventArgs) Handles Label2.Click

    End Sub


    Private Sub btnAllegati_Click(sender As Object, e As EventArgs) Handles btnAllegati.Click

    End Sub
End Class
