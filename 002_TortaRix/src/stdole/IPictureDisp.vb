' Describes a COM dispatch picture interface, matched by its Guid, whose default member Handle is
' read through dispatch ID 0.
Imports TortaRix
Imports System.Reflection
Imports System.Runtime.InteropServices

Namespace Global.stdole
	<ComImport(), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), Guid("7BF80981-BF32-101A-8BBB-00AA00300CAB"), TypeIdentifier(), DefaultMember("Handle")>
	Public Interface IPictureDisp
		<DispId(0)>
		ReadOnly Property Handle() As Integer
	End Interface
End Namespace
