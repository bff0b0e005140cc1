' Stand-in for the national INI services (Sistema TS) the TortaRix control calls over WCF with a
' BasicHttps/MTOM binding: metadata communication (which fills its store), document search and
' metadata deletion. HTTPS on 127.0.0.1:8444 with its own certificate (made by openssl at start);
' a caller is let in with the Basic credentials below or with any client certificate.
' Mono's WCF client sends the MTOM request without the boundary in its header and drops the body
' namespaces: the envelope is found in the body as it is, and the answer is an MTOM multipart.
' One request per connection, closed after the answer, and no "100 Continue": otherwise Mono's WCF
' client now and then misses the answer and waits for its timeout.
Imports System.Diagnostics
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Xml.Linq

Module IniServices
    Public Const Port As Integer = 8444, User As String = "ini-user", Password As String = "ini-pw"
    ' patient -> ids of the documents whose metadata were communicated
    Private ReadOnly Documents As New Dictionary(Of String, List(Of String))

    Public Sub Start()
        Dim cert = MakeCertificate()
        Dim listener As New TcpListener(IPAddress.Loopback, Port)
        listener.Start()
        ' one thread per connection, so that a connection the client leaves open holds up no other
        Dim t As New Threading.Thread(Sub()
                                          Do
                                              Dim client = listener.AcceptTcpClient()
                                              Call New Threading.Thread(Sub()
                                                                            Using client
                                                                                Try
                                                                                    Serve(client, cert)
                                                                                Catch ex As Exception
                                                                                    Console.WriteLine("INI: " & ex.Message)
                                                                                End Try
                                                                            End Using
                                                                        End Sub) With {.IsBackground = True}.Start()
                                          Loop
                                      End Sub) With {.IsBackground = True}
        t.Start()
    End Sub

    Private Function MakeCertificate() As X509Certificate2
        Dim dir = Path.Combine(Path.GetTempPath(), "ini-standin-" & Process.GetCurrentProcess().Id)
        Directory.CreateDirectory(dir)
        For Each args In {"req -x509 -newkey rsa:2048 -nodes -subj /CN=127.0.0.1 -addext subjectAltName=IP:127.0.0.1 -days 30 -keyout k.pem -out c.pem",
                          "pkcs12 -export -legacy -passout pass:pw -inkey k.pem -in c.pem -out s.pfx"}
            Using p = Process.Start(New ProcessStartInfo("openssl", args) With {.WorkingDirectory = dir, .UseShellExecute = False, .RedirectStandardError = True})
                p.StandardError.ReadToEnd()
                p.WaitForExit()
            End Using
        Next
        Dim cert As New X509Certificate2(Path.Combine(dir, "s.pfx"), "pw")
        Directory.Delete(dir, True)
        Return cert
    End Function

    Private Sub Serve(client As TcpClient, cert As X509Certificate2)
        Using ssl As New SslStream(client.GetStream(), False, Function(s, c, ch, e) True)
            ssl.AuthenticateAsServer(cert, True, Security.Authentication.SslProtocols.Tls12, False)
            Dim headers As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            Dim line = ReadLine(ssl)
            If line = "" Then Return
            Do
                line = ReadLine(ssl)
                If line = "" Then Exit Do
                headers(line.Substring(0, line.IndexOf(":"c))) = line.Substring(line.IndexOf(":"c) + 1).Trim()
            Loop
            Dim body(CInt(If(headers.ContainsKey("Content-Length"), headers("Content-Length"), "0")) - 1) As Byte
            Dim read = 0
            While read < body.Length
                read += ssl.Read(body, read, body.Length - read)
            End While
            Dim auth = If(headers.ContainsKey("Authorization"), headers("Authorization"), "")
            If ssl.RemoteCertificate Is Nothing AndAlso auth <> "Basic " & Convert.ToBase64String(Encoding.UTF8.GetBytes(User & ":" & Password)) Then
                Send(ssl, "HTTP/1.1 401 Unauthorized" & vbCrLf & "WWW-Authenticate: Basic realm=""INI""" & vbCrLf & "Content-Length: 0" & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                Return
            End If
            Dim envelope = Answer(XElement.Parse(Regex.Match(Encoding.UTF8.GetString(body), "<(\w+:)?Envelope[\s\S]*Envelope>").Value))
            Const boundary As String = "uuid:ini-standin"
            Dim mime = "--" & boundary & vbCrLf & "Content-ID: <http://tempuri.org/0>" & vbCrLf & "Content-Transfer-Encoding: 8bit" & vbCrLf &
                       "Content-Type: application/xop+xml;charset=utf-8;type=""text/xml""" & vbCrLf & vbCrLf & envelope & vbCrLf & "--" & boundary & "--" & vbCrLf
            Send(ssl, "HTTP/1.1 200 OK" & vbCrLf & "Content-Type: multipart/related; type=""application/xop+xml""; start=""<http://tempuri.org/0>""; boundary=""" & boundary & """; start-info=""text/xml""" & vbCrLf &
                      "Content-Length: " & Encoding.UTF8.GetByteCount(mime) & vbCrLf & "Connection: close" & vbCrLf & vbCrLf & mime)
        End Using
    End Sub

    ' The receipt for the request in the envelope, from what it holds.
    Private Function Answer(envelope As XElement) As String
        Dim richiesta = envelope.Descendants().First(Function(e) e.Name.LocalName.EndsWith("Richiesta"))
        Dim values = Function(n As String) richiesta.Elements().Where(Function(e) e.Name.LocalName = n).Select(Function(e) e.Value).ToList()
        Dim patient = values("IdentificativoAssistito").FirstOrDefault()
        Dim name = richiesta.Name.LocalName.Replace("Richiesta", "Ricevuta")
        Dim ns As XNamespace = "http://" & name.ToLower() & ".xsd.fse.ini.finanze.it"
        Dim ricevuta As New XElement(ns + name)
        SyncLock Documents
            If Not Documents.ContainsKey(patient) Then Documents(patient) = New List(Of String)
            Dim docs = Documents(patient)
            Select Case richiesta.Name.LocalName
                Case "ComunicazioneMetadatiRichiesta"
                    docs.AddRange(values("IdentificativoDocumento"))
                    ricevuta.Add(New XElement(ns + "esito", "0000"))
                Case "RicercaDocumentiRichiesta"
                    ricevuta.Add(New XElement(ns + "esito", "0000"),
                                 New XElement(ns + "ElencoDocumenti", docs.Select(Function(d) New XElement(ns + "IdentificativoDocumento", d))))
                Case "CancellazioneMetadatiRichiesta"
                    Dim removed = docs.Remove(values("IdentificativoDocumento").FirstOrDefault())
                    ricevuta.Add(New XElement(ns + "esito", If(removed, "0000", "4000")))
                    If Not removed Then ricevuta.Add(New XElement(ns + "descrizione", "Documento non trovato"))
            End Select
        End SyncLock
        Dim s As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
        Return New XElement(s + "Envelope", New XAttribute(XNamespace.Xmlns + "s", s), New XElement(s + "Body", ricevuta)).ToString(SaveOptions.DisableFormatting)
    End Function

    Private Function ReadLine(stream As Stream) As String
        Dim bytes As New List(Of Byte)
        Dim b = stream.ReadByte()
        While b >= 0 AndAlso b <> 10
            If b <> 13 Then bytes.Add(CByte(b))
            b = stream.ReadByte()
        End While
        Return Encoding.ASCII.GetString(bytes.ToArray())
    End Function

    Private Sub Send(stream As Stream, text As String)
        Dim bytes = Encoding.UTF8.GetBytes(text)
        stream.Write(bytes, 0, bytes.Length)
        stream.Flush()
    End Sub
End Module
