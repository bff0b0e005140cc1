Imports Eu.Dedalus.X1V1Gateway


''' <summary>
''' Test window that publishes a one-document set and shows the stored identifier or the error.
''' </summary>
Public Class FrmFSE

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        ' Hides rather than closes, so the form instance and its response text remain available.
        Me.Hide()
    End Sub

    Private Sub FrmFSE_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub btnSendDoc_Click(sender As System.Object, e As System.EventArgs) Handles btnSendDoc.Click
        XDSPublish()
    End Sub


    ''' <summary>
    ''' Order matters: metadata, then file bytes, then token, then submission. Any exception from
    ''' any step goes to a message box, and the response box is left unchanged.
    ''' </summary>
    Private Sub XDSPublish()

        Dim x1v1Connector As New X1V1GatewayClientBase

        Try

            Dim manager As New X1V1XDSbManager
            manager = New X1V1XDSbManager

            ' configura l'indirizzo del Connettore X1V1 hub 
            manager.WebServiceEndpoint.Url = If(System.Configuration.ConfigurationManager.AppSettings("X1V1RepositoryUrl"), "https://server/soap/DocumentRepository_ProvideAndRegisterDocumentSetB")
            manager.WebServiceEndpoint.Version = SoapVersion.Soap11
            ' Both endpoints wait 10000 ms, that is 10 seconds, before giving up.
            manager.WebServiceEndpoint.SendTimeout = 10000 ' milliseconds

            ' configura l'indirizzo del Secure Token Service del Connettore X1V1 hub
            manager.SecurityEndpoint.Url = If(System.Configuration.ConfigurationManager.AppSettings("X1V1StsUrl"), "https://server/sts/wso2carbon-sts")
            ' The token service uses SOAP 1.2 while the repository uses 1.1, so each endpoint
            ' keeps its own version.
            manager.SecurityEndpoint.Version = SoapVersion.Soap12
            manager.SecurityEndpoint.SendTimeout = 10000 ' milliseconds

            ' settaggio del logging
            manager.LogLevel_File = LoggingLevel.VerboseSoapMessages

            ' definizione del XDSbDocumentSet
            Dim xdsSet As New XDSbDocumentSet
            With xdsSet
                ' impostazione dei metadati del set (cartella)
                .SourceId = "2.16.840.1.113883.2.9.2.4.5.1.1.1.1"
                ' The suffix is a 14-digit timestamp down to the second, so two sends within one
                ' second repeat the same submission id.
                .SubmissionUniqueId = "2.16.840.1.113883.2.9.2.4.2.1.0.0^" & DateTime.Now.ToString("yyyyMMddHHmmss")
                .ContentTypeCode.Value = "x1v1_ctc_0010"
                .ContentTypeCode.DisplayName = "Ricovero Ordinario"
                .ContentTypeCode.codingScheme = "X1V1 contentTypeCodes v1"
            End With

            ' definizione del documento di ricovero
            Dim xdsDoc As New XDSbDocument

            ' paziente assistito associato al documento
            xdsDoc.patientId.AuthorityDomainId = "2.16.840.1.113883.2.9.4.3.2" ' dominio codice fiscale
            ' patientId and sourcePatientId carry the same code in the same domain.
            xdsDoc.patientId.ID = "DDLTST50A01F257G" ' codice fiscale
            xdsDoc.sourcePatientId.AuthorityDomainId = "2.16.840.1.113883.2.9.4.3.2"
            xdsDoc.sourcePatientId.ID = "DDLTST50A01F257G"

            ' autore associato al documento
            Dim xdsAut As New XDSbAuthor
            With xdsAut
                .FamilyName = "BIANCHI"
                .GivenName = "PAOLO"
                .DomainId = "2.16.840.1.113883.2.9.4.3.2" ' dominio codice fiscale
                .Id = "BNCPLA70A01A001X"
            End With
            xdsDoc.Authors.Add(xdsAut)

            ' dati paziente
            With xdsDoc.sourcePatientInfo
                .FamilyName = "Dedalus"
                .GivenName = "Test"
                .BirthDate = New Date(1980, 9, 21)
                .Gender = "M"
                .LegalAddress.StreetAddress = "via Emilia Centro, 1"
                .LegalAddress.City = "Modena"
                .LegalAddress.ZipCode = "41100"
                .LegalAddress.Province = "MO"
                .LegalAddress.Country = "Italia"
            End With

            ' specifiche x1v1 (obbligatorie)
            With xdsDoc.AffinityDomainMetadata
                ' classe e tipologia documento [qui: Referto (report)]
                .Item("classCode").Value = "x1v1_cc_0001"
                .Item("classCode").DisplayName = "Referto (report)"
                .Item("classCode").codingScheme = "X1V1 classCodes v1"
                .Item("typeCode").Value = "47045-0"
                .Item("typeCode").DisplayName = "Referto"
                .Item("typeCode").codingScheme = "2.16.840.1.113883.6.1"

                ' riservatezza
                .Item("confidentialityCode").Value = "N"
                .Item("confidentialityCode").DisplayName = "Normal"
                .Item("confidentialityCode").codingScheme = "HL7Conf"

                ' formato
                .Item("formatCode").DisplayName = "PDF"
                .Item("formatCode").codingScheme = "x1v1 formatCodes v1"

                ' classificazione dell'evento clinico
                .Item("healthcareFacilityTypeCode").Value = "hftc_01" ' Codice "Ospedale"
                .Item("healthcareFacilityTypeCode").DisplayName = "Osped"
                .Item("healthcareFacilityTypeCode").codingScheme = "X1V1"
                .Item("practiceSettingCode").Value = "x1v1_psc_h001"
                .Item("practiceSettingCode").DisplayName = "Allergologia"
                .Item("practiceSettingCode").codingScheme = "X1V1psc"
            End With

            ' identificatore di Nosologico
            xdsDoc.Nosologico = "987123"

            ' il documento si aspetta il recupero o la creazione del documento e il suo inserimento in un array di byte
            Dim filePath As String = "D:\LabnetW\ProvaFSE.pdf"
            Dim fs As IO.FileStream = IO.File.OpenRead(filePath)
            ' The upper bound is Length - 1, so a 1024-byte file gives 1024 elements and an empty
            ' file gives an empty array. CInt overflows on files above about 2 GB.
            ReDim xdsDoc.FileByteStream(CInt(fs.Length - 1))
            fs.Read(xdsDoc.FileByteStream, 0, xdsDoc.FileByteStream.Length)
            fs.Close()

            ' ulteriori metadati del documento
            With xdsDoc
                .mimeType = "application/pdf"
                .creationTime = DateTime.Now
                .DocumentName = "Documento di test"
                .DocumentDescription = "Prova invio documento"
            End With

            ' aggiunta del documento al XDSbDocumentSet
            xdsSet.DocumentEntries.Add(xdsDoc)

            ' l'insieme di documenti in xdsSet è una variabile XDSbDocumentSet che è stata appena composta
            ' come ultimo passo prima di attivare il servizio lo si deve collegare con la propria identita digitale
            manager.SecurityToken = manager.RequestSecurityToken("user", "pwd", SAMLVersion.SAML1_1)

            ' SecurityToken must already be set here, which is why the request comes directly
            ' before.
            manager.ProvideAndRegisterDocumentSet(xdsSet, XDSbAssociationType.Null, Nothing, False)

            textBoxResponse.Text = "XDSDocumentEntry salvato: " + vbCrLf + vbCrLf
            ' Index 0 is the only entry added. Its DocumentUniqueId is read after the call
            ' returns.
            textBoxResponse.Text += xdsSet.DocumentEntries(0).DocumentUniqueId

        Catch ex As Exception
            ' ToString shows the exception type and stack trace, not only the message.
            MessageBox.Show(ex.ToString)
        End Try

    End Sub

End Class
