<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmLABFtpEmailSettings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.txtFTPPassword = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtFTPUsername = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtFTPServer = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxtPdfFolder = New System.Windows.Forms.TextBox()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.DlgFolder = New System.Windows.Forms.FolderBrowserDialog()
        Me.btnFolder = New System.Windows.Forms.Button()
        Me.ChkDeleteFiles = New System.Windows.Forms.CheckBox()
        Me.TxtCN = New System.Windows.Forms.TextBox()
        Me.ChkSigned = New System.Windows.Forms.CheckBox()
        Me.TxtSigned = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.PanelSign = New System.Windows.Forms.Panel()
        Me.txtSignText = New System.Windows.Forms.TextBox()
        Me.chkSignText = New System.Windows.Forms.CheckBox()
        Me.TxtPIN = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.ChkSign = New System.Windows.Forms.CheckBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TabSettings = New System.Windows.Forms.TabControl()
        Me.Upload = New System.Windows.Forms.TabPage()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.txtAllegati = New System.Windows.Forms.TextBox()
        Me.btnAllegati = New System.Windows.Forms.Button()
        Me.chkSC = New System.Windows.Forms.CheckBox()
        Me.LblPIva = New System.Windows.Forms.Label()
        Me.txtPIva = New System.Windows.Forms.TextBox()
        Me.chkGosanital = New System.Windows.Forms.CheckBox()
        Me.Email = New System.Windows.Forms.TabPage()
        Me.TabEmail = New System.Windows.Forms.TabControl()
        Me.Notifica = New System.Windows.Forms.TabPage()
        Me.txtBody = New System.Windows.Forms.TextBox()
        Me.txtEmailObj = New System.Windows.Forms.TextBox()
        Me.Allegato = New System.Windows.Forms.TabPage()
        Me.txtBody2 = New System.Windows.Forms.TextBox()
        Me.TxtEmailObj2 = New System.Windows.Forms.TextBox()
        Me.chkSSL = New System.Windows.Forms.CheckBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.TxtUsername = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtPort = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtSmtp = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtEmailName = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtEmail = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtEmailPassword = New System.Windows.Forms.TextBox()
        Me.ChkEmail = New System.Windows.Forms.CheckBox()
        Me.PanelSign.SuspendLayout()
        Me.TabSettings.SuspendLayout()
        Me.Upload.SuspendLayout()
        Me.Email.SuspendLayout()
        Me.TabEmail.SuspendLayout()
        Me.Notifica.SuspendLayout()
        Me.Allegato.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtFTPPassword
        '
        Me.txtFTPPassword.Location = New System.Drawing.Point(423, 90)
        Me.txtFTPPassword.Name = "txtFTPPassword"
        Me.txtFTPPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtFTPPassword.Size = New System.Drawing.Size(96, 20)
        Me.txtFTPPassword.TabIndex = 11
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(360, 93)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(53, 13)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "Password"
        '
        'txtFTPUsername
        '
        Me.txtFTPUsername.Location = New System.Drawing.Point(174, 90)
        Me.txtFTPUsername.Name = "txtFTPUsername"
        Me.txtFTPUsername.Size = New System.Drawing.Size(169, 20)
        Me.txtFTPUsername.TabIndex = 9
        Me.txtFTPUsername.Tag = ""
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(113, 94)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(55, 13)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "Username"
        '
        'txtFTPServer
        '
        Me.txtFTPServer.Location = New System.Drawing.Point(159, 64)
        Me.txtFTPServer.Name = "txtFTPServer"
        Me.txtFTPServer.Size = New System.Drawing.Size(360, 20)
        Me.txtFTPServer.TabIndex = 7
        Me.txtFTPServer.Text = "ftp://ftp.reports.example/reports.example"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(22, 67)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(131, 13)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Destinazione (FTP Server)"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(22, 15)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(98, 13)
        Me.Label4.TabIndex = 12
        Me.Label4.Text = "Origine Referti PDF"
        '
        'TxtPdfFolder
        '
        Me.TxtPdfFolder.Location = New System.Drawing.Point(126, 12)
        Me.TxtPdfFolder.Name = "TxtPdfFolder"
        Me.TxtPdfFolder.Size = New System.Drawing.Size(364, 20)
        Me.TxtPdfFolder.TabIndex = 13
        Me.TxtPdfFolder.Text = "C:\LABNETW\RefertiPDF"
        '
        'btnOk
        '
        Me.btnOk.Location = New System.Drawing.Point(362, 415)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(95, 29)
        Me.btnOk.TabIndex = 14
        Me.btnOk.Text = "Ok"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(463, 415)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(95, 29)
        Me.btnCancel.TabIndex = 15
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnFolder
        '
        Me.btnFolder.AccessibleDescription = "Impostazioni Server"
        Me.btnFolder.Location = New System.Drawing.Point(496, 12)
        Me.btnFolder.Name = "btnFolder"
        Me.btnFolder.Size = New System.Drawing.Size(23, 20)
        Me.btnFolder.TabIndex = 16
        Me.btnFolder.Text = "..."
        Me.btnFolder.UseVisualStyleBackColor = True
        '
        'ChkDeleteFiles
        '
        Me.ChkDeleteFiles.AutoSize = True
        Me.ChkDeleteFiles.Checked = True
        Me.ChkDeleteFiles.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkDeleteFiles.Location = New System.Drawing.Point(25, 151)
        Me.ChkDeleteFiles.Name = "ChkDeleteFiles"
        Me.ChkDeleteFiles.Size = New System.Drawing.Size(157, 17)
        Me.ChkDeleteFiles.TabIndex = 17
        Me.ChkDeleteFiles.Text = "Cancella files dopo l'upload "
        Me.ChkDeleteFiles.UseVisualStyleBackColor = True
        '
        'TxtCN
        '
        Me.TxtCN.Location = New System.Drawing.Point(19, 29)
        Me.TxtCN.Name = "TxtCN"
        Me.TxtCN.Size = New System.Drawing.Size(350, 20)
        Me.TxtCN.TabIndex = 19
        Me.TxtCN.Tag = ""
        '
        'ChkSigned
        '
        Me.ChkSigned.AutoSize = True
        Me.ChkSigned.Location = New System.Drawing.Point(165, 187)
        Me.ChkSigned.Name = "ChkSigned"
        Me.ChkSigned.Size = New System.Drawing.Size(166, 17)
        Me.ChkSigned.TabIndex = 20
        Me.ChkSigned.Text = "Upload / Email solo pdf firmati"
        Me.ChkSigned.UseVisualStyleBackColor = True
        '
        'TxtSigned
        '
        Me.TxtSigned.Location = New System.Drawing.Point(427, 184)
        Me.TxtSigned.Name = "TxtSigned"
        Me.TxtSigned.Size = New System.Drawing.Size(93, 20)
        Me.TxtSigned.TabIndex = 21
        Me.TxtSigned.Tag = ""
        Me.TxtSigned.Text = "-signed"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(60, 419)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(81, 26)
        Me.Button1.TabIndex = 22
        Me.Button1.Text = "Test XML"
        Me.Button1.UseVisualStyleBackColor = True
        Me.Button1.Visible = False
        '
        'PanelSign
        '
        Me.PanelSign.BackColor = System.Drawing.SystemColors.Control
        Me.PanelSign.Controls.Add(Me.txtSignText)
        Me.PanelSign.Controls.Add(Me.chkSignText)
        Me.PanelSign.Controls.Add(Me.TxtPIN)
        Me.PanelSign.Controls.Add(Me.Label6)
        Me.PanelSign.Controls.Add(Me.Label5)
        Me.PanelSign.Controls.Add(Me.TxtCN)
        Me.PanelSign.Enabled = False
        Me.PanelSign.Location = New System.Drawing.Point(24, 211)
        Me.PanelSign.Name = "PanelSign"
        Me.PanelSign.Size = New System.Drawing.Size(496, 139)
        Me.PanelSign.TabIndex = 24
        '
        'txtSignText
        '
        Me.txtSignText.Location = New System.Drawing.Point(20, 78)
        Me.txtSignText.Multiline = True
        Me.txtSignText.Name = "txtSignText"
        Me.txtSignText.Size = New System.Drawing.Size(456, 44)
        Me.txtSignText.TabIndex = 25
        Me.txtSignText.Tag = ""
        Me.txtSignText.Text = "Documento firmato elettronicamente dal dott.  "
        '
        'chkSignText
        '
        Me.chkSignText.AutoSize = True
        Me.chkSignText.Location = New System.Drawing.Point(23, 55)
        Me.chkSignText.Name = "chkSignText"
        Me.chkSignText.Size = New System.Drawing.Size(176, 17)
        Me.chkSignText.TabIndex = 24
        Me.chkSignText.Text = "Apponi testo di firma elettronica:"
        Me.chkSignText.UseVisualStyleBackColor = True
        '
        'TxtPIN
        '
        Me.TxtPIN.Location = New System.Drawing.Point(385, 29)
        Me.TxtPIN.Name = "TxtPIN"
        Me.TxtPIN.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TxtPIN.Size = New System.Drawing.Size(91, 20)
        Me.TxtPIN.TabIndex = 22
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(382, 13)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(25, 13)
        Me.Label6.TabIndex = 21
        Me.Label6.Text = "PIN"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(20, 13)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(103, 13)
        Me.Label5.TabIndex = 20
        Me.Label5.Text = "CN Firma Elettronica"
        '
        'ChkSign
        '
        Me.ChkSign.AutoSize = True
        Me.ChkSign.Location = New System.Drawing.Point(25, 188)
        Me.ChkSign.Name = "ChkSign"
        Me.ChkSign.Size = New System.Drawing.Size(135, 17)
        Me.ChkSign.TabIndex = 23
        Me.ChkSign.Text = "Abilita Firma Elettronica"
        Me.ChkSign.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(335, 188)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(90, 13)
        Me.Label7.TabIndex = 25
        Me.Label7.Text = "Suffisso file firmati"
        '
        'TabSettings
        '
        Me.TabSettings.Controls.Add(Me.Upload)
        Me.TabSettings.Controls.Add(Me.Email)
        Me.TabSettings.Location = New System.Drawing.Point(12, 12)
        Me.TabSettings.Name = "TabSettings"
        Me.TabSettings.SelectedIndex = 0
        Me.TabSettings.Size = New System.Drawing.Size(550, 382)
        Me.TabSettings.TabIndex = 26
        '
        'Upload
        '
        Me.Upload.Controls.Add(Me.Label16)
        Me.Upload.Controls.Add(Me.txtAllegati)
        Me.Upload.Controls.Add(Me.btnAllegati)
        Me.Upload.Controls.Add(Me.chkSC)
        Me.Upload.Controls.Add(Me.LblPIva)
        Me.Upload.Controls.Add(Me.txtPIva)
        Me.Upload.Controls.Add(Me.chkGosanital)
        Me.Upload.Controls.Add(Me.Label4)
        Me.Upload.Controls.Add(Me.Label7)
        Me.Upload.Controls.Add(Me.Label1)
        Me.Upload.Controls.Add(Me.ChkSign)
        Me.Upload.Controls.Add(Me.txtFTPServer)
        Me.Upload.Controls.Add(Me.PanelSign)
        Me.Upload.Controls.Add(Me.Label2)
        Me.Upload.Controls.Add(Me.txtFTPUsername)
        Me.Upload.Controls.Add(Me.Label3)
        Me.Upload.Controls.Add(Me.TxtSigned)
        Me.Upload.Controls.Add(Me.txtFTPPassword)
        Me.Upload.Controls.Add(Me.ChkSigned)
        Me.Upload.Controls.Add(Me.TxtPdfFolder)
        Me.Upload.Controls.Add(Me.ChkDeleteFiles)
        Me.Upload.Controls.Add(Me.btnFolder)
        Me.Upload.Location = New System.Drawing.Point(4, 22)
        Me.Upload.Name = "Upload"
        Me.Upload.Padding = New System.Windows.Forms.Padding(3)
        Me.Upload.Size = New System.Drawing.Size(542, 356)
        Me.Upload.TabIndex = 0
        Me.Upload.Text = "Upload"
        Me.Upload.UseVisualStyleBackColor = True
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(22, 41)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(101, 13)
        Me.Label16.TabIndex = 30
        Me.Label16.Text = "Origine Allegati PDF"
        '
        'txtAllegati
        '
        Me.txtAllegati.Location = New System.Drawing.Point(126, 38)
        Me.txtAllegati.Name = "txtAllegati"
        Me.txtAllegati.Size = New System.Drawing.Size(364, 20)
        Me.txtAllegati.TabIndex = 31
        Me.txtAllegati.Text = "C:\LABNETW\RefertiPDF"
        '
        'btnAllegati
        '
        Me.btnAllegati.AccessibleDescription = "Impostazioni Server"
        Me.btnAllegati.Location = New System.Drawing.Point(496, 38)
        Me.btnAllegati.Name = "btnAllegati"
        Me.btnAllegati.Size = New System.Drawing.Size(23, 20)
        Me.btnAllegati.TabIndex = 32
        Me.btnAllegati.Text = "..."
        Me.btnAllegati.UseVisualStyleBackColor = True
        '
        'chkSC
        '
        Me.chkSC.AutoSize = True
        Me.chkSC.Location = New System.Drawing.Point(261, 151)
        Me.chkSC.Name = "chkSC"
        Me.chkSC.Size = New System.Drawing.Size(259, 17)
        Me.chkSC.TabIndex = 29
        Me.chkSC.Text = "Applica convenzioni per  Strutture Convenzionate"
        Me.chkSC.UseVisualStyleBackColor = True
        '
        'LblPIva
        '
        Me.LblPIva.AutoSize = True
        Me.LblPIva.Location = New System.Drawing.Point(278, 117)
        Me.LblPIva.Name = "LblPIva"
        Me.LblPIva.Size = New System.Drawing.Size(80, 13)
        Me.LblPIva.TabIndex = 28
        Me.LblPIva.Text = "P. IVA Struttura"
        '
        'txtPIva
        '
        Me.txtPIva.Location = New System.Drawing.Point(364, 116)
        Me.txtPIva.Name = "txtPIva"
        Me.txtPIva.Size = New System.Drawing.Size(156, 20)
        Me.txtPIva.TabIndex = 27
        Me.txtPIva.Tag = ""
        '
        'chkGosanital
        '
        Me.chkGosanital.AutoSize = True
        Me.chkGosanital.Location = New System.Drawing.Point(147, 116)
        Me.chkGosanital.Name = "chkGosanital"
        Me.chkGosanital.Size = New System.Drawing.Size(123, 17)
        Me.chkGosanital.TabIndex = 26
        Me.chkGosanital.Text = "Upload su GoSanital"
        Me.chkGosanital.UseVisualStyleBackColor = True
        '
        'Email
        '
        Me.Email.Controls.Add(Me.TabEmail)
        Me.Email.Controls.Add(Me.chkSSL)
        Me.Email.Controls.Add(Me.Label15)
        Me.Email.Controls.Add(Me.TxtUsername)
        Me.Email.Controls.Add(Me.Label14)
        Me.Email.Controls.Add(Me.Label13)
        Me.Email.Controls.Add(Me.Label12)
        Me.Email.Controls.Add(Me.txtPort)
        Me.Email.Controls.Add(Me.Label11)
        Me.Email.Controls.Add(Me.txtSmtp)
        Me.Email.Controls.Add(Me.Label8)
        Me.Email.Controls.Add(Me.txtEmailName)
        Me.Email.Controls.Add(Me.Label9)
        Me.Email.Controls.Add(Me.txtEmail)
        Me.Email.Controls.Add(Me.Label10)
        Me.Email.Controls.Add(Me.txtEmailPassword)
        Me.Email.Controls.Add(Me.ChkEmail)
        Me.Email.Location = New System.Drawing.Point(4, 22)
        Me.Email.Name = "Email"
        Me.Email.Padding = New System.Windows.Forms.Padding(3)
        Me.Email.Size = New System.Drawing.Size(542, 356)
        Me.Email.TabIndex = 1
        Me.Email.Text = "Email"
        Me.Email.UseVisualStyleBackColor = True
        '
        'TabEmail
        '
        Me.TabEmail.Controls.Add(Me.Notifica)
        Me.TabEmail.Controls.Add(Me.Allegato)
        Me.TabEmail.Location = New System.Drawing.Point(70, 132)
        Me.TabEmail.Name = "TabEmail"
        Me.TabEmail.SelectedIndex = 0
        Me.TabEmail.Size = New System.Drawing.Size(452, 202)
        Me.TabEmail.TabIndex = 29
        '
        'Notifica
        '
        Me.Notifica.Controls.Add(Me.txtBody)
        Me.Notifica.Controls.Add(Me.txtEmailObj)
        Me.Notifica.Location = New System.Drawing.Point(4, 22)
        Me.Notifica.Name = "Notifica"
        Me.Notifica.Padding = New System.Windows.Forms.Padding(3)
        Me.Notifica.Size = New System.Drawing.Size(444, 176)
        Me.Notifica.TabIndex = 0
        Me.Notifica.Text = "Notifica"
        Me.Notifica.UseVisualStyleBackColor = True
        '
        'txtBody
        '
        Me.txtBody.Location = New System.Drawing.Point(9, 36)
        Me.txtBody.Multiline = True
        Me.txtBody.Name = "txtBody"
        Me.txtBody.Size = New System.Drawing.Size(415, 134)
        Me.txtBody.TabIndex = 23
        Me.txtBody.Tag = ""
        '
        'txtEmailObj
        '
        Me.txtEmailObj.Location = New System.Drawing.Point(9, 10)
        Me.txtEmailObj.Name = "txtEmailObj"
        Me.txtEmailObj.Size = New System.Drawing.Size(415, 20)
        Me.txtEmailObj.TabIndex = 25
        Me.txtEmailObj.Tag = ""
        '
        'Allegato
        '
        Me.Allegato.Controls.Add(Me.txtBody2)
        Me.Allegato.Controls.Add(Me.TxtEmailObj2)
        Me.Allegato.Location = New System.Drawing.Point(4, 22)
        Me.Allegato.Name = "Allegato"
        Me.Allegato.Padding = New System.Windows.Forms.Padding(3)
        Me.Allegato.Size = New System.Drawing.Size(444, 176)
        Me.Allegato.TabIndex = 1
        Me.Allegato.Text = "Referto Allegato"
        Me.Allegato.UseVisualStyleBackColor = True
        '
        'txtBody2
        '
        Me.txtBody2.Location = New System.Drawing.Point(9, 36)
        Me.txtBody2.Multiline = True
        Me.txtBody2.Name = "txtBody2"
        Me.txtBody2.Size = New System.Drawing.Size(418, 134)
        Me.txtBody2.TabIndex = 26
        Me.txtBody2.Tag = ""
        '
        'TxtEmailObj2
        '
        Me.TxtEmailObj2.Location = New System.Drawing.Point(9, 10)
        Me.TxtEmailObj2.Name = "TxtEmailObj2"
        Me.TxtEmailObj2.Size = New System.Drawing.Size(418, 20)
        Me.TxtEmailObj2.TabIndex = 27
        Me.TxtEmailObj2.Tag = ""
        '
        'chkSSL
        '
        Me.chkSSL.AutoSize = True
        Me.chkSSL.Location = New System.Drawing.Point(476, 67)
        Me.chkSSL.Name = "chkSSL"
        Me.chkSSL.Size = New System.Drawing.Size(46, 17)
        Me.chkSSL.TabIndex = 28
        Me.chkSSL.Text = "SSL"
        Me.chkSSL.UseVisualStyleBackColor = True
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(342, 14)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(55, 13)
        Me.Label15.TabIndex = 26
        Me.Label15.Text = "Username"
        '
        'TxtUsername
        '
        Me.TxtUsername.Location = New System.Drawing.Point(403, 15)
        Me.TxtUsername.Name = "TxtUsername"
        Me.TxtUsername.Size = New System.Drawing.Size(119, 20)
        Me.TxtUsername.TabIndex = 27
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(13, 164)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(45, 13)
        Me.Label14.TabIndex = 24
        Me.Label14.Text = "Oggetto"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(13, 190)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(34, 13)
        Me.Label13.TabIndex = 22
        Me.Label13.Text = "Testo"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(353, 70)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(46, 13)
        Me.Label12.TabIndex = 20
        Me.Label12.Text = "N. Porta"
        '
        'txtPort
        '
        Me.txtPort.Location = New System.Drawing.Point(405, 67)
        Me.txtPort.Name = "txtPort"
        Me.txtPort.Size = New System.Drawing.Size(49, 20)
        Me.txtPort.TabIndex = 21
        Me.txtPort.Tag = ""
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(13, 70)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(77, 13)
        Me.Label11.TabIndex = 18
        Me.Label11.Text = "Server (SMTP)"
        '
        'txtSmtp
        '
        Me.txtSmtp.Location = New System.Drawing.Point(106, 67)
        Me.txtSmtp.Name = "txtSmtp"
        Me.txtSmtp.Size = New System.Drawing.Size(230, 20)
        Me.txtSmtp.TabIndex = 19
        Me.txtSmtp.Tag = ""
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(13, 44)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(76, 13)
        Me.Label8.TabIndex = 16
        Me.Label8.Text = "Nome Mittente"
        '
        'txtEmailName
        '
        Me.txtEmailName.Location = New System.Drawing.Point(106, 41)
        Me.txtEmailName.Name = "txtEmailName"
        Me.txtEmailName.Size = New System.Drawing.Size(230, 20)
        Me.txtEmailName.TabIndex = 17
        Me.txtEmailName.Tag = ""
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(13, 18)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(86, 13)
        Me.Label9.TabIndex = 12
        Me.Label9.Text = "Indirizzo Mittente"
        '
        'txtEmail
        '
        Me.txtEmail.Location = New System.Drawing.Point(106, 15)
        Me.txtEmail.Name = "txtEmail"
        Me.txtEmail.Size = New System.Drawing.Size(230, 20)
        Me.txtEmail.TabIndex = 13
        Me.txtEmail.Tag = ""
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(342, 44)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(53, 13)
        Me.Label10.TabIndex = 14
        Me.Label10.Text = "Password"
        '
        'txtEmailPassword
        '
        Me.txtEmailPassword.Location = New System.Drawing.Point(405, 41)
        Me.txtEmailPassword.Name = "txtEmailPassword"
        Me.txtEmailPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtEmailPassword.Size = New System.Drawing.Size(117, 20)
        Me.txtEmailPassword.TabIndex = 15
        '
        'ChkEmail
        '
        Me.ChkEmail.AutoSize = True
        Me.ChkEmail.Location = New System.Drawing.Point(106, 98)
        Me.ChkEmail.Name = "ChkEmail"
        Me.ChkEmail.Size = New System.Drawing.Size(149, 17)
        Me.ChkEmail.TabIndex = 1
        Me.ChkEmail.Text = "Attiva invio notifiche Email"
        Me.ChkEmail.UseVisualStyleBackColor = True
        '
        'FrmLABFtpEmailSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(580, 456)
        Me.Controls.Add(Me.TabSettings)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmSettings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Settings"
        Me.PanelSign.ResumeLayout(False)
        Me.PanelSign.PerformLayout()
        Me.TabSettings.ResumeLayout(False)
        Me.Upload.ResumeLayout(False)
        Me.Upload.PerformLayout()
        Me.Email.ResumeLayout(False)
        Me.Email.PerformLayout()
        Me.TabEmail.ResumeLayout(False)
        Me.Notifica.ResumeLayout(False)
        Me.Notifica.PerformLayout()
        Me.Allegato.ResumeLayout(False)
        Me.Allegato.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents txtFTPPassword As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtFTPUsername As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtFTPServer As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TxtPdfFolder As System.Windows.Forms.TextBox
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents DlgFolder As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents btnFolder As System.Windows.Forms.Button
    Friend WithEvents ChkDeleteFiles As System.Windows.Forms.CheckBox
    Friend WithEvents TxtCN As System.Windows.Forms.TextBox
    Friend WithEvents ChkSigned As System.Windows.Forms.CheckBox
    Friend WithEvents TxtSigned As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents PanelSign As System.Windows.Forms.Panel
    Friend WithEvents TxtPIN As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents ChkSign As System.Windows.Forms.CheckBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TabSettings As System.Windows.Forms.TabControl
    Friend WithEvents Upload As System.Windows.Forms.TabPage
    Friend WithEvents Email As System.Windows.Forms.TabPage
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtBody As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtPort As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtSmtp As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtEmailName As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtEmail As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtEmailPassword As System.Windows.Forms.TextBox
    Friend WithEvents ChkEmail As System.Windows.Forms.CheckBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents txtEmailObj As System.Windows.Forms.TextBox
    Friend WithEvents chkSSL As System.Windows.Forms.CheckBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents TxtUsername As System.Windows.Forms.TextBox
    Friend WithEvents TabEmail As System.Windows.Forms.TabControl
    Friend WithEvents Notifica As System.Windows.Forms.TabPage
    Friend WithEvents Allegato As System.Windows.Forms.TabPage
    Friend WithEvents txtBody2 As System.Windows.Forms.TextBox
    Friend WithEvents TxtEmailObj2 As System.Windows.Forms.TextBox
    Friend WithEvents LblPIva As System.Windows.Forms.Label
    Friend WithEvents txtPIva As System.Windows.Forms.TextBox
    Friend WithEvents chkGosanital As System.Windows.Forms.CheckBox
    Friend WithEvents chkSC As System.Windows.Forms.CheckBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents txtAllegati As System.Windows.Forms.TextBox
    Friend WithEvents btnAllegati As System.Windows.Forms.Button
    Friend WithEvents txtSignText As System.Windows.Forms.TextBox
    Friend WithEvents chkSignText As System.Windows.Forms.CheckBox
End Class
