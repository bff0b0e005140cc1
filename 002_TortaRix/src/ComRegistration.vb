Imports Microsoft.Win32
Imports System.Runtime.InteropServices

''' <summary>
''' Called by regasm through the control's ComRegisterFunction/ComUnregisterFunction: writes and
''' removes the keys that make the COM class an ActiveX control for the host.
''' </summary>
Friend Module ComRegistration

    Sub RegisterControl(ByVal t As Type)
        Using key As RegistryKey = Registry.ClassesRoot.CreateSubKey("CLSID\" & t.GUID.ToString("B"))
            key.CreateSubKey("Control").Close()
            key.CreateSubKey("MiscStatus").SetValue("", "131457")
            key.CreateSubKey("TypeLib").SetValue("", Marshal.GetTypeLibGuidForAssembly(t.Assembly).ToString("B"))
            Dim ver As Version = t.Assembly.GetName().Version
            key.CreateSubKey("Version").SetValue("", ver.Major & "." & ver.Minor)
        End Using
    End Sub

    Sub UnregisterControl(ByVal t As Type)
        Using key As RegistryKey = Registry.ClassesRoot.OpenSubKey("CLSID\" & t.GUID.ToString("B"), True)
            If key Is Nothing Then Return
            For Each name In {"Control", "MiscStatus", "TypeLib", "Version"}
                key.DeleteSubKeyTree(name, False)
            Next
        End Using
    End Sub

End Module
