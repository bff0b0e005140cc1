''' <summary>
''' Capture window of the Wacom STU pad opened by WACOM_Sign: OK hands on the image of the
''' signature. The pad connection and the drawing of its strokes come with the pad's issue.
''' </summary>
Public Class FrmSign
    Inherits Form

    Private m_usbDevice As wgssSTU.IUsbDevice
    Private m_bmpSign As New Bitmap(400, 200)

    Public Sub New(usbDevice As wgssSTU.IUsbDevice)
        m_usbDevice = usbDevice
        Dim btnOk As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
        Dim btnCancel As New Button With {.Text = "Annulla", .DialogResult = DialogResult.Cancel, .Dock = DockStyle.Bottom}
        Me.Controls.Add(New PictureBox With {.Image = m_bmpSign, .Dock = DockStyle.Fill})
        Me.Controls.Add(btnOk)
        Me.Controls.Add(btnCancel)
        Me.AcceptButton = btnOk
        Me.CancelButton = btnCancel
        Me.Text = "Firma"
    End Sub

    Public Function GetSigImage() As Bitmap
        Return m_bmpSign
    End Function
End Class
