' Routes string values into the control's fields by name through one indexed property, so a caller
' fills a whole submission by repeated assignments such as FSE_FieldValue("IdReferto") = value.
' The setter is a single Select Case over the name: most branches overwrite one field, a few
' append to lists, two copy the value into two places, one loads a file into MyDoc, and the exam
' branches write into the m_Esami entry chosen by m_EsamiIndex. The getter answers only six names
' and reports any other with a message box. Neither side raises errors to the caller: an unknown
' name, a failed conversion or a failed file read is shown in a dialog and the call returns
' normally, so a caller cannot tell from the call alone whether a value was stored.
Imports System.Runtime.Serialization.Json
Imports System.Security.Cryptography.X509Certificates
Imports iTextSharp.text.pdf
Imports iTextSharp.text
Imports FirmaXadesNet
Imports System.Security.Cryptography
Imports System.IO
Imports System.IO.Compression
Imports System.Security.Cryptography.Xml
Imports System.Xml.Serialization
Imports System.ServiceModel
Imports System.Net.Security
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports Newtonsoft.Json.Linq
Imports Newtonsoft
Imports System.Net.Mail
Partial Public Class TortaRix
    Inherits System.Windows.Forms.UserControl


    ''' <summary>
    ''' Indexed field store; the getter reads back a few names. Each Set stores one named value into its backing field. Several
    ''' names address related but separate fields: "PatientId" and "cfAssistito" are one example,
    ''' and "ZCS_cda_AuthorTel" and "AuthorTelecommunication" are another. Setting one does not fill
    ''' the other.
    ''' </summary>
    Public Property FSE_FieldValue(FSE_FieldName As String) As String
        Get
            ' Only these six names can be read back; every other key, including all credentials,
            ' assertion data and exam entries, is write-only through this property.
            Select Case FSE_FieldName
                Case Is = "codStruttura"
                    Return (m_FSE_CodStruttura)
                Case Is = "custodian"
                    Return (m_cda_custodian)
                Case Is = "IdReferto"
                    Return (m_FSE_IdReferto)
                Case Is = "cdaFilePath"
                    Return (m_cda_FilePath)
                Case Is = "RefertoB64"
                    Return (m_cda_RefertoB64)
                Case Is = "XmlResponse"
                    Return (m_FSE_XmlResponse)
                Case Else
                    ' For any other name, including a misspelled readable one, the user sees a
                    ' dialog and the getter returns an empty string, so an empty result does not
                    ' by itself mean the stored value is empty.
                    MessageBox.Show("Proprieta di sola scrittura")
                    Return ("")
            End Select
        End Get
        Set(value As String)
            ' Used only by the DocumentFileNamePath branch; they are declared before Try so they
            ' stay in scope for the whole Select.
            Dim MyDocfilePath As String
            Dim f As FileStream

            ' Wraps every branch so that any exception ends in the dialog in the Catch rather than
            ' reaching the caller. Examples are an index outside m_Esami, a missing file, or a
            ' value CBool cannot convert. In a branch that does a single assignment, the targeted
            ' field keeps its previous value when the right-hand side throws.
            Try
                ' Each name selects one branch. Setting a name twice overwrites the earlier value,
                ' except in the list branches, which append. A name no Case matches falls to Case
                ' Else, which shows a dialog naming the field and stores nothing.
                Select Case FSE_FieldName
                    '----- PROPRIETà certificate-------------------------------------------------------------------------------------------
                    Case "CertFilePath"
                        ' Credentials and identities below are stored as given; this property does
                        ' not validate them or check that the certificate path points to an
                        ' existing file.
                        m_FSE_CertFilePath = value
                        '-------------------------------------
                    Case "CertPassword"
                        m_FSE_CertPassword = value
                    Case "TsAuthMode"
                        m_FSE_TsAuthMode = value
                    Case "UserName"
                        m_FSE_UserName = value
                    Case "Password"
                        m_FSE_Password = value
                        '-------------------------------------
                    Case "IdentificativoUtente"
                        m_FSE_IdentificativoUtente = value
                        '-------------------------------------
                    Case "pinCode"
                        m_FSE_pinCode = value
                        '-------------------------------------
                    Case "IdentificativoOrganizzazione"
                        m_FSE_IdentificativoOrganizzazione = value
                        '-------------------------------------
                    Case "StrutturaUtente"
                        m_FSE_StrutturaUtente = value
                        '-------------------------------------
                    Case "RuoloUtente"
                        m_FSE_RuoloUtente = value
                        '-------------------------------------
                    Case "ContestoOperativo"
                        m_FSE_ContestoOperativo = value
                        '-------------------------------------
                    Case "TipoDocumento"
                        m_FSE_TipoDocumento = value
                        '-------------------------------------
                    Case "IdentificativoAssistito"
                        m_FSE_IdentificativoAssistito = value
                        '-------------------------------------
                    Case "IdentificativoDocumento"
                        ' Only slot 0 of m_FSE_IdentificativoDocumento is written, so repeated
                        ' sets replace that slot and never grow the array. If the array has no
                        ' slot 0, the assignment throws and the Catch reports it.
                        m_FSE_IdentificativoDocumento(0) = value
                        '-------------------------------------
                    Case "PresaInCarico"
                        m_FSE_PresaInCarico = value
                        '-------------------------------------
                    Case "TipoAttivita"
                        m_FSE_TipoAttivita = value
                        '-------------------------------------
                    Case "TipologiaStrutturaProdDoc"
                        m_FSE_TipologiaStrutturaProdDoc = value
                        '-------------------------------------
                    Case "TipoMime"
                        m_FSE_TipoMime = value
                        '-------------------------------------
                    Case "LivelloConfidenzialita"
                        m_FSE_LivelloConfidenzialita = value
                        '-------------------------------------
                    Case "TipologiaDocumentoAlto"
                        m_FSE_TipologiaDocumentoAlto = value
                        '-------------------------------------
                    Case "TipologiaDocumentoMedio"
                        m_FSE_TipologiaDocumentoMedio = value
                        '-------------------------------------
                    Case "TipologiaDocumentoBasso"
                        m_FSE_TipologiaDocumentoBasso = value
                        '-------------------------------------
                    Case "RiferimentoDocumento"
                        m_FSE_RiferimentoDocumento = value
                        '-------------------------------------
                    Case "DataValidazioneDocumento"
                        m_FSE_DataValidazioneDocumento = value
                        '-------------------------------------
                    Case "RuoloAutore"
                        m_FSE_RuoloAutore = value
                        '-------------------------------------
                    Case "IstituzioneAutore"
                        m_FSE_IstituzioneAutore = value
                        '-------------------------------------
                    Case "CodiceFiscaleAutore"
                        m_FSE_CodiceFiscaleAutore = value
                        '-------------------------------------
                    Case "TelecAutore"
                        m_FSE_TelecAutore = value
                        '-------------------------------------
                    Case "AssettoOrganizzativo"
                        m_FSE_AssettoOrganizzativo = value
                        '-------------------------------------
                    Case "TipoAttivitaClinica"
                        m_FSE_TipoAttivitaClinica = value
                        '-------------------------------------
                    Case "DataInizioPrestazione"
                        ' Start and end of the service are stored independently; this setter does
                        ' not check that one precedes the other.
                        m_FSE_DataInizioPrestazione = value
                        '-------------------------------------
                    Case "DataFinePrestazione"
                        m_FSE_DataFinePrestazione = value
                        '-------------------------------------
                    Case "RappresentanteLegale"
                        m_FSE_RappresentanteLegale = value
                        '-------------------------------------
                    Case "ConservazioneSost"
                        m_fse_ConservazioneSost = value
                        '-------------------------------------
                    Case "RiferimentoDocPrescr"
                        ' Appends instead of replacing: setting "RiferimentoDocPrescr" to "A" and
                        ' then to "B" leaves a list of two items, A then B. Nothing in this setter
                        ' clears the list, so values from an earlier submission stay unless other
                        ' code empties it.
                        m_FSE_RiferimentoDocPrescr.Add(value)
                        '-------------------------------------
                    Case "IdentificativoApplicativoRichiedente"
                        m_FSE_IdentificativoApplicativoRichiedente = value
                        '-------------------------------------
                    Case "FornitoreApplicativoRichiedente"
                        m_FSE_FornitoreApplicativoRichiedente = value
                        '-------------------------------------
                    Case "VersioneApplicativoRichiedente"
                        m_FSE_VersioneApplicativoRichiedente = value
                        '-------------------------------------
                    Case "FSE_DocumentoFirmato"
                        ' This key keeps the FSE_ prefix, unlike the neighbouring keys, so a
                        ' caller must send "FSE_DocumentoFirmato" exactly as written here.
                        m_FSE_DocumentoFirmato = value
                        '-------------------------------------
                    Case "RegimeDocumento"
                        m_RegimeDocumento = value
                        '-------------------------------------
                    Case "workflowInstanceId"
                        m_fse_workflowInstanceId = value
                        '-------------------------------------
                    Case "DateTime"
                        ' The key "DateTime" goes to the CDA timestamp field. It is separate from
                        ' AuthorDateTime and from the FSE date fields above.
                        m_cda_DateTime = value
                        '-----------------------------------------------------------------------------------------------------------------------------------
                        'DATI CDA : sanitario------------------------------------------------------------------------------------------------------------------
                    Case "confidentialityCode"
                        m_cda_confidentialityCode = value
                        '-------------------------------------
                    Case "rootId"
                        m_rootId = value
                    Case "rootAuthorityName"
                        m_rootAuthorityName = value
                    Case "cdaFilePath"
                        ' One name fills two fields with the same path. The getter for
                        ' "cdaFilePath" returns only m_cda_FilePath, so the two copies diverge if
                        ' either is later changed directly.
                        m_cda_FilePath = value
                        m_FSE_cdaFilePath = value

                        '-------------------------------------
                    Case "custodian"
                        m_cda_custodian = value
                        '------------------------------------------------
                    Case "custodianStreetName"
                        ' The custodian's address parts each go to their own field. Only
                        ' "custodian" itself can be read back through the getter.
                        m_cda_custodianStreetName = value
                        '-----------------------------------------------------
                    Case "custodianCity"
                        m_cda_custodianCity = value
                        '-----------------------------------------------------
                    Case "custodianCountry"
                        m_cda_custodianCountry = value

                    Case "custodianPostalCode"
                        m_cda_custodianPostalCode = value

                    Case "custodianPIVA"
                        m_cda_custodianPIVA = value

                    Case "Regione"
                        m_cda_Regione = value
                        '-------------------------------------
                    Case "IdReferto" ' Compare nella URL
                        m_FSE_IdReferto = value
                        '-------------------------------------
                    Case "CODSSA" ' m_cda_CodSSA
                        m_cda_CodSSA = value
                        '-------------------------------------
                    Case "CODSTS11" ' m_cda_CodSTS11
                        m_cda_CodSTS11 = value
                        '-------------------------------------
                    Case "inFulfillmentOf"
                        ' Appends like RiferimentoDocPrescr: each call adds one inFulfillmentOf
                        ' entry, so three calls leave three entries in call order.
                        m_cda_inFulfillmentOf.Add(value)
                        '-------------------------------------
                    Case "relatedDocument_Ext"
                        ' Assigns through the class member relatedDocument_Ext rather than an m_
                        ' field, so any logic that member runs on assignment runs here too.
                        Me.relatedDocument_Ext = value
                        '-------------------------------------
                    Case "relatedDocument_AssAuthName"
                        Me.relatedDocument_AssAuthName = value
                        '-----------------------------------------------------------------------------------------------------------------------------------
                    Case "appName"
                        ' From here to "administrativerequest", values land in members of
                        ' m_FSE_datiAssertion whose names differ from the keys. "appName" sets
                        ' appNome, "appCompany" sets appProduttore, "appVer" sets appVersione and
                        ' "ruoloIstituzionale" sets opRuolo.
                        m_FSE_datiAssertion.appNome = value
                        '-----------------------------------------------------------------------------------------------------------------------------------
                    Case "appCompany"
                        m_FSE_datiAssertion.appProduttore = value
                        '-----------------------------------------------------------------------------------------------------------------------------------
                    Case "appNonce"
                        m_FSE_datiAssertion.appNonce = value
                        '-----------------------------------------------------------------------------------------------------------------------------------
                    Case "appVer"
                        m_FSE_datiAssertion.appVersione = value
                        '-----------------------------------------------------------------------------------------------------------------------------------
                    Case "ruoloIstituzionale"
                        m_FSE_datiAssertion.opRuolo = value
                        '-----------------------------------------------------------------------------------------------------------------------------------
                    Case "organization"
                        m_FSE_datiAssertion.organization = value
                        '-----------------------------------------------------------------------------------------------------------------------------------
                    Case "subjectorganization"
                        m_FSE_datiAssertion.subjectorganization = value
                        '-----------------------------------------------------------------------------------------------------------------------------------
                    Case "organizationId"
                        m_FSE_datiAssertion.organizationId = value
                        '-----------------------------------------------------------------------------------------------------------------------------------
                    Case "cfOperatore"
                        ' cfOperatore fills opCodiceFiscale of the assertion data. It is
                        ' independent of CodiceFiscaleAutore, which sets a separate FSE field.
                        m_FSE_datiAssertion.opCodiceFiscale = value
                        '-----------------------------------------------------------------------------------------------------------------------------------
                    Case "subjectId"
                        m_FSE_datiAssertion.subjectId = value
                        '-----------------------------------------------------------------------------------------------------------------------------------
                    Case "codStruttura"
                        ' Writes both the FSE structure code and the assertion's opCodStruttura,
                        ' so one call keeps them equal. Reading "codStruttura" back returns
                        ' m_FSE_CodStruttura.
                        m_FSE_CodStruttura = value
                        m_FSE_datiAssertion.opCodStruttura = value
                        '-----------------------------------------------------------------------------------------------------------------------------------
                    Case "action"
                        m_FSE_datiAssertion.action = value
                        '-----------------------------------------------------------------------------------------------------------------------------------
                    Case "locality"
                        m_FSE_datiAssertion.locality = value
                        '-----------------------------------------------------------------------------------------------------------------------------------
                    Case "cfAssistito"
                        ' cfAssistito sets the assertion's patientId, while
                        ' IdentificativoAssistito fills an FSE field of its own. A caller that
                        ' needs the patient in both places sets both keys.
                        m_FSE_datiAssertion.patientId = value
                        '-----------------------------------------------------------------------------------------------------------------------------------
                    Case "blindDocument"
                        ' blindDocument fills the assertion member spelled confindentiality, and
                        ' patientConsent fills consent. Both are distinct from
                        ' LivelloConfidenzialita and confidentialityCode.
                        m_FSE_datiAssertion.confindentiality = value
                        '-----------------------------------------------------------------------------------------------------------------------------------
                    Case "patientConsent"
                        m_FSE_datiAssertion.consent = value
                        '-----------------------------------------------------------------------------------------------------------------------------------
                    Case "permission"
                        m_FSE_datiAssertion.permission = value
                        '-----------------------------------------------------------------------------------------------------------------------------------
                    Case "practicesettingcode"
                        m_FSE_datiAssertion.practicesettingcode = value
                        '-----------------------------------------------------------------------------------------------------------------------------------
                    Case "healthcarefacilitytypecode"
                        m_FSE_datiAssertion.healthcarefacilitytypecode = value
                        '-----------------------------------------------------------------------------------------------------------------------------------
                    Case "administrativerequest"
                        m_FSE_datiAssertion.administrativerequest = value
                        '----------------------------------------------------------
                    Case "PatientId"
                        m_cda_PatientId = value
                        '----------------------------------------------------------------------------------WARNING SOLO SE NON AUDIT-------
                    ' autore firmatario del documento presente nella testata del documento
                    Case "AuthorFamilyName"
                        ' AuthorFamilyName, AuthorGivenName and AuthorId set members of the one
                        ' m_cda_Author object, while AuthorRole and AuthorDateTime go to separate
                        ' fields outside it.
                        m_cda_Author.FamilyName = value
                    Case "AuthorTelecommunication"
                        ' Appends to the author's telecom list, so each call adds one contact. The
                        ' ZCS_ author contact keys that follow replace their single fields
                        ' instead.
                        m_cda_Author.authorTelecommunication.Add(value) 'equivalente a zcs_cda_authortel per legge
                    Case "ZCS_cda_AuthorTel"
                        m_ZCS_cda_AuthorTel = value
                    Case "ZCS_cda_AuthorEmail"
                        m_ZCS_cda_AuthorEmail = value
                    Case "ZCS_cda_AuthorPec"
                        m_ZCS_cda_AuthorPec = value
                    '-------- Campi obbligatori regionali 
                    Case "ZCS_dtAccesso"
                        m_ZCS_dtAccesso = value
                    Case "ZCS_oraAccesso"
                        m_ZCS_oraAccesso = value
                    Case "ZCS_progGiornal"
                        m_ZCS_progGiornal = value
                    Case "ZCS_codiceAccettazione"
                        m_ZCS_codiceAccettazione = value
                    Case "ZCS_dataPrescrizione"
                        ' ZCS_dataPrescrizione appends one entry per call, like the other list
                        ' branches; the prescriber keys after it overwrite.
                        m_ZCS_dataPrescrizione.Add(value)
                    Case "ZCS_MedPrescrittoreCF"
                        m_ZCS_MedPrescrittoreCF = value
                    Case "ZCS_MedPrescrittoreCognome"
                        m_ZCS_MedPrescrittoreCognome = value
                    Case "ZCS_MedPrescrittoreNome"
                        m_ZCS_MedPrescrittoreNome = value
                    Case "ZCS_MedPrescrittoreCodRegle"
                        m_ZCS_MedPrescrittoreCodRegle = value
                    '---------------------------------------------------------------------------------------------------
                    Case "AuthorGivenName"
                        m_cda_Author.GivenName = value
                    Case "AuthorId"
                        m_cda_Author.Id = value
                    Case "AuthorRole"
                        m_cda_AuthorRole = value
                    Case "AuthorDateTime"
                        m_cda_AuthorDateTime = value
                    'dati paziente
                    Case "PatientFamilyName"
                        ' Patient demographics go to m_cda_ fields, one per key. None of them can
                        ' be read back through the getter.
                        m_cda_PatientFamilyName = value
                    Case "PatientGivenName"
                        m_cda_PatientGivenName = value
                    Case "PatientBirthDate"
                        m_cda_PatientBirthDate = value
                    Case "PatientGender"
                        m_cda_PatientGender = value
                    Case "PatientAddress"
                        m_cda_PatientAddress = value
                    Case "PatientCity"
                        m_cda_PatientCity = value
                    Case "PatientZipCode"
                        m_cda_PatientZipCode = value
                    Case "PatientProvince"
                        m_cda_PatientProvince = value
                    Case "PatientCountry"
                        m_cda_PatientCountry = value
                    'RefertoB64
                    Case "RefertoB64"
                        ' Stores the Base64 text as given, without decoding or checking it here;
                        ' the getter returns it unchanged.
                        m_cda_RefertoB64 = value
                    Case "DocumentFileNamePath"
                        MyDocfilePath = value
                        ' Loads the whole file at the given path into MyDoc.FileByteStream. A
                        ' missing or locked file throws, and the Catch shows the error.
                        f = File.OpenRead(MyDocfilePath)
                        ' New Byte(n) creates n+1 elements, so the upper bound is Length - 1 to
                        ' make the array exactly the file size. A 1,024-byte file gives bounds 0
                        ' to 1023. An empty file gives New Byte(-1), an empty array, and the Read
                        ' copies nothing.
                        MyDoc.FileByteStream = New Byte(CInt(f.Length - 1)) {}
                        ' Reads into the new array from offset 0, asking for its full length in
                        ' one call.
                        f.Read(MyDoc.FileByteStream, 0, MyDoc.FileByteStream.Length)
                        f.Close()
                        ' The metadata after the read does not depend on the file. The type is
                        ' always application/pdf, the creation time is the moment of this set, and
                        ' the name and description are the constant strings shown.
                        MyDoc.mimeType = "application/pdf"
                        MyDoc.creationTime = Date.Now
                        MyDoc.DocumentName = "Referto di test"
                        MyDoc.DocumentDescription = "Prova invio referto"
                    Case "sectionCode" ' m_Esami(i)
                        ' Every exam field below writes into the entry at the current
                        ' m_EsamiIndex, not into a new one. The caller sets EsamiCount, then
                        ' EsamiIndex to the exam it is filling before it sends the exam's fields.
                        ' An index outside m_Esami throws, and the catch block reports the error
                        ' instead of raising it.
                        m_Esami(m_EsamiIndex).sectionCode = value
                    Case "sectionCodeNaz" ' m_Esami(i)
                        ' Like sectionCode, this and every key below writes into
                        ' m_Esami(m_EsamiIndex). With EsamiIndex set to 2, sending
                        ' "observationValue" as "5.4" fills m_Esami(2).observationValue. To fill
                        ' exam 3, the index must change first.
                        m_Esami(m_EsamiIndex).sectionCodeNaz = value
                    Case "sectionCodeReg" ' m_Esami(i)
                        m_Esami(m_EsamiIndex).sectionCodeReg = value
                    Case "sectionCodeLoinc" ' m_Esami(i)
                        m_Esami(m_EsamiIndex).sectionCodeLoinc = value
                    Case "sectionCodeDisplay" ' m_Esami(i)
                        m_Esami(m_EsamiIndex).sectionCodeDisplay = value
                    Case "sectionCodeDisplayLoinc" ' m_Esami(i)
                        m_Esami(m_EsamiIndex).sectionCodeDisplayLoinc = value
                    Case "sectionCodeName" ' m_Esami(i)
                        m_Esami(m_EsamiIndex).sectionCodeName = value
                    Case "subSectionCode" ' m_Esami(i)
                        m_Esami(m_EsamiIndex).subSectionCode = value
                    Case "subSectionCodeDisplay" ' m_Esami(i)
                        m_Esami(m_EsamiIndex).subSectionCodeDisplay = value
                    Case "narrativeTableRow" ' m_Esami(i)
                        m_Esami(m_EsamiIndex).narrativeTableRow = value
                    Case "subSectionTitle" ' m_Esami(i)
                        m_Esami(m_EsamiIndex).subSectionTitle = value
                    Case "observationValueType" ' m_Esami(i)
                        m_Esami(m_EsamiIndex).observationValueType = value
                    Case "observationCode" ' m_Esami(i)
                        m_Esami(m_EsamiIndex).observationCode = value
                    Case "observationCodeDisplay" ' m_Esami(i)
                        m_Esami(m_EsamiIndex).observationCodeDisplay = value
                    Case "observationCodeName" ' m_Esami(i)
                        m_Esami(m_EsamiIndex).observationCodeName = value
                    Case "observationCodeLoinc" ' m_Esami(i)
                        m_Esami(m_EsamiIndex).observationCodeLoinc = value
                    Case "statusCode" ' m_Esami(i)
                        ' The key "statusCode" sets the member StatusCode of the current exam
                        ' entry.
                        m_Esami(m_EsamiIndex).StatusCode = value
                    Case "observationEffectiveTime" ' m_Esami(i)
                        m_Esami(m_EsamiIndex).observationEffectiveTime = value
                    Case "observationValue" ' m_Esami(i)
                        m_Esami(m_EsamiIndex).observationValue = value
                    Case "observationValueUnit" ' m_Esami(i)
                        m_Esami(m_EsamiIndex).observationValueUnit = value
                    Case "referenceRangeLowValue" ' m_Esami(i)
                        ' Low and high reference bounds are stored separately, with no comparison
                        ' between them, so either may be set without the other.
                        m_Esami(m_EsamiIndex).referenceRangeLowValue = value
                    Case "referenceRangeHighValue" ' m_Esami(i)
                        m_Esami(m_EsamiIndex).referenceRangeHighValue = value
                    Case "interpretationCodeCode" ' m_Esami(i)
                        m_Esami(m_EsamiIndex).interpretationCodeCode = value
                    Case "SpecimenCodeDisplay"
                        m_Esami(m_EsamiIndex).SpecimenCodeDisplay = value
                    Case "SpecimenCode"
                        m_Esami(m_EsamiIndex).SpecimenCode = value
                    ' -  -  -  -  -  -  -  -  -  -  -  -  -  - - Multimedia Test
                    Case "observationMedia"
                        ' Multimedia keys also target the current m_EsamiIndex entry, so the media
                        ' and its reference attach to the same exam as the observation fields sent
                        ' before the index changes.
                        m_Esami(m_EsamiIndex).observationMedia = value
                    Case "observationMediaType"
                        m_Esami(m_EsamiIndex).observationMediaType = value
                    Case "observationMediaReference"
                        m_Esami(m_EsamiIndex).observationMediaReference = value
                    Case "observationMediaID"
                        m_Esami(m_EsamiIndex).observationMediaID = value
                    Case "renderMultimedia"
                        m_Esami(m_EsamiIndex).renderMultimedia = value


                    ' Lab - MicroBiologia 
                    Case "Batterio"
                        ' Batterio is the only key converted before storing. CBool accepts "True"
                        ' or "False" in any letter case and numeric strings, so "1" gives True and
                        ' "0" gives False. A value such as "si" or an empty string throws, and the
                        ' Catch reports it with the flag unchanged.
                        m_Esami(m_EsamiIndex).Batterio = CBool(value)
                    Case "BatterioIdentificato"
                        ' The remaining microbiology keys store their text as given in the same
                        ' exam entry as the Batterio flag.
                        m_Esami(m_EsamiIndex).BatterioIdentificato = value
                    Case "BatterioIdentificatoLoinc"
                        m_Esami(m_EsamiIndex).BatterioIdentificatoLoinc = value
                    Case "BatterioNumColonie"
                        m_Esami(m_EsamiIndex).BatterioNumColonie = value
                    Case "BatterioAntibiotico"
                        m_Esami(m_EsamiIndex).BatterioAntibiotico = value
                    Case "BatterioAntibioticoLoinc"
                        m_Esami(m_EsamiIndex).BatterioAntibioticoLoinc = value
                    Case "BatterioNote"
                        m_Esami(m_EsamiIndex).BatterioNote = value

                    Case "Rip"
                        ' Rip and RipTot are stored as sent for the current exam entry; this
                        ' setter does not relate one to the other.
                        m_Esami(m_EsamiIndex).Rip = value
                    Case "RipTot"
                        m_Esami(m_EsamiIndex).RipTot = value
                    Case "DatePrelievi"
                        m_Esami(m_EsamiIndex).DatePrelievi = value
                    Case "MethodCode"
                        m_Esami(m_EsamiIndex).MethodCode = value
                    Case "MethodDisplay"
                        m_Esami(m_EsamiIndex).MethodDisplay = value
                    Case "renderLine"
                        m_Esami(m_EsamiIndex).renderLine = value

                    '- - -- - - -- - - -- - - - - - --  - - - - - - - - -- - - - - -- - - - - - - 
                    Case Else
                        ' ----------------------------------------------------
                        MsgBox("Campo " & FSE_FieldName & " non gestito ...""")
                End Select
            Catch ex As Exception
                ' Shows the full exception text, stack trace included, and then returns normally.
                ' A caller that assigns many fields in a row keeps going after a failed one and
                ' gets no error back.
                MessageBox.Show(ex.ToString)
            End Try
        End Set
    End Property
End Class
