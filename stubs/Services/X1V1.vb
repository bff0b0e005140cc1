' Stand-in for the X1V1 hub's two services that FrmFSE reaches through the X1V1 gateway library:
' the secure token service (WS-Trust, /x1v1/sts) issues a SAML 1.1 assertion for a known user name
' and password and refuses others; the XDS.b repository (/x1v1/repository) stores the documents of
' a provide-and-register request carrying an assertion it issued and answers their unique ids.
' Known users: the lines user:password of x1v1-users.txt in the temp folder, user:pwd when there
' is none. Documents are stored in x1v1-repository in the temp folder, named by their unique id.
Imports System.Xml.Linq

''' <summary>
''' Handle parses the body as a SOAP envelope and replies in that envelope's own namespace, with the
''' SOAP 1.2 content type for the 2003/05 one and status 500 when the answer is a Fault. Issue
''' records each assertion id it hands out in Issued, and Register accepts only a Security header
''' whose Assertion carries one of those ids, so a token request must come first in the same
''' process. Each document's unique id is the source id, a dot, and the current UTC ticks plus its
''' position in the request.
''' </summary>
Module X1V1
    Private ReadOnly Issued As New HashSet(Of String)
    Private ReadOnly saml As XNamespace = "urn:oasis:names:tc:SAML:1.0:assertion"
    Private ReadOnly wst As XNamespace = "http://docs.oasis-open.org/ws-sx/ws-trust/200512"
    Private ReadOnly xdsb As XNamespace = "urn:ihe:iti:xds-b:2007"
    Private ReadOnly rim As XNamespace = "urn:oasis:names:tc:ebxml-regrep:xsd:rim:3.0"
    Private ReadOnly rs As XNamespace = "urn:oasis:names:tc:ebxml-regrep:xsd:rs:3.0"

    Public Function Handle(ctx As HttpListenerContext, body As String) As Boolean
        Dim service = ctx.Request.Url.AbsolutePath
        If service <> "/x1v1/sts" AndAlso service <> "/x1v1/repository" Then Return False
        Dim envelope = XElement.Parse(body)
        Dim env = envelope.Name.Namespace
        Dim security = envelope.Element(env + "Header").Elements().FirstOrDefault(Function(e) e.Name.LocalName = "Security")
        Dim answer = If(service = "/x1v1/sts", Issue(env, security), Register(security, envelope.Element(env + "Body").Elements().First()))
        Dim soap12 = env.NamespaceName = "http://www.w3.org/2003/05/soap-envelope"
        Reply(ctx, If(answer.Name.LocalName = "Fault", 500, 200), If(soap12, "application/soap+xml; charset=utf-8", "text/xml; charset=utf-8"),
              New XElement(env + "Envelope", New XAttribute(XNamespace.Xmlns + "env", env), New XElement(env + "Body", answer)).ToString(SaveOptions.DisableFormatting))
        Return True
    End Function

    Private Function Issue(env As XNamespace, security As XElement) As XElement
        Dim token = security?.Elements().FirstOrDefault(Function(e) e.Name.LocalName = "UsernameToken")
        Dim user = token?.Elements().FirstOrDefault(Function(e) e.Name.LocalName = "Username")?.Value
        Dim password = token?.Elements().FirstOrDefault(Function(e) e.Name.LocalName = "Password")?.Value
        Dim usersFile = Path.Combine(Path.GetTempPath(), "x1v1-users.txt")
        Dim users = If(File.Exists(usersFile), File.ReadAllLines(usersFile), {"user:pwd"})
        If user Is Nothing OrElse Not users.Contains(user & ":" & password) Then
            If env.NamespaceName.Contains("2003/05") Then
                Return New XElement(env + "Fault", New XElement(env + "Code", New XElement(env + "Value", "env:Sender")),
                                    New XElement(env + "Reason", New XElement(env + "Text", "Autenticazione fallita per l'utente " & user)))
            End If
            Return New XElement(env + "Fault", New XElement("faultcode", "env:Client"), New XElement("faultstring", "Autenticazione fallita per l'utente " & user))
        End If
        Dim id = "_" & Guid.NewGuid().ToString("N"), now = DateTime.UtcNow.ToString("yyyy-MM-ddTHH:mm:ssZ")
        SyncLock Issued
            Issued.Add(id)
        End SyncLock
        Dim assertion As New XElement(saml + "Assertion", New XAttribute("MajorVersion", "1"), New XAttribute("MinorVersion", "1"),
            New XAttribute("AssertionID", id), New XAttribute("Issuer", "x1v1-sts"), New XAttribute("IssueInstant", now),
            New XElement(saml + "AuthenticationStatement", New XAttribute("AuthenticationMethod", "urn:oasis:names:tc:SAML:1.0:am:password"),
                New XAttribute("AuthenticationInstant", now), New XElement(saml + "Subject", New XElement(saml + "NameIdentifier", user))))
        Return New XElement(wst + "RequestSecurityTokenResponseCollection", New XElement(wst + "RequestSecurityTokenResponse",
            New XElement(wst + "TokenType", "http://docs.oasis-open.org/wss/oasis-wss-saml-token-profile-1.1#SAMLV1.1"),
            New XElement(wst + "RequestedSecurityToken", assertion)))
    End Function

    Private Function Register(security As XElement, request As XElement) As XElement
        Dim assertionId = security?.Element(saml + "Assertion")?.Attribute("AssertionID")?.Value
        Dim known As Boolean
        SyncLock Issued
            known = assertionId IsNot Nothing AndAlso Issued.Contains(assertionId)
        End SyncLock
        If Not known Then
            Return New XElement(rs + "RegistryResponse", New XAttribute("status", "urn:oasis:names:tc:ebxml-regrep:ResponseStatusType:Failure"),
                New XElement(rs + "RegistryErrorList", New XElement(rs + "RegistryError", New XAttribute("errorCode", "XDSRepositoryError"),
                    New XAttribute("codeContext", "Token di sicurezza assente o non rilasciato dal servizio"))))
        End If
        Dim sourceId = request.Descendants(rim + "ExternalIdentifier").First(Function(e) e.Attribute("identificationScheme").Value = "urn:uuid:554ac39e-e3fe-47fe-b233-965d2a147832").Attribute("value").Value
        Dim store = Path.Combine(Path.GetTempPath(), "x1v1-repository")
        Directory.CreateDirectory(store)
        Dim ids As New List(Of String)
        For Each doc In request.Elements(xdsb + "Document")
            Dim uniqueId = sourceId & "." & (DateTime.UtcNow.Ticks + ids.Count)
            File.WriteAllBytes(Path.Combine(store, uniqueId), Convert.FromBase64String(doc.Value))
            ids.Add(uniqueId)
        Next
        Return New XElement(rs + "RegistryResponse", New XAttribute("status", "urn:oasis:names:tc:ebxml-regrep:ResponseStatusType:Success"),
            New XElement(rs + "ResponseSlotList", New XElement(rim + "Slot", New XAttribute("name", "XDSDocumentEntry.uniqueId"),
                New XElement(rim + "ValueList", ids.Select(Function(i) New XElement(rim + "Value", i))))))
    End Function
End Module
