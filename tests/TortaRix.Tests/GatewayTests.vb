Imports System.IO
Imports System.Net
Imports System.Security.Cryptography.X509Certificates
Imports iTextSharp.text.pdf
Imports Ctl = TortaRix.TortaRix

' The FSE 2.0 gateway calls against the stand-in of stubs/Services (HTTPS with a client certificate
' on 127.0.0.1:8443), and FSE_AttachFile with the stand-in Java tool of stubs/PdfGenerator.
Public Class GatewayTests
    Private Const Gateway As String = "https://127.0.0.1:8443/v1/"
    ''' <summary>
    ''' Each test run gets its own folder, named with a fresh GUID, for the key, the certificates,
    ''' the PDFs and the CDA files, so runs never share files.
    ''' </summary>
    Private Shared ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "trx-fse-" & Guid.NewGuid().ToString("N"))
    ' The report with a CDA the gateway takes without a warning.
    Private Shared Signed As String

    ''' <summary>
    ''' Runs once, before the first test of the class. The order matters: WithCda reads referto.pdf,
    ''' so MakePdf must have written it first.
    ''' </summary>
    Shared Sub New()
        Directory.CreateDirectory(Dir)
        ' The first openssl call writes a key and a two-day self-signed certificate with CN
        ' Laboratorio. The second packs both into client.p12 under the password that NewControl
        ' passes as p12Password. The -legacy flag asks openssl for the older PKCS#12 algorithms.
        Openssl($"req -x509 -newkey rsa:2048 -nodes -subj /CN=Laboratorio -days 2 -keyout {Dir}/k.pem -out {Dir}/c.pem")
        Openssl($"pkcs12 -export -legacy -passout pass:p12-pw -inkey {Dir}/k.pem -in {Dir}/c.pem -out {Dir}/client.p12")
        File.WriteAllBytes(Path.Combine(Dir, "referto.pdf"), MakePdf())
        ' Signed holds the path of the generated PDF, not its bytes. Validate sends it whenever no
        ' other file is given.
        Signed = WithCda("<ClinicalDocument xmlns=""urn:hl7-org:v3""><legalAuthenticator/></ClinicalDocument>")
        EnsureServices()
    End Sub

    ' The report PDF with the CDA attached by FSE_AttachFile, as the host sends it for validation.
    Private Shared Function WithCda(cda As String) As String
        ' The control runs the tool by its command name, so PATH must lead to it before
        ' FSE_AttachFile is called.
        PutToolOnPath()
        ' A GUID base name keeps the .xml and .pdf of each call apart, so tests can attach
        ' different CDAs to the same referto.pdf.
        Dim name = Path.Combine(Dir, Guid.NewGuid().ToString("N"))
        File.WriteAllText(name & ".xml", cda)
        ' FSE_AttachFile answers an empty string on success and a message otherwise. Asserting ""
        ' stops the calling test at once if the attach failed.
        Assert.Equal("", New Ctl().FSE_AttachFile(Path.Combine(Dir, "referto.pdf"), name & ".xml", name & ".pdf"))
        Return name & ".pdf"
    End Function

    Private Shared Sub Openssl(args As String)
        ' Standard error is redirected and read to the end before WaitForExit, so openssl cannot
        ' block on a full pipe. Its text is thrown away.
        Using p = Process.Start(New ProcessStartInfo("openssl", args) With {.UseShellExecute = False, .RedirectStandardError = True})
            p.StandardError.ReadToEnd()
            p.WaitForExit()
        End Using
    End Sub

    ''' <summary>
    ''' Builds a one-page PDF in memory. ToArray is read after doc.Close, which finishes the file;
    ''' MemoryStream.ToArray works even on a closed stream.
    ''' </summary>
    Private Shared Function MakePdf() As Byte()
        Using ms As New MemoryStream()
            Dim doc As New iTextSharp.text.Document()
            PdfWriter.GetInstance(doc, ms)
            doc.Open()
            doc.Add(New iTextSharp.text.Paragraph("Referto di laboratorio"))
            doc.Close()
            Return ms.ToArray()
        End Using
    End Function

    ' The control as the host sets it up. The host trusts the stand-in gateway's own certificate.
    Private Shared Function NewControl(endPoint As String, Optional type As String = "V", Optional pdf As String = "referto.pdf") As Ctl
        Dim gatewayCert As New X509Certificate2(Path.Combine(Path.GetTempPath(), "fse-gateway", "server.cer"))
        ' The callback is process-wide and stays set after the test. It accepts a chain with no
        ' errors, or any certificate whose hash equals the gateway's own server.cer, which is how
        ' the self-signed server passes.
        ServicePointManager.ServerCertificateValidationCallback = Function(s, c, ch, e) e = Net.Security.SslPolicyErrors.None OrElse c.GetCertHashString() = gatewayCert.GetCertHashString()
        ' Type "V" is the default here; the GET test passes "S". The JWT texts are fixed strings,
        ' and ValidationReturnsTheIdsTheGatewayAssigned checks that the log masks the
        ' Authorization header.
        Return New Ctl() With {.SR_EndPoint = endPoint, .FSE_RichiestaHttpType = type, .FSE_PdfFilePath = Path.Combine(Dir, pdf),
            .jwtBearer = "eyJhbGciOiJSUzI1NiJ9.bearer", .jwtSignature = "eyJhbGciOiJSUzI1NiJ9.signature", .p12FilePath = Path.Combine(Dir, "client.p12"), .p12Password = "p12-pw"}
    End Function

    Private Shared Function Validate(Optional pdf As String = Nothing) As Ctl
        ' With no pdf argument, the signed report from Shared Sub New is sent. Validate(pdf) lets
        ' a test send another file from Dir instead.
        Dim ctl = NewControl(Gateway & "documents/validation", pdf:=If(pdf, Signed))
        ctl.FSE_RichiestaHttp()
        Return ctl
    End Function

    <Fact>
    Public Sub ValidationReturnsTheIdsTheGatewayAssigned()
        Dim ctl = Validate()
        ' The second argument puts FSE_SendErrorDes in the failure message whenever an error was
        ' set.
        Assert.False(ctl.FSE_SendError, ctl.FSE_SendErrorDes)
        Assert.Equal(16, ctl.FSE_TraceId.Length)
        Assert.Equal(16, ctl.FSE_SpanId.Length)
        ' Later tests use this workflow id as the key of the status route.
        Assert.EndsWith("^^^^urn:ihe:iti:xdw:2013:workflowInstanceId", ctl.FSE_WorkFlowId)
        ' FSE_Warnig stays Nothing when the gateway gives no warning, which holds here because
        ' Signed carries a legalAuthenticator.
        Assert.Null(ctl.FSE_Warnig)
        ' The control logs each request to FSE_RichiestaHttp.txt in the current directory. The log
        ' masks the bearer and holds the multipart requestBody part.
        Dim log = File.ReadAllText(Path.Combine(CurDir(), "FSE_RichiestaHttp.txt"))
        Assert.Contains("Authorization: ***", log)
        Assert.Contains("name=""requestBody""", log)
    End Sub

    <Fact>
    Public Sub GetRequestPutsTheAnswerInResponseText()
        ' A fresh validation yields a workflow id the gateway knows. The id contains ^ and :
        ' characters, so it is escaped before it becomes a path segment.
        Dim workflowId = Validate().FSE_WorkFlowId
        Dim ctl = NewControl(Gateway & "status/" & Uri.EscapeDataString(workflowId), "S")
        ctl.FSE_RichiestaHttp()
        Assert.False(ctl.FSE_SendError, ctl.FSE_SendErrorDes)
        Assert.Contains("""eventType"": ""VALIDATION""", ctl.FSE_ResponseText)
        Assert.Contains(workflowId, ctl.FSE_ResponseText)
    End Sub

    <Fact>
    Public Sub GetStatusPutsTheWorkflowStatusInResponseText()
        Dim workflowId = Validate().FSE_WorkFlowId
        Dim ctl = NewControl(Gateway & "status/" & Uri.EscapeDataString(workflowId))
        ' FSE_GetStatus reaches the same status route without any request type being set.
        ctl.FSE_GetStatus()
        Assert.False(ctl.FSE_SendError, ctl.FSE_SendErrorDes)
        Assert.Contains("""eventStatus"": ""SUCCESS""", ctl.FSE_ResponseText)
        Assert.Contains(workflowId, ctl.FSE_ResponseText)
    End Sub

    <Fact>
    Public Sub ErrorAnswerFillsTheProblem()
        ' A text file in place of a PDF makes the gateway answer 400. The status goes into
        ' FSE_SendErrorDes, and the problem's fields go into FSE_Problem, one per line.
        File.WriteAllText(Path.Combine(Dir, "non-pdf.txt"), "non un PDF")
        Dim ctl = NewControl(Gateway & "documents/validation", pdf:="non-pdf.txt")
        ctl.FSE_RichiestaHttp()
        Assert.True(ctl.FSE_SendError)
        Assert.Contains("400", ctl.FSE_SendErrorDes)
        Assert.Contains("Status: 400" & vbNewLine & "Title: File PDF mancante o non valido", ctl.FSE_Problem)
        ' The trace id is filled in even on an error answer.
        Assert.Equal(16, ctl.FSE_TraceId.Length)
    End Sub

    <Fact>
    Public Sub ValidationWantsTheCdaAttachedAndHandsOnTheWarning()
        ' A CDA with no legalAuthenticator is accepted, but the gateway's warning is handed on in
        ' FSE_Warnig.
        Dim ctl = Validate(WithCda("<ClinicalDocument xmlns=""urn:hl7-org:v3""/>"))
        Assert.False(ctl.FSE_SendError, ctl.FSE_SendErrorDes)
        Assert.Equal("CDA senza legalAuthenticator", ctl.FSE_Warnig)
        ' Two cases are refused with the same detail: plain referto.pdf has no CDA at all, and a
        ' ClinicalDocument without the HL7 v3 namespace does not count as the CDA.
        For Each pdf In {"referto.pdf", WithCda("<ClinicalDocument/>")}
            ctl = Validate(pdf)
            Assert.True(ctl.FSE_SendError)
            Assert.Contains("Detail: La parte 'file' non contiene un PDF con il CDA allegato", ctl.FSE_Problem)
        Next
    End Sub

    <Fact>
    Public Sub GetStatusOfAnUnknownWorkflowIsAnError()
        ' sconosciuto is no workflow id the gateway has seen, so the answer is 404 and the problem
        ' names the id.
        Dim ctl = NewControl(Gateway & "status/sconosciuto")
        ctl.FSE_GetStatus()
        Assert.True(ctl.FSE_SendError)
        Assert.Contains("404", ctl.FSE_SendErrorDes)
        Assert.Contains("Nessuna richiesta con workflowInstanceId sconosciuto", ctl.FSE_Problem)
    End Sub

    <Fact>
    Public Sub UnreachableEndpointIsASendError()
        ' Nothing listens on port 1, so the connection fails before any answer. Only the send
        ' error is set, and FSE_WorkFlowId stays Nothing.
        Dim ctl = NewControl("https://127.0.0.1:1/v1/documents/validation")
        ctl.FSE_RichiestaHttp()
        Assert.True(ctl.FSE_SendError)
        Assert.NotEmpty(ctl.FSE_SendErrorDes)
        Assert.Null(ctl.FSE_WorkFlowId)
    End Sub

    ' The stand-in tool is found on PATH under the command the control runs ("java.exe ").
    Private Shared Sub PutToolOnPath()
        ' The tool folder is resolved five levels up from the test binaries, at
        ' stubs/PdfGenerator.
        Dim tool = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs/PdfGenerator"))
        Dim pathVar = Environment.GetEnvironmentVariable("PATH")
        ' The StartsWith check keeps repeated calls from growing PATH. The colon is the Unix path
        ' separator.
        If Not pathVar.StartsWith(tool) Then Environment.SetEnvironmentVariable("PATH", tool & ":" & pathVar)
    End Sub

    <Fact>
    Public Sub AttachFileWritesThePdfCarryingTheCda()
        Dim cda = "<ClinicalDocument xmlns=""urn:hl7-org:v3""><id root=""2.16.840.1.113883.2.9"" extension=""R1""/></ClinicalDocument>"
        Dim reader As New PdfReader(WithCda(cda))
        ' Walks the catalog's Names/EmbeddedFiles name tree. Its Names array alternates names and
        ' file specs, so index 1 is the first file spec.
        Dim spec = reader.Catalog.GetAsDict(PdfName.Names).GetAsDict(PdfName.Embeddedfiles).GetAsArray(PdfName.Names).GetAsDict(1)
        ' EF/F of the file spec is the embedded stream, and its bytes must equal the CDA text
        ' exactly.
        Dim embedded = CType(PdfReader.GetPdfObject(spec.GetAsDict(PdfName.Ef).Get(PdfName.F)), PRStream)
        Assert.Equal(cda, Text.Encoding.UTF8.GetString(PdfReader.GetStreamBytes(embedded)))
        ' Attaching the CDA adds no page to the report.
        Assert.Equal(1, reader.NumberOfPages)
        reader.Close()
    End Sub

    <Fact>
    Public Sub AttachFileReportsAMissingInputOrOutput()
        PutToolOnPath()
        Dim ctl As New Ctl()
        Dim missing = Path.Combine(Dir, "manca.pdf")
        ' A missing source file comes back as a message that names its full path.
        Assert.Equal("File di origine: " & missing & " non trovato!", ctl.FSE_AttachFile(missing, Path.Combine(Dir, "x.xml"), Path.Combine(Dir, "o.pdf")))
        ' Unclosed XML leaves no output file, and the control names the output path in its
        ' message. StartsWith leaves room for any text that follows.
        File.WriteAllText(Path.Combine(Dir, "rotto.xml"), "<ClinicalDocument>")
        Assert.StartsWith("Output File: " & Path.Combine(Dir, "o.pdf") & " non generato!", ctl.FSE_AttachFile(Path.Combine(Dir, "referto.pdf"), Path.Combine(Dir, "rotto.xml"), Path.Combine(Dir, "o.pdf")))
    End Sub

End Class
