' Stand-in for the Wacom STU SDK's COM library wgssSTU (UsbDevices, IUsbDevice, Tablet, ICapability,
' IPenData): no COM or pad here. UsbDevices lists the pads put in UsbDevices.Connected (none by
' default); a pad (UsbDevice) has the size it is made with and sends to the Tablet connected to it
' the pen data its Pen method is fed. ICapability and IPenData are declared here with the GUIDs and
' members of the control's embedded copies (002_TortaRix/src/wgssSTU), which Mono cannot make
' equivalent to another assembly's types.
Imports System.Runtime.InteropServices

Namespace wgssSTU
    Public Interface IUsbDevice
    End Interface

    <Guid("200028BD-1A2E-4C77-BEBB-EBEF8989EFEA")>
    Public Interface ICapability
        ReadOnly Property tabletMaxX() As UShort
        ReadOnly Property tabletMaxY() As UShort
        ReadOnly Property screenWidth() As UShort
        ReadOnly Property screenHeight() As UShort
    End Interface

    <Guid("20003BCE-8DD9-43AD-819B-F746171CA1EC")>
    Public Interface IPenData
        ReadOnly Property sw() As Byte
        ReadOnly Property x() As UShort
        ReadOnly Property y() As UShort
    End Interface

    Public Interface IErrorCode
        ReadOnly Property value() As Integer
    End Interface

    Public Class UsbDevices
        Inherits System.Collections.Generic.List(Of IUsbDevice)

        ' The pads plugged in.
        Public Shared ReadOnly Connected As New System.Collections.Generic.List(Of IUsbDevice)

        Public Sub New()
            AddRange(Connected)
        End Sub
    End Class

    ' A pad: its tablet and screen size, and the tablet connected to it.
    Public Class UsbDevice
        Implements IUsbDevice, ICapability

        Private ReadOnly m_size As UShort()
        Friend m_tablet As Tablet

        Public Sub New(tabletMaxX As UShort, tabletMaxY As UShort, screenWidth As UShort, screenHeight As UShort)
            m_size = {tabletMaxX, tabletMaxY, screenWidth, screenHeight}
        End Sub

        Public ReadOnly Property tabletMaxX As UShort Implements ICapability.tabletMaxX
            Get
                Return m_size(0)
            End Get
        End Property
        Public ReadOnly Property tabletMaxY As UShort Implements ICapability.tabletMaxY
            Get
                Return m_size(1)
            End Get
        End Property
        Public ReadOnly Property screenWidth As UShort Implements ICapability.screenWidth
            Get
                Return m_size(2)
            End Get
        End Property
        Public ReadOnly Property screenHeight As UShort Implements ICapability.screenHeight
            Get
                Return m_size(3)
            End Get
        End Property

        ' The pen touches (sw 1) or leaves (sw 0) the pad at x, y: the connected tablet gets it.
        Public Sub Pen(sw As Byte, x As UShort, y As UShort)
            If m_tablet IsNot Nothing Then m_tablet.Send(New PenData With {.m_sw = sw, .m_x = x, .m_y = y})
        End Sub
    End Class

    Friend Class PenData
        Implements IPenData
        Friend m_sw As Byte, m_x As UShort, m_y As UShort

        Public ReadOnly Property sw As Byte Implements IPenData.sw
            Get
                Return m_sw
            End Get
        End Property
        Public ReadOnly Property x As UShort Implements IPenData.x
            Get
                Return m_x
            End Get
        End Property
        Public ReadOnly Property y As UShort Implements IPenData.y
            Get
                Return m_y
            End Get
        End Property
    End Class

    Friend Class ErrorCode
        Implements IErrorCode
        Friend m_value As Integer

        Public ReadOnly Property value As Integer Implements IErrorCode.value
            Get
                Return m_value
            End Get
        End Property
    End Class

    Public Class Tablet
        Private m_device As UsbDevice

        Public Event onPenData(pPenData As IPenData)

        ' 0 when connected; 1 when the device is no pad or another tablet holds it.
        Public Function usbConnect(usbDevice As IUsbDevice, exclusiveLock As Boolean) As IErrorCode
            Dim pad = TryCast(usbDevice, UsbDevice)
            If pad Is Nothing OrElse pad.m_tablet IsNot Nothing Then Return New ErrorCode With {.m_value = 1}
            m_device = pad
            pad.m_tablet = Me
            Return New ErrorCode
        End Function

        Public Function getCapability() As ICapability
            Return m_device
        End Function

        Public Sub disconnect()
            If m_device IsNot Nothing Then m_device.m_tablet = Nothing
            m_device = Nothing
        End Sub

        Friend Sub Send(penData As IPenData)
            RaiseEvent onPenData(penData)
        End Sub
    End Class
End Namespace
