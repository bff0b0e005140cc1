<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmLABFtpEmail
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
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ApriConPDFReaderToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EliminaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.CmdPassword = New System.Windows.Forms.Button()
        Me.btnFolder = New System.Windows.Forms.Button()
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
        Me.Cognome1 = New System.Windows.Forms.ColumnHeader()
        Me.Nome1 = New System.Windows.Forms.ColumnHeader()
        Me.CodiceFiscale1 = New System.Windows.Forms.ColumnHeader()
        Me.DataAcc1 = New System.Windows.Forms.ColumnHeader()
        Me.NumAcc1 = New System.Windows.Forms.ColumnHeader()
        Me.CodStru1 = New System.Windows.Forms.ColumnHeader()
        Me.Email1 = New System.Windows.Forms.ColumnHeader()
        Me.Telefono1 = New System.Windows.Forms.ColumnHeader()
        Me.Stato1 = New System.Windows.Forms.ColumnHeader()
        Me.FileName1 = New System.Windows.Forms.ColumnHeader()
        Me.lblPercent = New System.Windows.Forms.Label()
        Me.pBar = New System.Windows.Forms.ProgressBar()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtFTPServer = New System.Windows.Forms.TextBox()
        Me.dlgFolder = New System.Windows.Forms.FolderBrowserDialog()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.TabFiles.SuspendLayout()
        Me.Firma.SuspendLayout()
        Me.Upload.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtPdfPath
        '
        Me.txtPdfPath.Enabled = False
        Me.txtPdfPath.Location = New System.Drawing.Point(57, 8)
        Me.txtPdfPath.Name = "txtPdfPath"
        Me.txtPdfPath.Size = New System.Drawing.Size(344, 20)
        Me.txtPdfPath.TabIndex = 1
        Me.txtPdfPath.Text = "C:\LabnetW\refertiPdf"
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
        Me.CmdSign.Location = New System.Drawing.Point(803, 6)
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
        Me.btnUpload.Location = New System.Drawing.Point(296, 5)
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
        Me.CmdEmail2.Location = New System.Drawing.Point(422, 4)
        Me.CmdEmail2.Name = "CmdEmail2"
        Me.CmdEmail2.Size = New System.Drawing.Size(111, 25)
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
        Me.DataAcc.Width = 71
        '
        'NumAcc
        '
        Me.NumAcc.Text = "N. Acc."
        Me.NumAcc.Width = 54
        '
        'CodStrut
        '
        Me.CodStrut.Text = "Cod. S."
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
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AggiungiAllegatoPDFToolStripMenuItem, Me.ProteggiRefertoConPaswordToolStripMenuItem, Me.ToolStripMenuItem1, Me.ApriConPDFReaderToolStripMenuItem, Me.EliminaToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(237, 98)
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
        Me.CmdPassword.Location = New System.Drawing.Point(728, 6)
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
        'TabFiles
        '
        Me.TabFiles.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabFiles.ContextMenuStrip = Me.ContextMenuStrip1
        Me.TabFiles.Controls.Add(Me.Firma)
        Me.TabFiles.Controls.Add(Me.Upload)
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
        Me.btnUnchkAll.Location = New System.Drawing.Point(345, 6)
        Me.btnUnchkAll.Name = "btnUnchkAll"
        Me.btnUnchkAll.Size = New System.Drawing.Size(99, 24)
        Me.btnUnchkAll.TabIndex = 28
        Me.btnUnchkAll.Text = "Deseleziona Tutti"
        Me.btnUnchkAll.UseVisualStyleBackColor = True
        '
        'btnChkAll
        '
        Me.btnChkAll.Location = New System.Drawing.Point(240, 6)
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
        Me.ChkView.Location = New System.Drawing.Point(462, 11)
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
        Me.btnLoadPdf.Size = New System.Drawing.Size(229, 24)
        Me.btnLoadPdf.TabIndex = 25
        Me.btnLoadPdf.Text = "Carica (aggiorna) Referti da Elaborare"
        Me.btnLoadPdf.UseVisualStyleBackColor = True
        '
        'Upload
        '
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
        Me.lblCount.Location = New System.Drawing.Point(566, 11)
        Me.lblCount.Name = "lblCount"
        Me.lblCount.Size = New System.Drawing.Size(38, 16)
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
        Me.CodStru1.Text = "Cod. Str."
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
        Me.lblPercent.Location = New System.Drawing.Point(840, 11)
        Me.lblPercent.Name = "lblPercent"
        Me.lblPercent.Size = New System.Drawing.Size(38, 16)
        Me.lblPercent.TabIndex = 27
        Me.lblPercent.Text = "0"
        Me.lblPercent.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'pBar
        '
        Me.pBar.Location = New System.Drawing.Point(618, 6)
        Me.pBar.Name = "pBar"
        Me.pBar.Size = New System.Drawing.Size(216, 23)
        Me.pBar.TabIndex = 26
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
        Me.txtFTPServer.Text = "ftp://ftp.reports.example/upload"
        '
        'FrmLABFtpEmail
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
        Me.Name = "FrmLABFtpEmail"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "LABNET - Elaborazione/Upload Referti"
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.TabFiles.ResumeLayout(False)
        Me.Firma.ResumeLayout(False)
        Me.Firma.PerformLayout()
        Me.Upload.ResumeLayout(False)
        Me.Upload.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtPdfPath As TextBox
    Friend WithEvents btnAction As Button
    Friend WithEvents bWorker As System.ComponentModel.BackgroundWorker
    Friend WithEvents CmdUpload2 As Button
    Friend WithEvents btnSettings As Button
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents TabFiles As TabControl
    Friend WithEvents Firma As TabPage
    Friend WithEvents Upload As TabPage
    Friend WithEvents CmdSign As Button
    Friend WithEvents Label2 As Label
    Friend WithEvents txtFTPServer As TextBox
    Friend WithEvents btnLoadPdf As Button
    Friend WithEvents btnUnchkAll As Button
    Friend WithEvents btnChkAll As Button
    Friend WithEvents ChkView As CheckBox
    Friend WithEvents btnAddReady As Button
    Friend WithEvents btnAddFile As Button
    Friend WithEvents btnUpload As Button
    Friend WithEvents lblPercent As Label
    Friend WithEvents pBar As ProgressBar
    Friend WithEvents lstCollection As ListView
    Friend WithEvents Cognome1 As ColumnHeader
    Friend WithEvents Nome1 As ColumnHeader
    Friend WithEvents CodiceFiscale1 As ColumnHeader
    Friend WithEvents DataAcc1 As ColumnHeader
    Friend WithEvents NumAcc1 As ColumnHeader
    Friend WithEvents CodStru1 As ColumnHeader
    Friend WithEvents Email1 As ColumnHeader
    Friend WithEvents Telefono1 As ColumnHeader
    Friend WithEvents Stato1 As ColumnHeader
    Friend WithEvents FileName1 As ColumnHeader
    Friend WithEvents LstPDF As ListView
    Friend WithEvents Cognome As ColumnHeader
    Friend WithEvents Nome As ColumnHeader
    Friend WithEvents CodFisc As ColumnHeader
    Friend WithEvents DataAcc As ColumnHeader
    Friend WithEvents NumAcc As ColumnHeader
    Friend WithEvents CodStrut As ColumnHeader
    Friend WithEvents Email As ColumnHeader
    Friend WithEvents Telefono As ColumnHeader
    Friend WithEvents Stato As ColumnHeader
    Friend WithEvents FileName As ColumnHeader
    Friend WithEvents CmdEmail2 As Button
    Friend WithEvents ContextMenuStrip1 As ContextMenuStrip
    Friend WithEvents AggiungiAllegatoPDFToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents EliminaToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ProteggiRefertoConPaswordToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As ToolStripSeparator
    Friend WithEvents ApriConPDFReaderToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ChkEmail As CheckBox
    Friend WithEvents lblCount As Label
    Friend WithEvents btnHelp As Button
    Friend WithEvents CmdPassword As Button
    Friend WithEvents btnFolder As Button
    Friend WithEvents dlgFolder As FolderBrowserDialog
End Class
