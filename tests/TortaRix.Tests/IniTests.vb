Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports Ctl = TortaRix.TortaRix

' FSE_FindDoc and FSE_DeleteDoc (INI, Sistema TS) against the stand-in on https://127.0.0.1:8444.
<Collection("TortaRix")>
Public Class IniTests
    Implements IDisposable
    Private Const IniUrl As String = "https://127.0.0.1:8444/ini"

    ' Mono's WinForms put their SynchronizationContext on a thread that creates a control, and Mono's
    ' synchronous WCF call now and then waits on it for a minute (seen here once in about twenty
    ' runs; the cause is told in SoapSecurityTests). The caller keeps its own context while a test runs.
    Public Sub New()
        ' xUnit builds a new instance for each test, so the constructor and Dispose wrap every
        ' test. With AutoInstall off, creating a control no longer installs the WinForms context
        ' on the thread.
        WindowsFormsSynchronizationContext.AutoInstall = False
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Restores the default, so classes that build forms get the WinForms context again.
        WindowsFormsSynchronizationContext.AutoInstall = True
    End Sub

    ' The control accepts only a server certificate without errors: Mono's TLS settings take the
    ' stand-in's own certificate as a trust anchor.
    Shared Sub New()
        EnsureServices()
        Dim cert As X509Certificate2
        ' The callback returns True for any certificate. This handshake exists only to read the
        ' server's certificate.
        Using c As New TcpClient("127.0.0.1", 8444), ssl As New SslStream(c.GetStream(), False, Function(s, x, ch, e) True)
            ssl.AuthenticateAsClient("127.0.0.1")
            ' The raw DER data is copied into a new X509Certificate2, so the certificate outlives
            ' the disposed stream.
            cert = New X509Certificate2(ssl.RemoteCertificate.GetRawCertData())
        End Using
        ' Reflection reaches MonoTlsSettings without a compile-time reference to Mono.Security.
        ' Off Mono, Type.GetType returns Nothing and the next line throws.
        Dim t = Type.GetType("Mono.Security.Interface.MonoTlsSettings, Mono.Security")
        Dim settings = t.GetProperty("DefaultSettings").GetValue(Nothing)
        ' TrustAnchors may be Nothing, and a new collection is made in that case. The property is
        ' then set back, so the default settings hold the added anchor.
        Dim anchors = If(CType(t.GetProperty("TrustAnchors").GetValue(settings), X509CertificateCollection), New X509CertificateCollection())
        anchors.Add(cert)
        t.GetProperty("TrustAnchors").SetValue(settings, anchors)
    End Sub

    Private Shared Function NewControl(patient As String, user As String, password As String) As Ctl
        Dim ctl As New Ctl With {.FSE_RegioneID = "SI", .SR_EndPoint = IniUrl}
        ' FSE_FieldValue is keyed by field name. Documents later reads the XmlResponse field
        ' through it.
        ctl.FSE_FieldValue("UserName") = user
        ctl.FSE_FieldValue("Password") = password
        ctl.FSE_FieldValue("IdentificativoAssistito") = patient
        Return ctl
    End Function

    ' The metadata the INI holds, communicated to the stand-in as a lab would.
    Private Shared Sub Communicate(patient As String, ParamArray docs As String())
        ' Builds a raw SOAP 1.1 envelope, one IdentificativoDocumento element per document id.
        ' Values are not escaped; the GUID and DOC-n ids need no escaping.
        Dim body = "<s:Envelope xmlns:s='http://schemas.xmlsoap.org/soap/envelope/'><s:Body><ComunicazioneMetadatiRichiesta>" &
                   $"<IdentificativoAssistito>{patient}</IdentificativoAssistito>" &
                   String.Concat(docs.Select(Function(d) $"<IdentificativoDocumento>{d}</IdentificativoDocumento>")) &
                   "</ComunicazioneMetadatiRichiesta></s:Body></s:Envelope>"
        Using wc As New WebClient()
            ' Basic authentication with the same user and password the tests give the control.
            wc.Headers("Authorization") = "Basic " & Convert.ToBase64String(Encoding.UTF8.GetBytes("ini-user:ini-pw"))
            wc.Headers("Content-Type") = "text/xml"
            wc.UploadString(IniUrl, body)
        End Using
    End Sub

    Private Shared Function Documents(ctl As Ctl) As List(Of String)
        ' Matches on LocalName, so any namespace in the answer does not matter. Ids keep the order
        ' of the answer.
        Return XElement.Parse(ctl.FSE_FieldValue("XmlResponse")).Descendants().Where(Function(e) e.Name.LocalName = "IdentificativoDocumento").Select(Function(e) e.Value).ToList()
    End Function

    <Fact>
    Public Sub FindDocListsThePatientsDocuments()
        ' GUID patient ids keep documents from other tests and earlier runs apart on the shared
        ' service. The other patient's DOC-3 checks that FindDoc filters by patient.
        Dim patient = "P" & Guid.NewGuid().ToString("N"), other = "Q" & Guid.NewGuid().ToString("N")
        Communicate(patient, "DOC-1", "DOC-2")
        Communicate(other, "DOC-3")
        Dim ctl = NewControl(patient, "ini-user", "ini-pw")
        ' FSE_FindDoc returns a Task, and Wait blocks until the answer is stored.
        ctl.FSE_FindDoc().Wait()
        Assert.False(ctl.FSE_SendError, ctl.FSE_SendErrorDes)
        Assert.Equal({"DOC-1", "DOC-2"}, Documents(ctl))
    End Sub

    <Fact>
    Public Sub FindDocWithTheCardCertificate()
        Dim dir = Path.Combine(Path.GetTempPath(), "trx-ini-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        ' Both openssl steps run in dir, so the relative file names land there.
        For Each args In {"req -x509 -newkey rsa:2048 -nodes -subj /CN=Rossi -days 2 -keyout k.pem -out c.pem", "pkcs12 -export -legacy -passout pass:pw -inkey k.pem -in c.pem -out c.pfx"}
            Using p = Process.Start(New ProcessStartInfo("openssl", args) With {.WorkingDirectory = dir, .UseShellExecute = False, .RedirectStandardError = True})
                p.StandardError.ReadToEnd()
                p.WaitForExit()
            End Using
        Next
        Dim patient = "P" & Guid.NewGuid().ToString("N")
        Communicate(patient, "DOC-9")
        ' no user and password: only the certificate lets the call in
        Dim ctl = NewControl(patient, "", "")
        ' TsAuthMode "1" together with pdfCert makes the call authenticate with the certificate
        ' instead of user and password.
        ctl.FSE_FieldValue("TsAuthMode") = "1"
        ctl.pdfCert = New X509Certificate2(Path.Combine(dir, "c.pfx"), "pw")
        ctl.FSE_FindDoc().Wait()
        ' The folder is removed once the call is done; the certificate was already loaded into
        ' memory.
        Directory.Delete(dir, True)
        Assert.False(ctl.FSE_SendError, ctl.FSE_SendErrorDes)
        Assert.Equal({"DOC-9"}, Documents(ctl))
    End Sub

    <Fact>
    Public Sub DeleteDocRemovesTheNamedDocument()
        Dim patient = "P" & Guid.NewGuid().ToString("N")
        Communicate(patient, "DOC-1", "DOC-2")
        Dim ctl = NewControl(patient, "ini-user", "ini-pw")
        ctl.FSE_FieldValue("IdentificativoDocumento") = "DOC-1"
        ctl.FSE_DeleteDoc().Wait()
        Assert.False(ctl.FSE_SendError, ctl.FSE_SendErrorDes)
        ' An esito of "0000" is the success outcome the service returns.
        Assert.Equal("0000", XElement.Parse(ctl.FSE_FieldValue("XmlResponse")).Descendants().First(Function(e) e.Name.LocalName = "esito").Value)
        ' The same control is reused, and after the delete only DOC-2 is listed.
        ctl.FSE_FindDoc().Wait()
        Assert.Equal({"DOC-2"}, Documents(ctl))
    End Sub

    <Fact>
    Public Sub WrongPasswordIsRefused()
        ' A fresh patient with no documents: the refusal comes from the password alone.
        Dim ctl = NewControl("P" & Guid.NewGuid().ToString("N"), "ini-user", "sbagliata")
        ctl.FSE_FieldValue("IdentificativoDocumento") = "DOC-1"
        ctl.FSE_DeleteDoc().Wait()
        Assert.True(ctl.FSE_SendError)
        Assert.StartsWith("Errore su invio richiesta", ctl.FSE_SendErrorDes)
        Assert.Contains("401", ctl.FSE_SendErrorDes)
        ' A refused call leaves XmlResponse empty or Nothing.
        Assert.True(String.IsNullOrEmpty(ctl.FSE_FieldValue("XmlResponse")))
    End Sub

End Class
