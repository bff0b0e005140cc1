''' <summary>
''' Capture window of the Wacom STU pad opened by WACOM_Sign: it connects to the pad and draws the
''' pen's strokes, scaled from the pad's tablet to an image of the pad's screen size. OK hands on
''' the image of the signature, Cancella clears it, Annulla gives up.
''' </summary>
Public Class FrmSign
    Inherits Form

    Private m_usbDevice As wgssSTU.IUsbDevice
    Private WithEvents m_tablet As New wgssSTU.Tablet
    Private m_capability As wgssSTU.ICapability
    Private m_bmpSign As Bitmap
    Private m_picSign As PictureBox
    ' Where the pen touched last; Nothing while it is lifted.
    Private m_lastPoint As Point?

    Public Sub New(usbDevice As wgssSTU.IUsbDevice)
        m_usbDevice = usbDevice
        If m_tablet.usbConnect(m_usbDevice, True).value <> 0 Then Throw New Exception("Impossibile collegarsi al dispositivo WACOM-STU")
        m_capability = m_tablet.getCapability()
        m_bmpSign = New Bitmap(CInt(m_capability.screenWidth), CInt(m_capability.screenHeight))
        ClearSign()

        Dim btnOk As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
        Dim btnClear As New Button With {.Text = "Cancella"}
        Dim btnCancel As New Button With {.Text = "Annulla", .DialogResult = DialogResult.Cancel}
        AddHandler btnClear.Click, Sub() ClearSign()
        Dim pnlButtons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True, .FlowDirection = FlowDirection.RightToLeft}
        pnlButtons.Controls.AddRange({btnCancel, btnOk, btnClear})
        m_picSign = New PictureBox With {.Image = m_bmpSign, .Dock = DockStyle.Fill}
        Me.Controls.Add(m_picSign)
        Me.Controls.Add(pnlButtons)
        Me.ClientSize = New Size(m_bmpSign.Width, m_bmpSign.Height + 40)
        Me.AcceptButton = btnOk
        Me.CancelButton = btnCancel
        Me.Text = "Firma"
    End Sub

    Public Function GetSigImage() As Bitmap
        Return m_bmpSign
    End Function

    Private Sub ClearSign()
        Using g = Graphics.FromImage(m_bmpSign)
            g.Clear(Color.White)
        End Using
        If m_picSign IsNot Nothing Then m_picSign.Invalidate()
    End Sub

    Private Sub m_tablet_onPenData(pPenData As wgssSTU.IPenData) Handles m_tablet.onPenData
        If pPenData.sw = 0 Then
            m_lastPoint = Nothing
            Return
        End If
        Dim pt As New Point(CInt(pPenData.x) * (m_bmpSign.Width - 1) \ m_capability.tabletMaxX,
                            CInt(pPenData.y) * (m_bmpSign.Height - 1) \ m_capability.tabletMaxY)
        If m_lastPoint.HasValue Then
            Using g = Graphics.FromImage(m_bmpSign), pen As New Pen(Color.Black, 2)
                g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                g.DrawLine(pen, m_lastPoint.Value, pt)
            End Using
            m_picSign.Invalidate()
        End If
        m_lastPoint = pt
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        m_tablet.disconnect()
        MyBase.OnFormClosed(e)
    End Sub
End Class
