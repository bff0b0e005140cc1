<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmFSE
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
        Me.Button1 = New System.Windows.Forms.Button()
        Me.btnSendDoc = New System.Windows.Forms.Button()
        Me.textBoxResponse = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(468, 226)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "Close"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'btnSendDoc
        '
        Me.btnSendDoc.Location = New System.Drawing.Point(41, 12)
        Me.btnSendDoc.Name = "btnSendDoc"
        Me.btnSendDoc.Size = New System.Drawing.Size(220, 23)
        Me.btnSendDoc.TabIndex = 1
        Me.btnSendDoc.Text = "Send Document"
        Me.btnSendDoc.UseVisualStyleBackColor = True
        '
        'textBoxResponse
        '
        Me.textBoxResponse.Location = New System.Drawing.Point(41, 56)
        Me.textBoxResponse.Multiline = True
        Me.textBoxResponse.Name = "textBoxResponse"
        Me.textBoxResponse.Size = New System.Drawing.Size(502, 151)
        Me.textBoxResponse.TabIndex = 2
        '
        'FrmFSE
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(574, 261)
        Me.Controls.Add(Me.textBoxResponse)
        Me.Controls.Add(Me.btnSendDoc)
        Me.Controls.Add(Me.Button1)
        Me.Name = "FrmFSE"
        Me.Text = "Test FSE"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents btnSendDoc As System.Windows.Forms.Button
    Friend WithEvents textBoxResponse As System.Windows.Forms.TextBox
End Class
