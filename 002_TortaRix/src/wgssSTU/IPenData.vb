' Describes a COM interface, matched by its Guid, that exposes one pen sample as the byte sw and
' the UShort x and y coordinates.
Imports TortaRix
Imports System.Runtime.InteropServices

Namespace Global.wgssSTU
	<ComImport(), Guid("20003BCE-8DD9-43AD-819B-F746171CA1EC"), TypeIdentifier()>
	Public Interface IPenData
		<DispId(3330)>
		ReadOnly Property sw() As Byte
		<DispId(3332)>
		ReadOnly Property x() As UShort
		<DispId(3333)>
		ReadOnly Property y() As UShort
	End Interface
End Namespace
