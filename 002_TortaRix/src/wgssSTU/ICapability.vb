' Describes a COM interface, matched by its Guid, that reports tablet maximum X and Y and screen
' width and height as UShort values fetched by dispatch ID.
Imports TortaRix
Imports System.Runtime.InteropServices

Namespace Global.wgssSTU
	<ComImport(), Guid("200028BD-1A2E-4C77-BEBB-EBEF8989EFEA"), TypeIdentifier()>
	Public Interface ICapability
		<DispId(3073)>
		ReadOnly Property tabletMaxX() As UShort
		<DispId(3074)>
		ReadOnly Property tabletMaxY() As UShort
		<DispId(3076)>
		ReadOnly Property screenWidth() As UShort
		<DispId(3077)>
		ReadOnly Property screenHeight() As UShort
	End Interface
End Namespace
