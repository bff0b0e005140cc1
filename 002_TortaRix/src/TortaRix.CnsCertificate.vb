' Finds a signing certificate in the Windows certificate stores and, when a PIN is set, opens that
' certificate's private key container with the PIN. Two separate builders also produce fixed LINQ
' to XML fragments of a clinical document. CNS_GetCertificate reads the CName and PIN fields and
' calls FindCertificateBySubject, which walks the collections returned by CertificateCollection;
' the result is left in the public pdfCert field. Set CName, and PIN if needed, before calling
' CNS_GetCertificate. The XML builders share no state with the certificate code, and each call
' returns a new, unattached element tree.
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography
Imports System.Security

Partial Public Class TortaRix

    ''' <summary>
    ''' Starts as an empty certificate object and is overwritten on every CNS_GetCertificate call.
    ''' It becomes Nothing when no store holds a match.
    ''' </summary>
    Public pdfCert As New X509Certificate2
    ''' <summary>
    ''' An empty PIN skips the login step. Otherwise the PIN is copied one character at a time into
    ''' a SecureString at that step.
    ''' </summary>
    Public PIN As String
    ''' <summary>
    ''' Matched as the start of the CN part of a certificate subject, not as an exact name.
    ''' </summary>
    Public CName As String

    ''' <summary>
    ''' Returns False when no certificate is found or it has no private key, and True otherwise.
    ''' With a PIN, True also means the container opened without throwing. FindCertificateBySubject
    ''' already shows the not-found message, so this method adds none.
    ''' </summary>
    Public Function CNS_GetCertificate() As Boolean

        ' The wait cursor covers the store scan and the container login, and this method does not
        ' reset it.
        Windows.Forms.Cursor.Current = Cursors.WaitCursor

        pdfCert = FindCertificateBySubject(CName)

        If pdfCert Is Nothing Then Return False
        ' A certificate without a private key cannot sign, so it is rejected here with its own
        ' message.
        If Not pdfCert.HasPrivateKey Then
            MsgBox("Certificato non valido (Chiave Privata assente)!")
            Return False
        End If

        ' The wait form is created only after both early returns, so those paths never leave a
        ' form open. It is closed just before returning True.
        Dim frmW As New FrmWaitMsg()
        frmW.Text = "Acquisizione certificato di firma ..."
        frmW.lblText.Text = "Acquisizione certificato di firma: " & vbNewLine & CName
        frmW.Show()
        ' Refresh paints the form now, because the work that follows runs on the same thread and
        ' does not pump messages.
        frmW.Refresh()

        If PIN <> "" Then
            Dim securePin As New SecureString()
            ' The loop appends characters in order, so the SecureString holds the same sequence as
            ' PIN.
            For Each c In PIN
                securePin.AppendChar(c)
            Next

            ' This converts PrivateKey to RSACryptoServiceProvider implicitly. A private key of
            ' any other class makes the conversion throw, so this path needs a CSP-based RSA key.
            Dim rsa As RSACryptoServiceProvider = pdfCert.PrivateKey
            ' Container name, provider name and provider type come from the existing key, so the
            ' new provider opens that same container instead of creating a new one.
            Dim containerName = rsa.CspKeyContainerInfo.KeyContainerName
            Dim providerName = rsa.CspKeyContainerInfo.ProviderName
            Dim providerType = rsa.CspKeyContainerInfo.ProviderType
            ' The PIN is passed as the key password together with an empty CryptoKeySecurity.
            ' Constructing the provider from these parameters makes the CSP open the container
            ' with that password.
            Dim cspParams = New CspParameters(providerType, providerName, containerName,
                                        New System.Security.AccessControl.CryptoKeySecurity(),
                                        securePin)

            'FORZA L'AUTENTIFICAZIONE (LOGIN)
            ' forced KeyContainer(LogIn) using CspParams
            Dim rsaLoginProvider = New RSACryptoServiceProvider(cspParams)

        End If

        ' The form closes only on the success path; every earlier return exits before it is shown.
        frmW.Close()
        Return True

    End Function
    ''' <summary>
    ''' Stores are checked in this order: TrustedPeople and My for LocalMachine, then TrustedPeople
    ''' and My for CurrentUser, then Root for LocalMachine and for CurrentUser. The first matching
    ''' certificate is returned.
    ''' </summary>
    Public Shared Function FindCertificateBySubject(ByVal subject As String) As X509Certificate2

        Dim collections As New List(Of X509CertificateCollection)()
        collections.Add(CertificateCollection(StoreName.TrustedPeople, StoreLocation.LocalMachine))
        collections.Add(CertificateCollection(StoreName.My, StoreLocation.LocalMachine))
        collections.Add(CertificateCollection(StoreName.TrustedPeople, StoreLocation.CurrentUser))
        collections.Add(CertificateCollection(StoreName.My, StoreLocation.CurrentUser))

        ' The Root stores come last, so a personal or trusted-people certificate with the same CN
        ' wins over a root one.
        collections.Add(CertificateCollection(StoreName.Root, StoreLocation.LocalMachine))
        collections.Add(CertificateCollection(StoreName.Root, StoreLocation.CurrentUser))

        ' If several certificates share the prefix, store order and then collection order decide
        ' which one is returned.
        For Each collection In collections
            ' InStr returns a 1-based position, or 0 when the text is absent. With subject "ABC",
            ' a Subject of "CN=ABC DEF, C=IT" matches, and so does "CN=ABCD". A Subject containing
            ' only "O=ABC" does not match.
            For Each check As X509Certificate2 In collection
                ' 16/02/2021 frmMain: 1.3 Firma-Certificato CNS
                ' corretto il criterio di ricerca [Subject] 
                If InStr(check.Subject, "CN=" & subject) > 0 Then Return check
            Next
        Next

        ' The message is shown here, so callers only need to check for Nothing.
        MsgBox("Certificato CNS non installato ...")
        Return Nothing
    End Function
    ''' <summary>
    ''' The store is opened read-only, and its current certificates are returned for enumeration;
    ''' nothing is written to the store.
    ''' </summary>
    Public Shared Function CertificateCollection(storeName As StoreName, storeLocation As StoreLocation) As X509CertificateCollection

        Dim store As New X509Store(storeName, storeLocation)
        store.Open(OpenFlags.ReadOnly)

        Return store.Certificates

    End Function

    ''' <summary>
    ''' Builds a structuredBody holding one section. The section has a coded title, a narrative text
    ''' with one note, and an entry whose nested act points back to that note. The function has no
    ''' As clause, so callers receive the XElement typed as Object.
    ''' </summary>
    Function cda_esempioNoteReferto()

        ' An empty namespace makes every element unqualified. If this tree is inserted under an
        ' element in a namespace, the serializer writes xmlns="" on it.
        Dim body As New XElement(XName.[Get]("structuredBody", ""))

        Dim component As New XElement(XName.[Get]("component", ""))
        body.Add(component)

        Dim xSection As New XElement(XName.[Get]("section", ""))
        component.Add(xSection)

        Dim xCode As New XElement(XName.[Get]("code", ""))
        ' These five attributes are repeated on the entry's act code, so a change here must be
        ' made there too.
        xCode.Add(New XAttribute(XName.[Get]("code", ""), "26436-6"))
        xCode.Add(New XAttribute(XName.[Get]("codeSystem", ""), "2.16.840.1.113883.6.1"))
        xCode.Add(New XAttribute(XName.[Get]("codeSystemName", ""), "LOINC"))
        xCode.Add(New XAttribute(XName.[Get]("codeSystemVersion", ""), "2.19"))
        xCode.Add(New XAttribute(XName.[Get]("displayName", ""), "Esami di laboratorio"))
        xSection.Add(xCode)

        Dim xText As New XElement(XName.[Get]("text", ""))
        Dim xContent As New XElement(XName.[Get]("content", ""))
        ' "n1" is the target of the "#n1" reference in the nested act's text, so renaming one
        ' means renaming the other.
        xContent.Add(New XAttribute(XName.[Get]("ID", ""), "n1"))
        xText.Add(xContent)
        ' Text can be added after xContent is attached, because Add attaches an unparented element
        ' itself rather than a copy.
        xContent.Add("Consegnare l'eventuale richiesta del test di avidità al laboratorio di provenienza senza ripetere il prelievo.")
        xSection.Add(xText)

        Dim xEntry As New XElement(XName.[Get]("entry", ""))
        Dim xAct2 As New XElement(XName.[Get]("act", ""))
        xAct2.Add(New XAttribute(XName.[Get]("moodCode", ""), "EVN"))
        xAct2.Add(New XAttribute(XName.[Get]("classCode", ""), "ACT"))
        Dim xCode2 As New XElement(XName.[Get]("code", ""))
        xCode2.Add(New XAttribute(XName.[Get]("code", ""), "26436-6"))
        xCode2.Add(New XAttribute(XName.[Get]("codeSystem", ""), "2.16.840.1.113883.6.1"))
        xCode2.Add(New XAttribute(XName.[Get]("codeSystemName", ""), "LOINC"))
        xCode2.Add(New XAttribute(XName.[Get]("codeSystemVersion", ""), "2.19"))
        xCode2.Add(New XAttribute(XName.[Get]("displayName", ""), "Esami di laboratorio"))
        xAct2.Add(xCode2)

        Dim xEntryRelationship1 As New XElement(XName.[Get]("entryRelationship", ""))
        ' SUBJ with inversionInd "true" ties the annotation act under the lab act as its subject.
        xEntryRelationship1.Add(New XAttribute(XName.[Get]("typeCode", ""), "SUBJ"))
        xEntryRelationship1.Add(New XAttribute(XName.[Get]("inversionInd", ""), "true"))

        Dim xAct = New XElement(XName.[Get]("act", ""))
        xAct.Add(New XAttribute(XName.[Get]("moodCode", ""), "EVN"))
        xAct.Add(New XAttribute(XName.[Get]("classCode", ""), "ACT"))
        ' The inner act uses its own code and displayName, which set it apart from the outer act's
        ' code.
        Dim xCode1 As New XElement(XName.[Get]("code", ""))
        xCode1.Add(New XAttribute(XName.[Get]("code", ""), "48767-8"))
        xCode1.Add(New XAttribute(XName.[Get]("codeSystem", ""), "2.16.840.1.113883.6.1"))
        xCode1.Add(New XAttribute(XName.[Get]("codeSystemName", ""), "LOINC"))
        xCode1.Add(New XAttribute(XName.[Get]("codeSystemVersion", ""), "2.19"))
        xCode1.Add(New XAttribute(XName.[Get]("displayName", ""), "Annotazioni e Commenti"))
        xAct.Add(xCode1)

        Dim xText1 As New XElement(XName.[Get]("text", ""))
        Dim xReference As New XElement(XName.[Get]("reference", ""))
        xReference.Add(New XAttribute(XName.[Get]("value", ""), "#n1"))
        xText1.Add(xReference)
        xAct.Add(xText1)
        xEntryRelationship1.Add(xAct)

        xAct2.Add(xEntryRelationship1)
        xEntry.Add(xAct2)
        xSection.Add(xEntry)

        ' Added after the component, so the comment serializes as the last child of
        ' structuredBody.
        body.Add(New XComment(" ....................... "))

        Return body
    End Function

    ''' <summary>
    ''' Builds an entryRelationship holding a CLUSTER organizer. The organizer has an organism
    ''' specimen, an identification observation on a sputum specimen, and a nested BATTERY organizer
    ''' with two resistance observations. The result is returned as Object.
    ''' </summary>
    Function cda_esempioOrganizerCluster()

        Dim entryRelationship As New XElement(XName.[Get]("entryRelationship", ""))
        entryRelationship.Add(New XAttribute(XName.[Get]("typeCode", ""), "COMP"))
        ' An attribute in the xmlns namespace is a namespace declaration. It binds the prefix xsi,
        ' so the type attributes on the value elements serialize as xsi:type.
        entryRelationship.Add(New XAttribute(XName.[Get]("xsi", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema-instance"))

        Dim organizer As New XElement(XName.[Get]("organizer", ""))
        organizer.Add(New XAttribute(XName.[Get]("moodCode", ""), "EVN"))
        organizer.Add(New XAttribute(XName.[Get]("classCode", ""), "CLUSTER"))

        Dim statusCode As New XElement(XName.[Get]("statusCode", ""))
        statusCode.Add(New XAttribute(XName.[Get]("code", ""), "completed"))
        organizer.Add(statusCode)

        Dim effectiveTime As New XElement(XName.[Get]("effectiveTime", ""))
        effectiveTime.Add(New XAttribute(XName.[Get]("value", ""), "20071130120034"))
        organizer.Add(effectiveTime)

        ' This specimen names the organism, and the same displayName is repeated in the
        ' identification observation's value.
        Dim specimen As New XElement(XName.[Get]("specimen", ""))
        specimen.Add(New XAttribute(XName.[Get]("typeCode", ""), "SPC"))

        Dim specimenRole As New XElement(XName.[Get]("specimenRole", ""))
        specimenRole.Add(New XAttribute(XName.[Get]("classCode", ""), "SPEC"))

        Dim specimenPlayingEntity As New XElement(XName.[Get]("specimenPlayingEntity", ""))
        specimenPlayingEntity.Add(New XAttribute(XName.[Get]("classCode", ""), "MIC"))

        Dim code As New XElement(XName.[Get]("code", ""))
        code.Add(New XAttribute(XName.[Get]("code", ""), "xxxxxx"))
        code.Add(New XAttribute(XName.[Get]("codeSystem", ""), "OID sistema  di codifica"))
        code.Add(New XAttribute(XName.[Get]("codeSystemName", ""), "sistema di codifica"))
        code.Add(New XAttribute(XName.[Get]("displayName", ""), "Staphylococcus aureus"))

        specimenPlayingEntity.Add(code)
        specimenRole.Add(specimenPlayingEntity)
        specimen.Add(specimenRole)

        organizer.Add(specimen)

        Dim component As New XElement(XName.[Get]("component", ""))
        component.Add(New XAttribute(XName.[Get]("typeCode", ""), "COMP"))
        ' Each XComment is added before its observation, so it serializes as the first child of
        ' the component.
        component.Add(New XComment("Observation per la ricerca colturale in aerobiosi che ha individuato lo Staphylococcus aureus sul campione di Sputum"))

        Dim observation As New XElement(XName.[Get]("observation", ""))
        observation.Add(New XAttribute(XName.[Get]("moodCode", ""), "EVN"))
        observation.Add(New XAttribute(XName.[Get]("classCode", ""), "OBS"))

        Dim code1 As New XElement(XName.[Get]("code", ""))
        code1.Add(New XAttribute(XName.[Get]("code", ""), "622-1"))
        code1.Add(New XAttribute(XName.[Get]("codeSystem", ""), "2.16.840.1.113883.6.1"))
        code1.Add(New XAttribute(XName.[Get]("codeSystemName", ""), "LOINC"))
        code1.Add(New XAttribute(XName.[Get]("displayName", ""), "Batteri, identificato"))
        observation.Add(code1)

        Dim statusCode1 As New XElement(XName.[Get]("statusCode", ""))
        statusCode1.Add(New XAttribute(XName.[Get]("code", ""), "completed"))
        observation.Add(statusCode1)

        Dim effectiveTime1 As New XElement(XName.[Get]("effectiveTime", ""))
        effectiveTime1.Add(New XAttribute(XName.[Get]("value", ""), "20071130120034"))
        observation.Add(effectiveTime1)

        Dim value As New XElement(XName.[Get]("value", ""))
        ' Written as xsi:type="CE", marking a coded value that carries code and codeSystem
        ' attributes. The resistance observations below use ST with plain text instead.
        value.Add(New XAttribute(XName.[Get]("type", "http://www.w3.org/2001/XMLSchema-instance"), "CE"))
        value.Add(New XAttribute(XName.[Get]("code", ""), "xxxxxx"))
        value.Add(New XAttribute(XName.[Get]("codeSystem", ""), "OID  sistema di codifica"))
        value.Add(New XAttribute(XName.[Get]("codeSystemName", ""), "sistema di codifica "))
        value.Add(New XAttribute(XName.[Get]("displayName", ""), "Staphylococcus aureus"))
        observation.Add(value)

        Dim specimen1 As New XElement(XName.[Get]("specimen", ""))
        specimen1.Add(New XAttribute(XName.[Get]("typeCode", ""), "SPC"))

        Dim specimenRole1 As New XElement(XName.[Get]("specimenRole", ""))
        specimenRole1.Add(New XAttribute(XName.[Get]("classCode", ""), "SPEC"))

        Dim specimenPlayingEntity1 As New XElement(XName.[Get]("specimenPlayingEntity", ""))

        Dim code2 As New XElement(XName.[Get]("code", ""))
        code2.Add(New XAttribute(XName.[Get]("code", ""), "SPT"))
        code2.Add(New XAttribute(XName.[Get]("codeSystem", ""), "2.16.840.1.113883.5.129"))
        code2.Add(New XAttribute(XName.[Get]("codeSystemName", ""), "SpecimenType"))
        code2.Add(New XAttribute(XName.[Get]("displayName", ""), "Sputum"))

        specimenPlayingEntity1.Add(code2)
        specimenRole1.Add(specimenPlayingEntity1)
        specimen1.Add(specimenRole1)
        observation.Add(specimen1)

        component.Add(observation)
        organizer.Add(component)

        Dim component1 As New XElement(XName.[Get]("component", ""))
        component1.Add(New XAttribute(XName.[Get]("typeCode", ""), "COMP"))

        ' The susceptibility panel goes into a second component. That component is appended after
        ' the identification component, so it follows it in the output.
        Dim organizer1 As New XElement(XName.[Get]("organizer", ""))
        organizer1.Add(New XAttribute(XName.[Get]("moodCode", ""), "EVN"))
        organizer1.Add(New XAttribute(XName.[Get]("classCode", ""), "BATTERY"))

        Dim code3 As New XElement(XName.[Get]("code", ""))
        code3.Add(New XAttribute(XName.[Get]("code", ""), "29576-6"))
        code3.Add(New XAttribute(XName.[Get]("codeSystem", ""), "2.16.840.1.113883.6.1"))
        code3.Add(New XAttribute(XName.[Get]("codeSystemName", ""), "LOINC"))
        code3.Add(New XAttribute(XName.[Get]("displayName", ""), "Suscettibilità batterica, panel"))
        organizer1.Add(code3)

        Dim statusCode2 As New XElement(XName.[Get]("statusCode", ""))
        statusCode2.Add(New XAttribute(XName.[Get]("code", ""), "completed"))
        organizer1.Add(statusCode2)

        Dim component2 As New XElement(XName.[Get]("component", ""))
        component2.Add(New XAttribute(XName.[Get]("typeCode", ""), "COMP"))
        component2.Add(New XComment("Observation per la prova di resistenza alla ""Penicillina g"" del batterio isolato Staphylococcus aureus"))

        Dim observation1 As New XElement(XName.[Get]("observation", ""))
        observation1.Add(New XAttribute(XName.[Get]("moodCode", ""), "EVN"))
        observation1.Add(New XAttribute(XName.[Get]("classCode", ""), "OBS"))

        Dim code4 As New XElement(XName.[Get]("code", ""))
        code4.Add(New XAttribute(XName.[Get]("code", ""), "18965-4"))
        code4.Add(New XAttribute(XName.[Get]("codeSystem", ""), "2.16.840.1.113883.6.1"))
        code4.Add(New XAttribute(XName.[Get]("codeSystemName", ""), "LOINC"))
        code4.Add(New XAttribute(XName.[Get]("displayName", ""), "Penicillina G"))
        observation1.Add(code4)

        Dim statusCode3 As New XElement(XName.[Get]("statusCode", ""))
        statusCode3.Add(New XAttribute(XName.[Get]("code", ""), "completed"))
        observation1.Add(statusCode3)

        Dim value1 As New XElement(XName.[Get]("value", ""))
        value1.Add(New XAttribute(XName.[Get]("type", "http://www.w3.org/2001/XMLSchema-instance"), "ST"))
        ' The ST text keeps its surrounding spaces. The interpretationCode below carries the bare
        ' code "R".
        value1.Add(" R ")
        observation1.Add(value1)

        Dim interpretationCode As New XElement(XName.[Get]("interpretationCode", ""))
        interpretationCode.Add(New XAttribute(XName.[Get]("code", ""), "R"))
        interpretationCode.Add(New XAttribute(XName.[Get]("codeSystem", ""), "2.16.840.1.113883.5.83"))
        interpretationCode.Add(New XAttribute(XName.[Get]("codeSystemName", ""), "ObservationInterpretation"))
        interpretationCode.Add(New XAttribute(XName.[Get]("displayName", ""), "R"))
        observation1.Add(interpretationCode)

        component2.Add(observation1)
        organizer1.Add(component2)

        ' This second antibiotic has the same shape as the first. Adding another antibiotic means
        ' repeating the whole component, observation, value and interpretationCode block and
        ' appending it to organizer1.
        Dim component3 As New XElement(XName.[Get]("component", ""))
        component3.Add(New XAttribute(XName.[Get]("typeCode", ""), "COMP"))
        component3.Add(New XComment("Observation per la prova di resistenza  alla ""Ciprofloxacina"" del batterio isolato Staphylococcus aureus"))

        Dim observation2 As New XElement(XName.[Get]("observation", ""))
        observation2.Add(New XAttribute(XName.[Get]("moodCode", ""), "EVN"))
        observation2.Add(New XAttribute(XName.[Get]("classCode", ""), "OBS"))

        Dim code5 As New XElement(XName.[Get]("code", ""))
        code5.Add(New XAttribute(XName.[Get]("code", ""), "18906-8"))
        code5.Add(New XAttribute(XName.[Get]("codeSystem", ""), "2.16.840.1.113883.6.1"))
        code5.Add(New XAttribute(XName.[Get]("codeSystemName", ""), "LOINC"))
        code5.Add(New XAttribute(XName.[Get]("displayName", ""), "Ciprofloxacina"))
        observation2.Add(code5)

        Dim statusCode4 As New XElement(XName.[Get]("statusCode", ""))
        statusCode4.Add(New XAttribute(XName.[Get]("code", ""), "completed"))
        observation2.Add(statusCode4)

        Dim value2 As New XElement(XName.[Get]("value", ""))
        value2.Add(New XAttribute(XName.[Get]("type", "http://www.w3.org/2001/XMLSchema-instance"), "ST"))
        value2.Add(" R ")
        observation2.Add(value2)

        Dim interpretationCode1 As New XElement(XName.[Get]("interpretationCode", ""))
        interpretationCode1.Add(New XAttribute(XName.[Get]("code", ""), "R"))
        interpretationCode1.Add(New XAttribute(XName.[Get]("codeSystem", ""), "2.16.840.1.113883.5.83"))
        interpretationCode1.Add(New XAttribute(XName.[Get]("codeSystemName", ""), "ObservationInterpretation"))
        interpretationCode1.Add(New XAttribute(XName.[Get]("displayName", ""), "R"))
        observation2.Add(interpretationCode1)

        component3.Add(observation2)
        organizer1.Add(component3)

        component1.Add(organizer1)
        ' The tree is built bottom-up. Children are added in order, so the organizer serializes
        ' statusCode, effectiveTime, specimen, then both components.
        organizer.Add(component1)

        entryRelationship.Add(organizer)

        ' The fragment has no parent, so the caller can attach it anywhere without it being
        ' cloned.
        Return entryRelationship

    End Function
End Class
