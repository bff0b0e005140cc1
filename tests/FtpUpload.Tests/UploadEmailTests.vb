Imports System.IO
Imports iTextSharp.text.pdf

' Tab "Upload / Email": the processed reports, their FTP upload with the notification e-mail and
' the e-mail with the report, driven through MainForm's buttons against the local servers.
<Collection("MainForm")>
Public Class UploadEmailTests

    <Fact>
    Public Sub TabAndButtonListOnlySignedOrProtectedReportsWhenUploadSigned()
        Dim dir = NewFolder()
        ' The "-signed" ending matches SignedString in WriteSettings, so this report counts as
        ' signed.
        MakePdf(dir & "ROSSI_MARIO_RSSMRA80A01H501U_15-03-2024_A123___3331234567-signed.pdf", "firmato")
        MakePdf(dir & "VERDI_LUCA_VRDLCU70C03H501Z_17-03-2024_A125___3331112223.pdf", "protetto")
        ' Password-protected in place, so the report counts as protected, not signed.
        Protect(dir & "VERDI_LUCA_VRDLCU70C03H501Z_17-03-2024_A125___3331112223.pdf")
        ' Neither signed nor protected, so with UploadSigned on it must not be listed.
        MakePdf(dir & "NERI_ANNA_NRENNA80A41H501Y_18-03-2024_A126___3330000000.pdf", "da firmare")
        Try
            ' This UploadSigned element follows the default false in the same Ftp section, and the
            ' assertions show it takes effect.
            Dim frm = Start(WriteSettings(dir, "<UploadSigned>true</UploadSigned>"), {"/decweb"})
            frm.TabFiles.SelectedTab = frm.Upload
            ' The list is filled when the tab is clicked.
            Click(frm.TabFiles)
            ' Rows gives the surname and column 8 of each row, sorted; "Pw " marks a protected
            ' report.
            Assert.Equal({"ROSSI|Firmato", "VERDI|Pw "}, Rows(frm))
            ' The signed copy of the unsigned report now qualifies, and btnAddReady must add the
            ' new reports to the list.
            MakePdf(dir & "BIANCHI_ANNA_BNCNNA75B41F205X_16-03-2024_A124___3339876543-signed.pdf", "firmato")
            MakePdf(dir & "NERI_ANNA_NRENNA80A41H501Y_18-03-2024_A126_anna@example.com_3330000000-signed.pdf", "firmato")
            frm.btnAddReady.PerformClick()
            Assert.Equal({"BIANCHI|Firmato", "NERI|Firmato", "ROSSI|Firmato", "VERDI|Pw "}, Rows(frm))
        Finally
            [Stop](dir)
        End Try
    End Sub

    <Fact>
    Public Sub UploadStoresEncryptedReportsAndMailsTheNotice()
        ' The suffix keeps names and addresses apart from those of other tests that share the SMTP
        ' server's received mails.
        Dim u = Unique(), dir = NewFolder()
        Dim rossi = dir & $"ROSSI{u}_MARIO_RSSMRA80A01H501U_15-03-2024_A123__{u}@example.com_3331234567.pdf"
        MakePdf(rossi, "Referto 1")
        ' The "SC" field marks an S.C. report; with FlagSC on, its upload name starts differently
        ' and it gets no notice e-mail.
        MakePdf(dir & $"BIANCHI{u}_ANNA_BNCNNA75B41F205X_16-03-2024_A124_SC_{u}.sc@example.com_3339876543.pdf", "Referto 2")
        Dim size = New FileInfo(rossi).Length
        EnsureFtp() : EnsureSmtp()
        Directory.CreateDirectory(Path.Combine(FtpRoot, "Referti"))
        Try
            Directory.CreateDirectory(dir & "Archivio")
            ' DeleteFiles clears the folder after the upload, and FlagArchPdf keeps a plain copy
            ' in the archive folder.
            Dim frm = Start(ServerSettings(dir, $"<FlagSC>true</FlagSC><DeleteFiles>true</DeleteFiles><FlagArchPdf>true</FlagArchPdf><PathArchPdf>{dir}Archivio</PathArchPdf>",
                                          "<EmailObject>Referto di §N&amp;C</EmailObject><EmailBody>Gentile §N&amp;C, il referto è online.</EmailBody>"), {"/decweb"})
            frm.TabFiles.SelectedTab = frm.Upload
            frm.btnAddReady.PerformClick()
            Assert.True(frm.ChkEmail.Checked And frm.chkSc.Checked)

            Assert.Equal({"Confermare pubblicazione files ed invio Email/SMS di Notifica?", "Upload di 2 File(s) terminato con successo! "},
                         Answer(Sub() frm.btnUpload.PerformClick(), "Yes", "OK"))

            ' CF or, for an S.C. row with chkSc, mmdd; then DataAcc, NumAcc, S.C. or "--", Cognome, Nome
            Dim stored = File.ReadAllBytes(Path.Combine(FtpRoot, $"Referti/2024/RSSMRA80A01H501U_15-03-2024_A123_--_ROSSI{u}_MARIO.enc"))
            ' The stored file is longer than the PDF and a multiple of 8: a 1000-byte PDF gives
            ' (125 + 1) * 8 = 1008 bytes, and a 1003-byte one (125 + 1) * 8 = 1008 too.
            Assert.Equal((size \ 8 + 1) * 8, stored.Length)
            Assert.NotEqual("%PDF", Text.Encoding.ASCII.GetString(stored, 0, 4))
            ' For an S.C. report with chkSc, the fiscal code is replaced by the month and day of
            ' its date: 16-03-2024 gives "0316".
            Assert.True(File.Exists(Path.Combine(FtpRoot, $"Referti/2024/0316_16-03-2024_A124_SC_BIANCHI{u}_ANNA.enc")))
            Assert.Empty(Directory.GetFiles(dir, "*.pdf").Concat(Directory.GetFiles(dir, "*.enc")))
            ' The archive copy keeps the plain PDF's size.
            Assert.Equal(size, New FileInfo(rossi.Replace(dir, dir & "Archivio/")).Length) ' the archive copy
            Assert.Equal(0, frm.lstCollection.Items.Count)

            Dim mail = ReceivedMails().Single(Function(m) m.Contains($"{u}@example.com"))
            Assert.Contains($"Subject: Referto di MARIO ROSSI{u}", mail)
            ' The S.C. report gets no notice e-mail.
            Assert.DoesNotContain(ReceivedMails(), Function(m) m.Contains($"{u}.sc@example.com"))
        Finally
            [Stop](dir)
        End Try
    End Sub

    <Fact>
    Public Sub EmailSendsProtectedReportsAttachedAndSkipsTheOthers()
        Dim u = Unique(), dir = NewFolder()
        Dim verdi = dir & $"VERDI{u}_LUCA_VRDLCU70C03H501Z_17-03-2024_A125__{u}.verdi@example.com_3331112223.pdf"
        Dim neri = dir & $"NERI{u}_ANNA_NRENNA80A41H501Y_18-03-2024_A126__{u}.neri@example.com_3330000000.pdf"
        ' One report is password-protected and one is not; only the protected one may be sent.
        MakePdf(verdi, "Referto protetto") : Protect(verdi)
        MakePdf(neri, "Referto senza password")
        EnsureSmtp()
        Try
            ' DeleteAfterEmail removes each report once it has been mailed.
            Dim frm = Start(ServerSettings(dir, "<DeleteAfterEmail>true</DeleteAfterEmail>",
                                          $"<SmtpTimeout>30000</SmtpTimeout><EmailCC>segreteria.{u}@example.com</EmailCC><EmailCCN>archivio.{u}@example.com</EmailCCN>" &
                                          "<EmailObject2>Referto di §N&amp;C</EmailObject2><EmailBody2>In allegato il referto di §N&amp;C.</EmailBody2>"), {"/decmail"})
            frm.TabFiles.SelectedTab = frm.Upload
            frm.btnAddReady.PerformClick()

            Dim msgs = Answer(Sub() frm.CmdEmail2.PerformClick(), "Yes", "OK", "OK")
            ' Both sides are sorted, so the order in which the message boxes appeared doesn't
            ' matter.
            Assert.Equal({"Confermare l'invio delle email con Referto in allegato?", $"Referto NON PROTETTO da password per: NERI{u} ANNA", "Processo terminato."}.OrderBy(Function(s) s), msgs.OrderBy(Function(s) s))

            Dim mail = ReceivedMails().Single(Function(m) m.Contains($"{u}.verdi@example.com"))
            Assert.Contains($"Subject: Referto di LUCA VERDI{u}", mail)
            Assert.Contains($"Cc: segreteria.{u}@example.com", mail)
            ' The blind-copy address is only an envelope recipient, so it is looked for after the
            ' X-RcptTo: line of the received mail.
            Assert.Contains($"archivio.{u}@example.com", mail.Substring(mail.IndexOf("X-RcptTo:")))
            ' The attachment goes out under a fixed name, not the report's file name.
            Assert.Contains("Referto_Analisi.pdf", mail)
            Assert.DoesNotContain(ReceivedMails(), Function(m) m.Contains($"{u}.neri@example.com"))
            ' Only the unprotected report stays, because it was not sent.
            Assert.Equal({neri}, Directory.GetFiles(dir, "*.pdf"))
        Finally
            [Stop](dir)
        End Try
    End Sub

    <Fact>
    Public Sub ActionButtonUploadsTheFilesChosenFromAnotherFolder()
        Dim dir = NewFolder(), other = NewFolder()
        ' A file already in upload form, so the action button only has to send it.
        Dim name = $"RSSMRA80A01H501U_15-03-2024_A{Unique()}_--_ROSSI_MARIO.enc"
        File.WriteAllBytes(other & name, {1, 2, 3, 4, 5})
        EnsureFtp()
        Directory.CreateDirectory(Path.Combine(FtpRoot, "Referti/2024"))
        Try
            Dim frm = Start(ServerSettings(dir), {"/decweb"})
            ' The path answers the file dialog that btnAddFile opens.
            Answer(Sub() Click(frm.btnAddFile), other & name)
            ' UntilCompleted runs the action and waits for the background worker to finish,
            ' returning its messages.
            Assert.Equal({"Finish!"}, UntilCompleted(frm.bWorker, Sub() Click(frm.btnAction)))
            Assert.Equal("File caricato!", frm.lstCollection.Items(0).SubItems(2).Text)
            Assert.Equal({1, 2, 3, 4, 5}, File.ReadAllBytes(Path.Combine(FtpRoot, "Referti/2024", name)))
        Finally
            [Stop](dir)
            Directory.Delete(other, True)
            ' The uploaded file is removed from the shared FTP root so later tests don't see it.
            File.Delete(Path.Combine(FtpRoot, "Referti/2024", name))
        End Try
    End Sub

    ' RefertiWeb.xml pointing the program at the report folder, the local FTP server (the server
    ' name carries the port, as the program joins it into ftp:// URLs) and the local SMTP server.
    Private Shared Function ServerSettings(dir As String, Optional ftp As String = "", Optional email As String = "") As String
        ' The password is stored in the settings file as the program's own encryption of it.
        Dim pw = FtpUpload.My.MyProject.Forms.MainForm.EncryptData(FtpPassword)
        Return WriteSettings(dir, $"<ServerName>ftp://127.0.0.1:{FtpPort}</ServerName><Username>{FtpUser}</Username><Password>{pw}</Password>" & ftp,
                             $"<Email><EmailEnabled>true</EmailEnabled><SmtpServer>127.0.0.1</SmtpServer><SmtpPort>{SmtpPort}</SmtpPort>" &
                             $"<EmailSender>laboratorio@example.com</EmailSender>{email}</Email>")
    End Function

    Private Shared Function Rows(frm As FtpUpload.MainForm) As String()
        ' Sorted, so the assertions don't depend on the list's own order.
        Return frm.lstCollection.Items.Cast(Of ListViewItem).Select(Function(i) i.Text & "|" & i.SubItems(8).Text).OrderBy(Function(s) s).ToArray()
    End Function

    Private Shared Sub Protect(pdf As String)
        Dim plain = File.ReadAllBytes(pdf)
        Using fs As New FileStream(pdf, FileMode.Create)
            ' User password "pw", no owner password, 128-bit strength, printing allowed; the
            ' source bytes are read first because the same file is rewritten.
            PdfEncryptor.Encrypt(New PdfReader(plain), fs, True, "pw", "", PdfWriter.ALLOW_PRINTING)
        End Using
    End Sub

    Private Shared Function Unique() As String
        ' Six hex characters of a new GUID, upper-cased.
        Return Guid.NewGuid().ToString("N").Substring(0, 6).ToUpper()
    End Function
End Class
