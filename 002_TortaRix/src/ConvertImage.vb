' Converts a System.Drawing Bitmap into a COM stdole.IPictureDisp, deriving from AxHost only to
' reach its protected shared GetIPictureFromPicture helper.
Imports System.Windows.Forms
Imports System.Drawing

''' <summary>
''' Informazioni utili:
''' http://www.kellasoft.it/html_aspnet_conversione.aspx
''' http://www.codeproject.com/Articles/1364/Convert-Images-with-C
''' https://www.developpez.net/forums/d523409/dotnet/developpement-dotnet/importer-iunknown-iuproject-microsoftlanguage/interop-comvb6/convertir-objet-system-drawing-image-compatible/#post2460680
''' </summary>
Public Class ConvertImage
    Inherits System.Windows.Forms.AxHost

    Public Sub New()
        ' AxHost requires a class GUID string, but the shared conversion below never needs an
        ' instance.
        MyBase.New("59EE46BA-677D-4d20-BF10-8D8067CB8B32")
    End Sub 'New

    Public Shared Function FromSystemDrawingImage(ByVal img As Bitmap) As stdole.IPictureDisp
        ' GetIPictureFromPicture returns Object, hence the cast.
        FromSystemDrawingImage = DirectCast(GetIPictureFromPicture(img), stdole.IPictureDisp)
    End Function


End Class
