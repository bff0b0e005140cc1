' Adds a WS-Security header to outgoing WCF messages. When datiAss is set, it first emits
' WS-Addressing headers and three SAML 2.0 assertions built with LINQ to XML, then opens
' wsse:Security and fills it with an X.509 BinarySecurityToken, a wsu:Timestamp and an XML
' signature over that timestamp. WCF calls OnWriteStartHeader and then OnWriteHeaderContents on
' the same instance: the first writes everything up to the Security start tag, and the second
' builds a scratch envelope with soapHeader, signs its Timestamp through SignXmlDoc and copies the
' signed nodes into the writer. The certificate is found by common name with
' FindCertificateBySubject, which otherwise lists the available names in a form. Shared fields set
' by the constructor tie the pieces together: tsID must serve as both the Timestamp's wsu:Id and
' the signature reference, and the prefix lists steer canonicalization. Several failures show a
' message box and leave Security with fewer children instead of throwing.
Imports System.Security.Cryptography
Imports System.Security.Cryptography.Xml
Imports System.Security.Cryptography.X509Certificates
Imports System.ServiceModel.Channels
Imports System.Xml

''' <summary>
''' Deriving from MessageHeader means WCF reads Name and Namespace to identify the header, and calls
''' the two OnWrite overrides in sequence to serialize it into the SOAP Header.
''' </summary>
Public Class SoapSecurityHeader
    Inherits MessageHeader

    ''' <summary>
    ''' SOAP 1.1 envelope namespace, used for the s:mustUnderstand attribute on wsse:Security so the
    ''' receiver must process the header or fault.
    ''' </summary>
    Private NAMESPACEURI_SOAPENV = "http://schemas.xmlsoap.org/soap/envelope/"




    ''' <summary>
    ''' Common stem of the OASIS WS-Security 1.0 URIs that the following fields append suffixes to.
    ''' Instance field initializers run in textual order, so this must stay above every field that
    ''' concatenates onto it.
    ''' </summary>
    Private prefixUri = "http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-"

    ''' <summary>
    ''' The wsse namespace. It is reported by the Namespace property and used for the Security start
    ''' element, so those two always agree.
    ''' </summary>
    Private NAMESPACEURI_WSSECURITY_WSSE = prefixUri + "wssecurity-secext-1.0.xsd"

    ''' <summary>
    ''' The wsu namespace, declared on wsse:Security and used for the token's wsu:Id so that the
    ''' "#cert" reference in the signature's KeyInfo resolves to it.
    ''' </summary>
    Private NAMESPACEURI_WSSECURITY_WSU As String = prefixUri + "wssecurity-utility-1.0.xsd"

    Private ATTRIBUTENAME_X509TOKEN As String = prefixUri + "x509-token-profile-1.0#X509v3"

    Private NAMESPACEURI_WSSECURITY_ENC As String = prefixUri + "soap-message-security-1.0#Base64Binary"

    ''' <summary>
    ''' Shared form listing the certificate names that FindCertificateBySubject could see. Being
    ''' Shared, it is created on first use of the class, and its list's Tag persists across calls,
    ''' which is what limits the listing to once while the Tag stays "Pieno".
    ''' </summary>
    Private Shared FrmCert As New FormCert
    ''' <summary>
    ''' Smart-card PIN handed to SignXmlDoc on every write; an empty string skips the PIN handling
    ''' there.
    ''' </summary>
    Private _pinCNS As String

    ''' <summary>
    ''' Certificate common name. It drives the certificate lookup in OnWriteHeaderContents and
    ''' becomes the NameID of the identity and authorization assertions, so one value identifies
    ''' both the signer and the SAML subject.
    ''' </summary>
    Private _CertCn As String

    Private publicKey As String
    Private signValue As String
    Private digestValue As String
    Private exc14nValue As String
    Private exc14nValue2 As String
    Private referenceAttr As String
    Private Shared Identifier As String
    'Id header firmato
    Private Shared tsID As String
    'Namespace firmati
    Private Shared signedInfoPrefixes As String
    Private Shared timestampPrefixes As String
    'Xpath primo nodo firmato
    Private Shared sv As String
    'Data creazione
    Private ReadOnly _createDate As String
    'Data scadenza
    Private ReadOnly _expireDate As String

    ''' <summary>
    ''' Captures the certificate name and PIN, fixes the timestamp window for this instance, and
    ''' resets the Shared signing parameters that SignXmlDoc and soapHeader read.
    ''' </summary>
    Public Sub New(ByVal CertCN As String, ByVal PinCNS As String)
        _CertCn = CertCN
        _pinCNS = PinCNS
        ' signedInfoPrefixes, timestampPrefixes, tsID and sv are Shared. Every New overwrites them
        ' for all instances, and the Shared SignXmlDoc reads them, so an instance must have been
        ' constructed before it is called.
        signedInfoPrefixes = "s"
        timestampPrefixes = "wsse s"

        ' Created and Expires are computed once per instance, not per message, so the five-minute
        ' window starts when the header object is built. For example, construction at 10:00:00.000
        ' UTC gives Created ending "T10:00:00.000Z" and Expires ending "T10:05:00.000Z".
        ' InvariantCulture keeps ':' as the time separator, and T and Z are copied literally,
        ' which is correct because UtcNow is used.
        _createDate = DateTime.UtcNow.ToString("yyyy-MM-ddTHH:mm:ss.fffZ", Globalization.CultureInfo.InvariantCulture)
        _expireDate = DateTime.UtcNow.AddMinutes(5).ToString("yyyy-MM-ddTHH:mm:ss.fffZ", Globalization.CultureInfo.InvariantCulture)
        ' The same value becomes the wsu:Id of the Timestamp in soapHeader and the "#timestamp"
        ' reference URI in SignXmlDoc; changing it in one place only would leave the signature
        ' reference pointing at nothing.
        tsID = "timestamp"
        sv = "xxxxxxxxxx"
    End Sub
    Private m_Id As String
    Public Property Id As String
        Get
            Return m_Id
        End Get
        Set(ByVal Value As String)
            m_Id = Value
        End Set
    End Property

    ''' <summary>
    ''' Combined with Namespace, this gives WCF the qualified name wsse:Security, matching the
    ''' element actually opened in OnWriteStartHeader.
    ''' </summary>
    Public Overrides ReadOnly Property Name() As String

        Get
            Return "Security"
        End Get
    End Property

    ''' <summary>
    ''' The namespace of the element actually written, wsse:Security from OnWriteStartHeader; WCF
    ''' reports it as the header's namespace.
    ''' </summary>
    Public Overrides ReadOnly Property [Namespace]() As String
        Get
            Return NAMESPACEURI_WSSECURITY_WSSE
        End Get
    End Property

    ''' <summary>
    ''' Converts a LINQ to XML element into a DOM node owned by ownerDocument by streaming it
    ''' through an XmlReader. ReadNode creates the node in that document's context but does not
    ''' insert it, so a caller must append the result itself.
    ''' </summary>
    Public Shared Function ToXmlElement(el As System.Xml.Linq.XElement, ownerDocument As XmlDocument) As XmlElement
        Return ownerDocument.ReadNode(el.CreateReader())
    End Function


    ''' <summary>
    ''' Assertion data read by the fse builder functions. When it is Nothing, OnWriteStartHeader
    ''' writes no addressing or SAML headers and only wsse:Security is produced. Its notBefore and
    ''' NotOnOrAfter are overwritten on every write, so the caller's object sees the new values
    ''' afterwards.
    ''' </summary>
    Public datiAss As DatiAssertion

    Private Sub DelFromMyHeader(xe As System.Xml.Linq.XElement, writer As XmlDictionaryWriter)
        Dim xdoc As New XmlDocument
        xdoc.Load(xe.CreateReader)

        Dim xml As XmlElement = xdoc.DocumentElement
        xml.WriteTo(writer)
    End Sub

    ''' <summary>
    ''' Round-trips the LINQ element through an XmlDocument and writes its root as one complete
    ''' element. The xmlns attributes added by the builders travel with it, so the prefixes written
    ''' are s, wsa, saml and so on.
    ''' </summary>
    Private Sub WriteMyHeader(xe As System.Xml.Linq.XElement, writer As XmlDictionaryWriter)
        Dim xdoc As New XmlDocument
        xdoc.Load(xe.CreateReader)

        Dim xml As XmlElement = xdoc.DocumentElement
        xml.WriteTo(writer)
    End Sub

    ''' <summary>
    ''' Anything written before WriteStartElement becomes a sibling header preceding wsse:Security,
    ''' which is how the addressing and SAML headers reach the SOAP Header without being separate
    ''' MessageHeader objects.
    ''' </summary>
    Protected Overrides Sub OnWriteStartHeader(writer As XmlDictionaryWriter, messageVersion As MessageVersion)



        If Not IsNothing(datiAss) Then
            ' A fresh MessageID for each write: "uuid:" followed by the 36-character hyphenated
            ' GUID.
            Dim uuid As String = "uuid:" & Guid.NewGuid.ToString
            ' Only an action of exactly "C" selects the addDocument action; any other value,
            ' including Nothing, selects updateDocument. IIf evaluates both arguments, which is
            ' harmless here because both are constants.
            Dim actionURL As String = CStr(IIf(datiAss.action = "C", "http://www.sist.telbelia.it/Schemas/PDD_SIST/SCATEL/FSE/addDocument", "http://www.sist.telbelia.it/Schemas/PDD_SIST/SCATEL/FSE/updateDocument"))
            ' The SAML validity window runs from one hour before to two hours after the moment of
            ' writing. A write at 10:00Z gives NotBefore 09:00Z and NotOnOrAfter 12:00Z. Only
            ' fseIdAssertion reads these, in its Conditions, so they must be set before it is
            ' called.
            datiAss.notBefore = DateTime.UtcNow.AddHours(-1).ToString("yyyy-MM-ddTHH:mm:ss.fffZ", Globalization.CultureInfo.InvariantCulture)
            datiAss.NotOnOrAfter = DateTime.UtcNow.AddHours(2).ToString("yyyy-MM-ddTHH:mm:ss.fffZ", Globalization.CultureInfo.InvariantCulture)

            ' The call order here is the order of the headers in the message: Action, ReplyTo, To,
            ' FaultTo, MessageID, then the identity, authorization and application assertions.
            WriteMyHeader(fseAction(actionURL), writer)
            WriteMyHeader(fseReplyTo(), writer)
            WriteMyHeader(fseTo(), writer)
            WriteMyHeader(fseFaultTo(), writer)
            WriteMyHeader(fseMessageID(uuid), writer)
            WriteMyHeader(fseIdAssertion(), writer)
            ' fseAuthAssertion is used for both add and update actions; its content does not
            ' depend on datiAss.action.
            WriteMyHeader(fseAuthAssertion(), writer)
            WriteMyHeader(fseAppAssertion(), writer)
        End If

        ' The start tag is left open. OnWriteHeaderContents writes its children, and the base
        ' class writes the closing tag afterwards.
        writer.WriteStartElement("wsse", "Security", NAMESPACEURI_WSSECURITY_WSSE)
        ' Prefix s with the SOAP 1.1 envelope namespace, as WCF writes the envelope around this header.
        writer.WriteAttributeString("s", "mustUnderstand", NAMESPACEURI_SOAPENV, "1")
        ' Declaring wsu here keeps the prefix wsu for the token's wsu:Id and for the Timestamp
        ' copied from reqDoc.
        writer.WriteXmlnsAttribute("wsu", NAMESPACEURI_WSSECURITY_WSU)
    End Sub

    '
    '   Assign the namespace prefix to namespace for this part
    '
    Private Shared Sub AssignNameSpacePrefixToElementTree(element As XmlElement, prefix As String)
        element.Prefix = prefix
        For Each node As XmlNode In element.ChildNodes
            If TypeOf node Is XmlElement Then
                AssignNameSpacePrefixToElementTree(TryCast(node, XmlElement), prefix)
            End If
        Next
    End Sub
    '
    '   Create the tree path
    '
    Private Shared Function xmlPath(s As String) As String
        Dim t As Integer
        Dim str As String
        str = s
        Dim res As String
        xmlPath = "/*"
        t = 1
        Do While t > 0
            t = InStr(str, "/")
            If t > 0 Then
                res = Mid(str, 1, t - 1)
                str = Mid(str, t + 1)
            Else
                res = str
            End If
            xmlPath &= "/*[local-name()='" & res & "']"
        Loop

        Return xmlPath
    End Function
    '
    '   Sign the XML part
    '
    Public Shared Function SignXmlDoc(xmlDoc As XmlDocument, cert As X509Certificate2, pinCNS As String) As XmlElement
        ' A certificate with no private key stops the method with Nothing, and nothing is appended.
        If Not cert.HasPrivateKey Then
            ' The message box blocks the calling thread until dismissed, and the caller then
            ' writes the token without a Signature.
            MsgBox("Chiave privata non trovata su certificato/CNS")
            Return Nothing
        End If

        If pinCNS <> "" Then
            Dim ss As New Security.SecureString
            For Each c As Char In pinCNS
                ss.AppendChar(c)
            Next
            Dim keyProvider As Security.Cryptography.RSACryptoServiceProvider
            Dim keyContainerName As String
            Dim providerName As String
            Dim providerType As Integer
            keyProvider = cert.PrivateKey
            keyContainerName = keyProvider.CspKeyContainerInfo.KeyContainerName
            providerName = keyProvider.CspKeyContainerInfo.ProviderName
            providerType = keyProvider.CspKeyContainerInfo.ProviderType
            Dim cspParameters As CspParameters
            cspParameters = New CspParameters(providerType, providerName, keyContainerName, New System.Security.AccessControl.CryptoKeySecurity(), ss)
            Dim rsaProvider As RSACryptoServiceProvider
            rsaProvider = New RSACryptoServiceProvider(cspParameters)
        End If

        ' The signing key is the certificate's own private key. With a smart card, using it may
        ' make the provider prompt for the PIN or access the card during ComputeSignature.
        Dim l_key As RSACryptoServiceProvider = cert.PrivateKey
        Identifier = Guid.NewGuid.ToString

        Dim l_is_temp_key As Boolean = False
        Dim h_token As IntPtr = IntPtr.Zero
        Dim l_rsa As RSA = Nothing
        Dim l_doc As XmlDocument = Nothing
        Dim l_reference As Reference = Nothing
        Dim l_exc14ntranf As XmlDsigExcC14NTransform = Nothing
        Dim l_envsigntranf As XmlDsigEnvelopedSignatureTransform = Nothing
        Dim l_signed_xml As SignedXmlWithId
        Dim l_key_info As KeyInfo = Nothing
        Dim l_node As XmlElement = Nothing
        Dim tokenRef As XmlElement
        Dim refElement As XmlElement
        Dim uriAttr As XmlAttribute
        Dim l_ss As Security.SecureString = Nothing


        l_rsa = cert.PrivateKey


        xmlDoc.PreserveWhitespace = False

        ' The signature is built against xmlDoc itself, so the "#timestamp" reference is looked up
        ' among the elements of that document.
        l_signed_xml = New SignedXmlWithId(xmlDoc)

        ' SignedInfo is canonicalized with exclusive C14N, and its InclusiveNamespaces list is
        ' taken from the Shared signedInfoPrefixes set by the constructor. It is Nothing if no
        ' instance has ever been constructed.
        l_signed_xml.SignedInfo.CanonicalizationMethod = SignedXml.XmlDsigExcC14NTransformUrl

        'Canonicalizzazione
        l_exc14ntranf = l_signed_xml.SignedInfo.CanonicalizationMethodObject
        l_exc14ntranf.InclusiveNamespacesPrefixList = signedInfoPrefixes

        l_signed_xml.SigningKey = l_key

        'Firma timestamp
        l_reference = New Reference
        ' A same-document reference: the digest covers only the element whose Id equals tsID,
        ' which soapHeader places on wsu:Timestamp.
        l_reference.Uri = "#" + tsID

        Dim exc14nTrans As New XmlDsigExcC14NTransform()
        ' The Timestamp is canonicalized with exclusive C14N that keeps the s and wsse
        ' declarations from the ancestors, then digested with SHA-1.
        exc14nTrans.InclusiveNamespacesPrefixList = timestampPrefixes
        l_reference.AddTransform(exc14nTrans)
        l_reference.DigestMethod = SignedXml.XmlDsigSHA1Url
        l_signed_xml.AddReference(l_reference)

        ' KeyInfo carries a wsse:SecurityTokenReference with URI "#cert" instead of certificate
        ' data. The verifier follows it to the BinarySecurityToken whose wsu:Id is "cert", written
        ' in OnWriteHeaderContents, so the two strings must change together.
        l_key_info = New KeyInfo
        Dim tokenRefClause As New KeyInfoNode()
        tokenRef = xmlDoc.CreateElement("wsse", "SecurityTokenReference", "http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-secext-1.0.xsd")
        refElement = xmlDoc.CreateElement("wsse:Reference", "http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-secext-1.0.xsd")
        uriAttr = xmlDoc.CreateAttribute("URI")
        uriAttr.Value = "#cert"
        refElement.Attributes.Append(uriAttr)
        tokenRef.AppendChild(refElement)

        tokenRefClause.Value = tokenRef
        l_key_info.AddClause(tokenRefClause)

        l_signed_xml.KeyInfo = l_key_info
        Dim err As String = ""

        Try

            ' ComputeSignature digests the referenced Timestamp, fills SignedInfo with that
            ' digest, then signs the canonical SignedInfo with SigningKey. GetXml returns the
            ' resulting ds:Signature element without a prefix, in the default namespace.
            l_signed_xml.ComputeSignature()
            l_node = l_signed_xml.GetXml()
            Dim securityElement As XmlElement
            ' The lookup is by qualified name, so it finds Security only because soapHeader
            ' declares xmlns:wsse on the Envelope and the serialized element is literally
            ' "wsse:Security".
            securityElement = xmlDoc.GetElementsByTagName("wsse:Security").Item(0)
            ' The imported copy goes after the Timestamp as the last child of Security, which is
            ' where OnWriteHeaderContents later finds it by the unprefixed name "Signature".
            securityElement.AppendChild(xmlDoc.ImportNode(l_node, True))

            Return l_node
        Catch e As Exception
            MsgBox("Errore di lettura certificato/CNS")
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Applies prefix recursively to node and its descendants, with two exceptions matched by exact
    ''' qualified Name. For a child named KeyInfo, only that element is renamed and the loop stops,
    ''' so its descendants and any later siblings keep their prefixes. A child named
    ''' InclusiveNamespaces gets "ec" and is not descended into. For example, given a Signature with
    ''' SignedInfo, SignatureValue and KeyInfo, the first two subtrees and KeyInfo itself are
    ''' prefixed, but the wsse:SecurityTokenReference inside KeyInfo is not. Already-prefixed names
    ''' never equal these plain names.
    ''' </summary>
    Public Shared Sub SetPrefix(prefix As String, node As XmlNode)
        For Each chi As XmlNode In node.ChildNodes
            If chi.Name = "KeyInfo" Then
                chi.Prefix = prefix
                Exit For
            Else
                If chi.Name = "InclusiveNamespaces" Then
                    chi.Prefix = "ec"
                Else

                    SetPrefix(prefix, chi)

                End If
            End If
        Next
        node.Prefix = prefix

    End Sub



    ''' <summary>
    ''' Builds wsa:Action with s:mustUnderstand="1". Attributes in the xmlns namespace become
    ''' namespace declarations in LINQ to XML, and declaring s and wsa here fixes the prefixes
    ''' written; without them the serializer would pick a default namespace or generated prefixes.
    ''' </summary>
    Function fseAction(actionUrl As String)
        Dim e As New XElement(XName.Get("Action", "http://www.w3.org/2005/08/addressing"))
        e.Add(New XAttribute(XName.Get("mustUnderstand", "http://schemas.xmlsoap.org/soap/envelope/"), "1"))
        e.Add(New XAttribute(XName.Get("s", "http://www.w3.org/2000/xmlns/"), "http://schemas.xmlsoap.org/soap/envelope/"))
        e.Add(New XAttribute(XName.Get("wsa", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2005/08/addressing"))
        e.Add(actionUrl)
        Return e
    End Function

    ''' <summary>
    ''' ReplyTo with the WS-Addressing anonymous address, marked mustUnderstand like Action.
    ''' </summary>
    Function fseReplyTo() As XElement
        Dim e As New XElement(XName.Get("ReplyTo", "http://www.w3.org/2005/08/addressing"))
        e.Add(New XAttribute(XName.Get("mustUnderstand", "http://schemas.xmlsoap.org/soap/envelope/"), "1"))
        e.Add(New XAttribute(XName.Get("s", "http://www.w3.org/2000/xmlns/"), "http://schemas.xmlsoap.org/soap/envelope/"))
        e.Add(New XAttribute(XName.Get("wsa", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2005/08/addressing"))

        With e
            Dim xe As New XElement(XName.Get("Address", "http://www.w3.org/2005/08/addressing"))
            xe.Add("http://www.w3.org/2005/08/addressing/anonymous")
            .Add(xe)
        End With
        Return e

    End Function

    ''' <summary>
    ''' The To header carries a fixed endpoint address and, unlike the other addressing headers, no
    ''' mustUnderstand attribute or s declaration.
    ''' </summary>
    Function fseTo() As XElement
        Dim e As New XElement(XName.Get("To", "http://www.w3.org/2005/08/addressing"))
        e.Add(New XAttribute(XName.Get("wsa", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2005/08/addressing"))
        e.Add("https://pdd-preprod.example:8181/lab_test/IDocumentService")

        Return e
    End Function


    ''' <summary>
    ''' FaultTo has the same structure as ReplyTo, also pointing to the anonymous address.
    ''' </summary>
    Function fseFaultTo() As XElement
        Dim e As New XElement(XName.Get("FaultTo", "http://www.w3.org/2005/08/addressing"))
        e.Add(New XAttribute(XName.Get("mustUnderstand", "http://schemas.xmlsoap.org/soap/envelope/"), "1"))
        e.Add(New XAttribute(XName.Get("s", "http://www.w3.org/2000/xmlns/"), "http://schemas.xmlsoap.org/soap/envelope/"))
        e.Add(New XAttribute(XName.Get("wsa", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2005/08/addressing"))

        With e
            Dim xe As New XElement(XName.Get("Address", "http://www.w3.org/2005/08/addressing"))
            xe.Add("http://www.w3.org/2005/08/addressing/anonymous")
            .Add(xe)
        End With
        Return e
    End Function

    ''' <summary>
    ''' Wraps the uuid generated per write in OnWriteStartHeader as the text of wsa:MessageID.
    ''' </summary>
    Function fseMessageID(uuid As String) As XElement
        Dim e As New XElement(XName.Get("MessageID", "http://www.w3.org/2005/08/addressing"))
        e.Add(New XAttribute(XName.Get("mustUnderstand", "http://schemas.xmlsoap.org/soap/envelope/"), "1"))
        e.Add(New XAttribute(XName.Get("s", "http://www.w3.org/2000/xmlns/"), "http://schemas.xmlsoap.org/soap/envelope/"))
        e.Add(New XAttribute(XName.Get("wsa", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2005/08/addressing"))
        e.Add(uuid)
        Return e
    End Function

    ''' <summary>
    ''' Identity assertion for the certificate holder. It has a fixed ID and wsu:Id of
    ''' "identity-assertion", an issuer of "LABNET", NameID from _CertCn, Conditions holding the
    ''' window set just before the call, an AuthnStatement and an empty AttributeStatement. ID,
    ''' IssueInstant and Version are created in the SAML namespace, so they serialize as
    ''' saml-prefixed attributes.
    ''' </summary>
    Function fseIdAssertion() As XElement
        Dim e As New XElement(XName.Get("Assertion", "urn:oasis:names:tc:SAML:2.0:assertion"))
        e.Add(New XAttribute(XName.Get("saml", "http://www.w3.org/2000/xmlns/"), "urn:oasis:names:tc:SAML:2.0:assertion"))
        e.Add(New XAttribute(XName.Get("wsu", "http://www.w3.org/2000/xmlns/"), "http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-utility-1.0.xsd"))
        e.Add(New XAttribute(XName.Get("xsi", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema-instance"))
        e.Add(New XAttribute(XName.Get("ID", "urn:oasis:names:tc:SAML:2.0:assertion"), "identity-assertion"))
        ' XElement.Add ignores Nothing, so when appCreated is Nothing the IssueInstant attribute
        ' is simply omitted rather than written empty. The same pattern is used for every optional
        ' attribute below.
        e.Add(If(datiAss.appCreated Is Nothing, Nothing, New XAttribute(XName.Get("IssueInstant", "urn:oasis:names:tc:SAML:2.0:assertion"), datiAss.appCreated)))
        e.Add(New XAttribute(XName.Get("Version", "urn:oasis:names:tc:SAML:2.0:assertion"), "2.0"))
        ' The wsu:Id repeats the ID value so the assertion can be addressed with WS-Security
        ' references as well as by its SAML ID.
        e.Add(New XAttribute(XName.Get("Id", "http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-utility-1.0.xsd"), "identity-assertion"))
        e.Add(New XAttribute(XName.Get("schemaLocation", "http://www.w3.org/2001/XMLSchema-instance"), "urn:oasis:names:tc:SAML:2.0:assertion saml-schema-assertion-2.0.xsd"))

        With e
            Dim x1 = New XElement(XName.Get("Issuer", "urn:oasis:names:tc:SAML:2.0:assertion"))
            x1.Add("LABNET")
            .Add(x1)
        End With

        With e
            Dim x2 = New XElement(XName.Get("Subject", "urn:oasis:names:tc:SAML:2.0:assertion"))
            With x2
                Dim x3 = New XElement(XName.Get("NameID", "urn:oasis:names:tc:SAML:2.0:assertion"))
                x3.Add(_CertCn)
                .Add(x3)
            End With
            .Add(x2)
        End With

        With e
            Dim x = New XElement(XName.Get("Conditions", "urn:oasis:names:tc:SAML:2.0:assertion"))
            ' NotBefore and NotOnOrAfter are unqualified attributes. OnWriteStartHeader sets both
            ' before this runs, so in that path they are always present.
            x.Add(If(datiAss.notBefore Is Nothing, Nothing, New XAttribute(XName.Get("NotBefore"), datiAss.notBefore)))
            x.Add(If(datiAss.NotOnOrAfter Is Nothing, Nothing, New XAttribute(XName.Get("NotOnOrAfter"), datiAss.NotOnOrAfter)))
            .Add(x)
        End With


        With e
            Dim x = New XElement(XName.Get("AuthnStatement", "urn:oasis:names:tc:SAML:2.0:assertion"))
            ' AuthnContext contains only the empty AuthnContextDecl and AuthenticatingAuthority
            ' elements; no authentication details are filled in.
            x.Add(If(datiAss.appCreated Is Nothing, Nothing, New XAttribute(XName.Get("AuthnInstant"), datiAss.appCreated)))
            With x
                Dim y = New XElement(XName.Get("AuthnContext", "urn:oasis:names:tc:SAML:2.0:assertion"))
                With y
                    .Add(New XElement(XName.Get("AuthnContextDecl", "urn:oasis:names:tc:SAML:2.0:assertion")))
                    .Add(New XElement(XName.Get("AuthenticatingAuthority", "urn:oasis:names:tc:SAML:2.0:assertion")))
                End With
                .Add(y)
            End With
            .Add(x)
        End With
        With e
            Dim x = New XElement(XName.Get("AttributeStatement", "urn:oasis:names:tc:SAML:2.0:assertion"))
            .Add(x)
        End With

        Return e
    End Function

    ''' <summary>
    ''' A variant of the authorization assertion whose AuthzDecisionStatement names a fixed service
    ''' address as Resource and carries "addDocument" as the Action text. OnWriteStartHeader calls
    ''' fseAuthAssertion instead.
    ''' </summary>
    Function fseAuthAssertionUpdate() As XElement
        Dim e As New XElement(XName.Get("Assertion", "urn:oasis:names:tc:SAML:2.0:assertion"))
        e.Add(New XAttribute(XName.Get("saml", "http://www.w3.org/2000/xmlns/"), "urn:oasis:names:tc:SAML:2.0:assertion"))
        e.Add(New XAttribute(XName.Get("wsu", "http://www.w3.org/2000/xmlns/"), "http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-utility-1.0.xsd"))
        e.Add(New XAttribute(XName.Get("xsi", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema-instance"))
        e.Add(New XAttribute(XName.Get("ID", "urn:oasis:names:tc:SAML:2.0:assertion"), "authorization-assertion"))
        e.Add(If(datiAss.appCreated Is Nothing, Nothing, New XAttribute(XName.Get("IssueInstant", "urn:oasis:names:tc:SAML:2.0:assertion"), datiAss.appCreated)))
        e.Add(New XAttribute(XName.Get("Version", "urn:oasis:names:tc:SAML:2.0:assertion"), "2.0"))
        e.Add(New XAttribute(XName.Get("Id", "http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-utility-1.0.xsd"), "authorization-assertion"))
        e.Add(New XAttribute(XName.Get("schemaLocation", "http://www.w3.org/2001/XMLSchema-instance"), "urn:oasis:names:tc:SAML:2.0:assertion saml-schema-assertion-2.0.xsd"))

        With e
            Dim x1 = New XElement(XName.Get("Issuer", "urn:oasis:names:tc:SAML:2.0:assertion"))
            x1.Add("LABNET")
            .Add(x1)
        End With

        With e
            Dim x2 = New XElement(XName.Get("Subject", "urn:oasis:names:tc:SAML:2.0:assertion"))
            With x2
                Dim x3 = New XElement(XName.Get("NameID", "urn:oasis:names:tc:SAML:2.0:assertion"))
                x3.Add(_CertCn)
                .Add(x3)
            End With
            .Add(x2)
        End With

        With e
            Dim x = New XElement(XName.Get("AuthzDecisionStatement", "urn:oasis:names:tc:SAML:2.0:assertion"))
            x.Add(New XAttribute(XName.Get("Decision"), "Permit"))

            x.Add(New XAttribute(XName.Get("Resource"), "https://pdd-virt.example:8181/lab/IDocumentService"))


            With x
                Dim y = New XElement(XName.Get("Action", "urn:oasis:names:tc:SAML:2.0:assertion"))
                y.Add(New XAttribute(XName.Get("Namespace"), "http://www.sist.telbelia.it/Schemas/PDD_SIST/SCATEL/FSE/"))
                y.Add("addDocument")
                .Add(y)
            End With

            .Add(x)
        End With

        With e
            Dim x = New XElement(XName.Get("AttributeStatement", "urn:oasis:names:tc:SAML:2.0:assertion"))
            .Add(x)
        End With
        Return e
    End Function

    ''' <summary>
    ''' Authorization assertion with ID and wsu:Id "authorization-assertion" and a Permit decision
    ''' on Resource "IDocument". Its Action element carries only a Namespace attribute and no text.
    ''' NameID comes from _CertCn as in the identity assertion.
    ''' </summary>
    Function fseAuthAssertion() As XElement
        Dim e As New XElement(XName.Get("Assertion", "urn:oasis:names:tc:SAML:2.0:assertion"))
        e.Add(New XAttribute(XName.Get("saml", "http://www.w3.org/2000/xmlns/"), "urn:oasis:names:tc:SAML:2.0:assertion"))
        e.Add(New XAttribute(XName.Get("wsu", "http://www.w3.org/2000/xmlns/"), "http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-utility-1.0.xsd"))
        e.Add(New XAttribute(XName.Get("xsi", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema-instance"))
        e.Add(New XAttribute(XName.Get("ID", "urn:oasis:names:tc:SAML:2.0:assertion"), "authorization-assertion"))
        e.Add(If(datiAss.appCreated Is Nothing, Nothing, New XAttribute(XName.Get("IssueInstant", "urn:oasis:names:tc:SAML:2.0:assertion"), datiAss.appCreated)))
        e.Add(New XAttribute(XName.Get("Version", "urn:oasis:names:tc:SAML:2.0:assertion"), "2.0"))
        e.Add(New XAttribute(XName.Get("Id", "http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-utility-1.0.xsd"), "authorization-assertion"))
        e.Add(New XAttribute(XName.Get("schemaLocation", "http://www.w3.org/2001/XMLSchema-instance"), "urn:oasis:names:tc:SAML:2.0:assertion saml-schema-assertion-2.0.xsd"))

        With e
            Dim x1 = New XElement(XName.Get("Issuer", "urn:oasis:names:tc:SAML:2.0:assertion"))
            x1.Add("LABNET")
            .Add(x1)
        End With

        With e
            Dim x2 = New XElement(XName.Get("Subject", "urn:oasis:names:tc:SAML:2.0:assertion"))
            With x2
                Dim x3 = New XElement(XName.Get("NameID", "urn:oasis:names:tc:SAML:2.0:assertion"))
                x3.Add(_CertCn)
                .Add(x3)
            End With
            .Add(x2)
        End With

        With e
            Dim x = New XElement(XName.Get("AuthzDecisionStatement", "urn:oasis:names:tc:SAML:2.0:assertion"))
            x.Add(New XAttribute(XName.Get("Decision"), "Permit"))

            x.Add(New XAttribute(XName.Get("Resource"), "IDocument"))

            With x
                Dim y = New XElement(XName.Get("Action", "urn:oasis:names:tc:SAML:2.0:assertion"))
                y.Add(New XAttribute(XName.Get("Namespace"), "https://pdd-preprod.example:8181/lab_test/IDocumentService"))
                .Add(y)
            End With

            .Add(x)
        End With

        With e
            Dim x = New XElement(XName.Get("AttributeStatement", "urn:oasis:names:tc:SAML:2.0:assertion"))
            .Add(x)
        End With
        Return e
    End Function

    ''' <summary>
    ''' Application assertion. NameID comes from opCodiceFiscale rather than the certificate, and
    ''' its AttributeStatement carries one Attribute per datiAss field, in a fixed order, each with
    ''' a single xs:string AttributeValue. A Nothing field value yields an empty AttributeValue,
    ''' because Add ignores Nothing content; only permission can drop its whole Attribute.
    ''' </summary>
    Function fseAppAssertion() As XElement
        Dim e As New XElement(XName.Get("Assertion", "urn:oasis:names:tc:SAML:2.0:assertion"))
        e.Add(New XAttribute(XName.Get("saml", "http://www.w3.org/2000/xmlns/"), "urn:oasis:names:tc:SAML:2.0:assertion"))
        e.Add(New XAttribute(XName.Get("wsu", "http://www.w3.org/2000/xmlns/"), "http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-utility-1.0.xsd"))
        e.Add(New XAttribute(XName.Get("xsi", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema-instance"))
        e.Add(New XAttribute(XName.Get("ID", "urn:oasis:names:tc:SAML:2.0:assertion"), "applicative-assertion"))
        e.Add(If(datiAss.appCreated Is Nothing, Nothing, New XAttribute(XName.Get("IssueInstant", "urn:oasis:names:tc:SAML:2.0:assertion"), datiAss.appCreated)))
        e.Add(New XAttribute(XName.Get("Version", "urn:oasis:names:tc:SAML:2.0:assertion"), "2.0"))
        e.Add(New XAttribute(XName.Get("Id", "http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-utility-1.0.xsd"), "applicative-assertion"))
        e.Add(New XAttribute(XName.Get("schemaLocation", "http://www.w3.org/2001/XMLSchema-instance"), "urn:oasis:names:tc:SAML:2.0:assertion saml-schema-assertion-2.0.xsd"))

        With e
            Dim x1 = New XElement(XName.Get("Issuer", "urn:oasis:names:tc:SAML:2.0:assertion"))
            x1.Add("LABNET")
            .Add(x1)
        End With

        With e
            Dim x2 = New XElement(XName.Get("Subject", "urn:oasis:names:tc:SAML:2.0:assertion"))
            With x2
                Dim x3 = New XElement(XName.Get("NameID", "urn:oasis:names:tc:SAML:2.0:assertion"))
                x3.Add(datiAss.opCodiceFiscale)
                .Add(x3)
            End With
            .Add(x2)
        End With

        With e
            Dim x = New XElement(XName.Get("AuthnStatement", "urn:oasis:names:tc:SAML:2.0:assertion"))
            x.Add(If(datiAss.appCreated Is Nothing, Nothing, New XAttribute(XName.Get("AuthnInstant"), datiAss.appCreated)))
            With x
                Dim y = New XElement(XName.Get("AuthnContext", "urn:oasis:names:tc:SAML:2.0:assertion"))
                With y
                    .Add(New XElement(XName.Get("AuthnContextDecl", "urn:oasis:names:tc:SAML:2.0:assertion")))
                    .Add(New XElement(XName.Get("AuthenticatingAuthority", "urn:oasis:names:tc:SAML:2.0:assertion")))
                End With
                .Add(y)
            End With
            .Add(x)
        End With

        With e
            Dim x = New XElement(XName.Get("AttributeStatement", "urn:oasis:names:tc:SAML:2.0:assertion"))
            With x
                Dim attr = New XElement(XName.Get("Attribute", "urn:oasis:names:tc:SAML:2.0:assertion"))
                attr.Add(New XAttribute(XName.Get("Name"), "urn:oasis:names:tc:sist:1.0:subject:subject-application-id"))
                attr.Add(New XAttribute(XName.Get("NameFormat"), "urn:oasis:names:tc:SAML:2.0:attrname-format:uri"))
                With attr
                    Dim val = New XElement(XName.Get("AttributeValue", "urn:oasis:names:tc:SAML:2.0:assertion"))
                    ' The xs prefix is declared on each AttributeValue itself because the xsi:type
                    ' value "xs:string" is a QName resolved against the declarations in scope; xsi
                    ' is declared on the Assertion root.
                    val.Add(New XAttribute(XName.Get("xs", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema"))
                    val.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "xs:string"))
                    val.Add(datiAss.appNome)
                    .Add(val)
                End With
                .Add(attr)
            End With

            With x
                Dim attr = New XElement(XName.Get("Attribute", "urn:oasis:names:tc:SAML:2.0:assertion"))
                attr.Add(New XAttribute(XName.Get("Name"), "urn:oasis:names:tc:sist:1.0:subject:subject-application-vendor"))
                attr.Add(New XAttribute(XName.Get("NameFormat"), "urn:oasis:names:tc:SAML:2.0:attrname-format:uri"))
                With attr
                    Dim val = New XElement(XName.Get("AttributeValue", "urn:oasis:names:tc:SAML:2.0:assertion"))
                    val.Add(New XAttribute(XName.Get("xs", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema"))
                    val.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "xs:string"))
                    val.Add(datiAss.appProduttore)
                    .Add(val)
                End With
                .Add(attr)
            End With

            With x
                Dim attr = New XElement(XName.Get("Attribute", "urn:oasis:names:tc:SAML:2.0:assertion"))
                attr.Add(New XAttribute(XName.Get("Name"), "urn:oasis:names:tc:sist:1.0:subject:subject-application-version"))
                attr.Add(New XAttribute(XName.Get("NameFormat"), "urn:oasis:names:tc:SAML:2.0:attrname-format:uri"))
                With attr
                    Dim val = New XElement(XName.Get("AttributeValue", "urn:oasis:names:tc:SAML:2.0:assertion"))
                    val.Add(New XAttribute(XName.Get("xs", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema"))
                    val.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "xs:string"))
                    val.Add(datiAss.appVersione)
                    .Add(val)
                End With
                .Add(attr)
            End With


            With x
                Dim attr = New XElement(XName.Get("Attribute", "urn:oasis:names:tc:SAML:2.0:assertion"))
                attr.Add(New XAttribute(XName.Get("Name"), "urn:oasis:names:tc:sist:1.0:subject:subject-application-nonce"))
                attr.Add(New XAttribute(XName.Get("NameFormat"), "urn:oasis:names:tc:SAML:2.0:attrname-format:uri"))
                With attr
                    Dim val = New XElement(XName.Get("AttributeValue", "urn:oasis:names:tc:SAML:2.0:assertion"))
                    val.Add(New XAttribute(XName.Get("xs", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema"))
                    val.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "xs:string"))
                    val.Add(datiAss.appNonce)
                    .Add(val)
                End With
                .Add(attr)
            End With

            With x
                Dim attr = New XElement(XName.Get("Attribute", "urn:oasis:names:tc:SAML:2.0:assertion"))
                attr.Add(New XAttribute(XName.Get("Name"), "urn:oasis:names:tc:sist:1.0:subject:subject-application-created"))
                attr.Add(New XAttribute(XName.Get("NameFormat"), "urn:oasis:names:tc:SAML:2.0:attrname-format:uri"))
                With attr
                    Dim val = New XElement(XName.Get("AttributeValue", "urn:oasis:names:tc:SAML:2.0:assertion"))
                    val.Add(New XAttribute(XName.Get("xs", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema"))
                    val.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "xs:string"))
                    val.Add(datiAss.appCreated)
                    .Add(val)
                End With
                .Add(attr)
            End With

            With x
                Dim attr = New XElement(XName.Get("Attribute", "urn:oasis:names:tc:SAML:2.0:assertion"))
                attr.Add(New XAttribute(XName.Get("Name"), "urn:oasis:names:tc:sist:1.0:subject:subject-application-digest"))
                attr.Add(New XAttribute(XName.Get("NameFormat"), "urn:oasis:names:tc:SAML:2.0:attrname-format:uri"))
                With attr
                    Dim val = New XElement(XName.Get("AttributeValue", "urn:oasis:names:tc:SAML:2.0:assertion"))
                    val.Add(New XAttribute(XName.Get("xs", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema"))
                    val.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "xs:string"))
                    val.Add(datiAss.appDigest)
                    .Add(val)
                End With
                .Add(attr)
            End With

            With x
                Dim attr = New XElement(XName.Get("Attribute", "urn:oasis:names:tc:SAML:2.0:assertion"))
                attr.Add(New XAttribute(XName.Get("Name"), "urn:oasis:names:tc:xacml:1.0:subject:subject-id"))
                attr.Add(New XAttribute(XName.Get("NameFormat"), "urn:oasis:names:tc:SAML:2.0:attrname-format:uri"))
                With attr
                    Dim val = New XElement(XName.Get("AttributeValue", "urn:oasis:names:tc:SAML:2.0:assertion"))
                    val.Add(New XAttribute(XName.Get("xs", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema"))
                    val.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "xs:string"))
                    val.Add(datiAss.subjectId)
                    .Add(val)
                End With
                .Add(attr)
            End With


            With x
                Dim attr = New XElement(XName.Get("Attribute", "urn:oasis:names:tc:SAML:2.0:assertion"))
                attr.Add(New XAttribute(XName.Get("Name"), "urn:oasis:names:tc:xspa:1.0:subject:organization-id"))
                attr.Add(New XAttribute(XName.Get("NameFormat"), "urn:oasis:names:tc:SAML:2.0:attrname-format:uri"))
                With attr
                    Dim val = New XElement(XName.Get("AttributeValue", "urn:oasis:names:tc:SAML:2.0:assertion"))
                    val.Add(New XAttribute(XName.Get("xs", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema"))
                    val.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "xs:string"))
                    val.Add(datiAss.organizationId)
                    .Add(val)
                End With
                .Add(attr)
            End With

            With x
                Dim attr = New XElement(XName.Get("Attribute", "urn:oasis:names:tc:SAML:2.0:assertion"))
                attr.Add(New XAttribute(XName.Get("Name"), "urn:oasis:names:tc:xspa:1.0:subject:organization"))
                attr.Add(New XAttribute(XName.Get("NameFormat"), "urn:oasis:names:tc:SAML:2.0:attrname-format:uri"))
                With attr
                    Dim val = New XElement(XName.Get("AttributeValue", "urn:oasis:names:tc:SAML:2.0:assertion"))
                    val.Add(New XAttribute(XName.Get("xs", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema"))
                    val.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "xs:string"))
                    val.Add(datiAss.subjectorganization)
                    .Add(val)
                End With
                .Add(attr)
            End With

            With x
                Dim attr = New XElement(XName.Get("Attribute", "urn:oasis:names:tc:SAML:2.0:assertion"))
                attr.Add(New XAttribute(XName.Get("Name"), "urn:oasis:names:tc:xacml:2.0:subject:role"))
                attr.Add(New XAttribute(XName.Get("NameFormat"), "urn:oasis:names:tc:SAML:2.0:attrname-format:uri"))
                With attr
                    Dim val = New XElement(XName.Get("AttributeValue", "urn:oasis:names:tc:SAML:2.0:assertion"))
                    val.Add(New XAttribute(XName.Get("xs", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema"))
                    val.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "xs:string"))
                    val.Add(datiAss.opRuolo)
                    .Add(val)
                End With
                .Add(attr)
            End With


            With x
                Dim attr = New XElement(XName.Get("Attribute", "urn:oasis:names:tc:SAML:2.0:assertion"))
                attr.Add(New XAttribute(XName.Get("Name"), "urn:oasis:names:tc:xacml:1.0:resource:resource-id"))
                attr.Add(New XAttribute(XName.Get("NameFormat"), "urn:oasis:names:tc:SAML:2.0:attrname-format:uri"))
                With attr
                    Dim val = New XElement(XName.Get("AttributeValue", "urn:oasis:names:tc:SAML:2.0:assertion"))
                    val.Add(New XAttribute(XName.Get("xs", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema"))
                    val.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "xs:string"))
                    val.Add(datiAss.patientId)
                    .Add(val)
                End With
                .Add(attr)
            End With


            With x
                Dim attr = New XElement(XName.Get("Attribute", "urn:oasis:names:tc:SAML:2.0:assertion"))
                attr.Add(New XAttribute(XName.Get("Name"), "urn:oasis:names:tc:xacml:1.0:action:action-id"))
                attr.Add(New XAttribute(XName.Get("NameFormat"), "urn:oasis:names:tc:SAML:2.0:attrname-format:uri"))
                With attr
                    Dim val = New XElement(XName.Get("AttributeValue", "urn:oasis:names:tc:SAML:2.0:assertion"))
                    val.Add(New XAttribute(XName.Get("xs", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema"))
                    val.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "xs:string"))
                    ' action-id carries the raw datiAss.action value, for example "C", not the
                    ' action URL chosen in OnWriteStartHeader.
                    val.Add(datiAss.action)
                    .Add(val)
                End With
                .Add(attr)
            End With


            With x
                Dim attr = New XElement(XName.Get("Attribute", "urn:oasis:names:tc:SAML:2.0:assertion"))
                attr.Add(New XAttribute(XName.Get("Name"), "urn:oasis:names:tc:xspa:1.0:environment:locality"))
                attr.Add(New XAttribute(XName.Get("NameFormat"), "urn:oasis:names:tc:SAML:2.0:attrname-format:uri"))
                With attr
                    Dim val = New XElement(XName.Get("AttributeValue", "urn:oasis:names:tc:SAML:2.0:assertion"))
                    val.Add(New XAttribute(XName.Get("xs", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema"))
                    val.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "xs:string"))
                    val.Add(datiAss.locality)
                    .Add(val)
                End With
                .Add(attr)
            End With


            With x
                Dim attr = New XElement(XName.Get("Attribute", "urn:oasis:names:tc:SAML:2.0:assertion"))
                attr.Add(New XAttribute(XName.Get("Name"), "urn:oasis:names:tc:xspa:1.0:resource:hl7:type"))
                attr.Add(New XAttribute(XName.Get("NameFormat"), "urn:oasis:names:tc:SAML:2.0:attrname-format:uri"))
                With attr
                    Dim val = New XElement(XName.Get("AttributeValue", "urn:oasis:names:tc:SAML:2.0:assertion"))
                    val.Add(New XAttribute(XName.Get("xs", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema"))
                    val.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "xs:string"))
                    ' Fixed value, independent of datiAss, as are the purposeofuse "C" and
                    ' typeofcare "REF" values below.
                    val.Add("11502-2")
                    .Add(val)
                End With
                .Add(attr)
            End With

            With x
                Dim attr = New XElement(XName.Get("Attribute", "urn:oasis:names:tc:SAML:2.0:assertion"))
                attr.Add(New XAttribute(XName.Get("Name"), "urn:oasis:names:tc:xspa:1.0:resource:patient:hl7:confidentiality-code"))
                attr.Add(New XAttribute(XName.Get("NameFormat"), "urn:oasis:names:tc:SAML:2.0:attrname-format:uri"))
                With attr
                    Dim val = New XElement(XName.Get("AttributeValue", "urn:oasis:names:tc:SAML:2.0:assertion"))
                    val.Add(New XAttribute(XName.Get("xs", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema"))
                    val.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "xs:string"))
                    val.Add(datiAss.confindentiality)
                    .Add(val)
                End With
                .Add(attr)
            End With

            With x
                Dim attr = New XElement(XName.Get("Attribute", "urn:oasis:names:tc:SAML:2.0:assertion"))
                attr.Add(New XAttribute(XName.Get("Name"), "urn:oasis:names:tc:xspa:1.0:subject:purposeofuse"))
                attr.Add(New XAttribute(XName.Get("NameFormat"), "urn:oasis:names:tc:SAML:2.0:attrname-format:uri"))
                With attr
                    Dim val = New XElement(XName.Get("AttributeValue", "urn:oasis:names:tc:SAML:2.0:assertion"))
                    val.Add(New XAttribute(XName.Get("xs", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema"))
                    val.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "xs:string"))
                    val.Add("C")
                    .Add(val)
                End With
                .Add(attr)
            End With


            With x
                Dim attr = New XElement(XName.Get("Attribute", "urn:oasis:names:tc:SAML:2.0:assertion"))
                attr.Add(New XAttribute(XName.Get("Name"), "urn:oasis:names:tc:fse:1.0:subject:typeofcare"))
                attr.Add(New XAttribute(XName.Get("NameFormat"), "urn:oasis:names:tc:SAML:2.0:attrname-format:uri"))
                With attr
                    Dim val = New XElement(XName.Get("AttributeValue", "urn:oasis:names:tc:SAML:2.0:assertion"))
                    val.Add(New XAttribute(XName.Get("xs", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema"))
                    val.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "xs:string"))
                    val.Add("REF")
                    .Add(val)
                End With
                .Add(attr)
            End With


            With x
                Dim attr As XElement
                ' VB string "=" treats Nothing as "", so both a Nothing and an empty permission
                ' leave attr as Nothing, and the .Add(attr) after the If then adds nothing,
                ' omitting the Attribute.
                If datiAss.permission = "" Then
                    attr = Nothing
                Else
                    ' This Attribute and its AttributeValue use the SAML 1.0 assertion namespace.
                    ' The local xmlns:saml declaration rebinds the saml prefix to that namespace
                    ' inside this element only.
                    attr = New XElement(XName.Get("Attribute", "urn:oasis:names:tc:SAML:1.0:assertion"))
                    attr.Add(New XAttribute(XName.Get("saml", "http://www.w3.org/2000/xmlns/"), "urn:oasis:names:tc:SAML:1.0:assertion"))
                    attr.Add(New XAttribute(XName.Get("xsi", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema-instance"))
                    attr.Add(New XAttribute(XName.Get("Name"), "urn:oasis:names:tc:xspa:1.0:subject:hl7:permission"))
                    attr.Add(New XAttribute(XName.Get("NameFormat"), "urn:oasis:names:tc:SAML:2.0:attrname-format:uri"))
                    With attr
                        Dim val = New XElement(XName.Get("AttributeValue", "urn:oasis:names:tc:SAML:1.0:assertion"))
                        val.Add(New XAttribute(XName.Get("xs", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema"))
                        val.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "xs:string"))
                        val.Add(datiAss.permission)
                        .Add(val)
                    End With
                End If
                .Add(attr)
            End With


            With x
                Dim attr = New XElement(XName.Get("Attribute", "urn:oasis:names:tc:SAML:2.0:assertion"))
                attr.Add(New XAttribute(XName.Get("Name"), "urn:oasis:names:tc:fse:1.0:subject:practice-setting-code"))
                attr.Add(New XAttribute(XName.Get("NameFormat"), "urn:oasis:names:tc:SAML:2.0:attrname-format:uri"))
                With attr
                    Dim val = New XElement(XName.Get("AttributeValue", "urn:oasis:names:tc:SAML:2.0:assertion"))
                    val.Add(New XAttribute(XName.Get("xs", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema"))
                    val.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "xs:string"))
                    val.Add(datiAss.practicesettingcode)
                    .Add(val)
                End With
                .Add(attr)
            End With


            With x
                Dim attr = New XElement(XName.Get("Attribute", "urn:oasis:names:tc:SAML:2.0:assertion"))
                attr.Add(New XAttribute(XName.Get("Name"), "urn:oasis:names:tc:fse:1.0:subject:administrative-request"))
                attr.Add(New XAttribute(XName.Get("NameFormat"), "urn:oasis:names:tc:SAML:2.0:attrname-format:uri"))
                With attr
                    Dim val = New XElement(XName.Get("AttributeValue", "urn:oasis:names:tc:SAML:2.0:assertion"))
                    val.Add(New XAttribute(XName.Get("xs", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema"))
                    val.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "xs:string"))
                    val.Add(datiAss.administrativerequest)
                    .Add(val)
                End With
                .Add(attr)
            End With

            With x
                Dim attr = New XElement(XName.Get("Attribute", "urn:oasis:names:tc:SAML:2.0:assertion"))
                attr.Add(New XAttribute(XName.Get("Name"), "urn:oasis:names:tc:fse:1.0:subject:healthcare-facility-type-code"))
                attr.Add(New XAttribute(XName.Get("NameFormat"), "urn:oasis:names:tc:SAML:2.0:attrname-format:uri"))
                With attr
                    Dim val = New XElement(XName.Get("AttributeValue", "urn:oasis:names:tc:SAML:2.0:assertion"))
                    val.Add(New XAttribute(XName.Get("xs", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema"))
                    val.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "xs:string"))
                    val.Add(datiAss.healthcarefacilitytypecode)
                    .Add(val)
                End With
                .Add(attr)
            End With

            .Add(x)
        End With


        Return e
    End Function

    ''' <summary>
    ''' Builds the scratch envelope used only for signing: Envelope, Header, wsse:Security and a
    ''' wsu:Timestamp whose wsu:Id is tsID and whose Created and Expires come from the constructor.
    ''' The declarations on Envelope fix the s, wsse and wsu prefixes, which the qualified-name
    ''' lookups "wsse:Security" and "wsu:Timestamp" depend on, and which the "wsse s" inclusive list
    ''' brings into the Timestamp digest.
    ''' </summary>
    Function soapHeader() As XElement
        Dim e As New XElement(XName.Get("Envelope", "http://schemas.xmlsoap.org/soap/envelope/"))


        e.Add(New XAttribute(XName.Get("s", "http://www.w3.org/2000/xmlns/"), "http://schemas.xmlsoap.org/soap/envelope/"))
        e.Add(New XAttribute(XName.Get("wsa", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2005/08/addressing"))
        e.Add(New XAttribute(XName.Get("wsse", "http://www.w3.org/2000/xmlns/"), "http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-secext-1.0.xsd"))
        e.Add(New XAttribute(XName.Get("wsu", "http://www.w3.org/2000/xmlns/"), "http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-utility-1.0.xsd"))

        With e
            Dim x = New XElement(XName.Get("Header", "http://schemas.xmlsoap.org/soap/envelope/"))
            With x
                Dim y = New XElement(XName.Get("Security", "http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-secext-1.0.xsd"))
                y.Add(New XAttribute(XName.Get("mustUnderstand", "http://schemas.xmlsoap.org/soap/envelope/"), "1"))
                With y
                    Dim t = New XElement(XName.Get("Timestamp", "http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-utility-1.0.xsd"))

                    ' tsID is Shared and set by every constructor, so for any instance the Id
                    ' attribute is present with the current value.
                    t.Add(If(tsID Is Nothing, Nothing, New XAttribute(XName.Get("Id", "http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-utility-1.0.xsd"), tsID)))
                    With t
                        Dim z1 = New XElement(XName.Get("Created", "http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-utility-1.0.xsd"))
                        z1.Add(_createDate)
                        .Add(z1)

                        Dim z2 = New XElement(XName.Get("Expires", "http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-utility-1.0.xsd"))
                        z2.Add(_expireDate)
                        .Add(z2)
                    End With
                    .Add(t)
                End With
                .Add(y)
            End With
            .Add(x)
        End With

        Return e
    End Function


    Protected Overrides Sub OnWriteHeaderContents(writer As XmlDictionaryWriter, messageVersion As MessageVersion)

        Dim reqDoc As New XmlDocument()

        ' ToString produces indented XML; LoadXml with the default PreserveWhitespace of False
        ' drops those whitespace-only nodes, so the Timestamp that is digested and later written
        ' contains no formatting whitespace.
        reqDoc.LoadXml(soapHeader.ToString)

        reqDoc.PreserveWhitespace = False


        Dim X509 As X509Certificate2

        ' With no common name, nothing is written inside Security and the base class closes it
        ' empty, so the message goes out without a token.
        If _CertCn = "" Then
            MsgBox("Common Name Certificato non impostato ....")
            Exit Sub
        Else
            ' Returns Nothing when no store holds a match, which skips the block below and again
            ' leaves Security empty.
            X509 = FindCertificateBySubject(_CertCn)
        End If


        Dim encodedCert As String = ""

        If Not X509 Is Nothing Then

            ' The DER encoding of the public certificate only, as base64, to become the
            ' BinarySecurityToken text.
            encodedCert = GetEncoded(X509)

            ' SignXmlDoc appends the Signature into reqDoc; its return value is not needed because
            ' the Signature is read back from reqDoc below.
            SignXmlDoc(reqDoc, X509, _pinCNS)

            ' No namespace is passed, so the wsse prefix must already be in scope from the
            ' Security start element written in OnWriteStartHeader.
            writer.WriteStartElement("wsse", "BinarySecurityToken", Nothing)


            writer.WriteAttributeString("EncodingType", "http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-soap-message-security-1.0#Base64Binary")
            writer.WriteAttributeString("ValueType", "http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-x509-token-profile-1.0#X509v3")
            ' wsu:Id "cert" is the target of the "#cert" SecurityTokenReference built in
            ' SignXmlDoc.
            writer.WriteAttributeString("wsu", "Id", NAMESPACEURI_WSSECURITY_WSU, "cert")


            writer.WriteValue(encodedCert)
            writer.WriteEndElement()

            Dim strNode As String
            Dim NodeElement As XmlElement

            strNode = "wsu:Timestamp"

            ' The node written is the same DOM Timestamp that was digested, so its canonical form
            ' matches what the signature covers. A missing Timestamp throws instead of sending an
            ' unsigned header.
            NodeElement = reqDoc.GetElementsByTagName(strNode).Item(0)
            If NodeElement Is Nothing Then
                Throw New XmlException("Elemento " & strNode & " non trovato")
            End If
            NodeElement.WriteTo(writer)
            ' The Signature is looked up by its unprefixed name, as produced by SignedXml.GetXml.
            ' If signing failed there is none, and the method returns quietly with token and
            ' Timestamp already written.
            strNode = "Signature"

            NodeElement = reqDoc.GetElementsByTagName(strNode).Item(0)
            If NodeElement Is Nothing Then
                Return
            End If
            ' Writing the Signature last keeps the order token, Timestamp, Signature inside
            ' Security.
            NodeElement.WriteTo(writer)

        End If

    End Sub

    Private Shared Function IsValidSign(signValue As String, stringData As String, cert As X509Certificate2) As Boolean
        Dim Result As Boolean = False

        Dim bSignValue As Byte() = Convert.FromBase64String(signValue)

        Dim signedXmlData As Byte() = System.Text.Encoding.UTF8.GetBytes(stringData)
        Dim dsa As DSACryptoServiceProvider = TryCast(cert.PublicKey.Key, System.Security.Cryptography.DSACryptoServiceProvider)
        If dsa IsNot Nothing Then
            Result = dsa.VerifySignature(signedXmlData, bSignValue)
        Else
            Dim rsa2 As RSACryptoServiceProvider = TryCast(cert.PublicKey.Key, System.Security.Cryptography.RSACryptoServiceProvider)
            Dim oidSha1 As String = CryptoConfig.MapNameToOID("SHA1")
            Result = rsa2.VerifyHash(signedXmlData, oidSha1, bSignValue)
        End If

        Return Result
    End Function

    Private Shared Function GetEncoded(cert As X509Certificate2) As String
        Return Convert.ToBase64String(cert.Export(X509ContentType.Cert))
    End Function

    ''' <summary>
    ''' Shared scratch variable holding the name extracted for each certificate while the fallback
    ''' list is filled.
    ''' </summary>
    Private Shared CertificatoCN As String

    Public Shared Function FindCertificateBySubject(subject As String) As X509Certificate2
        ' Search each certificate collection for the first certificate
        ' whose subject contains "CN=" followed by the subject string.
        Dim myCerts As New List(Of X509CertificateCollection)

        ' Stores are searched in this order: LocalMachine TrustedPeople, LocalMachine My,
        ' CurrentUser TrustedPeople, CurrentUser My, then both Root stores. The first match wins,
        ' so a matching certificate in an earlier store shadows later ones, even if it lacks the
        ' private key SignXmlDoc requires.
        myCerts.Add(CertificateCollection(StoreName.TrustedPeople, StoreLocation.LocalMachine))
        myCerts.Add(CertificateCollection(StoreName.My, StoreLocation.LocalMachine))
        myCerts.Add(CertificateCollection(StoreName.TrustedPeople, StoreLocation.CurrentUser))
        myCerts.Add(CertificateCollection(StoreName.My, StoreLocation.CurrentUser))
        myCerts.Add(CertificateCollection(StoreName.Root, StoreLocation.LocalMachine))
        myCerts.Add(CertificateCollection(StoreName.Root, StoreLocation.CurrentUser))

        Dim certs As X509CertificateCollection
        Dim cert As X509Certificate2

        For Each certs In myCerts
            For Each cert In certs
                ' A substring test, not an exact comparison: subject "ABC" also matches a
                ' certificate whose Subject contains "CN=ABCD", so the first such certificate in
                ' store order is returned.
                If InStr(cert.Subject, "CN=" & subject) > 0 Then
                    Return cert
                End If
            Next cert
        Next certs
        'prima una piccola prevenzione
        If FrmCert.LstCert.Tag <> "Pieno" Then
            MsgBox("Certificato CNS non installato/riconosciuto ...")
            FrmCert.LstCert.Items.Clear()
            For Each certs In myCerts
                For Each cert In certs
                    CertificatoCN = ""
                    If InStr(cert.Subject, "CN=") > 0 Then
                        ' Takes everything after "CN=" to the end of Subject, not just the CN
                        ' value. For Subject "CN=ABC, O=XY" (12 characters), InStr gives 1, the
                        ' start is 4 and the length 11, and Mid clips to the 9 remaining
                        ' characters, giving "ABC, O=XY".
                        CertificatoCN = Mid(cert.Subject, InStr(cert.Subject, "CN=") + 3, Len(cert.Subject) - InStr(cert.Subject, "CN="))
                        If Len(Trim(CertificatoCN)) > 0 Then
                            FrmCert.LstCert.Items.Add(CertificatoCN)
                            ' The Tag is set only when some certificate yields a non-blank name,
                            ' so with no such certificate the message and listing repeat on the
                            ' next miss.
                            FrmCert.LstCert.Tag = "Pieno"
                        End If
                    End If
                Next cert
            Next certs
            ' Show opens the form modelessly, so the method returns Nothing right away while the
            ' list stays visible.
            FrmCert.Show()
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Opens the given store read-only and returns its certificates for FindCertificateBySubject to
    ''' scan.
    ''' </summary>
    Public Shared Function CertificateCollection(storeName As StoreName, storeLocation As StoreLocation) As X509CertificateCollection
        Dim store As New X509Store(storeName, storeLocation)
        store.Open(OpenFlags.ReadOnly)
        Return store.Certificates
    End Function

End Class
