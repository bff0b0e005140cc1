<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormCert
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
        Me.LstCert = New System.Windows.Forms.ListBox()
        Me.SuspendLayout()
        '
        'LstCert
        '
        Me.LstCert.FormattingEnabled = True
        Me.LstCert.Location = New System.Drawing.Point(4, 1)
        Me.LstCert.Name = "LstCert"
        Me.LstCert.Size = New System.Drawing.Size(757, 173)
        Me.LstCert.Sorted = True
        Me.LstCert.TabIndex = 0
        '
        'FormCert
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(765, 224)
        Me.Controls.Add(Me.LstCert)
        Me.Name = "FormCert"
        Me.Text = "Elenco Certificati Disponibili"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LstCert As System.Windows.Forms.ListBox

End Class
