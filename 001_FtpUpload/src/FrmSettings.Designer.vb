<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSettings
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
        Me.chkDeleteAfterEmail = New System.Windows.Forms.CheckBox()
        Me.chkNoUpload = New System.Windows.Forms.CheckBox()
        Me.ChkArch = New System.Windows.Forms.CheckBox()
        Me.txtPathArch = New System.Windows.Forms.TextBox()
        Me.btnArch = New System.Windows.Forms.Button()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.txtAllegati = New System.Windows.Forms.TextBox()
        Me.btnAllegati = New System.Windows.Forms.Button()
        Me.chkSC = New System.Windows.Forms.CheckBox()
        Me.Email = New System.Windows.Forms.TabPage()
        Me.chkEmailNoPw = New System.Windows.Forms.CheckBox()
        Me.txtTimeout = New System.Windows.Forms.TextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.txtCCN = New System.Windows.Forms.TextBox()
        Me.txtCC = New System.Windows.Forms.TextBox()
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
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.lblTotWeb = New System.Windows.Forms.Label()
        Me.lblTotEmail = New System.Windows.Forms.Label()
        Me.btnSMSWeb = New System.Windows.Forms.Button()
        Me.btnSMSEmail = New System.Windows.Forms.Button()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.txtSMSWeb = New System.Windows.Forms.TextBox()
        Me.cbxService = New System.Windows.Forms.ComboBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.txtSender = New System.Windows.Forms.TextBox()
        Me.lblSMS = New System.Windows.Forms.Label()
        Me.btnSMS = New System.Windows.Forms.Button()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.txtSMSEmail = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.txtSmsUser = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.txtSmsPassword = New System.Windows.Forms.TextBox()
        Me.btnCredit = New System.Windows.Forms.Button()
        Me.txtId = New System.Windows.Forms.TextBox()
        Me.btnTestStatus = New System.Windows.Forms.Button()
        Me.btnTest = New System.Windows.Forms.Button()
        Me.Verifica = New System.Windows.Forms.TabPage()
        Me.TxtBody3 = New System.Windows.Forms.TextBox()
        Me.TxtEmailObj3 = New System.Windows.Forms.TextBox()
        Me.PanelSign.SuspendLayout()
        Me.TabSettings.SuspendLayout()
        Me.Upload.SuspendLayout()
        Me.Email.SuspendLayout()
        Me.TabEmail.SuspendLayout()
        Me.Notifica.SuspendLayout()
        Me.Allegato.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.Verifica.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtFTPPassword
        '
        Me.txtFTPPassword.Location = New System.Drawing.Point(423, 90)
        Me.txtFTPPassword.Name = "txtFTPPassword"
        Me.txtFTPPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtFTPPassword.Size = New System.Drawing.Size(96, 20)
        Me.txtFTPPassword.TabIndex = 6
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
        Me.txtFTPUsername.TabIndex = 5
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
        Me.txtFTPServer.TabIndex = 4
        Me.txtFTPServer.Text = "ftp://ftp.server.example/referti"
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
        Me.TxtPdfFolder.TabIndex = 0
        Me.TxtPdfFolder.Text = "C:\LABNETW\RefertiPDF"
        '
        'btnOk
        '
        Me.btnOk.Location = New System.Drawing.Point(362, 431)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(95, 29)
        Me.btnOk.TabIndex = 14
        Me.btnOk.Text = "Ok"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(463, 431)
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
        Me.btnFolder.TabIndex = 1
        Me.btnFolder.Text = "..."
        Me.btnFolder.UseVisualStyleBackColor = True
        '
        'ChkDeleteFiles
        '
        Me.ChkDeleteFiles.AutoSize = True
        Me.ChkDeleteFiles.Checked = True
        Me.ChkDeleteFiles.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkDeleteFiles.Location = New System.Drawing.Point(25, 116)
        Me.ChkDeleteFiles.Name = "ChkDeleteFiles"
        Me.ChkDeleteFiles.Size = New System.Drawing.Size(152, 17)
        Me.ChkDeleteFiles.TabIndex = 10
        Me.ChkDeleteFiles.Text = "Cancella files dopo Upload"
        Me.ChkDeleteFiles.UseVisualStyleBackColor = True
        '
        'TxtCN
        '
        Me.TxtCN.Location = New System.Drawing.Point(19, 29)
        Me.TxtCN.Name = "TxtCN"
        Me.TxtCN.Size = New System.Drawing.Size(350, 20)
        Me.TxtCN.TabIndex = 18
        Me.TxtCN.Tag = ""
        '
        'ChkSigned
        '
        Me.ChkSigned.AutoSize = True
        Me.ChkSigned.Location = New System.Drawing.Point(165, 202)
        Me.ChkSigned.Name = "ChkSigned"
        Me.ChkSigned.Size = New System.Drawing.Size(166, 17)
        Me.ChkSigned.TabIndex = 16
        Me.ChkSigned.Text = "Upload / Email solo pdf firmati"
        Me.ChkSigned.UseVisualStyleBackColor = True
        '
        'TxtSigned
        '
        Me.TxtSigned.Location = New System.Drawing.Point(427, 199)
        Me.TxtSigned.Name = "TxtSigned"
        Me.TxtSigned.Size = New System.Drawing.Size(93, 20)
        Me.TxtSigned.TabIndex = 17
        Me.TxtSigned.Tag = ""
        Me.TxtSigned.Text = "-signed"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(55, 434)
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
        Me.PanelSign.Location = New System.Drawing.Point(24, 226)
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
        Me.txtSignText.TabIndex = 21
        Me.txtSignText.Tag = ""
        Me.txtSignText.Text = "Documento firmato elettronicamente dal dott.  "
        '
        'chkSignText
        '
        Me.chkSignText.AutoSize = True
        Me.chkSignText.Location = New System.Drawing.Point(23, 55)
        Me.chkSignText.Name = "chkSignText"
        Me.chkSignText.Size = New System.Drawing.Size(176, 17)
        Me.chkSignText.TabIndex = 20
        Me.chkSignText.Text = "Apponi testo di firma elettronica:"
        Me.chkSignText.UseVisualStyleBackColor = True
        '
        'TxtPIN
        '
        Me.TxtPIN.Location = New System.Drawing.Point(385, 29)
        Me.TxtPIN.Name = "TxtPIN"
        Me.TxtPIN.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TxtPIN.Size = New System.Drawing.Size(91, 20)
        Me.TxtPIN.TabIndex = 19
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
        Me.ChkSign.Location = New System.Drawing.Point(25, 203)
        Me.ChkSign.Name = "ChkSign"
        Me.ChkSign.Size = New System.Drawing.Size(135, 17)
        Me.ChkSign.TabIndex = 15
        Me.ChkSign.Text = "Abilita Firma Elettronica"
        Me.ChkSign.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(335, 203)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(90, 13)
        Me.Label7.TabIndex = 25
        Me.Label7.Text = "Suffisso file firmati"
        '
        'TabSettings
        '
        Me.TabSettings.Controls.Add(Me.Upload)
        Me.TabSettings.Controls.Add(Me.Email)
        Me.TabSettings.Controls.Add(Me.TabPage1)
        Me.TabSettings.Location = New System.Drawing.Point(12, 12)
        Me.TabSettings.Name = "TabSettings"
        Me.TabSettings.SelectedIndex = 0
        Me.TabSettings.Size = New System.Drawing.Size(550, 413)
        Me.TabSettings.TabIndex = 26
        '
        'Upload
        '
        Me.Upload.Controls.Add(Me.chkDeleteAfterEmail)
        Me.Upload.Controls.Add(Me.chkNoUpload)
        Me.Upload.Controls.Add(Me.ChkArch)
        Me.Upload.Controls.Add(Me.txtPathArch)
        Me.Upload.Controls.Add(Me.btnArch)
        Me.Upload.Controls.Add(Me.Label16)
        Me.Upload.Controls.Add(Me.txtAllegati)
        Me.Upload.Controls.Add(Me.btnAllegati)
        Me.Upload.Controls.Add(Me.chkSC)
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
        Me.Upload.Size = New System.Drawing.Size(542, 387)
        Me.Upload.TabIndex = 0
        Me.Upload.Text = "Upload"
        Me.Upload.UseVisualStyleBackColor = True
        '
        'chkDeleteAfterEmail
        '
        Me.chkDeleteAfterEmail.AutoSize = True
        Me.chkDeleteAfterEmail.Checked = True
        Me.chkDeleteAfterEmail.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkDeleteAfterEmail.Location = New System.Drawing.Point(261, 116)
        Me.chkDeleteAfterEmail.Name = "chkDeleteAfterEmail"
        Me.chkDeleteAfterEmail.Size = New System.Drawing.Size(143, 17)
        Me.chkDeleteAfterEmail.TabIndex = 31
        Me.chkDeleteAfterEmail.Text = "Cancella files dopo Email"
        Me.chkDeleteAfterEmail.UseVisualStyleBackColor = True
        '
        'chkNoUpload
        '
        Me.chkNoUpload.AutoSize = True
        Me.chkNoUpload.Location = New System.Drawing.Point(24, 142)
        Me.chkNoUpload.Name = "chkNoUpload"
        Me.chkNoUpload.Size = New System.Drawing.Size(131, 17)
        Me.chkNoUpload.TabIndex = 7
        Me.chkNoUpload.Text = "No Email = No Upload"
        Me.chkNoUpload.UseVisualStyleBackColor = True
        '
        'ChkArch
        '
        Me.ChkArch.AutoSize = True
        Me.ChkArch.Location = New System.Drawing.Point(25, 168)
        Me.ChkArch.Name = "ChkArch"
        Me.ChkArch.Size = New System.Drawing.Size(98, 17)
        Me.ChkArch.TabIndex = 12
        Me.ChkArch.Text = "Archivia Referti"
        Me.ChkArch.UseVisualStyleBackColor = True
        '
        'txtPathArch
        '
        Me.txtPathArch.Location = New System.Drawing.Point(126, 165)
        Me.txtPathArch.Name = "txtPathArch"
        Me.txtPathArch.Size = New System.Drawing.Size(364, 20)
        Me.txtPathArch.TabIndex = 13
        '
        'btnArch
        '
        Me.btnArch.AccessibleDescription = "Impostazioni Server"
        Me.btnArch.Location = New System.Drawing.Point(496, 165)
        Me.btnArch.Name = "btnArch"
        Me.btnArch.Size = New System.Drawing.Size(23, 20)
        Me.btnArch.TabIndex = 14
        Me.btnArch.Text = "..."
        Me.btnArch.UseVisualStyleBackColor = True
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
        Me.txtAllegati.TabIndex = 2
        Me.txtAllegati.Text = "C:\LABNETW\RefertiPDF"
        '
        'btnAllegati
        '
        Me.btnAllegati.AccessibleDescription = "Impostazioni Server"
        Me.btnAllegati.Location = New System.Drawing.Point(496, 38)
        Me.btnAllegati.Name = "btnAllegati"
        Me.btnAllegati.Size = New System.Drawing.Size(23, 20)
        Me.btnAllegati.TabIndex = 3
        Me.btnAllegati.Text = "..."
        Me.btnAllegati.UseVisualStyleBackColor = True
        '
        'chkSC
        '
        Me.chkSC.AutoSize = True
        Me.chkSC.Location = New System.Drawing.Point(261, 142)
        Me.chkSC.Name = "chkSC"
        Me.chkSC.Size = New System.Drawing.Size(259, 17)
        Me.chkSC.TabIndex = 11
        Me.chkSC.Text = "Applica convenzioni per  Strutture Convenzionate"
        Me.chkSC.UseVisualStyleBackColor = True
        '
        'Email
        '
        Me.Email.Controls.Add(Me.chkEmailNoPw)
        Me.Email.Controls.Add(Me.txtTimeout)
        Me.Email.Controls.Add(Me.Label22)
        Me.Email.Controls.Add(Me.Label18)
        Me.Email.Controls.Add(Me.Label17)
        Me.Email.Controls.Add(Me.txtCCN)
        Me.Email.Controls.Add(Me.txtCC)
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
        Me.Email.Size = New System.Drawing.Size(542, 387)
        Me.Email.TabIndex = 1
        Me.Email.Text = "Email"
        Me.Email.UseVisualStyleBackColor = True
        '
        'chkEmailNoPw
        '
        Me.chkEmailNoPw.AutoSize = True
        Me.chkEmailNoPw.Location = New System.Drawing.Point(74, 351)
        Me.chkEmailNoPw.Name = "chkEmailNoPw"
        Me.chkEmailNoPw.Size = New System.Drawing.Size(200, 17)
        Me.chkEmailNoPw.TabIndex = 37
        Me.chkEmailNoPw.Text = "Consenti invio referti senza password"
        Me.chkEmailNoPw.UseVisualStyleBackColor = True
        '
        'txtTimeout
        '
        Me.txtTimeout.Location = New System.Drawing.Point(403, 95)
        Me.txtTimeout.Name = "txtTimeout"
        Me.txtTimeout.Size = New System.Drawing.Size(51, 20)
        Me.txtTimeout.TabIndex = 36
        Me.txtTimeout.Tag = ""
        Me.txtTimeout.Text = "20000"
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(332, 98)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(67, 13)
        Me.Label22.TabIndex = 35
        Me.Label22.Text = "Timeout (ms)"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(70, 150)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(29, 13)
        Me.Label18.TabIndex = 33
        Me.Label18.Text = "CCN"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(78, 124)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(21, 13)
        Me.Label17.TabIndex = 32
        Me.Label17.Text = "CC"
        '
        'txtCCN
        '
        Me.txtCCN.Location = New System.Drawing.Point(106, 147)
        Me.txtCCN.Name = "txtCCN"
        Me.txtCCN.Size = New System.Drawing.Size(395, 20)
        Me.txtCCN.TabIndex = 9
        Me.txtCCN.Tag = ""
        '
        'txtCC
        '
        Me.txtCC.Location = New System.Drawing.Point(106, 121)
        Me.txtCC.Name = "txtCC"
        Me.txtCC.Size = New System.Drawing.Size(395, 20)
        Me.txtCC.TabIndex = 8
        Me.txtCC.Tag = ""
        '
        'TabEmail
        '
        Me.TabEmail.Controls.Add(Me.Notifica)
        Me.TabEmail.Controls.Add(Me.Allegato)
        Me.TabEmail.Controls.Add(Me.Verifica)
        Me.TabEmail.Location = New System.Drawing.Point(70, 178)
        Me.TabEmail.Name = "TabEmail"
        Me.TabEmail.SelectedIndex = 0
        Me.TabEmail.Size = New System.Drawing.Size(452, 167)
        Me.TabEmail.TabIndex = 10
        '
        'Notifica
        '
        Me.Notifica.Controls.Add(Me.txtBody)
        Me.Notifica.Controls.Add(Me.txtEmailObj)
        Me.Notifica.Location = New System.Drawing.Point(4, 22)
        Me.Notifica.Name = "Notifica"
        Me.Notifica.Padding = New System.Windows.Forms.Padding(3)
        Me.Notifica.Size = New System.Drawing.Size(444, 141)
        Me.Notifica.TabIndex = 0
        Me.Notifica.Text = "Notifica"
        Me.Notifica.UseVisualStyleBackColor = True
        '
        'txtBody
        '
        Me.txtBody.Location = New System.Drawing.Point(9, 36)
        Me.txtBody.Multiline = True
        Me.txtBody.Name = "txtBody"
        Me.txtBody.Size = New System.Drawing.Size(415, 99)
        Me.txtBody.TabIndex = 14
        Me.txtBody.Tag = ""
        '
        'txtEmailObj
        '
        Me.txtEmailObj.Location = New System.Drawing.Point(9, 10)
        Me.txtEmailObj.Name = "txtEmailObj"
        Me.txtEmailObj.Size = New System.Drawing.Size(415, 20)
        Me.txtEmailObj.TabIndex = 13
        Me.txtEmailObj.Tag = ""
        '
        'Allegato
        '
        Me.Allegato.Controls.Add(Me.txtBody2)
        Me.Allegato.Controls.Add(Me.TxtEmailObj2)
        Me.Allegato.Location = New System.Drawing.Point(4, 22)
        Me.Allegato.Name = "Allegato"
        Me.Allegato.Padding = New System.Windows.Forms.Padding(3)
        Me.Allegato.Size = New System.Drawing.Size(444, 141)
        Me.Allegato.TabIndex = 1
        Me.Allegato.Text = "Referto Allegato"
        Me.Allegato.UseVisualStyleBackColor = True
        '
        'txtBody2
        '
        Me.txtBody2.Location = New System.Drawing.Point(9, 36)
        Me.txtBody2.Multiline = True
        Me.txtBody2.Name = "txtBody2"
        Me.txtBody2.Size = New System.Drawing.Size(418, 98)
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
        Me.chkSSL.TabIndex = 6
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
        Me.TxtUsername.TabIndex = 1
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(13, 210)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(45, 13)
        Me.Label14.TabIndex = 24
        Me.Label14.Text = "Oggetto"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(13, 236)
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
        Me.txtPort.Location = New System.Drawing.Point(403, 67)
        Me.txtPort.Name = "txtPort"
        Me.txtPort.Size = New System.Drawing.Size(51, 20)
        Me.txtPort.TabIndex = 5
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
        Me.txtSmtp.TabIndex = 4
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
        Me.txtEmailName.TabIndex = 2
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
        Me.txtEmail.TabIndex = 0
        Me.txtEmail.Tag = ""
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(342, 41)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(53, 13)
        Me.Label10.TabIndex = 14
        Me.Label10.Text = "Password"
        '
        'txtEmailPassword
        '
        Me.txtEmailPassword.Location = New System.Drawing.Point(403, 41)
        Me.txtEmailPassword.Name = "txtEmailPassword"
        Me.txtEmailPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtEmailPassword.Size = New System.Drawing.Size(119, 20)
        Me.txtEmailPassword.TabIndex = 3
        '
        'ChkEmail
        '
        Me.ChkEmail.AutoSize = True
        Me.ChkEmail.Location = New System.Drawing.Point(106, 98)
        Me.ChkEmail.Name = "ChkEmail"
        Me.ChkEmail.Size = New System.Drawing.Size(153, 17)
        Me.ChkEmail.TabIndex = 7
        Me.ChkEmail.Text = "Attiva invio Email/Notifiche"
        Me.ChkEmail.UseVisualStyleBackColor = True
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.lblTotWeb)
        Me.TabPage1.Controls.Add(Me.lblTotEmail)
        Me.TabPage1.Controls.Add(Me.btnSMSWeb)
        Me.TabPage1.Controls.Add(Me.btnSMSEmail)
        Me.TabPage1.Controls.Add(Me.Label25)
        Me.TabPage1.Controls.Add(Me.txtSMSWeb)
        Me.TabPage1.Controls.Add(Me.cbxService)
        Me.TabPage1.Controls.Add(Me.Label24)
        Me.TabPage1.Controls.Add(Me.Label23)
        Me.TabPage1.Controls.Add(Me.txtSender)
        Me.TabPage1.Controls.Add(Me.lblSMS)
        Me.TabPage1.Controls.Add(Me.btnSMS)
        Me.TabPage1.Controls.Add(Me.Label21)
        Me.TabPage1.Controls.Add(Me.txtSMSEmail)
        Me.TabPage1.Controls.Add(Me.Label19)
        Me.TabPage1.Controls.Add(Me.txtSmsUser)
        Me.TabPage1.Controls.Add(Me.Label20)
        Me.TabPage1.Controls.Add(Me.txtSmsPassword)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(542, 387)
        Me.TabPage1.TabIndex = 2
        Me.TabPage1.Text = "SMS"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'lblTotWeb
        '
        Me.lblTotWeb.AutoSize = True
        Me.lblTotWeb.Location = New System.Drawing.Point(339, 225)
        Me.lblTotWeb.Name = "lblTotWeb"
        Me.lblTotWeb.Size = New System.Drawing.Size(68, 13)
        Me.lblTotWeb.TabIndex = 50
        Me.lblTotWeb.Text = "Tot. Caratteri"
        '
        'lblTotEmail
        '
        Me.lblTotEmail.AutoSize = True
        Me.lblTotEmail.Location = New System.Drawing.Point(339, 116)
        Me.lblTotEmail.Name = "lblTotEmail"
        Me.lblTotEmail.Size = New System.Drawing.Size(68, 13)
        Me.lblTotEmail.TabIndex = 49
        Me.lblTotEmail.Text = "Tot. Caratteri"
        '
        'btnSMSWeb
        '
        Me.btnSMSWeb.Location = New System.Drawing.Point(423, 241)
        Me.btnSMSWeb.Name = "btnSMSWeb"
        Me.btnSMSWeb.Size = New System.Drawing.Size(71, 47)
        Me.btnSMSWeb.TabIndex = 48
        Me.btnSMSWeb.Text = "Test SMS Web"
        Me.btnSMSWeb.UseVisualStyleBackColor = True
        '
        'btnSMSEmail
        '
        Me.btnSMSEmail.Location = New System.Drawing.Point(423, 132)
        Me.btnSMSEmail.Name = "btnSMSEmail"
        Me.btnSMSEmail.Size = New System.Drawing.Size(71, 47)
        Me.btnSMSEmail.TabIndex = 47
        Me.btnSMSEmail.Text = "Test SMS Email"
        Me.btnSMSEmail.UseVisualStyleBackColor = True
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(68, 225)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(163, 13)
        Me.Label25.TabIndex = 46
        Me.Label25.Text = "SMS Web Upload  (max 160 car)"
        '
        'txtSMSWeb
        '
        Me.txtSMSWeb.Location = New System.Drawing.Point(70, 241)
        Me.txtSMSWeb.MaxLength = 160
        Me.txtSMSWeb.Multiline = True
        Me.txtSMSWeb.Name = "txtSMSWeb"
        Me.txtSMSWeb.Size = New System.Drawing.Size(337, 85)
        Me.txtSMSWeb.TabIndex = 45
        Me.txtSMSWeb.Tag = ""
        Me.txtSMSWeb.Text = "Gentile Cliente,"
        '
        'cbxService
        '
        Me.cbxService.FormattingEnabled = True
        Me.cbxService.Items.AddRange(New Object() {"GalreTix", "Personalizzato"})
        Me.cbxService.Location = New System.Drawing.Point(71, 27)
        Me.cbxService.Name = "cbxService"
        Me.cbxService.Size = New System.Drawing.Size(102, 21)
        Me.cbxService.TabIndex = 44
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(3, 27)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(68, 13)
        Me.Label24.TabIndex = 43
        Me.Label24.Text = "Tipo Servizio"
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(287, 58)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(106, 13)
        Me.Label23.TabIndex = 41
        Me.Label23.Text = "Mittente (max 11 chr)"
        '
        'txtSender
        '
        Me.txtSender.Location = New System.Drawing.Point(399, 59)
        Me.txtSender.MaxLength = 11
        Me.txtSender.Name = "txtSender"
        Me.txtSender.Size = New System.Drawing.Size(86, 20)
        Me.txtSender.TabIndex = 40
        '
        'lblSMS
        '
        Me.lblSMS.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblSMS.ForeColor = System.Drawing.Color.Black
        Me.lblSMS.Location = New System.Drawing.Point(188, 342)
        Me.lblSMS.Name = "lblSMS"
        Me.lblSMS.Size = New System.Drawing.Size(87, 28)
        Me.lblSMS.TabIndex = 34
        Me.lblSMS.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnSMS
        '
        Me.btnSMS.Location = New System.Drawing.Point(74, 342)
        Me.btnSMS.Name = "btnSMS"
        Me.btnSMS.Size = New System.Drawing.Size(108, 29)
        Me.btnSMS.TabIndex = 33
        Me.btnSMS.Text = "Credito SMS"
        Me.btnSMS.UseVisualStyleBackColor = True
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(67, 116)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(125, 13)
        Me.Label21.TabIndex = 32
        Me.Label21.Text = "SMS Email (max 160 car)"
        '
        'txtSMSEmail
        '
        Me.txtSMSEmail.Location = New System.Drawing.Point(70, 132)
        Me.txtSMSEmail.MaxLength = 160
        Me.txtSMSEmail.Multiline = True
        Me.txtSMSEmail.Name = "txtSMSEmail"
        Me.txtSMSEmail.Size = New System.Drawing.Size(337, 85)
        Me.txtSMSEmail.TabIndex = 2
        Me.txtSMSEmail.Tag = ""
        Me.txtSMSEmail.Text = "Gentile Cliente,"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(10, 58)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(55, 13)
        Me.Label19.TabIndex = 30
        Me.Label19.Text = "Username"
        '
        'txtSmsUser
        '
        Me.txtSmsUser.Location = New System.Drawing.Point(71, 59)
        Me.txtSmsUser.Name = "txtSmsUser"
        Me.txtSmsUser.Size = New System.Drawing.Size(204, 20)
        Me.txtSmsUser.TabIndex = 0
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(10, 88)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(53, 13)
        Me.Label20.TabIndex = 28
        Me.Label20.Text = "Password"
        '
        'txtSmsPassword
        '
        Me.txtSmsPassword.Location = New System.Drawing.Point(71, 85)
        Me.txtSmsPassword.Name = "txtSmsPassword"
        Me.txtSmsPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtSmsPassword.Size = New System.Drawing.Size(414, 20)
        Me.txtSmsPassword.TabIndex = 1
        '
        'btnCredit
        '
        Me.btnCredit.Location = New System.Drawing.Point(346, 521)
        Me.btnCredit.Name = "btnCredit"
        Me.btnCredit.Size = New System.Drawing.Size(108, 29)
        Me.btnCredit.TabIndex = 43
        Me.btnCredit.Text = "Dillo Credit"
        Me.btnCredit.UseVisualStyleBackColor = True
        Me.btnCredit.Visible = False
        '
        'txtId
        '
        Me.txtId.Location = New System.Drawing.Point(214, 481)
        Me.txtId.Name = "txtId"
        Me.txtId.Size = New System.Drawing.Size(287, 20)
        Me.txtId.TabIndex = 42
        Me.txtId.Text = "ff4819b2-2541-410f-be6c-626c74c5f0c4"
        Me.txtId.Visible = False
        '
        'btnTestStatus
        '
        Me.btnTestStatus.Location = New System.Drawing.Point(214, 521)
        Me.btnTestStatus.Name = "btnTestStatus"
        Me.btnTestStatus.Size = New System.Drawing.Size(96, 29)
        Me.btnTestStatus.TabIndex = 41
        Me.btnTestStatus.Text = "Test Id"
        Me.btnTestStatus.UseVisualStyleBackColor = True
        Me.btnTestStatus.Visible = False
        '
        'btnTest
        '
        Me.btnTest.Location = New System.Drawing.Point(90, 480)
        Me.btnTest.Name = "btnTest"
        Me.btnTest.Size = New System.Drawing.Size(108, 29)
        Me.btnTest.TabIndex = 40
        Me.btnTest.Text = "Dillo SMS"
        Me.btnTest.UseVisualStyleBackColor = True
        Me.btnTest.Visible = False
        '
        'Verifica
        '
        Me.Verifica.Controls.Add(Me.TxtBody3)
        Me.Verifica.Controls.Add(Me.TxtEmailObj3)
        Me.Verifica.Location = New System.Drawing.Point(4, 22)
        Me.Verifica.Name = "Verifica"
        Me.Verifica.Padding = New System.Windows.Forms.Padding(3)
        Me.Verifica.Size = New System.Drawing.Size(444, 141)
        Me.Verifica.TabIndex = 2
        Me.Verifica.Text = "Verifica On-Line"
        Me.Verifica.UseVisualStyleBackColor = True
        '
        'TxtBody3
        '
        Me.TxtBody3.Location = New System.Drawing.Point(15, 34)
        Me.TxtBody3.Multiline = True
        Me.TxtBody3.Name = "TxtBody3"
        Me.TxtBody3.Size = New System.Drawing.Size(415, 99)
        Me.TxtBody3.TabIndex = 16
        Me.TxtBody3.Tag = ""
        '
        'TxtEmailObj3
        '
        Me.TxtEmailObj3.Location = New System.Drawing.Point(15, 8)
        Me.TxtEmailObj3.Name = "TxtEmailObj3"
        Me.TxtEmailObj3.Size = New System.Drawing.Size(415, 20)
        Me.TxtEmailObj3.TabIndex = 15
        Me.TxtEmailObj3.Tag = ""
        '
        'FrmSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(580, 472)
        Me.Controls.Add(Me.btnCredit)
        Me.Controls.Add(Me.txtId)
        Me.Controls.Add(Me.btnTestStatus)
        Me.Controls.Add(Me.btnTest)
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
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.Verifica.ResumeLayout(False)
        Me.Verifica.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents txtFTPPassword As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents txtFTPUsername As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents txtFTPServer As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents TxtPdfFolder As TextBox
    Friend WithEvents btnOk As Button
    Friend WithEvents btnCancel As Button
    Friend WithEvents DlgFolder As FolderBrowserDialog
    Friend WithEvents btnFolder As Button
    Friend WithEvents ChkDeleteFiles As CheckBox
    Friend WithEvents TxtCN As TextBox
    Friend WithEvents ChkSigned As CheckBox
    Friend WithEvents TxtSigned As TextBox
    Friend WithEvents Button1 As Button
    Friend WithEvents PanelSign As Panel
    Friend WithEvents TxtPIN As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents ChkSign As CheckBox
    Friend WithEvents Label7 As Label
    Friend WithEvents TabSettings As TabControl
    Friend WithEvents Upload As TabPage
    Friend WithEvents Email As TabPage
    Friend WithEvents Label13 As Label
    Friend WithEvents txtBody As TextBox
    Friend WithEvents Label12 As Label
    Friend WithEvents txtPort As TextBox
    Friend WithEvents Label11 As Label
    Friend WithEvents txtSmtp As TextBox
    Friend WithEvents Label8 As Label
    Friend WithEvents txtEmailName As TextBox
    Friend WithEvents Label9 As Label
    Friend WithEvents txtEmail As TextBox
    Friend WithEvents Label10 As Label
    Friend WithEvents txtEmailPassword As TextBox
    Friend WithEvents ChkEmail As CheckBox
    Friend WithEvents Label14 As Label
    Friend WithEvents txtEmailObj As TextBox
    Friend WithEvents chkSSL As CheckBox
    Friend WithEvents Label15 As Label
    Friend WithEvents TxtUsername As TextBox
    Friend WithEvents TabEmail As TabControl
    Friend WithEvents Notifica As TabPage
    Friend WithEvents Allegato As TabPage
    Friend WithEvents txtBody2 As TextBox
    Friend WithEvents TxtEmailObj2 As TextBox
    Friend WithEvents chkSC As CheckBox
    Friend WithEvents Label16 As Label
    Friend WithEvents txtAllegati As TextBox
    Friend WithEvents btnAllegati As Button
    Friend WithEvents txtSignText As TextBox
    Friend WithEvents chkSignText As CheckBox
    Friend WithEvents ChkArch As CheckBox
    Friend WithEvents txtPathArch As TextBox
    Friend WithEvents btnArch As Button
    Friend WithEvents Label18 As Label
    Friend WithEvents Label17 As Label
    Friend WithEvents txtCCN As TextBox
    Friend WithEvents txtCC As TextBox
    Friend WithEvents chkNoUpload As CheckBox
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents Label21 As Label
    Friend WithEvents txtSMSEmail As TextBox
    Friend WithEvents Label19 As Label
    Friend WithEvents txtSmsUser As TextBox
    Friend WithEvents Label20 As Label
    Friend WithEvents txtSmsPassword As TextBox
    Friend WithEvents txtTimeout As TextBox
    Friend WithEvents Label22 As Label
    Friend WithEvents btnSMS As Button
    Friend WithEvents lblSMS As Label
    Friend WithEvents Label23 As Label
    Friend WithEvents txtSender As TextBox
    Friend WithEvents cbxService As ComboBox
    Friend WithEvents Label24 As Label
    Friend WithEvents btnCredit As Button
    Friend WithEvents txtId As TextBox
    Friend WithEvents btnTestStatus As Button
    Friend WithEvents btnTest As Button
    Friend WithEvents Label25 As Label
    Friend WithEvents txtSMSWeb As TextBox
    Friend WithEvents btnSMSWeb As Button
    Friend WithEvents btnSMSEmail As Button
    Friend WithEvents lblTotWeb As Label
    Friend WithEvents lblTotEmail As Label
    Friend WithEvents chkEmailNoPw As CheckBox
    Friend WithEvents chkDeleteAfterEmail As CheckBox
    Friend WithEvents Verifica As TabPage
    Friend WithEvents TxtBody3 As TextBox
    Friend WithEvents TxtEmailObj3 As TextBox
End Class
