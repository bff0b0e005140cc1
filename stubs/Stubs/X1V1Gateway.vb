' Stand-in for Dedalus' X1V1 gateway client library (Eu.Dedalus.X1V1Gateway): the types TortaRix
' and FrmFSE create and fill, with the members they call. The service calls are not stood in yet.
Imports System.Collections.Generic

Namespace Eu.Dedalus.X1V1Gateway
    Public Enum SoapVersion
        Soap11
        Soap12
    End Enum

    Public Enum LoggingLevel
        None
        VerboseSoapMessages
    End Enum

    Public Enum SAMLVersion
        SAML1_1
        SAML2_0
    End Enum

    Public Enum XDSbAssociationType
        Null
    End Enum

    Public Class X1V1GatewayClientBase
    End Class

    Public Class X1V1Endpoint
        Public Property Url As String
        Public Property Version As SoapVersion
        Public Property SendTimeout As Integer
    End Class

    Public Class X1V1XDSbManager
        Public Property WebServiceEndpoint As New X1V1Endpoint
        Public Property SecurityEndpoint As New X1V1Endpoint
        Public Property LogLevel_File As LoggingLevel
        Public Property SecurityToken As Object

        Public Function RequestSecurityToken(user As String, password As String, version As SAMLVersion) As Object
            Throw New NotImplementedException("X1V1 token service not available")
        End Function

        Public Sub ProvideAndRegisterDocumentSet(docSet As XDSbDocumentSet, association As XDSbAssociationType, relatedDocument As Object, async As Boolean)
            Throw New NotImplementedException("X1V1 repository not available")
        End Sub
    End Class

    Public Class XDSbCode
        Public Property Value As String
        Public Property DisplayName As String
        Public Property codingScheme As String
    End Class

    Public Class XDSbCodes
        Inherits Dictionary(Of String, XDSbCode)

        Default Public Overloads ReadOnly Property Item(name As String) As XDSbCode
            Get
                If Not ContainsKey(name) Then Add(name, New XDSbCode)
                Return MyBase.Item(name)
            End Get
        End Property
    End Class

    Public Class XDSbPatientId
        Public Property AuthorityDomainId As String
        Public Property ID As String
    End Class

    Public Class XDSbAddress
        Public Property StreetAddress As String
        Public Property City As String
        Public Property ZipCode As String
        Public Property Province As String
        Public Property Country As String
    End Class

    Public Class XDSbPatientInfo
        Public Property FamilyName As String
        Public Property GivenName As String
        Public Property BirthDate As Date
        Public Property Gender As String
        Public Property LegalAddress As New XDSbAddress
    End Class

    Public Class XDSbAuthor
        Public Property FamilyName As String
        Public Property GivenName As String
        Public Property DomainId As String
        Public Property Id As String
        Public Property authorTelecommunication As New List(Of String)
    End Class

    Public Class XDSbDocument
        Public Property patientId As New XDSbPatientId
        Public Property sourcePatientId As New XDSbPatientId
        Public Property sourcePatientInfo As New XDSbPatientInfo
        Public Property Authors As New List(Of XDSbAuthor)
        Public Property AffinityDomainMetadata As New XDSbCodes
        Public Property Nosologico As String
        Public FileByteStream As Byte()
        Public Property mimeType As String
        Public Property creationTime As Date
        Public Property DocumentName As String
        Public Property DocumentDescription As String
        Public Property DocumentUniqueId As String
    End Class

    Public Class XDSbDocumentSet
        Public Property SourceId As String
        Public Property SubmissionUniqueId As String
        Public Property ContentTypeCode As New XDSbCode
        Public Property DocumentEntries As New List(Of XDSbDocument)
    End Class
End Namespace
