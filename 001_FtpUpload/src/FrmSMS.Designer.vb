<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSMS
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
        Me.txtNumTel = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtMsg = New System.Windows.Forms.TextBox()
        Me.lblNumAcc = New System.Windows.Forms.Label()
        Me.TxtNumAcc = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtPw = New System.Windows.Forms.TextBox()
        Me.btnSend = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtId = New System.Windows.Forms.TextBox()
        Me.btnStatus = New System.Windows.Forms.Button()
        Me.txtStatus = New System.Windows.Forms.TextBox()
        Me.btnExit = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'txtNumTel
        '
        Me.txtNumTel.Location = New System.Drawing.Point(103, 25)
        Me.txtNumTel.Name = "txtNumTel"
        Me.txtNumTel.Size = New System.Drawing.Size(122, 20)
        Me.txtNumTel.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(14, 32)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(65, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Numero Tel."
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(14, 123)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(60, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Testo SMS"
        '
        'txtMsg
        '
        Me.txtMsg.Location = New System.Drawing.Point(103, 120)
        Me.txtMsg.MaxLength = 160
        Me.txtMsg.Multiline = True
        Me.txtMsg.Name = "txtMsg"
        Me.txtMsg.Size = New System.Drawing.Size(219, 90)
        Me.txtMsg.TabIndex = 3
        '
        'lblNumAcc
        '
        Me.lblNumAcc.AutoSize = True
        Me.lblNumAcc.Location = New System.Drawing.Point(14, 58)
        Me.lblNumAcc.Name = "lblNumAcc"
        Me.lblNumAcc.Size = New System.Drawing.Size(83, 13)
        Me.lblNumAcc.TabIndex = 5
        Me.lblNumAcc.Text = "N. Accettazione"
        '
        'TxtNumAcc
        '
        Me.TxtNumAcc.Location = New System.Drawing.Point(103, 51)
        Me.TxtNumAcc.Name = "TxtNumAcc"
        Me.TxtNumAcc.Size = New System.Drawing.Size(122, 20)
        Me.TxtNumAcc.TabIndex = 1
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(14, 84)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(53, 13)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "Password"
        '
        'txtPw
        '
        Me.txtPw.Location = New System.Drawing.Point(103, 77)
        Me.txtPw.Name = "txtPw"
        Me.txtPw.Size = New System.Drawing.Size(122, 20)
        Me.txtPw.TabIndex = 2
        '
        'btnSend
        '
        Me.btnSend.Location = New System.Drawing.Point(105, 225)
        Me.btnSend.Name = "btnSend"
        Me.btnSend.Size = New System.Drawing.Size(217, 27)
        Me.btnSend.TabIndex = 4
        Me.btnSend.Text = "Invia SMS"
        Me.btnSend.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(27, 269)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(70, 13)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "Id Messaggio"
        '
        'txtId
        '
        Me.txtId.Location = New System.Drawing.Point(105, 262)
        Me.txtId.Name = "txtId"
        Me.txtId.Size = New System.Drawing.Size(219, 20)
        Me.txtId.TabIndex = 5
        '
        'btnStatus
        '
        Me.btnStatus.Location = New System.Drawing.Point(229, 299)
        Me.btnStatus.Name = "btnStatus"
        Me.btnStatus.Size = New System.Drawing.Size(95, 27)
        Me.btnStatus.TabIndex = 6
        Me.btnStatus.Text = "Esito Invio"
        Me.btnStatus.UseVisualStyleBackColor = True
        '
        'txtStatus
        '
        Me.txtStatus.Location = New System.Drawing.Point(17, 332)
        Me.txtStatus.Multiline = True
        Me.txtStatus.Name = "txtStatus"
        Me.txtStatus.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtStatus.Size = New System.Drawing.Size(305, 104)
        Me.txtStatus.TabIndex = 7
        '
        'btnExit
        '
        Me.btnExit.Location = New System.Drawing.Point(229, 450)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(95, 27)
        Me.btnExit.TabIndex = 8
        Me.btnExit.Text = "Esci"
        Me.btnExit.UseVisualStyleBackColor = True
        '
        'FrmSMS
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(357, 496)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.txtStatus)
        Me.Controls.Add(Me.btnStatus)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtId)
        Me.Controls.Add(Me.btnSend)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtPw)
        Me.Controls.Add(Me.lblNumAcc)
        Me.Controls.Add(Me.TxtNumAcc)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtMsg)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtNumTel)
        Me.Name = "FrmSMS"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Test Invio SMS"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtNumTel As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtMsg As System.Windows.Forms.TextBox
    Friend WithEvents lblNumAcc As System.Windows.Forms.Label
    Friend WithEvents TxtNumAcc As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtPw As System.Windows.Forms.TextBox
    Friend WithEvents btnSend As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtId As System.Windows.Forms.TextBox
    Friend WithEvents btnStatus As System.Windows.Forms.Button
    Friend WithEvents txtStatus As System.Windows.Forms.TextBox
    Friend WithEvents btnExit As System.Windows.Forms.Button
End Class
