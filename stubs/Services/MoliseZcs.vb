' Stand-in for two regional FSE services the TortaRix control publishes to:
' - Regione Molise, IBIS-AG SOAP endpoint (POST /molise, Basic credentials below):
'   registerDocumentSet adds a document, or replaces the one named by the assertion ID;
'   unsubscribeEvent deletes the one named; each answers the document id in ns2:return.
' - Regione Calabria, ZCS (the ZcsUrl setting points here): OpenID token for client credentials
'   (any client), configuration upload and publication, both refused without a token it issued;
'   the publication answers the id it assigned.
Imports System.Text
Imports System.Xml.Linq
Imports Newtonsoft.Json.Linq

''' <summary>
''' Handle runs every route while holding the Tokens lock, so requests to this module are handled
''' one at a time and all three stores are touched only under it; a path it does not know returns
''' False so another handler can take it. A token is a random GUID in base64 that is never removed,
''' though the reply says it expires in 300 seconds. Molise reads the document from the request
''' element's child of the same name and answers a SOAP fault whenever no id results.
''' </summary>
Module MoliseZcs
    Public Const MoliseUser As String = "molise-user", MolisePassword As String = "molise-pw"
    Private ReadOnly MoliseDocs As New Dictionary(Of String, String)   ' id -> base64 document
    Private ReadOnly Tokens As New HashSet(Of String)
    Private ReadOnly Published As New Dictionary(Of String, String)    ' assigned id -> JSON
    Private Const Soap As String = "http://schemas.xmlsoap.org/soap/envelope/", Ibis As String = "http://www.sanitaelettronica.gov.it/IbisAG/"

    Public Function Handle(ctx As HttpListenerContext, body As String) As Boolean
        Dim path = ctx.Request.Url.AbsolutePath
        SyncLock Tokens
            If path = "/molise" Then
                Molise(ctx, body)
            ElseIf path.EndsWith("/protocol/openid-connect/token") Then
                Dim form = Web.HttpUtility.ParseQueryString(body)
                If form("grant_type") <> "client_credentials" OrElse form("client_id") = "" Then
                    Reply(ctx, 400, "application/json", "{""error"":""unauthorized_client""}")
                Else
                    Dim token = Convert.ToBase64String(Guid.NewGuid().ToByteArray()).TrimEnd("="c)
                    Tokens.Add(token)
                    Reply(ctx, 200, "application/json", New JObject From {{"access_token", token}, {"token_type", "Bearer"}, {"expires_in", 300}}.ToString())
                End If
            ElseIf path.StartsWith("/api/calabria/fse/") Then
                Dim auth = If(ctx.Request.Headers("Authorization"), "")
                If Not auth.StartsWith("Bearer ") OrElse Not Tokens.Contains(auth.Substring(7)) Then
                    Reply(ctx, 401, "application/json", "{""error"":""token non valido""}")
                ElseIf path.EndsWith("/configurazione/uploadConfigurazione") Then
                    Dim conf = JObject.Parse(body)
                    JToken.Parse(Encoding.UTF8.GetString(Convert.FromBase64String(CStr(conf("fileConf")))))
                    Reply(ctx, 200, "application/json", New JObject From {{"esito", "OK"}, {"idStrutturaRichiedente", conf("idStrutturaRichiedente")}, {"nomeFile", conf("nomeFile")}}.ToString())
                ElseIf path.EndsWith("/lis/pubblicazione") Then
                    Dim dati = JObject.Parse(body)
                    Dim univoco = CStr(dati.SelectToken("datiReferto.identificativoUnivoco"))
                    If univoco = "" OrElse CStr(dati.SelectToken("datiPaziente.codiceFiscale")) = "" Then
                        Reply(ctx, 400, "application/json", "{""error"":""datiReferto.identificativoUnivoco e datiPaziente.codiceFiscale obbligatori""}")
                    Else
                        Dim id = "CAL-" & (Published.Count + 1) & "-" & univoco
                        Published(id) = body
                        Reply(ctx, 200, "text/plain", id)
                    End If
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End SyncLock
        Return True
    End Function

    Private Sub Molise(ctx As HttpListenerContext, body As String)
        If ctx.Request.Headers("Authorization") <> "Basic " & Convert.ToBase64String(Encoding.ASCII.GetBytes(MoliseUser & ":" & MolisePassword)) Then
            Reply(ctx, 401, "text/plain", "Unauthorized")
            Return
        End If
        Dim envelope = XElement.Parse(body)
        Dim request = envelope.Element(XName.Get("Body", Soap)).Elements().First()
        Dim inner = CStr(request.Element(request.Name))
        Dim id As String = Nothing
        If request.Name.LocalName = "registerDocumentSet" AndAlso inner <> "" Then
            ' UpdateDoc names its document in the assertion ID, AddDoc gets a new id
            Dim named = CStr(envelope.Descendants(XName.Get("Assertion", "urn:oasis:names:tc:SAML:2.0:assertion")).Attributes("ID").FirstOrDefault())
            If String.IsNullOrEmpty(named) Then
                id = DateTime.Now.ToString("yyMMddHHmmssff") & "_" & Guid.NewGuid().ToString("N").Substring(0, 6).ToUpper()
            ElseIf MoliseDocs.ContainsKey(named) Then
                id = named
            End If
            If id IsNot Nothing Then MoliseDocs(id) = inner
        ElseIf request.Name.LocalName = "unsubscribeEvent" AndAlso MoliseDocs.Remove(inner) Then
            id = inner
        End If
        If id Is Nothing Then
            Reply(ctx, 500, "text/xml", New XElement(XName.Get("Envelope", Soap), New XElement(XName.Get("Body", Soap), New XElement(XName.Get("Fault", Soap),
                      New XElement("faultcode", "soap:Client"), New XElement("faultstring", "Documento assente o sconosciuto")))).ToString())
            Return
        End If
        Reply(ctx, 200, "text/xml", "<soap:Envelope xmlns:soap=""" & Soap & """><soap:Body><ns2:" & request.Name.LocalName & "Response xmlns:ns2=""" & Ibis & """><ns2:return>" &
                                    id & "</ns2:return></ns2:" & request.Name.LocalName & "Response></soap:Body></soap:Envelope>")
    End Sub
End Module
