Imports System.IO
Imports System.Net
Imports System.Threading
Imports FtpUpload

' The SMS jobs against the providers' stand-in (stubs/Services, keys in this project's App.config).
<Collection("MainForm")>
Public Class SmsTests
    ''' <summary>
    ''' A report name in the program's underscore convention whose last field, the phone number,
    ''' begins with §; only a report marked like this is expected to get an SMS, and the log keeps
    ''' the number without the §.
    ''' </summary>
    Private Const Marked As String = "ROSSI_MARIO_RSSMRA80A01H501U_15-03-2024_A123__mario.rossi@example.com_§3331234567.pdf"
    ''' <summary>
    ''' The same convention without the §, so the e-mail job must send no SMS for this report; the
    ''' single log line asserted below relies on that.
    ''' </summary>
    Private Const Unmarked As String = "BIANCHI_ANNA_BNCNNA75B41F205X_16-03-2024_A124__anna.bianchi@example.com_3339876543.pdf"

    <Fact>
    Public Sub EmailJobSendsThePasswordBySmsToMarkedReportsAndLogsTheId()
        ' NewFolder returns a temporary path ending in "/", so report names are joined to it by
        ' plain concatenation; the current directory is saved because the test moves it to the
        ' folder and must put it back.
        Dim dir = NewFolder(), cwd = Environment.CurrentDirectory
        MakePdf(dir & Marked, "Referto 1")
        MakePdf(dir & Unmarked, "Referto 2")
        EnsureSmtp()
        EnsureServices()
        Try
            Environment.CurrentDirectory = dir
            Dim frm = StartSms(dir, 0, "cliente1")
            ' Set directly, instead of passing a /decmail switch to Start; without it the SMS
            ' button answers "Funzione non abilitata", as the marking test shows.
            frm.fDecMail = True
            frm.TabFiles.SelectedTab = frm.Upload
            frm.LoadReadyFiles()
            ' The credit is read before the job so that the caption can be checked against one SMS
            ' less.
            Dim credit = CInt(frm.HowManySMS())
            ' Answer replies to the message boxes in the order they appear: "Yes" to the
            ' confirmation, then "OK" to the closing message.
            Answer(Sub() frm.CmdEmail2.PerformClick(), "Yes", "OK")
            ' only the report whose phone starts with § got an SMS, and the caption shows the credit left
            Assert.Equal($"SMS ({credit - 1})", frm.cmdSms.Text)
            ' Today's log file, SMSLog/<year>/SMSLog<MM-dd>.csv under the report folder.
            Dim log = LogLines(dir)
            Assert.Single(log)
            ' Fields 1 to 6 are acceptance number, date, fiscal code, surname, name and phone
            ' without the §; field 7 is the id the provider gave the message, which SMSStatus
            ' takes.
            Dim fields = log(0).Split(";"c)
            Assert.Equal({"A123", "15-03-2024", "RSSMRA80A01H501U", "ROSSI", "MARIO", "3331234567"}, fields.Skip(1).Take(6))
            Dim status = frm.SMSStatus(fields(7))
            Assert.Contains("Primary Status: 200 (Delivered)", status)
            ' The provider was given the number with the +39 prefix added.
            Assert.Contains("""+393331234567""", status)
            ' The EmailMsg template "Password referto: §PW" with §PW replaced by the PDF password
            ' built from the report's file name.
            Assert.Contains("""Password referto: " & frm.CreatePdfPassword(Marked) & """", status)
        Finally
            Environment.CurrentDirectory = cwd
            [Stop](dir)
        End Try
    End Sub

    <Fact>
    Public Sub UploadJobSendsCodeAndPasswordBySmsThroughTheRestService()
        Dim dir = NewFolder(), cwd = Environment.CurrentDirectory
        MakePdf(dir & Marked, "Referto 1")
        EnsureFtp()
        EnsureSmtp()
        EnsureServices()
        Try
            Environment.CurrentDirectory = dir
            ' a username starting with "Sms" takes the first of the service's two addresses
            Dim frm = StartSms(dir, 1, "SmsLab+1&amp;2", $"<ServerName>ftp://127.0.0.1:{FtpPort}</ServerName><Username>{FtpUser}</Username>")
            ' Given straight to the form, where UploadEmailTests writes it encrypted into the
            ' settings file.
            frm.FtpPassword = FtpPassword
            frm.fDecWeb = True
            frm.TabFiles.SelectedTab = frm.Upload
            frm.LoadReadyFiles()
            Dim credit = CInt(frm.HowManySMS())
            Answer(Sub() frm.btnUpload.PerformClick(), "Yes", "OK")
            ' HowManySMS returns the credit as text.
            Assert.Equal(CStr(credit - 1), frm.HowManySMS())
            Dim fields = LogLines(dir).Single().Split(";"c)
            ' Field 6 is the phone number, stored without the § mark.
            Assert.Equal("3331234567", fields(6))
            Dim status = frm.SMSStatus(fields(7))
            ' For the marked report dated 15-03-2024 with acceptance A123, §NA becomes 4 (year's
            ' last digit), 03 (month) and A123, giving "403A123".
            Assert.Contains("""/adminsms/API/v1.0/REST/sms""", status)
            ' the login carried the whole username
            Assert.Contains("""user"": ""SmsLab+1&2""", status)
            ' §NA: the year's last digit, the month, the acceptance number
            Assert.Contains("""Codice 403A123 password " & frm.CreatePdfPassword(Marked) & """", status)
        Finally
            Environment.CurrentDirectory = cwd
            [Stop](dir)
        End Try
    End Sub

    <Fact>
    Public Sub SmsButtonMarksReportsAndShowsTheCredit()
        ' An unmarked report; the only "_333" in this name is just before the phone number, which
        ' the Replace below depends on.
        Dim dir = NewFolder(), name = "VERDI_LUCA_VRDLCU70C03L219K_17-03-2024_A125__luca@example.com_3334445556.pdf"
        MakePdf(dir & name, "Referto")
        EnsureServices()
        Try
            Dim frm = StartSms(dir, 0, "cliente1")
            ' The SMS button works on the checked rows.
            frm.LstPDF.Items(0).Checked = True
            ' With the e-mail function off, the button only shows its warning, and the file keeps
            ' its name.
            Dim texts = Answer(Sub() frm.cmdSms.PerformClick(), "OK")
            Assert.StartsWith("Funzione non abilitata", texts.Single())
            Assert.True(File.Exists(dir & name))
            frm.fDecMail = True
            ' "Yes" marks the report: the file is renamed with § before the number, and the list's
            ' phone column shows it.
            Answer(Sub() frm.cmdSms.PerformClick(), "Yes", "OK")
            Assert.True(File.Exists(dir & name.Replace("_333", "_§333")))
            Assert.Equal("§3334445556", frm.LstPDF.Items(0).SubItems(7).Text)
            Assert.Equal($"SMS ({frm.HowManySMS()})", frm.cmdSms.Text)
            ' "No" takes the mark away again
            Answer(Sub() frm.cmdSms.PerformClick(), "No", "OK")
            Assert.True(File.Exists(dir & name))
        Finally
            [Stop](dir)
        End Try
    End Sub

    <Fact>
    Public Sub LogTabListsSortsAndAsksTheStatus()
        ' No reports here; the two log lines are written directly by the test.
        Dim dir = NewFolder(), cwd = Environment.CurrentDirectory
        EnsureServices()
        Try
            Environment.CurrentDirectory = dir
            Dim frm = StartSms(dir, 0, "cliente1")
            ' The surnames are written in reverse alphabetical order, so the list's sorting can be
            ' seen.
            For Each p In {({"ZANI", "3330000001"}), ({"ALBA", "3330000002"})}
                ' SMSSend returns an order_id that holds JSON; its "id" field is the id stored in
                ' the log line.
                Dim r = frm.SMSSend(p(1), "Avviso " & p(0))
                frm.UpdateLogFile("A1", "15-03-2024", "CF", p(0), "MARIO", p(1), CStr(Newtonsoft.Json.Linq.JObject.Parse(r.order_id)("id")))
            Next
            frm.TabFiles.SelectedTab = frm.TabPage1
            ' Yesterday has no log file, so the button only shows the "Nessun SMS inviato"
            ' message.
            frm.DataLog.Value = Now.AddDays(-1)
            Assert.StartsWith("Nessun SMS inviato", Answer(Sub() frm.btnLog.PerformClick(), "OK").Single())
            frm.DataLog.Value = Now
            frm.btnLog.PerformClick()
            ' With today's date the list is sorted by the surname column, so the line written
            ' second comes first.
            Assert.Equal({"ALBA", "ZANI"}, frm.lstSMS.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(4).Text))
            ' Choosing entry 6 of the selector reorders the list, and the surname written first is
            ' first again.
            frm.cbxSelect.SelectedIndex = 6
            Assert.Equal({"ZANI", "ALBA"}, frm.lstSMS.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(4).Text))
            frm.lstSMS.Items(0).Selected = True
            ' The status of the selected row appears in a message box.
            Dim status = Answer(Sub() frm.btnQuery.PerformClick(), "OK").Single()
            Assert.Contains("Primary Status: 200 (Delivered)", status)
            Assert.Contains("""Avviso ZANI""", status)
        Finally
            Environment.CurrentDirectory = cwd
            [Stop](dir)
        End Try
    End Sub

    <Fact>
    Public Sub TestDialogFillsTheTemplateSendsAndAsksTheStatus()
        ' Filled from inside the dialog's handler and checked after the dialog closes.
        Dim dir = NewFolder(), msg = "", status = ""
        EnsureServices()
        Try
            ' The settings form works on the MainForm opened here; the returned form is not used.
            StartSms(dir, 0, "cliente1")
            Dim settings = FtpUpload.My.MyProject.Forms.FrmSettings
            settings.Show()
            settings.TabSettings.SelectedTab = settings.TabPage1
            ' The handler runs on the FrmSMS dialog when it opens; "Yes" answers the message box
            ' that follows it.
            Answer(Sub() settings.btnSMSWeb.PerformClick(),
                    New Action(Of Form)(Sub(f)
                                  Dim sms = DirectCast(f, FtpUpload.FrmSMS)
                                  sms.txtNumTel.Text = "3331112223"
                                  sms.txtPw.Text = "Pw1"
                                  sms.TxtNumAcc.Text = "A77"
                                  ' Read after the fields are filled: the WebMsg template gets the
                                  ' acceptance number exactly as typed, with no year and month
                                  ' before it as in the upload job.
                                  msg = sms.txtMsg.Text
                                  sms.btnSend.PerformClick()
                                  sms.btnStatus.PerformClick()
                                  status = sms.txtStatus.Text
                                  sms.btnExit.PerformClick()
                              End Sub), "Yes")
            Assert.Equal("Codice A77 password Pw1", msg)
            ' after Esci the settings dialog answers and the test dialog opens again
            Assert.True(settings.Enabled)
            ' With no replies, Answer returns only the dialog's name, proving the test dialog
            ' opens again.
            Assert.Equal({"FrmSMS"}, Answer(Sub() settings.btnSMSWeb.PerformClick()))
            Assert.Contains("Primary Status: 200 (Delivered)", status)
            Assert.Contains("""Codice A77 password Pw1""", status)
            Assert.Contains("""+393331112223""", status)
        Finally
            [Stop](dir)
        End Try
    End Sub

    <Fact>
    Public Sub CreditButtonSendsThroughTheLibraryAndKeepsTheAnswer()
        ' beside the program: under the test run, the test host's folder, left as it was found
        Dim dir = NewFolder(), dillo = Path.Combine(Application.StartupPath, "dillo.txt"), cwd = Environment.CurrentDirectory
        Dim before = If(File.Exists(dillo), File.ReadAllText(dillo), Nothing)
        EnsureServices()
        Try
            Dim frm = StartSms(dir, 0, "cliente1")
            Dim settings = FtpUpload.My.MyProject.Forms.FrmSettings
            settings.Show()
            settings.TabSettings.SelectedTab = settings.TabPage1
            ' The send finishes in the background; waiting for dillo.txt to change inside the
            ' action makes the OK box appear while Answer is still listening.
            Dim texts = Answer(Sub()
                                    settings.btnSMS.PerformClick()
                                    WaitFor(Function() File.Exists(dillo) AndAlso File.ReadAllText(dillo) <> before)
                                End Sub, "OK")
            ' The provider's answer is appended to the file and is the text of the message box.
            Assert.Equal(before & texts.Single(), File.ReadAllText(dillo))
            Dim status = frm.SMSStatus(CStr(Newtonsoft.Json.Linq.JObject.Parse(texts.Single())("id")))
            Assert.Contains("""Buongiorno, questo è un """, status)
            Assert.Contains("""AppNotifica""", status)

            ' the two test buttons of the settings form (hidden) keep their answers too: the send
            ' one beside the program, the status one in the current folder
            Dim sent = File.ReadAllText(dillo)
            ' The hidden test buttons use these boxes as credentials.
            settings.txtSmsUser.Text = "cliente1"
            settings.txtSmsPassword.Text = "api-key"
            ' These buttons are hidden, and PerformClick does nothing on a control that cannot be
            ' selected, so the Click helper is used.
            Click(settings.btnTest)
            WaitFor(Function() File.ReadAllText(dillo) <> sent)
            ' The send button appends the new message's id as the file's last line.
            Dim id = File.ReadAllLines(dillo).Last()
            Assert.Contains("""Messaggio di prova""", frm.SMSStatus(id))
            ' The status button writes its answer to dillo.txt in the current directory, so the
            ' current directory is moved to the test folder first.
            Environment.CurrentDirectory = dir
            settings.txtId.Text = id
            Click(settings.btnTestStatus)
            WaitFor(Function() File.Exists(dir & "dillo.txt") AndAlso File.ReadAllText(dir & "dillo.txt").EndsWith(id & Environment.NewLine))
        Finally
            Environment.CurrentDirectory = cwd
            ' Puts dillo.txt back to how it was found beside the test host.
            If before Is Nothing Then File.Delete(dillo) Else File.WriteAllText(dillo, before)
            [Stop](dir)
        End Try
    End Sub

    <Fact>
    Public Sub WithNoReplyFromTheProviderTheJobsTellTheErrorAndKeepTheReport()
        Dim dir = NewFolder(), cwd = Environment.CurrentDirectory
        MakePdf(dir & Marked, "Referto 1")
        EnsureFtp()
        EnsureSmtp()
        ' The upload folder exists, so the upload itself succeeds and only the SMS fails.
        Directory.CreateDirectory(Path.Combine(FtpRoot, "Referti"))
        Try
            Environment.CurrentDirectory = dir
            ' DeleteFiles is on, yet the report whose SMS failed must stay in the folder.
            Dim frm = StartSms(dir, 0, "cliente1", $"<ServerName>ftp://127.0.0.1:{FtpPort}</ServerName><Username>{FtpUser}</Username><DeleteFiles>true</DeleteFiles>")
            frm.FtpPassword = FtpPassword
            frm.fDecWeb = True
            frm.fDecMail = True
            frm.TabFiles.SelectedTab = frm.Upload
            frm.LoadReadyFiles()
            Dim settings = FtpUpload.My.MyProject.Forms.FrmSettings
            settings.Show()
            settings.TabSettings.SelectedTab = settings.TabPage1
            Offline(Sub()
                        ' the report whose SMS failed stays for another try, after the upload and after the e-mail
                        Assert.Contains("Errore SMS: Error", Answer(Sub() frm.btnUpload.PerformClick(), "Yes", "OK", "OK"))
                        Assert.True(File.Exists(dir & Marked))
                        Assert.Contains("Errore SMS: Error", Answer(Sub() frm.CmdEmail2.PerformClick(), "Yes", "OK", "OK"))
                        Assert.True(File.Exists(dir & Marked))
                        ' No SMS went out, so no log folder was made.
                        Assert.Empty(Directory.GetDirectories(dir, "SMSLog"))
                        ' credit and status tell the error
                        Assert.StartsWith("Errore SMS Query: ", Answer(Sub() frm.HowManySMS(), "OK").Single())
                        ' SMSStatus returns its error as text instead of showing a message box.
                        Assert.StartsWith("Errore: ", frm.SMSStatus("1"))
                        Assert.StartsWith("Errore SMS Query: ", Answer(Sub() Click(settings.btnCredit), "OK").Single())
                        Dim thrown As Exception = Nothing
                        ' Both texts are cut to 18 characters, the length of "Errore SMS Query: ",
                        ' so the provider's error detail doesn't matter; "FrmSMS" is shorter and
                        ' stays whole.
                        Assert.Equal({"FrmSMS", "Errore SMS Query: "}, Answer(Sub() settings.btnSMSWeb.PerformClick(),
                            New Action(Of Form)(Sub(f)
                                                    Dim sms = DirectCast(f, FtpUpload.FrmSMS)
                                                    sms.txtId.Text = "1"
                                                    ' Record.Exception catches anything the status
                                                    ' button throws, so the assertion below proves it
                                                    ' threw nothing.
                                                    thrown = Record.Exception(Sub() sms.btnStatus.PerformClick())
                                                    sms.btnExit.PerformClick()
                                                End Sub), "OK").Select(Function(t) t.Substring(0, Math.Min(t.Length, 18))))
                        Assert.Null(thrown)
                    End Sub)
        Finally
            Environment.CurrentDirectory = cwd
            [Stop](dir)
        End Try
    End Sub

    ' While action runs, requests to the stand-in of service 0 go to a closed port: no reply, as
    ' with no network. (WebRequest.RegisterPrefix is the framework's hook for it; a prefix stays
    ' registered for the process.)
    Private Shared Sub Offline(action As Action)
        ' Registering the same instance again is harmless, because the prefix points at one shared
        ' object and Closed alone decides the redirect.
        WebRequest.RegisterPrefix(MainForm.DilloUrl(), ClosedPort.Instance)
        ClosedPort.Instance.Closed = True
        Try
            action()
        Finally
            ' Reset in Finally because the prefix stays registered; tests that run later get the
            ' request on its own address.
            ClosedPort.Instance.Closed = False
        End Try
    End Sub

    Private Class ClosedPort
        Implements IWebRequestCreate
        Public Shared ReadOnly Instance As New ClosedPort()
        Public Closed As Boolean

        Public Function Create(uri As Uri) As WebRequest Implements IWebRequestCreate.Create
            ' When Closed is set, the request keeps its address but goes to port 9, where nothing
            ' answers.
            Return WebRequest.CreateHttp(If(Closed, New UriBuilder(uri) With {.Port = 9}.Uri, uri))
        End Function
    End Class

    ' MainForm on a folder of reports, e-mail through the local SMTP server, SMS through `service`.
    Private Shared Function StartSms(dir As String, service As Integer, user As String, Optional extraFtp As String = "") As FtpUpload.MainForm
        ' E-mail needs no password, and the SMS section gives the service index, username and the
        ' two templates: EmailMsg for the e-mail job and WebMsg for the upload job.
        Dim frm = Start(WriteSettings(dir, extraFtp,
            $"<Email><EmailEnabled>true</EmailEnabled><EmailNoPassword>true</EmailNoPassword><SmtpServer>127.0.0.1</SmtpServer><SmtpPort>{SmtpPort}</SmtpPort>" &
            "<EmailSender>lab@example.com</EmailSender><EmailObject>Referto</EmailObject><EmailBody>Gentile §N&amp;C</EmailBody><EmailObject2>Referto</EmailObject2><EmailBody2>In allegato</EmailBody2></Email>" &
            $"<SMS><Service>{service}</Service><Sender>Lab</Sender><Username>{user}</Username><EmailMsg>Password referto: §PW</EmailMsg><WebMsg>Codice §NA password §PW</WebMsg></SMS>"))
        ' The service key is given to the form directly and not through the settings file.
        frm.smsPassword = "api-key"
        Return frm
    End Function

    Private Shared Function LogLines(dir As String) As String()
        ' Today's date picks the year folder and the file name.
        Return File.ReadAllLines(Path.Combine(dir, "SMSLog", Now.Year.ToString(), $"SMSLog{Now:MM-dd}.csv"))
    End Function
End Class
