''' <summary>
''' Wait dialog whose OK and Cancel handlers both just close the form.
''' </summary>
Public Class FrmWaitMsg

    Private Sub OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub
End Class
