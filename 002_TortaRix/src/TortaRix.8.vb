Imports System.Net.Http
Imports System.Net.Http.Headers
Imports Newtonsoft.Json
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Xml.Schema
Imports System.Text

Imports System.Runtime.InteropServices
Imports System.Security.Cryptography.Xml
Imports System.Security.Cryptography.Pkcs
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates


Partial Public Class TortaRix
    Inherits System.Windows.Forms.UserControl

    Public Property FSE_SendError As Boolean
        Get
            Return m_FSE_SendError
        End Get
        Set(value As Boolean)
            m_FSE_SendError = value
        End Set
    End Property

    Public Property FSE_SendErrorDes As String
        Get
            Return m_FSE_SendErrorDes
        End Get
        Set(value As String)
            m_FSE_SendErrorDes = value
        End Set
    End Property

    Public Property SR_EndPoint As String
        Get
            Return m_SR_Endpoint
        End Get
        Set(value As String)
            m_SR_Endpoint = value
        End Set
    End Property

    Public Property FSE_PdfFilePath As String
        Get
            Return m_FSE_pdfFilePath
        End Get
        Set(value As String)
            m_FSE_pdfFilePath = value
        End Set
    End Property

    Public Property FSE_DocumentUniqueId As String
        Get
            Return m_FSE_DocumentUniqueId
        End Get
        Set(value As String)
            m_FSE_DocumentUniqueId = value
        End Set
    End Property

    Public Property ZCS_TokenJwt As String
        Get
            Return m_ZCS_TokenJwt
        End Get
        Set(value As String)
            m_ZCS_TokenJwt = value
        End Set
    End Property

    Public Property FSE_RegioneID As String
        Get
            Return m_FSE_RegioneID
        End Get
        Set(value As String)
            m_FSE_RegioneID = value
        End Set
    End Property

    Public Property PDF_PasswordEnabled As Boolean
        Get
            Return m_PDF_PasswordEnabled
        End Get
        Set(value As Boolean)
            m_PDF_PasswordEnabled = value
        End Set
    End Property

End Class
#Region "XmlValidationErrorBuilder"
''' <summary>
''' Collects schema validation errors from a ValidationEventHandler so they can all be reported in
''' one message instead of stopping at the first.
''' </summary>
Public Class XmlValidationErrorBuilder
    Private _errors As List(Of System.Xml.Schema.ValidationEventArgs)

    Sub New()
        Me._errors = New List(Of System.Xml.Schema.ValidationEventArgs)()
    End Sub

    Public Sub ValidationEventHandler(ByVal sender As Object, ByVal args As System.Xml.Schema.ValidationEventArgs)
        ' Warnings are dropped, so only errors count toward the report.
        If args.Severity = System.Xml.Schema.XmlSeverityType.[Error] Then
            Me._errors.Add(args)
        End If
    End Sub

    Public Function GetErrors() As String
        If Me._errors.Count > 0 Then
            Dim builder As New StringBuilder()
            builder.Append("The following ")
            builder.Append(Me._errors.Count.ToString())
            builder.AppendLine(" error(s) were found while validating the XML document against the XSD:")

            For Each err As System.Xml.Schema.ValidationEventArgs In Me._errors
                builder.Append("* ")
                builder.AppendLine(err.Message)
            Next

            Return builder.ToString()
        Else
            ' Nothing, not an empty string, means the document had no errors.
            Return Nothing
        End If
    End Function
End Class
#End Region
