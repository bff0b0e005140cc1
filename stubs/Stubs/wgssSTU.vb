' Stand-in for the Wacom STU SDK's COM library wgssSTU (UsbDevices, IUsbDevice): no COM or pad here.
' It holds the pads it is given; none by default.
Namespace wgssSTU
    Public Interface IUsbDevice
    End Interface

    Public Class UsbDevices
        Inherits System.Collections.Generic.List(Of IUsbDevice)
    End Class
End Namespace
