<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmPdf
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmPdf))
        Me.PdfReader = New AxAcroPDFLib.AxAcroPDF()
        Me.btnSign = New System.Windows.Forms.Button()
        Me.btnAllega = New System.Windows.Forms.Button()
        Me.btnPw = New System.Windows.Forms.Button()
        Me.btnEsc = New System.Windows.Forms.Button()
        Me.lblClipboard = New System.Windows.Forms.Label()
        CType(Me.PdfReader, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PdfReader
        '
        Me.PdfReader.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PdfReader.Enabled = True
        Me.PdfReader.Location = New System.Drawing.Point(1, 5)
        Me.PdfReader.Name = "PdfReader"
        Me.PdfReader.OcxState = CType(resources.GetObject("PdfReader.OcxState"), System.Windows.Forms.AxHost.State)
        Me.PdfReader.Size = New System.Drawing.Size(579, 597)
        Me.PdfReader.TabIndex = 0
        '
        'btnSign
        '
        Me.btnSign.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSign.Location = New System.Drawing.Point(416, 608)
        Me.btnSign.Name = "btnSign"
        Me.btnSign.Size = New System.Drawing.Size(89, 22)
        Me.btnSign.TabIndex = 1
        Me.btnSign.Text = "Firma"
        Me.btnSign.UseVisualStyleBackColor = True
        '
        'btnAllega
        '
        Me.btnAllega.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAllega.Location = New System.Drawing.Point(226, 608)
        Me.btnAllega.Name = "btnAllega"
        Me.btnAllega.Size = New System.Drawing.Size(89, 22)
        Me.btnAllega.TabIndex = 2
        Me.btnAllega.Text = "Allega Pdf"
        Me.btnAllega.UseVisualStyleBackColor = True
        '
        'btnPw
        '
        Me.btnPw.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPw.Location = New System.Drawing.Point(321, 608)
        Me.btnPw.Name = "btnPw"
        Me.btnPw.Size = New System.Drawing.Size(89, 22)
        Me.btnPw.TabIndex = 3
        Me.btnPw.Text = "Password"
        Me.btnPw.UseVisualStyleBackColor = True
        '
        'btnEsc
        '
        Me.btnEsc.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEsc.Location = New System.Drawing.Point(511, 608)
        Me.btnEsc.Name = "btnEsc"
        Me.btnEsc.Size = New System.Drawing.Size(56, 22)
        Me.btnEsc.TabIndex = 4
        Me.btnEsc.Text = "Esci"
        Me.btnEsc.UseVisualStyleBackColor = True
        '
        'lblClipboard
        '
        Me.lblClipboard.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblClipboard.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblClipboard.ForeColor = System.Drawing.Color.Red
        Me.lblClipboard.Location = New System.Drawing.Point(12, 608)
        Me.lblClipboard.Name = "lblClipboard"
        Me.lblClipboard.Size = New System.Drawing.Size(196, 32)
        Me.lblClipboard.TabIndex = 6
        Me.lblClipboard.Text = "Click destro > Incolla per la Password Automatica"
        '
        'FrmPdf
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(579, 642)
        Me.Controls.Add(Me.lblClipboard)
        Me.Controls.Add(Me.btnEsc)
        Me.Controls.Add(Me.btnPw)
        Me.Controls.Add(Me.btnAllega)
        Me.Controls.Add(Me.btnSign)
        Me.Controls.Add(Me.PdfReader)
        Me.Name = "FrmPdf"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "PDF Reader"
        CType(Me.PdfReader, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents PdfReader As AxAcroPDFLib.AxAcroPDF
    Friend WithEvents btnSign As System.Windows.Forms.Button
    Friend WithEvents btnAllega As Button
    Friend WithEvents btnPw As Button
    Friend WithEvents btnEsc As Button
    Friend WithEvents lblClipboard As Label
End Class
