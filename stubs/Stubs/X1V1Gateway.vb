' Stand-in for the X1V1 gateway client library (Eu.Dedalus.X1V1Gateway): the types TortaRix
' and FrmFSE create and fill, with the members they call. RequestSecurityToken sends a WS-Trust
' token request (user name and password) to SecurityEndpoint; ProvideAndRegisterDocumentSet sends an
' XDS.b provide-and-register request (the set's ebRIM metadata, the token and the document bytes) to
' WebServiceEndpoint and puts the unique ids the repository answers in the document entries.
Imports System.Collections.Generic
Imports System.Xml.Linq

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

        Private Shared ReadOnly wsse As XNamespace = "http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-secext-1.0.xsd"
        Private Shared ReadOnly wst As XNamespace = "http://docs.oasis-open.org/ws-sx/ws-trust/200512"
        Private Shared ReadOnly wsa As XNamespace = "http://www.w3.org/2005/08/addressing"
        Private Shared ReadOnly xdsb As XNamespace = "urn:ihe:iti:xds-b:2007"
        Private Shared ReadOnly lcm As XNamespace = "urn:oasis:names:tc:ebxml-regrep:xsd:lcm:3.0"
        Private Shared ReadOnly rim As XNamespace = "urn:oasis:names:tc:ebxml-regrep:xsd:rim:3.0"
        Private Shared ReadOnly rs As XNamespace = "urn:oasis:names:tc:ebxml-regrep:xsd:rs:3.0"

        ' The SAML assertion the token service issues (an XElement).
        Public Function RequestSecurityToken(user As String, password As String, version As SAMLVersion) As Object
            Dim tokenType = If(version = SAMLVersion.SAML1_1, "http://docs.oasis-open.org/wss/oasis-wss-saml-token-profile-1.1#SAMLV1.1", "http://docs.oasis-open.org/wss/oasis-wss-saml-token-profile-1.1#SAMLV2.0")
            Dim security As New XElement(wsse + "Security", New XElement(wsse + "UsernameToken", New XElement(wsse + "Username", user), New XElement(wsse + "Password", password)))
            Dim rst As New XElement(wst + "RequestSecurityToken", New XElement(wst + "TokenType", tokenType), New XElement(wst + "RequestType", wst.NamespaceName & "/Issue"))
            Dim rstr = Call_(SecurityEndpoint, "http://docs.oasis-open.org/ws-sx/ws-trust/200512/RST/Issue", security, rst)
            Return rstr.Descendants(wst + "RequestedSecurityToken").Elements().First()
        End Function

        Public Sub ProvideAndRegisterDocumentSet(docSet As XDSbDocumentSet, association As XDSbAssociationType, relatedDocument As Object, async As Boolean)
            Dim objects As New XElement(rim + "RegistryObjectList")
            Dim request As New XElement(xdsb + "ProvideAndRegisterDocumentSetRequest", New XElement(lcm + "SubmitObjectsRequest", objects))
            objects.Add(New XElement(rim + "RegistryPackage", New XAttribute("id", "SubmissionSet"),
                Classification("urn:uuid:aa543740-bdda-424e-8c96-df4873be8500", "SubmissionSet", docSet.ContentTypeCode),
                ExternalId("urn:uuid:96fdda7c-d067-4183-912e-bf5ee74998a8", docSet.SubmissionUniqueId),
                ExternalId("urn:uuid:554ac39e-e3fe-47fe-b233-965d2a147832", docSet.SourceId)))
            For i = 0 To docSet.DocumentEntries.Count - 1
                Dim doc = docSet.DocumentEntries(i), id = "Document" & i
                Dim info = doc.sourcePatientInfo, addr = info.LegalAddress
                Dim entry As New XElement(rim + "ExtrinsicObject", New XAttribute("id", id), New XAttribute("mimeType", doc.mimeType),
                    Slot("creationTime", doc.creationTime.ToUniversalTime().ToString("yyyyMMddHHmmss")),
                    Slot("sourcePatientId", PatientId(doc.sourcePatientId)),
                    Slot("sourcePatientInfo", "PID-3|" & PatientId(doc.sourcePatientId), "PID-5|" & info.FamilyName & "^" & info.GivenName,
                         "PID-7|" & info.BirthDate.ToString("yyyyMMdd"), "PID-8|" & info.Gender,
                         "PID-11|" & String.Join("^", addr.StreetAddress, "", addr.City, addr.Province, addr.ZipCode, addr.Country)),
                    Slot("nosologico", doc.Nosologico),
                    New XElement(rim + "Name", New XElement(rim + "LocalizedString", New XAttribute("value", doc.DocumentName))),
                    New XElement(rim + "Description", New XElement(rim + "LocalizedString", New XAttribute("value", doc.DocumentDescription))),
                    ExternalId("urn:uuid:58a6f841-87b3-4a3e-92fd-a8ffeff98427", PatientId(doc.patientId)))
                For Each aut In doc.Authors
                    entry.Add(New XElement(rim + "Classification", New XAttribute("classificationScheme", "urn:uuid:93606bcf-9494-43ec-9b4e-a7748d1a838d"),
                        New XAttribute("nodeRepresentation", ""),
                        Slot("authorPerson", aut.Id & "^" & aut.FamilyName & "^" & aut.GivenName & "^^^^^^&" & aut.DomainId & "&ISO"),
                        Slot("authorTelecommunication", aut.authorTelecommunication.ToArray())))
                Next
                For Each code In doc.AffinityDomainMetadata
                    entry.Add(Classification(code.Key, id, code.Value))
                Next
                objects.Add(entry)
                objects.Add(New XElement(rim + "Association", New XAttribute("associationType", "urn:oasis:names:tc:ebxml-regrep:AssociationType:HasMember"),
                    New XAttribute("sourceObject", "SubmissionSet"), New XAttribute("targetObject", id), Slot("SubmissionSetStatus", "Original")))
                request.Add(New XElement(xdsb + "Document", New XAttribute("id", id), Convert.ToBase64String(doc.FileByteStream)))
            Next
            Dim security As New XElement(wsse + "Security", SecurityToken)
            Dim response = Call_(WebServiceEndpoint, "urn:ihe:iti:2007:ProvideAndRegisterDocumentSet-b", security, request)
            If Not response.Attribute("status").Value.EndsWith(":Success") Then
                Throw New Exception(String.Join(vbCrLf, response.Descendants(rs + "RegistryError").Select(Function(e) e.Attribute("codeContext").Value)))
            End If
            Dim ids = response.Descendants(rim + "Slot").First(Function(e) e.Attribute("name").Value = "XDSDocumentEntry.uniqueId").Descendants(rim + "Value").ToList()
            For i = 0 To docSet.DocumentEntries.Count - 1
                docSet.DocumentEntries(i).DocumentUniqueId = ids(i).Value
            Next
        End Sub

        Private Shared Function Slot(name As String, ParamArray values As String()) As XElement
            Return New XElement(rim + "Slot", New XAttribute("name", name), New XElement(rim + "ValueList", values.Select(Function(v) New XElement(rim + "Value", v))))
        End Function

        ' The XDS classification schemes of the document's coded metadata, by their names.
        Private Shared ReadOnly Schemes As New Dictionary(Of String, String) From {
            {"classCode", "urn:uuid:41a5887f-8865-4c09-adf7-e362475b143a"}, {"typeCode", "urn:uuid:f0306f51-975f-434e-a61c-c59651d33983"},
            {"confidentialityCode", "urn:uuid:f4f85eac-e6cb-4883-b524-f2705394840f"}, {"formatCode", "urn:uuid:a09d5840-386c-46f2-b5ad-9c3699a4309d"},
            {"healthcareFacilityTypeCode", "urn:uuid:f33fb8ac-18af-42cc-ae0e-ed0b0bdb91e1"}, {"practiceSettingCode", "urn:uuid:cccf5598-8b07-4b77-a05e-ae952c785ead"}}

        Private Shared Function Classification(scheme As String, objectId As String, code As XDSbCode) As XElement
            Return New XElement(rim + "Classification", New XAttribute("classificationScheme", If(Schemes.ContainsKey(scheme), Schemes(scheme), scheme)), New XAttribute("classifiedObject", objectId),
                New XAttribute("nodeRepresentation", If(code.Value, "")), Slot("codingScheme", code.codingScheme),
                New XElement(rim + "Name", New XElement(rim + "LocalizedString", New XAttribute("value", If(code.DisplayName, "")))))
        End Function

        Private Shared Function ExternalId(scheme As String, value As String) As XElement
            Return New XElement(rim + "ExternalIdentifier", New XAttribute("identificationScheme", scheme), New XAttribute("value", value))
        End Function

        Private Shared Function PatientId(id As XDSbPatientId) As String
            Return id.ID & "^^^&" & id.AuthorityDomainId & "&ISO"
        End Function

        ' Sends body in a SOAP envelope of the endpoint's version and returns the answer's body
        ' element; a SOAP fault becomes an exception with its reason.
        Private Shared Function Call_(endpoint As X1V1Endpoint, action As String, security As XElement, body As XElement) As XElement
            Dim soap12 = endpoint.Version = SoapVersion.Soap12
            Dim env As XNamespace = If(soap12, "http://www.w3.org/2003/05/soap-envelope", "http://schemas.xmlsoap.org/soap/envelope/")
            Dim envelope As New XElement(env + "Envelope", New XElement(env + "Header", New XElement(wsa + "Action", action), New XElement(wsa + "To", endpoint.Url), security), New XElement(env + "Body", body))
            Dim request = CType(System.Net.WebRequest.Create(endpoint.Url), System.Net.HttpWebRequest)
            request.Method = "POST"
            request.Timeout = endpoint.SendTimeout
            request.ContentType = If(soap12, "application/soap+xml; charset=utf-8; action=""" & action & """", "text/xml; charset=utf-8")
            If Not soap12 Then request.Headers.Add("SOAPAction", """" & action & """")
            Dim bytes = System.Text.Encoding.UTF8.GetBytes(envelope.ToString(SaveOptions.DisableFormatting))
            Using stream = request.GetRequestStream()
                stream.Write(bytes, 0, bytes.Length)
            End Using
            Dim response As System.Net.WebResponse
            Try
                response = request.GetResponse()
            Catch ex As System.Net.WebException When ex.Response IsNot Nothing
                response = ex.Response
            End Try
            Dim answer As XElement
            Using reader As New System.IO.StreamReader(response.GetResponseStream())
                answer = XElement.Parse(reader.ReadToEnd()).Element(env + "Body").Elements().First()
            End Using
            If answer.Name = env + "Fault" Then Throw New Exception("SOAP Fault: " & answer.Descendants().First(Function(e) e.Name.LocalName = "Text" OrElse e.Name.LocalName = "faultstring").Value)
            Return answer
        End Function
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
