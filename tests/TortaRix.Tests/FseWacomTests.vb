Imports System.Drawing
Imports System.IO
Imports Ctl = TortaRix.TortaRix

' Mono's WinForms crashes the test host now and then when test classes make forms on parallel
' threads, and CloseDialogs closes any test's dialogs: the tests run one after the other.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class FseWacomTests

    <Fact>
    Public Sub FseTestWindowPublishesThePdf()
        EnsureServices()
        ' the form's fixed D:\LabnetW\ProvaFSE.pdf, as MONO_IOMAP finds it below the current folder
        Dim pdf = Path.Combine(Environment.CurrentDirectory, "D:", "LabnetW", "ProvaFSE.pdf")
        Directory.CreateDirectory(Path.GetDirectoryName(pdf))
        Dim bytes = System.Text.Encoding.ASCII.GetBytes("%PDF-1.4" & vbLf & "% prova " & Guid.NewGuid().ToString() & vbLf & "%%EOF")
        File.WriteAllBytes(pdf, bytes)
        Dim ctl As New Ctl()
        ctl.FSE_ShowTest()
        Dim frm = Application.OpenForms.OfType(Of Global.TortaRix.FrmFSE)().Last()
        Dim send = CType(frm.Controls("btnSendDoc"), Button), response = frm.Controls("textBoxResponse")

        ' the token service does not know the form's user: the error is shown, no id
        Dim users = Path.Combine(Path.GetTempPath(), "x1v1-users.txt")
        File.WriteAllText(users, "altro:pwd")
        Try
            Assert.Equal(1, TortaRixTests.CloseDialogs(Sub() send.PerformClick()))
        Finally
            File.Delete(users)
        End Try
        Assert.Equal("", response.Text)

        Assert.Equal(0, TortaRixTests.CloseDialogs(Sub() send.PerformClick()))
        Dim id = response.Text.Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries).Last()
        Assert.StartsWith("2.16.840.1.113883.2.9.2.4.5.1.1.1.1.", id)
        Assert.Equal(bytes, File.ReadAllBytes(Path.Combine(Path.GetTempPath(), "x1v1-repository", id)))
        frm.Close()
    End Sub

    <Fact>
    Public Sub WacomPadSignatureBecomesTheImage()
        Dim pad As New wgssSTU.UsbDevice(9600, 6000, 320, 200)
        wgssSTU.UsbDevices.Connected.Add(pad)
        Try
            Dim ctl As New Ctl()
            ' the signer draws a diagonal stroke and presses OK; then the OLE picture step, which
            ' needs Windows, reports its exception in one message
            Assert.Equal(1, Sign(ctl, Sub(frm)
                                          pad.Pen(1, 960, 600) : pad.Pen(1, 8640, 5400) : pad.Pen(0, 8640, 5400)
                                          frm.AcceptButton.PerformClick()
                                      End Sub))
            Dim img = ctl.WACOM_BmpSign()
            Assert.Equal(New Size(320, 200), img.Size)
            Assert.True(img.GetPixel(159, 99).R < 128)
            Assert.Equal(Color.White.ToArgb(), img.GetPixel(300, 10).ToArgb())

            ' a stroke then Annulla: no signature, and the earlier image stays
            Dim signed = True
            Assert.Equal(0, Sign(ctl, Sub(frm)
                                          pad.Pen(1, 9000, 100) : pad.Pen(1, 100, 5900)
                                          frm.CancelButton.PerformClick()
                                      End Sub, signed))
            Assert.False(signed)
            Assert.Same(img, ctl.WACOM_BmpSign())
            Assert.Equal(Color.White.ToArgb(), img.GetPixel(300, 10).ToArgb())
        Finally
            wgssSTU.UsbDevices.Connected.Remove(pad)
        End Try
    End Sub

    ' Runs WACOM_Sign, hands its FrmSign to onPad and closes the other dialogs, which it counts;
    ' signed gets what WACOM_Sign answered.
    Private Shared Function Sign(ctl As Ctl, onPad As Action(Of Form), Optional ByRef signed As Boolean = False) As Integer
        Dim others = 0
        Using t As New Timer With {.Interval = 200}
            AddHandler t.Tick, Sub()
                                   For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList()
                                       If TypeOf f Is Global.TortaRix.FrmSign Then onPad(f) Else f.Close() : others += 1
                                   Next
                               End Sub
            t.Start()
            signed = ctl.WACOM_Sign()
        End Using
        Return others
    End Function

End Class
