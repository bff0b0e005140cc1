''' <summary>
''' Password prompt shown at start when the program has no arguments; it only closes.
''' </summary>
Public Class FrmPw
    Inherits System.Windows.Forms.Form

    Private WithEvents txtPw As New TextBox With {.UseSystemPasswordChar = True, .Location = New Point(12, 12), .Width = 200}
    Private WithEvents btnOk As New Button With {.Text = "Ok", .Location = New Point(218, 10), .DialogResult = DialogResult.OK}

    Public Sub New()
        Me.Text = "Password"
        Me.ClientSize = New Size(300, 44)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Controls.AddRange({txtPw, btnOk})
        Me.AcceptButton = btnOk
    End Sub
End Class
