Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.txtPdfPath = New System.Windows.Forms.TextBox()
        Me.btnAction = New System.Windows.Forms.Button()
        Me.bWorker = New System.ComponentModel.BackgroundWorker()
        Me.CmdUpload2 = New System.Windows.Forms.Button()
        Me.btnSettings = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.CmdSign = New System.Windows.Forms.Button()
        Me.btnAddReady = New System.Windows.Forms.Button()
        Me.btnAddFile = New System.Windows.Forms.Button()
        Me.btnUpload = New System.Windows.Forms.Button()
        Me.CmdEmail2 = New System.Windows.Forms.Button()
        Me.LstPDF = New System.Windows.Forms.ListView()
        Me.Cognome = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Nome = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.CodFisc = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.DataAcc = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.NumAcc = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.CodStrut = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Email = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Telefono = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Stato = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.FileName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AggiungiAllegatoPDFToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ProteggiRefertoConPaswordToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DuplicaMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ApriConPDFReaderToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EliminaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.CmdPassword = New System.Windows.Forms.Button()
        Me.btnFolder = New System.Windows.Forms.Button()
        Me.chkSc = New System.Windows.Forms.CheckBox()
        Me.cmdSms = New System.Windows.Forms.Button()
        Me.TabFiles = New System.Windows.Forms.TabControl()
        Me.Firma = New System.Windows.Forms.TabPage()
        Me.btnUnchkAll = New System.Windows.Forms.Button()
        Me.btnChkAll = New System.Windows.Forms.Button()
        Me.ChkView = New System.Windows.Forms.CheckBox()
        Me.btnLoadPdf = New System.Windows.Forms.Button()
        Me.Upload = New System.Windows.Forms.TabPage()
        Me.lblCount = New System.Windows.Forms.Label()
        Me.ChkEmail = New System.Windows.Forms.CheckBox()
        Me.lstCollection = New System.Windows.Forms.ListView()
        Me.Cognome1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Nome1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.CodiceFiscale1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.DataAcc1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.NumAcc1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.CodStru1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Email1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Telefono1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Stato1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.FileName1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.lblPercent = New System.Windows.Forms.Label()
        Me.pBar = New System.Windows.Forms.ProgressBar()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.lstSMS = New System.Windows.Forms.ListView()
        Me.DataOra = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader5 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader6 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader7 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.btnQuery = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cbxSelect = New System.Windows.Forms.ComboBox()
        Me.btnLog = New System.Windows.Forms.Button()
        Me.DataLog = New System.Windows.Forms.DateTimePicker()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtFTPServer = New System.Windows.Forms.TextBox()
        Me.dlgFolder = New System.Windows.Forms.FolderBrowserDialog()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.TabFiles.SuspendLayout()
        Me.Firma.SuspendLayout()
        Me.Upload.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtPdfPath
        '
        Me.txtPdfPath.Enabled = False
        Me.txtPdfPath.Location = New System.Drawing.Point(57, 8)
        Me.txtPdfPath.Name = "txtPdfPath"
        Me.txtPdfPath.Size = New System.Drawing.Size(344, 20)
        Me.txtPdfPath.TabIndex = 1
        Me.txtPdfPath.Text = "C:\DranolixW\refertiPdf"
        Me.ToolTip1.SetToolTip(Me.txtPdfPath, "Cartella di lavoro Referti PDF")
        '
        'btnAction
        '
        Me.btnAction.Location = New System.Drawing.Point(803, 457)
        Me.btnAction.Name = "btnAction"
        Me.btnAction.Size = New System.Drawing.Size(49, 20)
        Me.btnAction.TabIndex = 11
        Me.btnAction.Text = "Upload"
        Me.btnAction.UseVisualStyleBackColor = True
        Me.btnAction.Visible = False
        '
        'bWorker
        '
        Me.bWorker.WorkerReportsProgress = True
        '
        'CmdUpload2
        '
        Me.CmdUpload2.Location = New System.Drawing.Point(726, 457)
        Me.CmdUpload2.Name = "CmdUpload2"
        Me.CmdUpload2.Size = New System.Drawing.Size(68, 20)
        Me.CmdUpload2.TabIndex = 13
        Me.CmdUpload2.Text = "Upload 2"
        Me.CmdUpload2.UseVisualStyleBackColor = True
        Me.CmdUpload2.Visible = False
        '
        'btnSettings
        '
        Me.btnSettings.AccessibleDescription = "Impostazioni Server"
        Me.btnSettings.Location = New System.Drawing.Point(848, 9)
        Me.btnSettings.Name = "btnSettings"
        Me.btnSettings.Size = New System.Drawing.Size(23, 20)
        Me.btnSettings.TabIndex = 15
        Me.btnSettings.Text = "..."
        Me.ToolTip1.SetToolTip(Me.btnSettings, "Impostazioni / Opzioni")
        Me.btnSettings.UseVisualStyleBackColor = True
        '
        'CmdSign
        '
        Me.CmdSign.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdSign.ForeColor = System.Drawing.Color.Firebrick
        Me.CmdSign.Location = New System.Drawing.Point(814, 7)
        Me.CmdSign.Name = "CmdSign"
        Me.CmdSign.Size = New System.Drawing.Size(69, 25)
        Me.CmdSign.TabIndex = 23
        Me.CmdSign.Text = "Fima "
        Me.ToolTip1.SetToolTip(Me.CmdSign, "Firma tutti i files selezionati")
        Me.CmdSign.UseVisualStyleBackColor = True
        '
        'btnAddReady
        '
        Me.btnAddReady.Location = New System.Drawing.Point(6, 5)
        Me.btnAddReady.Name = "btnAddReady"
        Me.btnAddReady.Size = New System.Drawing.Size(188, 24)
        Me.btnAddReady.TabIndex = 30
        Me.btnAddReady.Text = "Carica (aggiorna) Referti Elaborati"
        Me.ToolTip1.SetToolTip(Me.btnAddReady, "Carica referti da Cartella Predefinita")
        Me.btnAddReady.UseVisualStyleBackColor = True
        '
        'btnAddFile
        '
        Me.btnAddFile.Location = New System.Drawing.Point(919, 6)
        Me.btnAddFile.Name = "btnAddFile"
        Me.btnAddFile.Size = New System.Drawing.Size(116, 24)
        Me.btnAddFile.TabIndex = 29
        Me.btnAddFile.Text = "Carica Referti da ..."
        Me.ToolTip1.SetToolTip(Me.btnAddFile, "Carica Referti da altre cartelle ")
        Me.btnAddFile.UseVisualStyleBackColor = True
        Me.btnAddFile.Visible = False
        '
        'btnUpload
        '
        Me.btnUpload.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnUpload.ForeColor = System.Drawing.Color.Firebrick
        Me.btnUpload.Location = New System.Drawing.Point(377, 6)
        Me.btnUpload.Name = "btnUpload"
        Me.btnUpload.Size = New System.Drawing.Size(120, 24)
        Me.btnUpload.TabIndex = 28
        Me.btnUpload.Text = "Upload Referti"
        Me.ToolTip1.SetToolTip(Me.btnUpload, "Pubblica i files sul sito internet")
        Me.btnUpload.UseVisualStyleBackColor = True
        '
        'CmdEmail2
        '
        Me.CmdEmail2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdEmail2.ForeColor = System.Drawing.Color.ForestGreen
        Me.CmdEmail2.Location = New System.Drawing.Point(503, 5)
        Me.CmdEmail2.Name = "CmdEmail2"
        Me.CmdEmail2.Size = New System.Drawing.Size(116, 25)
        Me.CmdEmail2.TabIndex = 33
        Me.CmdEmail2.Text = "Email Referti"
        Me.ToolTip1.SetToolTip(Me.CmdEmail2, "Invia Email con Referto in allegato")
        Me.CmdEmail2.UseVisualStyleBackColor = True
        '
        'LstPDF
        '
        Me.LstPDF.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LstPDF.AutoArrange = False
        Me.LstPDF.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LstPDF.CheckBoxes = True
        Me.LstPDF.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.Cognome, Me.Nome, Me.CodFisc, Me.DataAcc, Me.NumAcc, Me.CodStrut, Me.Email, Me.Telefono, Me.Stato, Me.FileName})
        Me.LstPDF.ContextMenuStrip = Me.ContextMenuStrip1
        Me.LstPDF.Cursor = System.Windows.Forms.Cursors.Default
        Me.LstPDF.FullRowSelect = True
        Me.LstPDF.Location = New System.Drawing.Point(2, 37)
        Me.LstPDF.Name = "LstPDF"
        Me.LstPDF.Size = New System.Drawing.Size(887, 438)
        Me.LstPDF.TabIndex = 29
        Me.ToolTip1.SetToolTip(Me.LstPDF, "Click destro per operazioni sui singoli referti ...")
        Me.LstPDF.UseCompatibleStateImageBehavior = False
        Me.LstPDF.View = System.Windows.Forms.View.Details
        '
        'Cognome
        '
        Me.Cognome.Text = "Cognome"
        Me.Cognome.Width = 118
        '
        'Nome
        '
        Me.Nome.Text = "Nome"
        Me.Nome.Width = 98
        '
        'CodFisc
        '
        Me.CodFisc.Text = "Cod. Fiscale"
        Me.CodFisc.Width = 115
        '
        'DataAcc
        '
        Me.DataAcc.Text = "Data Acc."
        Me.DataAcc.Width = 67
        '
        'NumAcc
        '
        Me.NumAcc.Text = "N. Acc."
        Me.NumAcc.Width = 54
        '
        'CodStrut
        '
        Me.CodStrut.Text = "Cod. S.C."
        Me.CodStrut.Width = 63
        '
        'Email
        '
        Me.Email.Text = "Email"
        Me.Email.Width = 120
        '
        'Telefono
        '
        Me.Telefono.Text = "Telefono"
        Me.Telefono.Width = 80
        '
        'Stato
        '
        Me.Stato.Text = "Stato File"
        Me.Stato.Width = 100
        '
        'FileName
        '
        Me.FileName.Text = "Nome File PDF"
        Me.FileName.Width = 1000
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AggiungiAllegatoPDFToolStripMenuItem, Me.ProteggiRefertoConPaswordToolStripMenuItem, Me.DuplicaMenuItem, Me.ToolStripMenuItem1, Me.ApriConPDFReaderToolStripMenuItem, Me.EliminaToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(237, 120)
        '
        'AggiungiAllegatoPDFToolStripMenuItem
        '
        Me.AggiungiAllegatoPDFToolStripMenuItem.Name = "AggiungiAllegatoPDFToolStripMenuItem"
        Me.AggiungiAllegatoPDFToolStripMenuItem.Size = New System.Drawing.Size(236, 22)
        Me.AggiungiAllegatoPDFToolStripMenuItem.Text = "Aggiungi Allegati PDF"
        '
        'ProteggiRefertoConPaswordToolStripMenuItem
        '
        Me.ProteggiRefertoConPaswordToolStripMenuItem.Name = "ProteggiRefertoConPaswordToolStripMenuItem"
        Me.ProteggiRefertoConPaswordToolStripMenuItem.Size = New System.Drawing.Size(236, 22)
        Me.ProteggiRefertoConPaswordToolStripMenuItem.Text = "Proteggi Referto con Password"
        '
        'DuplicaMenuItem
        '
        Me.DuplicaMenuItem.Name = "DuplicaMenuItem"
        Me.DuplicaMenuItem.Size = New System.Drawing.Size(236, 22)
        Me.DuplicaMenuItem.Text = "Duplica Referti SC per Pazienti"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(233, 6)
        '
        'ApriConPDFReaderToolStripMenuItem
        '
        Me.ApriConPDFReaderToolStripMenuItem.Name = "ApriConPDFReaderToolStripMenuItem"
        Me.ApriConPDFReaderToolStripMenuItem.Size = New System.Drawing.Size(236, 22)
        Me.ApriConPDFReaderToolStripMenuItem.Text = "Apri con PDF Reader"
        '
        'EliminaToolStripMenuItem
        '
        Me.EliminaToolStripMenuItem.Name = "EliminaToolStripMenuItem"
        Me.EliminaToolStripMenuItem.Size = New System.Drawing.Size(236, 22)
        Me.EliminaToolStripMenuItem.Text = "Elimina Referto PDF"
        '
        'btnHelp
        '
        Me.btnHelp.AccessibleDescription = "Impostazioni Server"
        Me.btnHelp.Location = New System.Drawing.Point(877, 9)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(23, 20)
        Me.btnHelp.TabIndex = 30
        Me.btnHelp.Text = "?"
        Me.ToolTip1.SetToolTip(Me.btnHelp, "Guida operativa RefertiWEB")
        Me.btnHelp.UseVisualStyleBackColor = True
        '
        'CmdPassword
        '
        Me.CmdPassword.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdPassword.ForeColor = System.Drawing.Color.SteelBlue
        Me.CmdPassword.Location = New System.Drawing.Point(739, 7)
        Me.CmdPassword.Name = "CmdPassword"
        Me.CmdPassword.Size = New System.Drawing.Size(69, 25)
        Me.CmdPassword.TabIndex = 35
        Me.CmdPassword.Text = "Password"
        Me.ToolTip1.SetToolTip(Me.CmdPassword, "Proteggi con Password tutti i files selezionati")
        Me.CmdPassword.UseVisualStyleBackColor = True
        '
        'btnFolder
        '
        Me.btnFolder.AccessibleDescription = "Impostazioni Server"
        Me.btnFolder.Location = New System.Drawing.Point(5, 7)
        Me.btnFolder.Name = "btnFolder"
        Me.btnFolder.Size = New System.Drawing.Size(46, 20)
        Me.btnFolder.TabIndex = 31
        Me.btnFolder.Text = "Apri >"
        Me.ToolTip1.SetToolTip(Me.btnFolder, "Apri Cartella Referti")
        Me.btnFolder.UseVisualStyleBackColor = True
        '
        'chkSc
        '
        Me.chkSc.AutoSize = True
        Me.chkSc.Location = New System.Drawing.Point(296, 10)
        Me.chkSc.Name = "chkSc"
        Me.chkSc.Size = New System.Drawing.Size(71, 17)
        Me.chkSc.TabIndex = 37
        Me.chkSc.Text = "S.C./C.P."
        Me.ToolTip1.SetToolTip(Me.chkSc, "Applica convenzione Strutture Convenzionate/Centri Prelievo")
        Me.chkSc.UseVisualStyleBackColor = True
        '
        'cmdSms
        '
        Me.cmdSms.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSms.ForeColor = System.Drawing.Color.ForestGreen
        Me.cmdSms.Location = New System.Drawing.Point(601, 7)
        Me.cmdSms.Name = "cmdSms"
        Me.cmdSms.Size = New System.Drawing.Size(132, 25)
        Me.cmdSms.TabIndex = 36
        Me.cmdSms.Text = "SMS"
        Me.ToolTip1.SetToolTip(Me.cmdSms, "Contrassegna per invio SMS")
        Me.cmdSms.UseVisualStyleBackColor = True
        '
        'TabFiles
        '
        Me.TabFiles.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabFiles.ContextMenuStrip = Me.ContextMenuStrip1
        Me.TabFiles.Controls.Add(Me.Firma)
        Me.TabFiles.Controls.Add(Me.Upload)
        Me.TabFiles.Controls.Add(Me.TabPage1)
        Me.TabFiles.Location = New System.Drawing.Point(5, 33)
        Me.TabFiles.Multiline = True
        Me.TabFiles.Name = "TabFiles"
        Me.TabFiles.SelectedIndex = 0
        Me.TabFiles.Size = New System.Drawing.Size(897, 506)
        Me.TabFiles.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.TabFiles.TabIndex = 19
        '
        'Firma
        '
        Me.Firma.Controls.Add(Me.cmdSms)
        Me.Firma.Controls.Add(Me.CmdPassword)
        Me.Firma.Controls.Add(Me.LstPDF)
        Me.Firma.Controls.Add(Me.btnUnchkAll)
        Me.Firma.Controls.Add(Me.btnChkAll)
        Me.Firma.Controls.Add(Me.ChkView)
        Me.Firma.Controls.Add(Me.btnLoadPdf)
        Me.Firma.Controls.Add(Me.CmdSign)
        Me.Firma.Location = New System.Drawing.Point(4, 22)
        Me.Firma.Name = "Firma"
        Me.Firma.Padding = New System.Windows.Forms.Padding(3)
        Me.Firma.Size = New System.Drawing.Size(889, 480)
        Me.Firma.TabIndex = 0
        Me.Firma.Text = "Elabora Referti  "
        Me.Firma.UseVisualStyleBackColor = True
        '
        'btnUnchkAll
        '
        Me.btnUnchkAll.Location = New System.Drawing.Point(314, 7)
        Me.btnUnchkAll.Name = "btnUnchkAll"
        Me.btnUnchkAll.Size = New System.Drawing.Size(99, 24)
        Me.btnUnchkAll.TabIndex = 28
        Me.btnUnchkAll.Text = "Deseleziona Tutti"
        Me.btnUnchkAll.UseVisualStyleBackColor = True
        '
        'btnChkAll
        '
        Me.btnChkAll.Location = New System.Drawing.Point(209, 7)
        Me.btnChkAll.Name = "btnChkAll"
        Me.btnChkAll.Size = New System.Drawing.Size(99, 24)
        Me.btnChkAll.TabIndex = 27
        Me.btnChkAll.Text = "Seleziona Tutti"
        Me.btnChkAll.UseVisualStyleBackColor = True
        '
        'ChkView
        '
        Me.ChkView.AutoSize = True
        Me.ChkView.Checked = True
        Me.ChkView.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkView.Location = New System.Drawing.Point(430, 11)
        Me.ChkView.Name = "ChkView"
        Me.ChkView.Size = New System.Drawing.Size(176, 17)
        Me.ChkView.TabIndex = 26
        Me.ChkView.Text = "Visualizza PDF su Doppio Click "
        Me.ChkView.UseVisualStyleBackColor = True
        '
        'btnLoadPdf
        '
        Me.btnLoadPdf.Location = New System.Drawing.Point(5, 7)
        Me.btnLoadPdf.Name = "btnLoadPdf"
        Me.btnLoadPdf.Size = New System.Drawing.Size(196, 24)
        Me.btnLoadPdf.TabIndex = 25
        Me.btnLoadPdf.Text = "Carica (aggiorna) Referti da Elaborare"
        Me.btnLoadPdf.UseVisualStyleBackColor = True
        '
        'Upload
        '
        Me.Upload.Controls.Add(Me.chkSc)
        Me.Upload.Controls.Add(Me.lblCount)
        Me.Upload.Controls.Add(Me.ChkEmail)
        Me.Upload.Controls.Add(Me.CmdEmail2)
        Me.Upload.Controls.Add(Me.lstCollection)
        Me.Upload.Controls.Add(Me.btnAddReady)
        Me.Upload.Controls.Add(Me.btnUpload)
        Me.Upload.Controls.Add(Me.lblPercent)
        Me.Upload.Controls.Add(Me.pBar)
        Me.Upload.Location = New System.Drawing.Point(4, 22)
        Me.Upload.Name = "Upload"
        Me.Upload.Padding = New System.Windows.Forms.Padding(3)
        Me.Upload.Size = New System.Drawing.Size(889, 480)
        Me.Upload.TabIndex = 1
        Me.Upload.Text = "Upload / Email"
        Me.Upload.UseVisualStyleBackColor = True
        '
        'lblCount
        '
        Me.lblCount.Location = New System.Drawing.Point(640, 9)
        Me.lblCount.Name = "lblCount"
        Me.lblCount.Size = New System.Drawing.Size(28, 17)
        Me.lblCount.TabIndex = 35
        Me.lblCount.Text = "0"
        Me.lblCount.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'ChkEmail
        '
        Me.ChkEmail.AutoSize = True
        Me.ChkEmail.Location = New System.Drawing.Point(200, 10)
        Me.ChkEmail.Name = "ChkEmail"
        Me.ChkEmail.Size = New System.Drawing.Size(90, 17)
        Me.ChkEmail.TabIndex = 34
        Me.ChkEmail.Text = "Email Notifica"
        Me.ChkEmail.UseVisualStyleBackColor = True
        '
        'lstCollection
        '
        Me.lstCollection.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstCollection.AutoArrange = False
        Me.lstCollection.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.Cognome1, Me.Nome1, Me.CodiceFiscale1, Me.DataAcc1, Me.NumAcc1, Me.CodStru1, Me.Email1, Me.Telefono1, Me.Stato1, Me.FileName1})
        Me.lstCollection.FullRowSelect = True
        Me.lstCollection.Location = New System.Drawing.Point(2, 36)
        Me.lstCollection.Name = "lstCollection"
        Me.lstCollection.Size = New System.Drawing.Size(886, 439)
        Me.lstCollection.TabIndex = 31
        Me.lstCollection.UseCompatibleStateImageBehavior = False
        Me.lstCollection.View = System.Windows.Forms.View.Details
        '
        'Cognome1
        '
        Me.Cognome1.Text = "Cognome"
        Me.Cognome1.Width = 118
        '
        'Nome1
        '
        Me.Nome1.Text = "Nome"
        Me.Nome1.Width = 98
        '
        'CodiceFiscale1
        '
        Me.CodiceFiscale1.Text = "Codice Fiscale"
        Me.CodiceFiscale1.Width = 100
        '
        'DataAcc1
        '
        Me.DataAcc1.Text = "Data Accett."
        Me.DataAcc1.Width = 74
        '
        'NumAcc1
        '
        Me.NumAcc1.Text = "N. Acc."
        Me.NumAcc1.Width = 63
        '
        'CodStru1
        '
        Me.CodStru1.Text = "Cod. S.C."
        '
        'Email1
        '
        Me.Email1.Text = "Email"
        Me.Email1.Width = 100
        '
        'Telefono1
        '
        Me.Telefono1.Text = "Telefono"
        Me.Telefono1.Width = 80
        '
        'Stato1
        '
        Me.Stato1.Text = "Stato File"
        Me.Stato1.Width = 100
        '
        'FileName1
        '
        Me.FileName1.Text = "Nome File"
        Me.FileName1.Width = 1000
        '
        'lblPercent
        '
        Me.lblPercent.Location = New System.Drawing.Point(849, 9)
        Me.lblPercent.Name = "lblPercent"
        Me.lblPercent.Size = New System.Drawing.Size(31, 18)
        Me.lblPercent.TabIndex = 27
        Me.lblPercent.Text = "0"
        Me.lblPercent.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'pBar
        '
        Me.pBar.Location = New System.Drawing.Point(674, 5)
        Me.pBar.Name = "pBar"
        Me.pBar.Size = New System.Drawing.Size(169, 23)
        Me.pBar.TabIndex = 26
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.lstSMS)
        Me.TabPage1.Controls.Add(Me.btnQuery)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.cbxSelect)
        Me.TabPage1.Controls.Add(Me.btnLog)
        Me.TabPage1.Controls.Add(Me.DataLog)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(889, 480)
        Me.TabPage1.TabIndex = 2
        Me.TabPage1.Text = "SMS Log"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'lstSMS
        '
        Me.lstSMS.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstSMS.AutoArrange = False
        Me.lstSMS.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.DataOra, Me.ColumnHeader2, Me.ColumnHeader3, Me.ColumnHeader4, Me.ColumnHeader5, Me.ColumnHeader6, Me.ColumnHeader7, Me.ColumnHeader1})
        Me.lstSMS.FullRowSelect = True
        Me.lstSMS.Location = New System.Drawing.Point(14, 40)
        Me.lstSMS.Name = "lstSMS"
        Me.lstSMS.Size = New System.Drawing.Size(862, 432)
        Me.lstSMS.TabIndex = 32
        Me.lstSMS.UseCompatibleStateImageBehavior = False
        Me.lstSMS.View = System.Windows.Forms.View.Details
        '
        'DataOra
        '
        Me.DataOra.Text = "Data Ora Invio"
        Me.DataOra.Width = 118
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Num. Acc."
        Me.ColumnHeader2.Width = 62
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Data Acc."
        Me.ColumnHeader3.Width = 70
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "Codice Fiscale"
        Me.ColumnHeader4.Width = 114
        '
        'ColumnHeader5
        '
        Me.ColumnHeader5.Text = "Cognome"
        Me.ColumnHeader5.Width = 96
        '
        'ColumnHeader6
        '
        Me.ColumnHeader6.Text = "Nome"
        Me.ColumnHeader6.Width = 89
        '
        'ColumnHeader7
        '
        Me.ColumnHeader7.Text = "Telefono"
        Me.ColumnHeader7.Width = 72
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "SMS Id"
        Me.ColumnHeader1.Width = 263
        '
        'btnQuery
        '
        Me.btnQuery.BackColor = System.Drawing.Color.Turquoise
        Me.btnQuery.Location = New System.Drawing.Point(488, 12)
        Me.btnQuery.Name = "btnQuery"
        Me.btnQuery.Size = New System.Drawing.Size(139, 22)
        Me.btnQuery.TabIndex = 8
        Me.btnQuery.Text = "Esito Invio"
        Me.btnQuery.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(273, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(59, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Ordina per:"
        '
        'cbxSelect
        '
        Me.cbxSelect.FormattingEnabled = True
        Me.cbxSelect.Items.AddRange(New Object() {"Data Ora Invio", "Numero Accettazione", "Data Accettazione", "Codice Fiscale", "Cognome", "Nome", "Telefono", "Id"})
        Me.cbxSelect.Location = New System.Drawing.Point(338, 12)
        Me.cbxSelect.Name = "cbxSelect"
        Me.cbxSelect.Size = New System.Drawing.Size(140, 21)
        Me.cbxSelect.TabIndex = 3
        '
        'btnLog
        '
        Me.btnLog.Location = New System.Drawing.Point(199, 12)
        Me.btnLog.Name = "btnLog"
        Me.btnLog.Size = New System.Drawing.Size(68, 20)
        Me.btnLog.TabIndex = 2
        Me.btnLog.Text = "Carica"
        Me.btnLog.UseVisualStyleBackColor = True
        '
        'DataLog
        '
        Me.DataLog.Location = New System.Drawing.Point(14, 12)
        Me.DataLog.Name = "DataLog"
        Me.DataLog.Size = New System.Drawing.Size(179, 20)
        Me.DataLog.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(407, 12)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(71, 13)
        Me.Label2.TabIndex = 26
        Me.Label2.Text = "--> Server Ftp"
        '
        'txtFTPServer
        '
        Me.txtFTPServer.Enabled = False
        Me.txtFTPServer.Location = New System.Drawing.Point(484, 9)
        Me.txtFTPServer.Name = "txtFTPServer"
        Me.txtFTPServer.Size = New System.Drawing.Size(358, 20)
        Me.txtFTPServer.TabIndex = 25
        Me.txtFTPServer.Text = "ftp://ftp.reports-portal.example/reports-portal.example"
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(909, 539)
        Me.Controls.Add(Me.btnFolder)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtFTPServer)
        Me.Controls.Add(Me.btnAddFile)
        Me.Controls.Add(Me.btnSettings)
        Me.Controls.Add(Me.CmdUpload2)
        Me.Controls.Add(Me.btnAction)
        Me.Controls.Add(Me.txtPdfPath)
        Me.Controls.Add(Me.TabFiles)
        Me.Name = "MainForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DRANOLIX - Elaborazione/Upload Referti"
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.TabFiles.ResumeLayout(False)
        Me.Firma.ResumeLayout(False)
        Me.Firma.PerformLayout()
        Me.Upload.ResumeLayout(False)
        Me.Upload.PerformLayout()
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
