Imports System.IO
Imports System.Threading
Imports System.Threading.Tasks
Imports Newtonsoft.Json.Linq
Imports Ctl = TortaRix.TortaRix

' Regional publication: Molise (IBIS-AG SOAP) and Calabria (ZCS REST) against the stand-in on
' 127.0.0.1:8090 (App.config points ZcsUrl there).
<Collection("TortaRix")>
Public Class RegionalTests

    ' The jobs answer on the form thread (Await) and through MsgBox: start() runs there, then the
    ' message loop until done() holds, and the dialogs are closed; their texts are returned.
    Private Shared Function Pump(start As Action, done As Func(Of Boolean)) As List(Of String)
        ' Each closed modal dialog adds its message text here, in the order the timer closes them,
        ' so a job that shows one dialog yields exactly one entry.
        Dim texts As New List(Of String)
        ' The text is read through reflection from a non-public field of the nested MessageBoxForm
        ' type. The Tick handler depends on that field name and on the dialog being that form
        ' type.
        Dim text = GetType(MessageBox).GetNestedType("MessageBoxForm", Reflection.BindingFlags.NonPublic).GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Dim previous = SynchronizationContext.Current
        ' With this context installed, the continuations of Awaits started inside start() are
        ' posted back to this thread. They run only while the DoEvents loop below pumps messages.
        ' The old context is put back afterwards.
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        ' A Forms timer ticks only while messages are pumped, and a modal dialog pumps its own
        ' loop. So the timer still fires while a MsgBox blocks the job and closes every open modal
        ' form each 100 ms.
        Using t As New Windows.Forms.Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   ' ToList copies the list first because Close removes forms from
                                   ' OpenForms during the loop.
                                   For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList()
                                       texts.Add(CStr(text.GetValue(f)))
                                       f.Close()
                                   Next
                               End Sub
            t.Start()
            ' The timer is already running, so a dialog that start() shows synchronously is closed
            ' too.
            start()
            ' The wait is capped at 30 seconds. On timeout Pump returns normally, so the caller's
            ' asserts report the failure.
            Dim deadline = DateTime.Now.AddSeconds(30)
            Do Until done() OrElse DateTime.Now > deadline
                Application.DoEvents()
                Thread.Sleep(10)
            Loop
        End Using
        SynchronizationContext.SetSynchronizationContext(previous)
        Return texts
    End Function

    Private Shared Function NewReport() As String
        ' The "N" format gives 32 hex digits with no hyphens, so each call makes a distinct file.
        ' Every test deletes its own file.
        Dim file = Path.Combine(Path.GetTempPath(), "trx-referto-" & Guid.NewGuid().ToString("N") & ".pdf")
        ' The content only begins like a PDF. The tests compare its raw bytes, in base64, with
        ' what was sent.
        IO.File.WriteAllText(file, "%PDF-1.4 referto di prova")
        Return file
    End Function

    Private Shared Function TokenControl() As Ctl
        EnsureServices()
        Dim ctl As New Ctl()
        ' The wait ends once ZCS_TokenJwt is non-empty. After a timeout the control is still
        ' returned, with an empty token.
        Pump(AddressOf ctl.ZCS_GetToken, Function() ctl.ZCS_TokenJwt <> "")
        Return ctl
    End Function

    <Fact>
    Public Sub MoliseAddsUpdatesAndDeletesTheReport()
        EnsureServices()
        Dim ctl As New Ctl With {.SR_EndPoint = "http://127.0.0.1:8090/molise"}
        ctl.FSE_FieldValue("UserName") = "molise-user"
        ctl.FSE_FieldValue("Password") = "molise-pw"
        ctl.FSE_FieldValue("IdentificativoAssistito") = "RSSMRA80A01H501U"
        Dim report = NewReport()
        ctl.FSE_FieldValue("cdaFilePath") = report
        ' The same control is reused for every operation, so the FSE_DocumentUniqueId set by
        ' AddDoc is what UpdateDoc and DeleteDoc act on.
        Dim send = Sub(contesto As String)
                       ctl.FSE_FieldValue("ContestoOperativo") = contesto
                       Dim job As Task = Nothing
                       ' job is assigned inside start() before done() is first called, so done()
                       ' never sees Nothing.
                       Pump(Sub() job = ctl.InviaFSEMolise(), Function() job.IsCompleted)
                   End Sub

        send("AddDoc")
        Dim id = ctl.FSE_DocumentUniqueId
        Assert.False(ctl.FSE_SendError, ctl.FSE_SendErrorDes)
        ' The pattern is 14 digits, an underscore and six word characters, for example
        ' 12345678901234_Ab12Cd.
        Assert.Matches("^\d{14}_\w{6}$", id)
        ' The control leaves its request and response XML in the current directory, and the report
        ' must appear in the request as base64.
        Assert.Contains(Convert.ToBase64String(File.ReadAllBytes(report)), File.ReadAllText(Path.Combine(CurDir(), "FSEMoliseRequest.xml")))
        Assert.Contains(id, File.ReadAllText(Path.Combine(CurDir(), "FSEMoliseResponse.xml")))
        send("UpdateDoc")
        Assert.Equal(id, ctl.FSE_DocumentUniqueId)
        send("DeleteDoc")
        Assert.Equal(id, ctl.FSE_DocumentUniqueId)
        Assert.False(ctl.FSE_SendError, ctl.FSE_SendErrorDes)
        ' the document is gone: a second deletion is an error
        send("DeleteDoc")
        ' A failed deletion also clears the id, as the next asserts show.
        Assert.True(ctl.FSE_SendError)
        Assert.Contains("500", ctl.FSE_SendErrorDes)
        Assert.Equal("", ctl.FSE_DocumentUniqueId)
        File.Delete(report)
    End Sub

    <Fact>
    Public Sub ZcsGetTokenStoresTheToken()
        Assert.NotEmpty(TokenControl().ZCS_TokenJwt)
    End Sub

    <Fact>
    Public Sub ZcsInviaConfigUploadsTheConfiguration()
        Dim ctl = TokenControl()
        ctl.FSE_FieldValue("StrutturaUtente") = "S1"
        ' The wait polls m_ZCS_ConfigInviata directly, so it ends as soon as the upload has been
        ' marked done.
        Dim texts = Pump(Sub() ctl.ZCS_InviaConfig(ctl.ZCS_TokenJwt), Function() ctl.m_ZCS_ConfigInviata)
        Assert.True(ctl.m_ZCS_ConfigInviata)
        ' Single fails unless exactly one dialog was shown. Its text after the "Successo: " prefix
        ' must parse as JSON.
        Assert.Equal("config-calabria.json", CStr(JObject.Parse(texts.Single().Substring("Successo: ".Length))("nomeFile")))
    End Sub

    <Fact>
    Public Sub ZcsInvioFSECalabriaPublishesTheReport()
        Dim ctl = TokenControl()
        Dim report = NewReport()
        For Each f In {"StrutturaUtente=S1", "IdReferto=42", "PatientId=RSSMRA80A01H501U", "PatientBirthDate=02/03/1980",
                       "DataValidazioneDocumento=20240102030405", "DateTime=20240102030405", "cdaFilePath=" & report,
                       "inFulfillmentOf=RIC1", "ZCS_dataPrescrizione=2024-01-01", "UserName=lab-user", "Password=lab-segreta"}
            ' Only the name is taken from Split. The value is everything after the first '=', so a
            ' value that itself holds '=' would stay whole.
            ctl.FSE_FieldValue(f.Split("="c)(0)) = f.Substring(f.IndexOf("="c) + 1)
        Next
        ' The prescription lists each exam the host entered.
        ctl.EsamiCount = 2
        For i = 0 To 1
            ctl.EsamiIndex = i
            ctl.FSE_FieldValue("sectionCode") = "Esame " & i
        Next
        ' The wait stops on success or on error, so a refusal does not hold the test for the full
        ' 30 seconds.
        Pump(AddressOf ctl.ZCS_InvioFSECalabria, Function() ctl.FSE_DocumentUniqueId <> "" OrElse ctl.FSE_SendError)
        Assert.False(ctl.FSE_SendError, ctl.FSE_SendErrorDes)
        ' The id ends with StrutturaUtente and IdReferto joined by a dot: S1 and 42 give "S1.42".
        Assert.Matches("^CAL-\d+-S1\.42$", ctl.FSE_DocumentUniqueId)
        Dim dati = File.ReadAllText(Path.Combine(CurDir(), "dati.json"))
        Assert.Contains("""dataNascita"":""1980-03-02""", dati)
        Assert.Contains("""dataFirma"":""2024-01-02T03:04:05+01:00""", dati)
        ' "$.." searches at every depth, so the exam descriptions must appear in order wherever
        ' prestazioni sits.
        Assert.Equal({"Esame 0", "Esame 1"}, JObject.Parse(dati).SelectTokens("$..prestazioni[*].descrizione").Select(Function(t) CStr(t)))
        ' the report once in base64; the copy on disk hides the user's password
        Assert.Equal(Convert.ToBase64String(File.ReadAllBytes(report)), CStr(JObject.Parse(dati).SelectToken("datiReferto.refertoPdf")))
        Assert.Equal("lab-user", CStr(JObject.Parse(dati).SelectToken("datiUtente.username")))
        Assert.DoesNotContain("lab-segreta", dati)
        File.Delete(report)
    End Sub

    <Fact>
    Public Sub ZcsPublicationWithoutValidTokenIsRefused()
        EnsureServices()
        ' The token is set directly and no token request is made, so the server refuses the
        ' publication.
        Dim ctl As New Ctl With {.ZCS_TokenJwt = "scaduto"}
        Dim report = NewReport()
        For Each f In {"StrutturaUtente=S1", "IdReferto=43", "PatientId=RSSMRA80A01H501U", "PatientBirthDate=02/03/1980", "DataValidazioneDocumento=20240102030405", "DateTime=20240102030405", "cdaFilePath=" & report}
            ctl.FSE_FieldValue(f.Split("="c)(0)) = f.Substring(f.IndexOf("="c) + 1)
        Next
        Pump(AddressOf ctl.ZCS_InvioFSECalabria, Function() ctl.FSE_SendError)
        Assert.StartsWith("Errore server (Unauthorized)", ctl.FSE_SendErrorDes)
        Assert.Equal("", ctl.FSE_DocumentUniqueId)
        ' with a valid token the same control publishes, and the old error is gone
        ctl.ZCS_TokenJwt = TokenControl().ZCS_TokenJwt
        Pump(AddressOf ctl.ZCS_InvioFSECalabria, Function() ctl.FSE_DocumentUniqueId <> "")
        Assert.False(ctl.FSE_SendError, ctl.FSE_SendErrorDes)
        Assert.Equal("", ctl.FSE_SendErrorDes)
        File.Delete(report)
    End Sub

    <Fact>
    Public Sub InviaRefertoPostsTheHostsJson()
        Dim ctl = TokenControl()
        Dim job As Task = Nothing
        ' The host's JSON is posted as given, and its identificativoUnivoco, S1.44, must come back
        ' as the end of the returned id.
        Dim texts = Pump(Sub() job = ctl.InviaReferto("{""datiPaziente"":{""codiceFiscale"":""RSSMRA80A01H501U""},""datiReferto"":{""identificativoUnivoco"":""S1.44""}}"),
                         Function() job.IsCompleted)
        Assert.Matches("^Successo: CAL-\d+-S1\.44$", texts.Single())
    End Sub

End Class
