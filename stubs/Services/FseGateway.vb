' Stands in for the national FSE 2.0 gateway: document validation (multipart POST .../validation)
' and the status of a workflow (GET .../status/{workflowInstanceId}), over HTTPS with a client
' certificate on 127.0.0.1:8443. Its server certificate is made at start with openssl and left in
' <temp>/fse-gateway/server.cer, for the callers to trust. A document to validate is a PDF that
' carries its CDA (a ClinicalDocument in urn:hl7-org:v3) as an attached file; a CDA without
' legalAuthenticator is accepted with a warning.
Imports System.Diagnostics
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Security.Authentication
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Xml.Linq
Imports iTextSharp.text.pdf
Imports Newtonsoft.Json.Linq

''' <summary>
''' Start binds the loopback port first, then runs openssl twice (a self-signed certificate and key,
''' then a PKCS#12 bundle that X509Certificate2 loads with its password), and serves accepted
''' connections one at a time on a single background thread, where an exception ends only that
''' connection. Serve reads the head byte by byte, then exactly Content-Length bytes, decoding the
''' body as Latin-1 so each byte stays one char and the PDF bytes survive the multipart split and
''' re-encoding in AttachedCda. Handle sets the HTTP status through its ByRef argument, mostly via
''' Problem, and validation stores a summary under the new workflow id in LastRequest, which the
''' status route reads under the same lock.
''' </summary>
Module FseGateway
    Public Const Port As Integer = 8443
    ' What each workflow id's last request was.
    Private ReadOnly LastRequest As New Dictionary(Of String, JObject)
    Private ReadOnly Latin1 As Encoding = Encoding.GetEncoding(28591)
    Private ReadOnly Hl7 As XNamespace = "urn:hl7-org:v3"

    Public Sub Start()
        Dim listener As New TcpListener(IPAddress.Loopback, Port)
        listener.Start()
        Dim dir = Path.Combine(Path.GetTempPath(), "fse-gateway")
        Directory.CreateDirectory(dir)
        Openssl(dir, "req -x509 -newkey rsa:2048 -nodes -subj /CN=127.0.0.1 -days 30 -keyout key.pem -out server.cer")
        Openssl(dir, "pkcs12 -export -legacy -passout pass:fse -inkey key.pem -in server.cer -out server.pfx")
        Dim cert As New X509Certificate2(Path.Combine(dir, "server.pfx"), "fse")
        Dim accept As New Threading.Thread(Sub()
                                               Do
                                                   Dim client = listener.AcceptTcpClient()
                                                   Try
                                                       Serve(client, cert)
                                                   Catch ex As Exception
                                                       Console.WriteLine("FSE gateway: " & ex.Message)
                                                   End Try
                                                   client.Close()
                                               Loop
                                           End Sub) With {.IsBackground = True}
        accept.Start()
    End Sub

    Private Sub Openssl(dir As String, args As String)
        Using p = Process.Start(New ProcessStartInfo("openssl", args) With {.WorkingDirectory = dir, .UseShellExecute = False, .RedirectStandardError = True})
            p.StandardError.ReadToEnd()
            p.WaitForExit()
        End Using
    End Sub

    ' One HTTP/1.1 request over TLS, answered and closed.
    Private Sub Serve(client As TcpClient, cert As X509Certificate2)
        Using ssl As New SslStream(client.GetStream(), False, Function(s, c, ch, e) True)
            ssl.AuthenticateAsServer(cert, True, SslProtocols.Tls12, False)
            Dim head As New StringBuilder()
            Do Until head.ToString().EndsWith(vbCrLf & vbCrLf)
                Dim b = ssl.ReadByte()
                If b < 0 Then Return
                head.Append(ChrW(b))
            Loop
            Dim lines = head.ToString().Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
            Dim headers = lines.Skip(1).ToDictionary(Function(l) l.Substring(0, l.IndexOf(":"c)).ToLower(), Function(l) l.Substring(l.IndexOf(":"c) + 1).Trim())
            If headers.ContainsKey("expect") Then Send(ssl, "HTTP/1.1 100 Continue" & vbCrLf & vbCrLf)
            Dim body(If(headers.ContainsKey("content-length"), CInt(headers("content-length")), 0) - 1) As Byte
            Dim read = 0
            Do While read < body.Length
                Dim n = ssl.Read(body, read, body.Length - read)
                If n = 0 Then Exit Do
                read += n
            Loop
            Dim status As Integer = 200
            Dim answer = Handle(lines(0).Split(" "c), headers, Latin1.GetString(body), ssl.RemoteCertificate IsNot Nothing, status)
            Dim bytes = Encoding.UTF8.GetBytes(answer.ToString())
            Send(ssl, $"HTTP/1.1 {status} {If(status = 200, "OK", "Error")}{vbCrLf}Content-Type: application/{If(status = 200, "json", "problem+json")}{vbCrLf}Content-Length: {bytes.Length}{vbCrLf}Connection: close{vbCrLf}{vbCrLf}")
            ssl.Write(bytes, 0, bytes.Length)
        End Using
    End Sub

    Private Sub Send(ssl As SslStream, text As String)
        Dim bytes = Encoding.ASCII.GetBytes(text)
        ssl.Write(bytes, 0, bytes.Length)
    End Sub

    Private Function Handle(requestLine As String(), headers As Dictionary(Of String, String), body As String, hasCertificate As Boolean, ByRef status As Integer) As JObject
        Dim path = requestLine(1).Split("?"c)(0)
        Dim bearer = If(headers.ContainsKey("authorization"), headers("authorization"), "")
        If Not hasCertificate OrElse Not bearer.StartsWith("Bearer ") OrElse bearer.Length = 7 OrElse Not headers.ContainsKey("fse-jwt-signature") OrElse headers("fse-jwt-signature") = "" Then
            Return Problem(status, 403, "/msg/security", "Accesso negato", "Certificato client, JWT di autenticazione o FSE-JWT-Signature mancante")
        End If

        If requestLine(0) = "POST" AndAlso path.EndsWith("/validation") Then
            Dim contentType = If(headers.ContainsKey("content-type"), headers("content-type"), "")
            If Not contentType.StartsWith("multipart/form-data") OrElse Not contentType.Contains("boundary=") Then
                Return Problem(status, 400, "/msg/invalid-format", "Richiesta non multipart", "Content-Type: " & contentType)
            End If
            Dim boundary = contentType.Substring(contentType.IndexOf("boundary=") + 9)
            ' A part's headers end with a blank line: CRLF CRLF, or LF LF as StringBuilder.AppendLine writes on Mono.
            Dim contentStart = Function(p As String) If(p.IndexOf(vbLf & vbLf) < 0 OrElse (p.Contains(vbCrLf & vbCrLf) AndAlso p.IndexOf(vbCrLf & vbCrLf) < p.IndexOf(vbLf & vbLf)), p.IndexOf(vbCrLf & vbCrLf) + 4, p.IndexOf(vbLf & vbLf) + 2)
            Dim parts = body.Split({"--" & boundary}, StringSplitOptions.None).Where(Function(p) p.Contains("name=""")).
                ToDictionary(Function(p) p.Substring(p.IndexOf("name=""") + 6).Split(""""c)(0), Function(p) p.Substring(contentStart(p)))
            Dim requestBody As JObject = Nothing
            Try
                requestBody = JObject.Parse(parts("requestBody"))
            Catch ex As Exception
                Return Problem(status, 400, "/msg/invalid-format", "requestBody mancante o non valido", ex.Message)
            End Try
            Dim cda = If(parts.ContainsKey("file") AndAlso parts("file").StartsWith("%PDF"), AttachedCda(Latin1.GetBytes(parts("file"))), Nothing)
            If cda Is Nothing Then
                Return Problem(status, 400, "/msg/invalid-format", "File PDF mancante o non valido", "La parte 'file' non contiene un PDF con il CDA allegato")
            End If
            Dim answer As New JObject From {{"traceID", NewId()}, {"spanID", NewId()}, {"workflowInstanceId", Guid.NewGuid().ToString("N") & "^^^^urn:ihe:iti:xdw:2013:workflowInstanceId"}}
            If cda.Element(Hl7 + "legalAuthenticator") Is Nothing Then answer("warning") = "CDA senza legalAuthenticator"
            SyncLock LastRequest
                LastRequest(answer("workflowInstanceId").ToString()) = New JObject From {{"workflowInstanceId", answer("workflowInstanceId")}, {"eventType", requestBody("activity")},
                    {"eventDate", DateTime.UtcNow.ToString("o")}, {"eventStatus", "SUCCESS"}, {"healthDataFormat", requestBody("healthDataFormat")}, {"mode", requestBody("mode")}}
            End SyncLock
            Return answer
        End If

        If requestLine(0) = "GET" AndAlso path.Contains("/status/") Then
            Dim id = Uri.UnescapeDataString(path.Substring(path.LastIndexOf("/status/") + 8))
            SyncLock LastRequest
                If LastRequest.ContainsKey(id) Then Return New JObject From {{"traceID", NewId()}, {"spanID", NewId()}, {"transactionData", New JArray(LastRequest(id))}}
            End SyncLock
            Return Problem(status, 404, "/msg/not-found", "Workflow non trovato", "Nessuna richiesta con workflowInstanceId " & id)
        End If

        Return Problem(status, 404, "/msg/not-found", "Risorsa non trovata", requestLine(0) & " " & path)
    End Function

    ' The ClinicalDocument the PDF carries as an attached file (its EmbeddedFiles), or Nothing.
    Private Function AttachedCda(pdf As Byte()) As XElement
        Dim reader As PdfReader
        Try
            reader = New PdfReader(pdf)
        Catch ex As Exception
            Return Nothing
        End Try
        For Each spec In PdfNameTree.ReadTree(reader.Catalog.GetAsDict(PdfName.Names)?.GetAsDict(PdfName.Embeddedfiles)).Values
            Dim stream = CType(PdfReader.GetPdfObject(CType(PdfReader.GetPdfObject(spec), PdfDictionary).GetAsDict(PdfName.Ef).Get(PdfName.F)), PRStream)
            Try
                Dim xml = XDocument.Load(New MemoryStream(PdfReader.GetStreamBytes(stream))).Root
                If xml.Name = Hl7 + "ClinicalDocument" Then Return xml
            Catch ex As Xml.XmlException
            End Try
        Next
        Return Nothing
    End Function

    Private Function Problem(ByRef status As Integer, code As Integer, type As String, title As String, detail As String) As JObject
        status = code
        Return New JObject From {{"traceID", NewId()}, {"spanID", NewId()}, {"type", type}, {"title", title}, {"detail", detail}, {"status", code}, {"instance", type}}
    End Function

    Private Function NewId() As String
        Return Guid.NewGuid().ToString("N").Substring(0, 16)
    End Function
End Module
