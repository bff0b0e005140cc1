' Sends laboratory reports to regional health-record services and manages documents there. Molise
' gets a SOAP envelope posted with Basic authentication, Calabria gets JSON publications to the
' ZCS services under a bearer token, and region "SI" gets WCF calls to delete and search
' documents. Results come back through shared state, not return values: FSE_SendError and
' FSE_SendErrorDes report failures, FSE_DocumentUniqueId holds a published document's id, and
' m_FSE_XmlRequest and m_FSE_XmlResponse hold the WCF exchange. The ZCS calls need a token first:
' ZCS_GetToken fills m_ZCS_TokenJwt, which InviaReferto sends as Bearer, while the publication
' reads ZCS_TokenJwt. Several methods set the process-wide TLS protocol to 1.2 before connecting.
Imports System.IO
Imports System.Text
Imports System.ServiceModel
Imports System.Xml
Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports Newtonsoft.Json.Linq

Partial Public Class TortaRix
        Inherits UserControl

    ''' <summary>
    ''' Builds the SOAP envelope with SoapEnv, keeps copies of the request and the response in the
    ''' current directory, and posts it to m_SR_Endpoint. The outcome lands in FSE_SendError and
    ''' FSE_SendErrorDes, plus FSE_DocumentUniqueId when the reply carries an id.
    ''' </summary>
    Public Async Function InviaFSEMolise() As Task
        Dim FSEMoliseSend As String

        ' For "AddDoc" the last argument is empty, because a new document has no id yet. Any other
        ' context passes m_FSE_DocumentUniqueId to name the document it acts on.
        If m_FSE_ContestoOperativo = "AddDoc" Then
            FSEMoliseSend = SoapEnv(m_FSE_ContestoOperativo, m_FSE_RuoloAutore, m_FSE_StrutturaUtente, m_FSE_IdentificativoAssistito, "140", "Regione Molise", Me.m_FSE_cdaFilePath, "").ToString

        Else
            FSEMoliseSend = SoapEnv(m_FSE_ContestoOperativo, m_FSE_RuoloAutore, m_FSE_StrutturaUtente, m_FSE_IdentificativoAssistito, "140", "Regione Molise", Me.m_FSE_cdaFilePath, Me.m_FSE_DocumentUniqueId).ToString
        End If
        ' Cleared only after the envelope is built, so the old id still reaches SoapEnv, and a
        ' call that returns no id leaves it empty.
        FSE_DocumentUniqueId = ""

        Dim xmlDoc As New XmlDocument
        ' LoadXml throws on a malformed envelope before the Try, so that failure is not turned
        ' into FSE_SendError.
        xmlDoc.LoadXml(FSEMoliseSend)
        ' CurDir is the process's working directory, so the copy lands wherever that points, and
        ' each call overwrites the previous file.
        xmlDoc.Save(CurDir() + "\FSEMoliseRequest.xml")

        ' Creare un'istanza di HttpClient
        Using client As New HttpClient()
            ' Codifica il nome utente e la password in Basic Authentication
            Dim authHeader As String = Convert.ToBase64String(Encoding.ASCII.GetBytes($"{m_FSE_UserName}:{m_FSE_Password}"))
            ' The credentials are "user:password" encoded as ASCII and then base64. Encoding.ASCII
            ' turns non-ASCII characters into "?", so such a user name or password is sent
            ' altered.
            client.DefaultRequestHeaders.Authorization = New AuthenticationHeaderValue("Basic", authHeader)

            ' Creare il contenuto della richiesta con encoding corretto
            Dim content As New StringContent(FSEMoliseSend, Encoding.UTF8, "text/xml")

            ' Reset here so that a 2xx reply with no id element still ends without an error flag.
            FSE_SendError = False

            Try
                ' Eseguire la richiesta POST e ottenere la risposta
                Dim response As HttpResponseMessage = Await client.PostAsync(m_SR_Endpoint, content)
                ' A non-2xx status throws HttpRequestException, which the Catch below handles like
                ' a connection failure. Both end in the same "Nessuna Risposta dal Server" prefix,
                ' and only the appended exception text tells them apart.
                response.EnsureSuccessStatusCode() ' Lancia un'eccezione se la risposta non è di successo
                Dim xmlResponse As String = Await response.Content.ReadAsStringAsync()

                ' A 2xx reply with an empty body counts as an error.
                If xmlResponse <> "" Then
                    xmlDoc.LoadXml(xmlResponse)
                    xmlDoc.Save(CurDir() + "\FSEMoliseResponse.xml")

                    ' Parses the saved file again rather than the string, so the node is read from
                    ' what was written to FSEMoliseResponse.xml.
                    xmlDoc.LoadXml(File.ReadAllText(CurDir() + "\FSEMoliseResponse.xml"))

                    'Se è una AddDoc -->  <ns2:return>22205230135898_6Y9N2Y</ns2:return>

                    ' Selezionare il nodo
                    Dim node As XmlNode = xmlDoc.GetElementsByTagName("ns2:return")(0)

                    ' Verificare che il nodo esista prima di accedere al suo contenuto
                    If node IsNot Nothing Then
                        ' Reached only when an element named exactly "ns2:return" exists, because
                        ' the match includes the prefix, and indexing an empty node list gives
                        ' Nothing. A reply using another prefix leaves the id empty and raises no
                        ' error flag.
                        Me.FSE_DocumentUniqueId = node.InnerText
                        FSE_SendError = False
                        FSE_SendErrorDes = ""
                    End If
                Else
                    FSE_SendError = True
                    FSE_SendErrorDes = "Nessuna Risposta dal Server"
                End If

            Catch ex As Exception
                ' Invalid XML in a reply also ends here, under the same "Nessuna Risposta dal
                ' Server" wording.
                FSE_SendError = True
                FSE_SendErrorDes = "Nessuna Risposta dal Server " + ex.Message
            End Try

        End Using
    End Function

    ' The Calabria ZCS services' address: the appSettings key "ZcsUrl" of the host's config, or
    ' today's address when the key is absent.
    Private Function ZcsUrl() As String
        ' If returns the default only when the key is missing (Nothing). A key set to an empty
        ' string yields an empty base, and every ZCS path is appended to it.
        Return If(System.Configuration.ConfigurationManager.AppSettings("ZcsUrl"), "https://conv-calabria.zcscloud.com")
    End Function

    ''' <summary>
    ''' Posts datiRef unchanged as JSON with m_ZCS_TokenJwt as Bearer, so ZCS_GetToken must have
    ''' completed first. It reports only through message boxes and sets none of the FSE_Send fields.
    ''' </summary>
    Public Async Function InviaReferto(datiRef As String) As Task
        Dim apiUrl As String = ZcsUrl() & "/api/calabria/fse/lis/pubblicazione"

        ' Creare il contenuto della richiesta JSON
        Dim content As New StringContent(datiRef, Encoding.UTF8, "application/json")

        ' Creare il client HTTP
        Using client As New HttpClient()
            client.DefaultRequestHeaders.Authorization = New AuthenticationHeaderValue("Bearer", m_ZCS_TokenJwt)

            Try
                ' Effettua la richiesta POST
                Dim response As HttpResponseMessage = Await client.PostAsync(apiUrl, content)

                ' The body is read and shown on both success and error statuses, so the server's
                ' error details reach the user.
                If response.IsSuccessStatusCode Then
                    ' Leggi la risposta
                    Dim responseContent As String = Await response.Content.ReadAsStringAsync()
                    MsgBox($"Successo: {responseContent}")
                Else
                    Dim errorContent As String = Await response.Content.ReadAsStringAsync()
                    MsgBox($"Errore server ({response.StatusCode}): {errorContent}")
                End If
            Catch ex As Exception
                MsgBox($"Errore di connessione: {ex.Message}")
            End Try
        End Using
    End Function

    ''' <summary>
    ''' As an Async Sub it returns to its caller at the first Await, so the caller cannot wait for
    ''' the token. The token is usable only after the POST completes, and emptying it first means
    ''' every failure path leaves it empty.
    ''' </summary>
    Public Async Sub ZCS_GetToken()
        ' ServicePointManager.SecurityProtocol is process-wide, so this affects later connections
        ' from the whole process, not just this request.
        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12

        ' Inizializza la variabile globale per il token
        Me.m_ZCS_TokenJwt = ""

        ' Configura l'endpoint per l'autenticazione
        Dim tokenUrl As String = ZcsUrl() & "/realms/conv-calabria.zcscloud.com/protocol/openid-connect/token"

        ' Prepara i dati per la richiesta di token (usando client_id, client_secret, grant_type)
        Dim formData As New Dictionary(Of String, String)()
        ' This is the OpenID Connect client-credentials grant: the form carries the grant type and
        ' the client's own id and secret, with no user involved.
        formData.Add("grant_type", "client_credentials")
        formData.Add("client_id", "<client-id>")
        formData.Add("client_secret", "<client-secret>")

        ' Crea il contenuto della richiesta HTTP di tipo Form URL Encoded
        Dim content As New FormUrlEncodedContent(formData)

        ' Crea il client HTTP
        Using client As New HttpClient()
            ' Aggiungi i cookie necessari (se richiesti dal server)
            client.DefaultRequestHeaders.Add("Cookie", "GCLB=GCLB=CMWu_Pqt3emkCxAD")

            Try
                ' Invia la richiesta POST per ottenere il token
                Dim response As HttpResponseMessage = Await client.PostAsync(tokenUrl, content)

                ' The token is stored only on a 2xx status whose JSON contains an "access_token"
                ' key. Every other case shows a message box and leaves the token empty.
                If response.IsSuccessStatusCode Then
                    ' Leggi la risposta come stringa
                    Dim jsonResponse As String = Await response.Content.ReadAsStringAsync()

                    ' Estrai il token JWT dalla risposta JSON
                    Try
                        ' JObject.Parse throws on a body that is not a JSON object, and the inner
                        ' Catch reports that separately from connection errors.
                        Dim jsonObject = JObject.Parse(jsonResponse)
                        If jsonObject("access_token") IsNot Nothing Then
                            Me.m_ZCS_TokenJwt = jsonObject("access_token").ToString()
                        Else
                            MsgBox("La chiave 'access_token' non è presente nel JSON ricevuto.")
                        End If
                    Catch ex As Exception
                        MsgBox($"Errore durante la lettura del JSON: {ex.Message}")
                    End Try

                Else
                    ' Gestisce gli errori restituiti dal server
                    Dim errorContent As String = Await response.Content.ReadAsStringAsync()
                    MsgBox($"Errore server ({response.StatusCode}): {errorContent}")
                End If
            Catch ex As Exception
                ' Gestisce eventuali eccezioni durante la richiesta
                MsgBox($"Errore di connessione: {ex.Message}")
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' The parameter has the same name as the field, so inside this method m_ZCS_TokenJwt means the
    ''' argument. CStr converts it for the header, and the field's value is not read here.
    ''' </summary>
    Public Async Sub ZCS_InviaConfig(m_ZCS_TokenJwt As Object)
        ' Set to False first and to True only on a 2xx reply, so it reflects the outcome of the
        ' latest upload.
        Me.m_ZCS_ConfigInviata = False
        ' Endpoint per l'invio della configurazione
        Dim configServicesUrl As String = ZcsUrl() & "/api/calabria/fse/configurazione/uploadConfigurazione"

        ' The relative path resolves against the current directory. A missing file throws here,
        ' outside the Try, so no message box reports it.
        Dim fileContent As String = System.Convert.ToBase64String(System.IO.File.ReadAllBytes("FSE20Work\jsonConfig_Calabria.txt"))

        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
        ' Crea il JSON della configurazione
        Dim configJson As New JObject()
        configJson("idStrutturaRichiedente") = Me.m_FSE_StrutturaUtente
        ' The file's raw bytes travel as base64 whatever their text encoding, and the server
        ' receives them under the fixed name "config-calabria.json".
        configJson("fileConf") = fileContent
        configJson("nomeFile") = "config-calabria.json"

        ' Serializza il JSON in stringa
        Dim jsonString As String = configJson.ToString(Newtonsoft.Json.Formatting.None)

        ' Crea il contenuto della richiesta HTTP
        Dim content As New StringContent(jsonString, Encoding.UTF8, "application/json")

        ' Crea il client HTTP
        Using client As New HttpClient()
            ' Aggiungi l'header di autorizzazione con il token Bearer
            client.DefaultRequestHeaders.Authorization = New AuthenticationHeaderValue("Bearer", CStr(m_ZCS_TokenJwt))

            Try
                ' Invia la richiesta POST
                Dim response As HttpResponseMessage = Await client.PostAsync(configServicesUrl, content)

                If response.IsSuccessStatusCode Then
                    ' Leggi la risposta
                    Dim responseContent As String = Await response.Content.ReadAsStringAsync()
                    MsgBox($"Successo: {responseContent}")
                    Me.m_ZCS_ConfigInviata = True
                Else
                    ' Gestisce gli errori restituiti dal server
                    Dim errorContent As String = Await response.Content.ReadAsStringAsync()
                    MsgBox($"Errore server ({response.StatusCode}): {errorContent}")
                End If
            Catch ex As Exception
                ' Gestisce eventuali eccezioni durante la richiesta
                MsgBox($"Errore di connessione: {ex.Message}")
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Assembles the full publication request from the CDA fields, saves a copy with the password
    ''' hidden, and posts it with ZCS_TokenJwt as Bearer. As an Async Sub it cannot be awaited, so
    ''' the flags and the id are final only after the POST returns.
    ''' </summary>
    Public Async Sub ZCS_InvioFSECalabria()
        Dim apiUrl As String

            ' Cleared first so that any failed publication leaves no stale id or error behind.
            FSE_DocumentUniqueId = ""
            FSE_SendError = False
            FSE_SendErrorDes = ""

            Dim zcsPubblishIndexRequest As New JObject

            'Dati Struttura
            zcsPubblishIndexRequest("idStrutturaRichiedente") = Me.m_FSE_StrutturaUtente
            ' A fixed application identity is sent with every request.
            zcsPubblishIndexRequest("applicationId") = "LABNET"
            zcsPubblishIndexRequest("applicationVersion") = "1.4"
            zcsPubblishIndexRequest("applicationVendor") = "Example Vendor"

            Dim datistruttura As New JObject
            datistruttura("codiceStruttura") = Me.m_FSE_StrutturaUtente
            datistruttura("denominazioneStruttura") = Me.m_FSE_datiAssertion.organization
            datistruttura("oidStruttura") = Me.m_FSE_IstituzioneAutore
            Dim indirizzoStruttura As New JObject
            indirizzoStruttura("indirizzo") = m_cda_custodianStreetName
            indirizzoStruttura("codiceRegione") = m_cda_Regione
            indirizzoStruttura("descrizioneRegione") = "Calabria"
            indirizzoStruttura("codiceUsl") = m_cda_custodian

            datistruttura("indirizzoStruttura") = indirizzoStruttura
            ' The organization name serves both as the structure name and as the sampling-point
            ' name.
            datistruttura("denominazionePuntoPrelievo") = Me.m_FSE_datiAssertion.organization
            ' Newtonsoft clones a token that already has a parent when it is assigned again, so
            ' both address fields serialize with the same content.
            datistruttura("indirizzoPuntoPrelievo") = indirizzoStruttura
            datistruttura("telefono") = m_ZCS_cda_AuthorTel
            datistruttura("email") = Me.m_ZCS_cda_AuthorEmail


            zcsPubblishIndexRequest("datiStruttura") = datistruttura

            Dim datiPaziente As New JObject
            'Dati Paziente
            datiPaziente("codiceFiscale") = Me.m_cda_PatientId
            datiPaziente("cognome") = Me.m_cda_PatientFamilyName
            datiPaziente("nome") = Me.m_cda_PatientGivenName
            datiPaziente("sesso") = Me.m_cda_PatientGender
            ' Reorders a day/month/year string: characters 0-1 are the day, 3-4 the month and 6-9
            ' the year, so "DD/MM/YYYY" becomes "YYYY-MM-DD". A value shorter than 10 characters
            ' throws ArgumentOutOfRangeException here, before any request is sent, and nothing in
            ' this method catches it.
            datiPaziente("dataNascita") = (Me.m_cda_PatientBirthDate.Substring(6, 4) + "-" + Me.m_cda_PatientBirthDate.Substring(3, 2) + "-" + Me.m_cda_PatientBirthDate.Substring(0, 2))
            zcsPubblishIndexRequest("datiPaziente") = datiPaziente

            Dim datiReferto As New JObject
            ' The id is the structure code, a dot, then m_FSE_IdReferto. For example, structure
            ' "S1" and report "R7" give "S1.R7".
            datiReferto("identificativoUnivoco") = (Me.m_FSE_StrutturaUtente + "." + m_FSE_IdReferto)
            ' Sent only when relatedDocument_Ext is non-empty, to tie this version to an earlier
            ' document.
            If Me.relatedDocument_Ext <> "" Then datiReferto("identificativoUnivocoPrecedente") = Me.relatedDocument_Ext
            datiReferto("versioneDocumento") = "1"
            ' m_FSE_DataValidazioneDocumento is read as yyyyMMddHHmmss. Characters 0-3, 4-5 and
            ' 6-7 form the date and 8-9, 10-11 and 12-13 the time, so the value needs at least 14
            ' characters.
            datiReferto("dataGenerazione") = (Me.m_FSE_DataValidazioneDocumento.Substring(0, 4) + "-" + Me.m_FSE_DataValidazioneDocumento.Substring(4, 2) + "-" + Me.m_FSE_DataValidazioneDocumento.Substring(6, 2))
            datiReferto("oraGenerazione") = (Me.m_FSE_DataValidazioneDocumento.Substring(8, 2) + ":" + Me.m_FSE_DataValidazioneDocumento.Substring(10, 2) + ":" + Me.m_FSE_DataValidazioneDocumento.Substring(12, 2))

            'lettura file base64 File
            Dim base64FileString As String = System.Convert.ToBase64String(System.IO.File.ReadAllBytes(Me.m_FSE_cdaFilePath))

            datiReferto("refertoPdf") = base64FileString

            Dim medicoRefertante As New JObject
            medicoRefertante("codiceFiscale") = Me.m_cda_Author.Id
            medicoRefertante("cognome") = Me.m_cda_Author.FamilyName
            medicoRefertante("nome") = Me.m_cda_Author.GivenName
            medicoRefertante("codiceRegionale") = ""
            medicoRefertante("telefono") = Me.m_ZCS_cda_AuthorTel
            medicoRefertante("cellulare") = ""
            medicoRefertante("email") = Me.m_ZCS_cda_AuthorEmail
            medicoRefertante("pec") = Me.m_ZCS_cda_AuthorPec
            medicoRefertante("ruolo") = "DRS"

            datiReferto("medicoRefertante") = medicoRefertante
            ' Uses the same 14-character layout as the generation date, joined into an ISO 8601
            ' timestamp with a fixed "+01:00" offset whatever the date.
            datiReferto("dataFirma") = (Me.m_cda_DateTime.Substring(0, 4) + "-" + Me.m_cda_DateTime.Substring(4, 2) + "-" + Me.m_cda_DateTime.Substring(6, 2) + "T" + Me.m_cda_DateTime.Substring(8, 2) + ":" + Me.m_cda_DateTime.Substring(10, 2) + ":" + Me.m_cda_DateTime.Substring(12, 2) + "+01:00")

            datiReferto("livelloRiservatezza") = Me.m_cda_confidentialityCode

            zcsPubblishIndexRequest("datiReferto") = datiReferto

            Dim datiAccesso As New JObject

            datiAccesso("dtAccesso") = Me.m_ZCS_dtAccesso
            datiAccesso("oraAccesso") = Me.m_ZCS_oraAccesso
            datiAccesso("progGiornal") = Me.m_ZCS_progGiornal
            datiAccesso("areaLavoro") = "LAB"
            datiAccesso("priorita") = "R"
            datiAccesso("codiceAccettazione") = Me.m_ZCS_codiceAccettazione

            Dim elencoRicette As New JArray
            ' The prescription list always has at least one entry. An empty m_cda_inFulfillmentOf,
            ' or one whose first item is "NOSSN", yields a single empty object.
            If Me.m_cda_inFulfillmentOf.Count > 0 Then
                If Me.m_cda_inFulfillmentOf(0) = "NOSSN" Then
                    'Ricetta Fittizia
                    Dim ricetta As New JObject
                    elencoRicette.Add(ricetta)

                Else
                    'Ricetta Reale
                    For i As Integer = 0 To Me.m_cda_inFulfillmentOf.Count - 1
                        Dim ricetta As New JObject
                        ricetta("numeroRicetta") = Me.m_cda_inFulfillmentOf.Item(i)
                        ricetta("dataPrescrizione") = Me.m_ZCS_dataPrescrizione.Item(i)

                        Dim medicoPrescrittore As New JObject
                        medicoPrescrittore("codiceFiscale") = Me.m_ZCS_MedPrescrittoreCF
                        medicoPrescrittore("cognome") = Me.m_ZCS_MedPrescrittoreCognome
                        medicoPrescrittore("nome") = Me.m_ZCS_MedPrescrittoreNome
                        medicoPrescrittore("codiceRegionale") = Me.m_ZCS_MedPrescrittoreCodRegle

                        ricetta("medicoPrescrittore") = medicoPrescrittore

                        Dim prestazioni As New JArray

                        ' Every prescription gets the same exam list and the same prescriber.
                        For p As Integer = 0 To Me.m_EsamiCount - 1
                            ' For example, two prescriptions and three exams give two ricette of
                            ' three prestazioni each, six in all. sectionCodeReg fills the version
                            ' field, sectionCodeNaz the code and sectionCode the description.
                            Dim prestazione As New JObject
                            prestazione("versioneCatalogoRegionale") = Me.m_Esami(p).sectionCodeReg
                            prestazione("codiceCatalogoRegionale") = Me.m_Esami(p).sectionCodeNaz
                            prestazione("descrizione") = Me.m_Esami(p).sectionCode
                            prestazioni.Add(prestazione)

                        Next

                        ricetta("prestazioni") = prestazioni

                        elencoRicette.Add(ricetta)
                    Next
                End If
            Else
                'Ricetta Fittizia
                Dim ricetta As New JObject
                elencoRicette.Add(ricetta)
            End If
            datiAccesso("elencoRicette") = elencoRicette


            zcsPubblishIndexRequest("datiAccesso") = datiAccesso

            Dim datiUtente As New JObject

            datiUtente("username") = Me.m_FSE_UserName
            ' The real password is placed in the request here.
            datiUtente("password") = Me.m_FSE_Password

            zcsPubblishIndexRequest("datiUtente") = datiUtente


            ' Serializza il JSON in stringa
            Dim datijsonString As String = zcsPubblishIndexRequest.ToString(Newtonsoft.Json.Formatting.None)

            ' The relative path resolves against the current directory. A write failure only
            ' records the error, and the publication request below is still sent. The copy kept
            ' there hides the user's password, as the request log of FSE_RichiestaHttp hides its keys.
            Dim jsonFilePath As String = "dati.json"
            ' This must follow the serialization above. datijsonString already holds the real
            ' password, so only the saved copy shows "***", and masking earlier would send the
            ' mask instead.
            datiUtente("password") = "***"

            Try
                ' Overwrites any earlier dati.json.
                File.WriteAllText(jsonFilePath, zcsPubblishIndexRequest.ToString(Newtonsoft.Json.Formatting.None))
            Catch ex As Exception
                ' The flag stays set even if the publication below succeeds, because a success
                ' only sets the id.
                Me.FSE_SendError = True
                Me.FSE_SendErrorDes = "Errore nella creazione di dati.sjon: " + ex.Message
            End Try

            apiUrl = ZcsUrl() & "/api/calabria/fse/lis/pubblicazione"

            ' Creare il contenuto della richiesta JSON
            Dim contentIP As New StringContent(datijsonString, Encoding.UTF8, "application/json")

        ' Creare il client HTTP
        Using client As New HttpClient()
            client.DefaultRequestHeaders.Authorization = New AuthenticationHeaderValue("Bearer", Me.ZCS_TokenJwt)

            Try
                ' Effettua la richiesta POST
                Dim response As HttpResponseMessage = Await client.PostAsync(apiUrl, contentIP)
                If response.IsSuccessStatusCode Then
                    ' Leggi la risposta
                    Dim responseContent As String = Await response.Content.ReadAsStringAsync()
                    ' The whole response body is stored as the id without parsing, so whatever the
                    ' server returns, JSON included, becomes FSE_DocumentUniqueId.
                    Me.FSE_DocumentUniqueId = responseContent
                Else
                    Dim errorContent As String = Await response.Content.ReadAsStringAsync()
                    ' HTTP error statuses set the flags without a message box. Only connection
                    ' failures also show one.
                    Me.FSE_SendError = True
                    Me.FSE_SendErrorDes = $"Errore server ({response.StatusCode}): {errorContent}"
                End If
            Catch ex As System.Exception
                ' Connection failures are shown in a message box and set FSE_SendError.
                Me.FSE_SendError = True
                Me.FSE_SendErrorDes = $"Errore di connessione: {ex.Message}"
                MsgBox($"Errore di connessione: {ex.Message}")
            End Try

        End Using

    End Sub

    ''' <summary>
    ''' Handles only region "SI"; any other FSE_RegioneID just clears the error fields. With no
    ''' Await it runs synchronously, so the WCF call blocks the caller and the returned Task is
    ''' already complete.
    ''' </summary>
    Public Async Function FSE_DeleteDoc() As Task
        m_FSE_SendError = False
        m_FSE_SendErrorDes = ""

        Select Case FSE_RegioneID
            Case "SI"
                Dim richiestaCancellazione As New FSE_CancMetadati.CancellazioneMetadatiRichiesta
                Dim ricevuta As New FSE_CancMetadati.CancellazioneMetadatiRicevuta


                Dim serviceAddress As New EndpointAddress(Me.m_SR_Endpoint)

                System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12

                'Creiamo la classe wcf-
                Dim wcfClient As FSE_CancMetadati.cancellazioneMetadatiPTClient

                ' Mode 1 authenticates with pdfCert over transport TLS, set both as the WCF
                ' client certificate and on the behavior. Other modes pass user name and password
                ' to the behavior instead.
                If Me.m_FSE_TsAuthMode = 1 Then

                    Dim binding As New BasicHttpsBinding

                    ' MTOM message encoding is used in both branches.
                    binding.MessageEncoding = WSMessageEncoding.Mtom
                    binding.Security.Mode = BasicHttpsSecurityMode.Transport
                    binding.Security.Transport.ClientCredentialType = HttpClientCredentialType.Certificate

                    wcfClient = New FSE_CancMetadati.cancellazioneMetadatiPTClient(binding, serviceAddress)

                    wcfClient.ClientCredentials.ClientCertificate.Certificate = pdfCert

                    m_FSE_BasicAuthBehavior = New BasicAuthenticationBehavior("", "", pdfCert)

                    wcfClient.Endpoint.Behaviors.Add(m_FSE_BasicAuthBehavior)

                    ' Turned off only in the certificate branch; the other branch leaves the flag
                    ' as it was.
                    Me.m_FSE_datiAssertion.addAssertions = False

                Else

                    Dim binding As New BasicHttpsBinding

                    binding.MessageEncoding = WSMessageEncoding.Mtom

                    wcfClient = New FSE_CancMetadati.cancellazioneMetadatiPTClient(binding, serviceAddress)

                    m_FSE_BasicAuthBehavior = New BasicAuthenticationBehavior(m_FSE_UserName, m_FSE_Password, Nothing)


                    System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12

                    wcfClient.Endpoint.Behaviors.Add(m_FSE_BasicAuthBehavior)

                End If


                With richiestaCancellazione
                    Try
                        .IdentificativoUtente = Me.m_FSE_IdentificativoUtente
                        .pinCode = Me.m_FSE_pinCode
                        .IdentificativoOrganizzazione = Me.m_FSE_IdentificativoOrganizzazione
                        .StrutturaUtente = Me.m_FSE_StrutturaUtente
                        .RuoloUtente = Me.m_FSE_RuoloUtente
                        .ContestoOperativo = Me.m_FSE_ContestoOperativo

                        .IdentificativoAssistito = Me.m_FSE_IdentificativoAssistito

                        .IdentificativoDocumento = Me.m_FSE_IdentificativoDocumento

                        .IdentificativoApplicativoRichiedente = Me.m_FSE_IdentificativoApplicativoRichiedente
                        .FornitoreApplicativoRichiedente = Me.m_FSE_FornitoreApplicativoRichiedente
                        .VersioneApplicativoRichiedente = Me.m_FSE_VersioneApplicativoRichiedente

                        ' The callback is process-wide and stays set after this call. It accepts
                        ' only server certificates that have no policy errors.
                        ServicePointManager.ServerCertificateValidationCallback = AddressOf ValidaCertificatoServer
                        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
                        ' A failure records the full exception text in the flags, and the method
                        ' still goes on to read the logged XML.
                        ricevuta = wcfClient.cancellazioneMetadati(richiestaCancellazione)
                    Catch ex As Exception
                        FSE_SendError = True
                        FSE_SendErrorDes = "Errore su invio richiesta: " + ex.ToString + vbLf

                    End Try

                    ' Cleared first so that empty strings remain if reading the behavior's
                    ' properties throws. They are read after a failed call too, so the exchange of
                    ' that call is kept whenever the behavior recorded it.
                    Me.m_FSE_XmlRequest = ""
                    Me.m_FSE_XmlResponse = ""
                    Try
                        Me.m_FSE_XmlRequest = m_FSE_BasicAuthBehavior.LastRequestXML
                        Me.m_FSE_XmlResponse = m_FSE_BasicAuthBehavior.LastResponseXML
                    Catch ex As Exception

                    End Try


                End With
        End Select
    End Function

    ''' <summary>
    ''' Server-certificate check for ServicePointManager: it returns True only when policyErrors is
    ''' None, so a name mismatch, a chain error or a missing certificate fails the handshake. It is
    ''' Shared, so the delegate holds no reference to an instance.
    ''' </summary>
    Private Shared Function ValidaCertificatoServer(ByVal sender As Object, ByVal certificate As System.Security.Cryptography.X509Certificates.X509Certificate, ByVal chain As System.Security.Cryptography.X509Certificates.X509Chain, _
           ByVal policyErrors As System.Net.Security.SslPolicyErrors) As Boolean
        Return policyErrors = System.Net.Security.SslPolicyErrors.None
    End Function

    ''' <summary>
    ''' Follows the same flow as FSE_DeleteDoc but sends a search request. It too handles only "SI",
    ''' runs synchronously, and leaves its outcome in the flags and the XML fields.
    ''' </summary>
    Public Async Function FSE_FindDoc() As Task
        m_FSE_SendError = False
        m_FSE_SendErrorDes = ""

        Select Case FSE_RegioneID
            Case "SI"
                Dim richiestaRicerca As New FSE_RicercaDocumenti.RicercaDocumentiRichiesta
                Dim ricevuta As New FSE_RicercaDocumenti.RicercaDocumentiRicevuta


                Dim serviceAddress As New EndpointAddress(Me.m_SR_Endpoint)

                System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12

                'Creiamo la classe wcf-
                Dim wcfClient As FSE_RicercaDocumenti.ricercaDocumentiPTClient

                ' Uses the same two setups as FSE_DeleteDoc: in mode 1 the certificate over
                ' transport TLS, otherwise user name and password on the behavior.
                If Me.m_FSE_TsAuthMode = 1 Then

                    Dim binding As New BasicHttpsBinding

                    binding.MessageEncoding = WSMessageEncoding.Mtom
                    binding.Security.Mode = BasicHttpsSecurityMode.Transport
                    binding.Security.Transport.ClientCredentialType = HttpClientCredentialType.Certificate

                    wcfClient = New FSE_RicercaDocumenti.ricercaDocumentiPTClient(binding, serviceAddress)

                    wcfClient.ClientCredentials.ClientCertificate.Certificate = pdfCert

                    m_FSE_BasicAuthBehavior = New BasicAuthenticationBehavior("", "", pdfCert)

                    wcfClient.Endpoint.Behaviors.Add(m_FSE_BasicAuthBehavior)

                    Me.m_FSE_datiAssertion.addAssertions = False

                Else

                    Dim binding As New BasicHttpsBinding

                    binding.MessageEncoding = WSMessageEncoding.Mtom

                    wcfClient = New FSE_RicercaDocumenti.ricercaDocumentiPTClient(binding, serviceAddress)

                    m_FSE_BasicAuthBehavior = New BasicAuthenticationBehavior(m_FSE_UserName, m_FSE_Password, Nothing)


                    System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12

                    wcfClient.Endpoint.Behaviors.Add(m_FSE_BasicAuthBehavior)

                End If


                With richiestaRicerca
                    Try
                        .IdentificativoUtente = Me.m_FSE_IdentificativoUtente
                        .pinCode = Me.m_FSE_pinCode
                        .IdentificativoOrganizzazione = Me.m_FSE_IdentificativoOrganizzazione
                        .StrutturaUtente = Me.m_FSE_StrutturaUtente
                        .RuoloUtente = Me.m_FSE_RuoloUtente
                        .ContestoOperativo = Me.m_FSE_ContestoOperativo

                        .IdentificativoAssistito = Me.m_FSE_IdentificativoAssistito
                        ' PresaInCarico is the one field this request carries that the deletion
                        ' request does not.
                        .PresaInCarico = Me.m_FSE_PresaInCarico

                        .IdentificativoDocumento = Me.m_FSE_IdentificativoDocumento

                        .IdentificativoApplicativoRichiedente = Me.m_FSE_IdentificativoApplicativoRichiedente
                        .FornitoreApplicativoRichiedente = Me.m_FSE_FornitoreApplicativoRichiedente
                        .VersioneApplicativoRichiedente = Me.m_FSE_VersioneApplicativoRichiedente

                        ServicePointManager.ServerCertificateValidationCallback = AddressOf ValidaCertificatoServer
                        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
                        ricevuta = wcfClient.ricercaDocumenti(richiestaRicerca)
                    Catch ex As Exception
                        FSE_SendError = True
                        FSE_SendErrorDes = "Errore su invio richiesta: " + ex.ToString + vbLf
                    End Try

                    ' As in FSE_DeleteDoc, the fields are emptied first and then filled from the
                    ' behavior's log, even after a failed call.
                    Me.m_FSE_XmlRequest = ""
                    Me.m_FSE_XmlResponse = ""
                    Try
                        Me.m_FSE_XmlRequest = m_FSE_BasicAuthBehavior.LastRequestXML
                        Me.m_FSE_XmlResponse = m_FSE_BasicAuthBehavior.LastResponseXML
                    Catch ex As Exception

                    End Try

                End With
        End Select
    End Function

End Class
