' Builds SOAP request envelopes as LINQ to XML trees for a document service in the IbisAG
' namespace. One variant unsubscribes an event by document identifier; the other two register a
' Base64-encoded PDF under a WS-Security header that carries a SAML 2.0 assertion. SoapEnv chooses
' the variant from its Action string, reads the PDF when a path is given, and derives a validity
' window from the current UTC time. It returns the envelope unserialized for the caller to send.
' The registration variants also read administrative request content from the class member
' m_FSE_datiAssertion, so that state must be filled in before the call.
Option Explicit On

Imports System.IO
Imports System.Net.Sockets
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports Newtonsoft.Json
Imports System.Net.Http
Imports System.Net.Http.Headers

Imports System.Xml.Serialization
Imports System.IO.Compression
Imports System.Guid
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography.Xml
Imports FirmaXadesNet
Imports FirmaXadesNet.Crypto
Imports FirmaXadesNet.Upgrade
Imports System.ServiceModel

Partial Public Class TortaRix
    Inherits System.Windows.Forms.UserControl

#Region "FSE"

    ''' <summary>
    ''' Ruolo, Org, CF, AslId and Regione become the text of the SAML attributes SPICCA-ROLE,
    ''' SPICCA-ORGANIZATION, SPICCA-COD-FIS, SPICCA-ORGANIZATION-ID and SPICCA-ORGANIZATION-DESC, in
    ''' that order. DeleteDoc ignores them and ignores pdfPath. DocumentUniqueId is the unsubscribe
    ''' payload for DeleteDoc and the Assertion ID for UpdateDoc, and the remaining branch does not
    ''' use it. Nothing here catches exceptions: an unreadable pdfPath fails in File.ReadAllBytes
    ''' before any XML is built, even for DeleteDoc.
    ''' </summary>
    Private Function SoapEnv(Action As String, Ruolo As String, Org As String, CF As String, AslId As String, Regione As String, pdfPath As String, DocumentUniqueId As String) As XElement
        ' Stays Nothing when pdfPath is empty. XContainer.Add skips Nothing, so
        ' registerDocumentSet is then written as an empty element instead of failing.
        Dim sDocumentToRegister As String
        ' The window starts one hour before now, in UTC with milliseconds. InvariantCulture keeps
        ' the ':' separators and digits fixed regardless of the machine's locale. The T and Z are
        ' copied literally. For example, at 10:00:00.000 UTC FromTime reads ...T09:00:00.000Z.
        Dim FromTime As String = DateTime.UtcNow.AddHours(-1).ToString("yyyy-MM-ddTHH:mm:ss.fffZ", Globalization.CultureInfo.InvariantCulture)
        ' Two hours after now, so the window is three hours wide. In the same example ToTime reads
        ' ...T12:00:00.000Z.
        Dim ToTime As String = DateTime.UtcNow.AddHours(2).ToString("yyyy-MM-ddTHH:mm:ss.fffZ", Globalization.CultureInfo.InvariantCulture)

        ' In VB a Nothing string compares equal to "", so a Nothing path also skips the read.
        If pdfPath <> "" Then
            ' Loads the whole file into memory. Base64 output is four characters per three bytes,
            ' so a 300 000-byte PDF becomes a 400 000-character string.
            sDocumentToRegister = Convert.ToBase64String(File.ReadAllBytes(pdfPath))
        End If

        ' Branches on the Action text. DeleteDoc builds an unsubscribe request with no security
        ' header. UpdateDoc builds a registration whose assertion has DocumentUniqueId as its ID.
        ' Every other value, including Nothing or a misspelling, falls into the Else branch, which
        ' builds the same registration without an ID.
        If Action = "DeleteDoc" Then
            'unsubscribeEvent
            Dim envelope As New XElement(XName.Get("Envelope", "http://schemas.xmlsoap.org/soap/envelope/"))
            ' An attribute in the xmlns namespace declares a prefix, and LINQ to XML uses it on
            ' output, so these elements serialize as soap:Envelope, soap:Header and soap:Body. The
            ' registration branches declare soapenv for the same URI.
            envelope.Add(New XAttribute(XName.Get("soap", "http://www.w3.org/2000/xmlns/"), "http://schemas.xmlsoap.org/soap/envelope/"))

            Dim Header As XElement
            Dim Body As XElement
            Dim SubjectApplication As XElement
            Dim unsubscribeEvent As XElement
            Dim unsubscribeEventTag As XElement

            Header = New XElement(XName.Get("Header", "http://schemas.xmlsoap.org/soap/envelope/"))

            ' An empty namespace gives an unqualified element. The envelope declares a prefix but
            ' no default namespace, so these header children serialize unprefixed and in no
            ' namespace. They keep the order they are added: id, vendor, version.
            SubjectApplication = New XElement(XName.Get("SubjectApplicationId", ""))
            SubjectApplication.Add("LABNET")
            Header.Add(SubjectApplication)

            ' Reusing the variable is harmless because the previous element is already attached to
            ' Header.
            SubjectApplication = New XElement(XName.Get("SubjectApplicationVendor", ""))
            SubjectApplication.Add("Sample Vendor Ltd")
            Header.Add(SubjectApplication)

            SubjectApplication = New XElement(XName.Get("SubjectApplicationVersion", ""))
            SubjectApplication.Add("1.4")
            Header.Add(SubjectApplication)

            envelope.Add(Header)

            Body = New XElement(XName.Get("Body", "http://schemas.xmlsoap.org/soap/envelope/"))

            ' The outer element declares the ag prefix. The inner element has the same name and
            ' namespace, so both serialize as ag:unsubscribeEvent.
            unsubscribeEventTag = New XElement(XName.Get("unsubscribeEvent", "http://www.sanitaelettronica.gov.it/IbisAG/"))
            unsubscribeEventTag.Add(New XAttribute(XName.Get("ag", "http://www.w3.org/2000/xmlns/"), "http://www.sanitaelettronica.gov.it/IbisAG/"))

            unsubscribeEvent = New XElement(XName.Get("unsubscribeEvent", "http://www.sanitaelettronica.gov.it/IbisAG/"))
            ' The identifier is the whole payload. A Nothing DocumentUniqueId is skipped by Add
            ' and leaves the inner element empty.
            unsubscribeEvent.Add(DocumentUniqueId)

            unsubscribeEventTag.Add(unsubscribeEvent)
            Body.Add(unsubscribeEventTag)

            envelope.Add(Body)

            ' Returned as a tree; turning it into text and sending it is left to the caller.
            Return envelope

        ElseIf Action = "UpdateDoc" Then
            Dim envelope As New XElement(XName.Get("Envelope", "http://schemas.xmlsoap.org/soap/envelope/"))
            ' Same envelope namespace as DeleteDoc, but declared under the soapenv prefix.
            envelope.Add(New XAttribute(XName.Get("soapenv", "http://www.w3.org/2000/xmlns/"), "http://schemas.xmlsoap.org/soap/envelope/"))

            Dim Header As XElement
            Dim Body As XElement
            Dim assertionPart As XElement
            Dim samlAttribute As XElement
            Dim innerElement As XElement
            Dim Assertion As XElement
            Dim Security As XElement

            Header = New XElement(XName.Get("Header", "http://schemas.xmlsoap.org/soap/envelope/"))

            ' The Security element holds the SAML assertion. It is added to Header before the
            ' SubjectApplication elements, so it is the first header child.
            Security = New XElement(XName.Get("Security", "http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-secext-1.0.xsd"))
            Security.Add(New XAttribute(XName.Get("wsse", "http://www.w3.org/2000/xmlns/"), "http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-secext-1.0.xsd"))

            Assertion = New XElement(XName.Get("Assertion", "urn:oasis:names:tc:SAML:2.0:assertion"))
            Assertion.Add(New XAttribute(XName.Get("saml", "http://www.w3.org/2000/xmlns/"), "urn:oasis:names:tc:SAML:2.0:assertion"))
            ' If() yields Nothing when there is no identifier, and Add skips Nothing, so the ID
            ' attribute is simply omitted. Passing Nothing straight to the XAttribute constructor
            ' would throw ArgumentNullException.
            Assertion.Add(If(DocumentUniqueId Is Nothing, Nothing, New XAttribute(XName.Get("ID", ""), DocumentUniqueId)))
            ' IssueInstant reuses FromTime, so the issue time and the start of validity are the
            ' same instant, one hour in the past. Attributes serialize in the order they are
            ' added.
            Assertion.Add(New XAttribute(XName.Get("IssueInstant", ""), FromTime))
            Assertion.Add(New XAttribute(XName.Get("Version", ""), "2.0"))

            ' Issuer and the Subject NameID below carry the same fixed qualifier and identifier
            ' literals, independent of the caller's parameters.
            assertionPart = New XElement(XName.Get("Issuer", "urn:oasis:names:tc:SAML:2.0:assertion"))
            assertionPart.Add(New XAttribute(XName.Get("NameQualifier", ""), "https://idp2.eng.it/idp/shibboleth"))
            assertionPart.Add(New XAttribute(XName.Get("SPProvidedID", ""), "mmg01"))

            Assertion.Add(assertionPart)

            assertionPart = New XElement(XName.Get("Subject", "urn:oasis:names:tc:SAML:2.0:assertion"))

            innerElement = New XElement(XName.Get("NameID", "urn:oasis:names:tc:SAML:2.0:assertion"))
            innerElement.Add(New XAttribute(XName.Get("Format", ""), "urn:oasis:names:tc:SAML:2.0:attrname-format:basic"))
            innerElement.Add(New XAttribute(XName.Get("NameQualifier", ""), "https://idp2.eng.it/idp/shibboleth"))
            innerElement.Add("mmg01")

            assertionPart.Add(innerElement)

            innerElement = New XElement(XName.Get("SubjectConfirmation", "urn:oasis:names:tc:SAML:2.0:assertion"))
            ' Sender-vouches confirmation with no SubjectConfirmationData; the element holds only
            ' the Method attribute.
            innerElement.Add(New XAttribute(XName.Get("Method", ""), "urn:oasis:names:tc:SAML:2.0:cm:sender-vouches"))

            assertionPart.Add(innerElement)

            Assertion.Add(assertionPart)

            assertionPart = New XElement(XName.Get("Conditions", "urn:oasis:names:tc:SAML:2.0:assertion"))
            ' Conditions limit the assertion to the window computed at the top, from FromTime up
            ' to but not including ToTime.
            assertionPart.Add(New XAttribute(XName.Get("NotBefore", ""), FromTime))
            assertionPart.Add(New XAttribute(XName.Get("NotOnOrAfter", ""), ToTime))

            Assertion.Add(assertionPart)

            assertionPart = New XElement(XName.Get("AuthnStatement", "urn:oasis:names:tc:SAML:2.0:assertion"))
            ' AuthnInstant is a fixed literal. Unlike IssueInstant and the Conditions bounds, it
            ' does not follow the current time.
            assertionPart.Add(New XAttribute(XName.Get("AuthnInstant", ""), "2022-04-27T14:18:32.343Z"))

            Assertion.Add(assertionPart)

            ' AttributeStatement gets five Attribute elements built the same way, each wrapping
            ' one caller value as xs:string.
            assertionPart = New XElement(XName.Get("AttributeStatement", "urn:oasis:names:tc:SAML:2.0:assertion"))

            samlAttribute = New XElement(XName.Get("Attribute", "urn:oasis:names:tc:SAML:2.0:assertion"))
            samlAttribute.Add(New XAttribute(XName.Get("Name", ""), "SPICCA-ROLE"))
            samlAttribute.Add(New XAttribute(XName.Get("NameFormat", ""), "urn:oasis:names:tc:SAML:2.0:attrname-format:basic"))

            innerElement = New XElement(XName.Get("AttributeValue", "urn:oasis:names:tc:SAML:2.0:assertion"))
            ' The xsi:type value names the xs prefix only as text, and LINQ to XML does not track
            ' prefixes inside attribute values. So xs and xsi are declared on each AttributeValue
            ' itself, keeping xs:string resolvable there.
            innerElement.Add(New XAttribute(XName.Get("xs", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema"))
            innerElement.Add(New XAttribute(XName.Get("xsi", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema-instance"))
            innerElement.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "xs:string"))
            ' A Nothing Ruolo is skipped by Add and leaves an empty AttributeValue. The same
            ' applies to Org, CF, AslId and Regione below.
            innerElement.Add(Ruolo)
            samlAttribute.Add(innerElement)

            assertionPart.Add(samlAttribute)

            samlAttribute = New XElement(XName.Get("Attribute", "urn:oasis:names:tc:SAML:2.0:assertion"))
            samlAttribute.Add(New XAttribute(XName.Get("Name", ""), "SPICCA-ORGANIZATION"))
            samlAttribute.Add(New XAttribute(XName.Get("NameFormat", ""), "urn:oasis:names:tc:SAML:2.0:attrname-format:basic"))

            innerElement = New XElement(XName.Get("AttributeValue", "urn:oasis:names:tc:SAML:2.0:assertion"))
            innerElement.Add(New XAttribute(XName.Get("xs", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema"))
            innerElement.Add(New XAttribute(XName.Get("xsi", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema-instance"))
            innerElement.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "xs:string"))
            innerElement.Add(Org)
            samlAttribute.Add(innerElement)

            assertionPart.Add(samlAttribute)

            samlAttribute = New XElement(XName.Get("Attribute", "urn:oasis:names:tc:SAML:2.0:assertion"))
            samlAttribute.Add(New XAttribute(XName.Get("Name", ""), "SPICCA-COD-FIS"))
            samlAttribute.Add(New XAttribute(XName.Get("NameFormat", ""), "urn:oasis:names:tc:SAML:2.0:attrname-format:basic"))

            innerElement = New XElement(XName.Get("AttributeValue", "urn:oasis:names:tc:SAML:2.0:assertion"))
            innerElement.Add(New XAttribute(XName.Get("xs", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema"))
            innerElement.Add(New XAttribute(XName.Get("xsi", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema-instance"))
            innerElement.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "xs:string"))
            innerElement.Add(CF)
            samlAttribute.Add(innerElement)

            assertionPart.Add(samlAttribute)

            samlAttribute = New XElement(XName.Get("Attribute", "urn:oasis:names:tc:SAML:2.0:assertion"))
            samlAttribute.Add(New XAttribute(XName.Get("Name", ""), "SPICCA-ORGANIZATION-ID"))
            samlAttribute.Add(New XAttribute(XName.Get("NameFormat", ""), "urn:oasis:names:tc:SAML:2.0:attrname-format:basic"))

            innerElement = New XElement(XName.Get("AttributeValue", "urn:oasis:names:tc:SAML:2.0:assertion"))
            innerElement.Add(New XAttribute(XName.Get("xs", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema"))
            innerElement.Add(New XAttribute(XName.Get("xsi", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema-instance"))
            innerElement.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "xs:string"))
            innerElement.Add(AslId)
            samlAttribute.Add(innerElement)

            assertionPart.Add(samlAttribute)

            samlAttribute = New XElement(XName.Get("Attribute", "urn:oasis:names:tc:SAML:2.0:assertion"))
            samlAttribute.Add(New XAttribute(XName.Get("Name", ""), "SPICCA-ORGANIZATION-DESC"))
            samlAttribute.Add(New XAttribute(XName.Get("NameFormat", ""), "urn:oasis:names:tc:SAML:2.0:attrname-format:basic"))

            innerElement = New XElement(XName.Get("AttributeValue", "urn:oasis:names:tc:SAML:2.0:assertion"))
            innerElement.Add(New XAttribute(XName.Get("xs", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema"))
            innerElement.Add(New XAttribute(XName.Get("xsi", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema-instance"))
            innerElement.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "xs:string"))
            innerElement.Add(Regione)
            samlAttribute.Add(innerElement)

            assertionPart.Add(samlAttribute)

            Assertion.Add(assertionPart)

            ' The nesting is Assertion inside Security inside Header. Each child was filled before
            ' being attached, but later Adds to an attached element would still appear in the
            ' output.
            Security.Add(Assertion)
            Header.Add(Security)

            ' The same id, vendor and version triple as DeleteDoc, placed after Security.
            Dim SubjectApplication As XElement
            SubjectApplication = New XElement(XName.Get("SubjectApplicationId", ""))
            SubjectApplication.Add("LABNET")
            Header.Add(SubjectApplication)
            SubjectApplication = New XElement(XName.Get("SubjectApplicationVendor", ""))
            SubjectApplication.Add("Sample Vendor Ltd")
            Header.Add(SubjectApplication)
            SubjectApplication = New XElement(XName.Get("SubjectApplicationVersion", ""))
            SubjectApplication.Add("1.4")
            Header.Add(SubjectApplication)

            envelope.Add(Header)

            ' Body layout: an outer registerDocumentSet holding a same-named child with the Base64
            ' PDF, followed by a sibling administrativeRequest.
            Dim registerDocumentSetTag As XElement
            Dim registerDocumentSet As XElement
            Dim administrativeRequest As XElement

            Body = New XElement(XName.Get("Body", "http://schemas.xmlsoap.org/soap/envelope/"))

            registerDocumentSetTag = New XElement(XName.Get("registerDocumentSet", "http://www.sanitaelettronica.gov.it/IbisAG/"))
            ' The ibis prefix is declared on the outer element, so the child elements in the same
            ' namespace share it.
            registerDocumentSetTag.Add(New XAttribute(XName.Get("ibis", "http://www.w3.org/2000/xmlns/"), "http://www.sanitaelettronica.gov.it/IbisAG/"))

            registerDocumentSet = New XElement(XName.Get("registerDocumentSet", "http://www.sanitaelettronica.gov.it/IbisAG/"))
            ' Empty when pdfPath was empty (see sDocumentToRegister above).
            registerDocumentSet.Add(sDocumentToRegister)

            registerDocumentSetTag.Add(registerDocumentSet)

            administrativeRequest = New XElement(XName.Get("administrativeRequest", "http://www.sanitaelettronica.gov.it/IbisAG/"))
            ' Content comes from the class member m_FSE_datiAssertion, not from a parameter.
            ' Whatever it holds when SoapEnv runs is added as this element's content.
            administrativeRequest.Add(m_FSE_datiAssertion.administrativerequest)

            registerDocumentSetTag.Add(administrativeRequest)

            Body.Add(registerDocumentSetTag)

            envelope.Add(Body)

            ' Same hand-off as DeleteDoc: the caller serializes and sends.
            Return envelope
        Else
            ' Identical to UpdateDoc except that the Assertion has no ID attribute and
            ' DocumentUniqueId is not used. Any change to the registration layout must be made in
            ' both branches to keep them in step.
            Dim envelope As New XElement(XName.Get("Envelope", "http://schemas.xmlsoap.org/soap/envelope/"))
            envelope.Add(New XAttribute(XName.Get("soapenv", "http://www.w3.org/2000/xmlns/"), "http://schemas.xmlsoap.org/soap/envelope/"))

            Dim Header As XElement
            Dim Body As XElement
            Dim assertionPart As XElement
            Dim samlAttribute As XElement
            Dim innerElement As XElement
            Dim Assertion As XElement
            Dim Security As XElement

            Header = New XElement(XName.Get("Header", "http://schemas.xmlsoap.org/soap/envelope/"))

            Security = New XElement(XName.Get("Security", "http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-secext-1.0.xsd"))
            Security.Add(New XAttribute(XName.Get("wsse", "http://www.w3.org/2000/xmlns/"), "http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-secext-1.0.xsd"))

            Assertion = New XElement(XName.Get("Assertion", "urn:oasis:names:tc:SAML:2.0:assertion"))
            Assertion.Add(New XAttribute(XName.Get("saml", "http://www.w3.org/2000/xmlns/"), "urn:oasis:names:tc:SAML:2.0:assertion"))
            ' IssueInstant follows directly after the saml declaration because this branch adds no
            ' ID attribute.
            Assertion.Add(New XAttribute(XName.Get("IssueInstant", ""), FromTime))
            Assertion.Add(New XAttribute(XName.Get("Version", ""), "2.0"))

            ' Same fixed Issuer values as in UpdateDoc.
            assertionPart = New XElement(XName.Get("Issuer", "urn:oasis:names:tc:SAML:2.0:assertion"))
            assertionPart.Add(New XAttribute(XName.Get("NameQualifier", ""), "https://idp2.eng.it/idp/shibboleth"))
            assertionPart.Add(New XAttribute(XName.Get("SPProvidedID", ""), "mmg01"))

            Assertion.Add(assertionPart)

            assertionPart = New XElement(XName.Get("Subject", "urn:oasis:names:tc:SAML:2.0:assertion"))

            innerElement = New XElement(XName.Get("NameID", "urn:oasis:names:tc:SAML:2.0:assertion"))
            innerElement.Add(New XAttribute(XName.Get("Format", ""), "urn:oasis:names:tc:SAML:2.0:attrname-format:basic"))
            innerElement.Add(New XAttribute(XName.Get("NameQualifier", ""), "https://idp2.eng.it/idp/shibboleth"))
            innerElement.Add("mmg01")

            assertionPart.Add(innerElement)

            innerElement = New XElement(XName.Get("SubjectConfirmation", "urn:oasis:names:tc:SAML:2.0:assertion"))
            innerElement.Add(New XAttribute(XName.Get("Method", ""), "urn:oasis:names:tc:SAML:2.0:cm:sender-vouches"))

            assertionPart.Add(innerElement)

            Assertion.Add(assertionPart)

            assertionPart = New XElement(XName.Get("Conditions", "urn:oasis:names:tc:SAML:2.0:assertion"))
            ' Same three-hour window as UpdateDoc, starting one hour before the call.
            assertionPart.Add(New XAttribute(XName.Get("NotBefore", ""), FromTime))
            assertionPart.Add(New XAttribute(XName.Get("NotOnOrAfter", ""), ToTime))

            Assertion.Add(assertionPart)

            assertionPart = New XElement(XName.Get("AuthnStatement", "urn:oasis:names:tc:SAML:2.0:assertion"))
            ' The same fixed AuthnInstant literal as UpdateDoc.
            assertionPart.Add(New XAttribute(XName.Get("AuthnInstant", ""), "2022-04-27T14:18:32.343Z"))

            Assertion.Add(assertionPart)

            ' Same five attributes, in the same order and built the same way as in UpdateDoc.
            assertionPart = New XElement(XName.Get("AttributeStatement", "urn:oasis:names:tc:SAML:2.0:assertion"))

            samlAttribute = New XElement(XName.Get("Attribute", "urn:oasis:names:tc:SAML:2.0:assertion"))
            samlAttribute.Add(New XAttribute(XName.Get("Name", ""), "SPICCA-ROLE"))
            samlAttribute.Add(New XAttribute(XName.Get("NameFormat", ""), "urn:oasis:names:tc:SAML:2.0:attrname-format:basic"))

            innerElement = New XElement(XName.Get("AttributeValue", "urn:oasis:names:tc:SAML:2.0:assertion"))
            ' Per-element xs and xsi declarations, needed for the same reason as in UpdateDoc.
            innerElement.Add(New XAttribute(XName.Get("xs", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema"))
            innerElement.Add(New XAttribute(XName.Get("xsi", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema-instance"))
            innerElement.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "xs:string"))
            innerElement.Add(Ruolo)
            samlAttribute.Add(innerElement)

            assertionPart.Add(samlAttribute)

            samlAttribute = New XElement(XName.Get("Attribute", "urn:oasis:names:tc:SAML:2.0:assertion"))
            samlAttribute.Add(New XAttribute(XName.Get("Name", ""), "SPICCA-ORGANIZATION"))
            samlAttribute.Add(New XAttribute(XName.Get("NameFormat", ""), "urn:oasis:names:tc:SAML:2.0:attrname-format:basic"))

            innerElement = New XElement(XName.Get("AttributeValue", "urn:oasis:names:tc:SAML:2.0:assertion"))
            innerElement.Add(New XAttribute(XName.Get("xs", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema"))
            innerElement.Add(New XAttribute(XName.Get("xsi", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema-instance"))
            innerElement.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "xs:string"))
            innerElement.Add(Org)
            samlAttribute.Add(innerElement)

            assertionPart.Add(samlAttribute)

            samlAttribute = New XElement(XName.Get("Attribute", "urn:oasis:names:tc:SAML:2.0:assertion"))
            samlAttribute.Add(New XAttribute(XName.Get("Name", ""), "SPICCA-COD-FIS"))
            samlAttribute.Add(New XAttribute(XName.Get("NameFormat", ""), "urn:oasis:names:tc:SAML:2.0:attrname-format:basic"))

            innerElement = New XElement(XName.Get("AttributeValue", "urn:oasis:names:tc:SAML:2.0:assertion"))
            innerElement.Add(New XAttribute(XName.Get("xs", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema"))
            innerElement.Add(New XAttribute(XName.Get("xsi", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema-instance"))
            innerElement.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "xs:string"))
            innerElement.Add(CF)
            samlAttribute.Add(innerElement)

            assertionPart.Add(samlAttribute)

            samlAttribute = New XElement(XName.Get("Attribute", "urn:oasis:names:tc:SAML:2.0:assertion"))
            samlAttribute.Add(New XAttribute(XName.Get("Name", ""), "SPICCA-ORGANIZATION-ID"))
            samlAttribute.Add(New XAttribute(XName.Get("NameFormat", ""), "urn:oasis:names:tc:SAML:2.0:attrname-format:basic"))

            innerElement = New XElement(XName.Get("AttributeValue", "urn:oasis:names:tc:SAML:2.0:assertion"))
            innerElement.Add(New XAttribute(XName.Get("xs", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema"))
            innerElement.Add(New XAttribute(XName.Get("xsi", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema-instance"))
            innerElement.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "xs:string"))
            innerElement.Add(AslId)
            samlAttribute.Add(innerElement)

            assertionPart.Add(samlAttribute)

            samlAttribute = New XElement(XName.Get("Attribute", "urn:oasis:names:tc:SAML:2.0:assertion"))
            samlAttribute.Add(New XAttribute(XName.Get("Name", ""), "SPICCA-ORGANIZATION-DESC"))
            samlAttribute.Add(New XAttribute(XName.Get("NameFormat", ""), "urn:oasis:names:tc:SAML:2.0:attrname-format:basic"))

            innerElement = New XElement(XName.Get("AttributeValue", "urn:oasis:names:tc:SAML:2.0:assertion"))
            innerElement.Add(New XAttribute(XName.Get("xs", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema"))
            innerElement.Add(New XAttribute(XName.Get("xsi", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema-instance"))
            innerElement.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "xs:string"))
            innerElement.Add(Regione)
            samlAttribute.Add(innerElement)

            assertionPart.Add(samlAttribute)

            Assertion.Add(assertionPart)

            ' The header is completed before it is added to the envelope, so Header ends up as the
            ' envelope's first child, ahead of Body.
            Security.Add(Assertion)
            Header.Add(Security)

            Dim SubjectApplication As XElement
            SubjectApplication = New XElement(XName.Get("SubjectApplicationId", ""))
            SubjectApplication.Add("LABNET")
            Header.Add(SubjectApplication)
            SubjectApplication = New XElement(XName.Get("SubjectApplicationVendor", ""))
            SubjectApplication.Add("Sample Vendor Ltd")
            Header.Add(SubjectApplication)
            SubjectApplication = New XElement(XName.Get("SubjectApplicationVersion", ""))
            SubjectApplication.Add("1.4")
            Header.Add(SubjectApplication)

            envelope.Add(Header)

            Dim registerDocumentSetTag As XElement
            Dim registerDocumentSet As XElement
            Dim administrativeRequest As XElement

            Body = New XElement(XName.Get("Body", "http://schemas.xmlsoap.org/soap/envelope/"))

            ' Outer registerDocumentSet with its ibis prefix declaration, as in UpdateDoc.
            registerDocumentSetTag = New XElement(XName.Get("registerDocumentSet", "http://www.sanitaelettronica.gov.it/IbisAG/"))
            registerDocumentSetTag.Add(New XAttribute(XName.Get("ibis", "http://www.w3.org/2000/xmlns/"), "http://www.sanitaelettronica.gov.it/IbisAG/"))

            registerDocumentSet = New XElement(XName.Get("registerDocumentSet", "http://www.sanitaelettronica.gov.it/IbisAG/"))
            ' Base64 PDF text, or an empty element when no path was given.
            registerDocumentSet.Add(sDocumentToRegister)

            registerDocumentSetTag.Add(registerDocumentSet)

            administrativeRequest = New XElement(XName.Get("administrativeRequest", "http://www.sanitaelettronica.gov.it/IbisAG/"))
            ' Depends on m_FSE_datiAssertion being populated before the call, exactly as in
            ' UpdateDoc.
            administrativeRequest.Add(m_FSE_datiAssertion.administrativerequest)

            registerDocumentSetTag.Add(administrativeRequest)

            Body.Add(registerDocumentSetTag)

            envelope.Add(Body)

            ' Returns the registration envelope without an assertion ID; the caller serializes and
            ' sends it.
            Return envelope
        End If

    End Function

#End Region

End Class
