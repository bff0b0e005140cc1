' Gives a Windows Forms user control its settings as public properties that pass values straight
' to and from private fields, plus a class that gathers schema validation errors. EsamiCount is
' the one setter with side effects: it rebuilds the exam list, so setting it after exams were
' filled empties them. XmlValidationErrorBuilder is fed by a validation callback and then read
' through GetErrors, which yields Nothing when no error was reported.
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

    ''' <summary>
    ''' Number of exams of the report. Setting it starts the report's list anew with that many empty
    ''' exams, which the exam names of FSE_FieldValue then fill one by one (see EsamiIndex).
    ''' </summary>
    Public Property EsamiCount As Integer
        Get
            Return m_EsamiCount
        End Get
        Set(value As Integer)
            m_EsamiCount = value
            ' Clearing drops every exam filled before, even when the count is set again to the
            ' same value; for example, 3 leaves three new cdaEsame, and a value of 0 or less
            ' leaves the list empty because the loop never runs.
            m_Esami.Clear()
            For i As Integer = 1 To value
                m_Esami.Add(New cdaEsame)
            Next
        End Set
    End Property

    ''' <summary>
    ''' The exam, from 0 to EsamiCount - 1, that the exam names of FSE_FieldValue fill.
    ''' </summary>
    Public Property EsamiIndex As Integer
        Get
            Return m_EsamiIndex
        End Get
        Set(value As Integer)
            ' The value is kept as given, with no check against EsamiCount or the size of the exam
            ' list.
            m_EsamiIndex = value
        End Set
    End Property

    ''' <summary>
    ''' Now as an HL7 time stamp with its offset, e.g. "20240115103000+0100".
    ''' </summary>
    Private ReadOnly Property TodayTime As String
        Get
            ' The "zzz" specifier writes the offset as "+01:00"; removing the colon gives the
            ' "+0100" form, and the format holds no other colon. The invariant culture keeps the
            ' output independent of the machine's regional settings.
            Return Now.ToString("yyyyMMddHHmmsszzz", Globalization.CultureInfo.InvariantCulture).Replace(":", "")
        End Get
    End Property

End Class
#Region "XmlValidationErrorBuilder"
Public Class XmlValidationErrorBuilder
    ''' <summary>
    ''' Errors are only ever added, never cleared, so one instance serves a single validation run.
    ''' </summary>
    Private _errors As List(Of System.Xml.Schema.ValidationEventArgs)

    Sub New()
        Me._errors = New List(Of System.Xml.Schema.ValidationEventArgs)()
    End Sub

    Public Sub ValidationEventHandler(ByVal sender As Object, ByVal args As System.Xml.Schema.ValidationEventArgs)
        ' Warnings are ignored, so a document that raises only warnings leaves the list empty and
        ' counts as valid.
        If args.Severity = System.Xml.Schema.XmlSeverityType.[Error] Then
            Me._errors.Add(args)
        End If
    End Sub

    ''' <summary>
    ''' For example, two errors give a header saying "The following 2 error(s)", then one line per
    ''' error starting with "* " and its message.
    ''' </summary>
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
            Return Nothing
        End If
    End Function
End Class
#End Region
