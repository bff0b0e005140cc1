' Reorders a character string and passes it to xStr, and drives signature capture on a Wacom STU
' pad through the wgssSTU COM library. WACOM_Sign opens a FrmSign dialog on the device that
' WACOM_UsbDeviceId selects from m_wacom_usbDevices. When the dialog returns OK, it stores the
' captured bitmap and an IPictureDisp converted from it. WACOM_BmpSign and WACOM_ImgSign return
' those stored images, so they reflect a capture only after WACOM_Sign has succeeded.
Imports System.Security.Cryptography
Imports Newtonsoft.Json
Imports System.Web
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

Imports Eu.Dedalus.X1V1Gateway
Imports Eu.Dedalus.X1V1Gateway.Command.Document
Imports Eu.Dedalus.X1V1Gateway.Command.Community
Imports Eu.Dedalus.X1V1Gateway.Entities
Imports Eu.Dedalus.X1V1Gateway.Exceptions.ExternalExceptions
Imports Eu.Dedalus.X1V1Gateway.Exceptions.InternalExceptions
Imports Eu.Dedalus.X1V1Gateway.Command
Imports Eu.Dedalus.X1V1Gateway.Command.Urgency
Imports Eu.Dedalus.X1V1Gateway.Entities.SrvPro
Imports Eu.Dedalus.X1V1Gateway.Exceptions.SrvProExternalExceptions

Partial Public Class TortaRix
    Inherits UserControl


#Region "Proprieta condivise"
    '-----WACOM STU-8 connection
#End Region

    Function UnObfuscateString(ByVal sInput As String, ByVal x As Integer) As String
        Dim L As Integer
        Dim h As Integer
        Dim SGlicth As Integer
        Dim sResult As String

        Dim des As String

        des = ""
        sResult = ""
        L = sInput.Length()

        ' SGlicth is 1 for odd lengths. h is the length of the back half, and for odd lengths the
        ' front half holds one extra character.
        SGlicth = L Mod 2
        h = L \ 2

        ' Walks the front half backwards, interleaving characters from the back half. For example,
        ' length 4 yields positions 4,2,3,1 and length 5 yields 3,5,2,4,1.
        For x2 = (h + SGlicth) To 1 Step -1
            If SGlicth = 0 Then
                des = des + Mid(sInput, x2 + h, 1)
            End If
            des = des + Mid(sInput, x2, 1)
            If (SGlicth = 1 And x2 <> 1) Then
                des = des + Mid(sInput, x2 + h, 1)
            End If
        Next
        Return (xStr(des, x))
    End Function


#Region "Funzioni caricamento immagine firma"
    Function WACOM_ImgSign() As stdole.IPictureDisp
        Return (m_wacom_ImgSign)
    End Function
    Function WACOM_BmpSign() As Bitmap
        Return (m_wacom_bmpSign)
    End Function
    Function WACOM_UsbDevices() As Integer
        Dim usbDevices As wgssSTU.UsbDevices
        ' Creates a new COM instance from the CLSID on each call, so the count comes from this
        ' instance and not from m_wacom_usbDevices.
        Dim comptype As Type = System.Runtime.InteropServices.Marshal.GetTypeFromCLSID(New Guid("2000D7A5-64F7-4826-B56E-85ACC618E4D6"))
        usbDevices = CType(Activator.CreateInstance(comptype), wgssSTU.UsbDevices)

        Return usbDevices.Count
    End Function
    Function WACOM_Sign() As Boolean
        Dim bresult As Boolean
        ' With no device, it shows a message that no WACOM-STU device is connected and returns
        ' False without opening the dialog.
        If m_wacom_usbDevices.Count <> 0 Then
            Try
                Dim usbDevice As wgssSTU.IUsbDevice

                usbDevice = m_wacom_usbDevices.Item(WACOM_UsbDeviceId)

                Dim sig = New FrmSign(usbDevice)

                ' Returns True only for a confirmed capture; otherwise both images keep their
                ' earlier values.
                Dim signResult = sig.ShowDialog()
                If signResult = DialogResult.OK Then
                    m_wacom_bmpSign = sig.GetSigImage()
                    m_wacom_ImgSign = ConvertImage.FromSystemDrawingImage(m_wacom_bmpSign)
                End If
                sig.Dispose()
                bresult = (signResult = DialogResult.OK)
            Catch excp As Exception
                MsgBox("Exception: " & excp.Message)
                bresult = False
            End Try

        Else
            MsgBox("Nessun dispositivo WACOM-STU collegato")
            bresult = False
        End If
        Return bresult
    End Function
#End Region

#Region "Proprieta condivise"
#End Region

End Class
