Imports System.IO
Imports System.Reflection
Imports iTextSharp.text.pdf
Imports TortaRix

' The forms share module values and Mono's certificate store; the project runs one test at a time.
Public Class LabFormsTests
    ''' <summary>
    ''' Report names hold the patient's fields separated by underscores. A has an e-mail address. B
    ''' has SC and an empty field, which the upload test fills with an address.
    ''' </summary>
    Private Const A As String = "ROSSI_MARIO_RSSMRA80A01H501U_15-03-2024_A123__mario.rossi@example.com_3331234567.pdf"
    Private Const B As String = "BIANCHI_ANNA_BNCNNA75B41F205X_16-03-2024_A124_SC__3339876543.pdf"
    ''' <summary>
    ''' The message a feature shows while its flag (fDecPdf, fDecWeb, fDecMail or fGosanital) is
    ''' False.
    ''' </summary>
    Private Const NotEnabled As String = "Funzione non abilitata ... contattare GalreTix!"
    ''' <summary>
    ''' Lazy creates the signing certificate once per run, on first use, with a random suffix. Its
    ''' name goes into CNS/CName and must appear in the signature text.
    ''' </summary>
    Private Shared ReadOnly CnsName As New Lazy(Of String)(Function() AddCertificate("Lab Firma " & Guid.NewGuid().ToString("N").Substring(0, 8)))

    ' A report folder (with Allegati/allegato.pdf) and its RefertiWeb.xml; the form, as a host
    ' creates and shows it.
    Private Shared Function NewLab(extra As String, ParamArray reports() As String) As FrmLABFtpEmail
        ' The trailing slash matters because paths are built by concatenation, such as dir & r.
        Dim dir = Path.Combine(Path.GetTempPath(), "lab-" & Guid.NewGuid().ToString("N")) & "/"
        Directory.CreateDirectory(dir & "Allegati")
        MakePdf(dir & "Allegati/allegato.pdf", "Allegato")
        For Each r In reports
            MakePdf(dir & r, r)
        Next
        ' Points FTP at the local server and sets the report and attachment folders, the _F signed
        ' suffix and the VAT number used in GoSanital names. The extra text lands inside Settings,
        ' so a test can add an Email section or another Ftp element.
        File.WriteAllText(dir & "RefertiWeb.xml", $"<Settings><Ftp><ServerName>ftp://127.0.0.1:{FtpPort}</ServerName><Username>{FtpUser}</Username>" &
            $"<PdfPath>{dir}</PdfPath><PathAllegati>{dir}Allegati/</PathAllegati><SignedString>_F</SignedString><UploadSigned>false</UploadSigned>" &
            $"<DigitalSign>true</DigitalSign><PartIVA>01234567890</PartIVA></Ftp><CNS><CName>{CnsName.Value}</CName><FlagText>true</FlagText>" &
            $"<SignText>Firmato digitalmente da </SignText></CNS>{extra}</Settings>")
        ' IniFileName is set before Show. By the time NewLab returns, PdfPath and PathAllegati
        ' come from this file.
        Dim frm As New FrmLABFtpEmail With {.IniFileName = dir & "RefertiWeb.xml"}
        frm.Show()
        ' The password is set after Show, so it is the value the form holds once its settings are
        ' loaded.
        frm.FtpPassword = FtpPassword
        Return frm
    End Function

    Private Shared Sub Done(frm As FrmLABFtpEmail)
        ' Disposing the FrmPDF viewers that double clicks opened keeps them out of
        ' Application.OpenForms for later tests. The folder is then removed with whatever files
        ' the test left behind.
        For Each f In Application.OpenForms.OfType(Of FrmPDF).ToList()
            f.Dispose()
        Next
        frm.Close()
        Directory.Delete(frm.PdfPath, True)
    End Sub

    Private Shared Function IsProtected(file As String) As Boolean
        Try
            ' Opening without a password throws BadPasswordException only for a protected file.
            ' Any other error propagates.
            Call New PdfReader(file).Close()
            Return False
        Catch ex As BadPasswordException
            Return True
        End Try
    End Function

    ' The text of the first page's content, after checking the file's one signature.
    Private Shared Function SignedText(file As String, password As String) As String
        ' The password goes in as ASCII bytes; an empty string opens an unprotected report.
        Dim reader As New PdfReader(file, Text.Encoding.ASCII.GetBytes(password))
        Dim names = reader.AcroFields.GetSignatureNames()
        Assert.Equal(1, names.Count)
        Assert.True(reader.AcroFields.VerifySignature(names(0)).Verify())
        ' The first page's content stream is decoded as Windows-1252, so the plain signature text
        ' can be searched as a string.
        Return Text.Encoding.GetEncoding(1252).GetString(reader.GetPageContent(1))
    End Function

    Private Shared Sub Pick(lst As ListView, name As String)
        lst.SelectedItems.Clear()
        ' Subitem 9 holds the file name. The selection is cleared first, so menu items and double
        ' clicks act on exactly one report.
        lst.Items.Cast(Of ListViewItem).First(Function(i) i.SubItems(9).Text = name).Selected = True
    End Sub

    Private Shared Sub DoubleClick(lst As ListView, name As String)
        Pick(lst, name)
        Click(lst, "OnDoubleClick")
    End Sub


    <Fact>
    Public Sub LabFormProtectsAndSignsTheCheckedReports()
        Dim frm = NewLab("", A, B)
        Dim dir = frm.PdfPath
        Try
            Assert.Equal(2, frm.LstPDF.Items.Count)
            ' With fDecPdf still False, both buttons show only the disabled message.
            Assert.Equal({NotEnabled}, Answer(Sub() frm.CmdSign.PerformClick(), "OK"))
            Assert.Equal({NotEnabled}, Answer(Sub() frm.CmdPassword.PerformClick(), "OK"))
            frm.fDecPdf = True
            frm.btnChkAll.PerformClick()
            Assert.True(frm.LstPDF.Items.Cast(Of ListViewItem).All(Function(i) i.Checked))
            frm.btnUnchkAll.PerformClick()
            ' With every box unchecked, signing only asks for files to be chosen.
            Assert.Equal({"Selezionare i files da firmare ... "}, Answer(Sub() frm.CmdSign.PerformClick(), "OK"))

            frm.LstPDF.Items.Cast(Of ListViewItem).First(Function(i) i.SubItems(9).Text = A).Checked = True
            ' Yes confirms and OK closes the result. CreatePdfPassword derives the password from
            ' the name, so calling it afterwards gives the same password.
            Answer(Sub() frm.CmdPassword.PerformClick(), "Yes", "OK")
            Dim pw = frm.CreatePdfPassword(A)
            Assert.True(IsProtected(dir & A))

            frm.btnChkAll.PerformClick()
            ' One confirmation covers all the checked reports.
            Assert.Single(Answer(Sub() frm.CmdSign.PerformClick(), "Yes"))
            ' Signing replaces each report with a copy named with the _F suffix before .pdf.
            Assert.False(File.Exists(dir & A) OrElse File.Exists(dir & B))
            ' the protected report stays protected; both carry the signature text
            Assert.True(IsProtected(dir & A.Replace(".pdf", "_F.pdf")))
            ' The signed copy of A still opens with the password derived from A's name.
            Assert.Contains("Firmato digitalmente da " & CnsName.Value, SignedText(dir & A.Replace(".pdf", "_F.pdf"), pw))
            Assert.Contains("Firmato digitalmente da " & CnsName.Value, SignedText(dir & B.Replace(".pdf", "_F.pdf"), ""))
        Finally
            Done(frm)
        End Try
    End Sub

    <Fact>
    Public Sub LabFormContextMenuWorksOnTheSelectedReport()
        Dim frm = NewLab("", A, B)
        Dim dir = frm.PdfPath
        Try
            Pick(frm.LstPDF, A)
            Assert.Equal({NotEnabled}, Answer(Sub() frm.ProteggiRefertoConPaswordToolStripMenuItem.PerformClick(), "OK"))
            frm.fDecPdf = True
            ' The second message carries the new password.
            Dim shown = Answer(Sub() frm.ProteggiRefertoConPaswordToolStripMenuItem.PerformClick(), "OK", "OK")
            Assert.Equal("Il documento è ora protetto dalla Password: " & frm.CreatePdfPassword(A.Replace(".pdf", "")), shown(1))
            Assert.True(IsProtected(dir & A))
            ' a wrong current password changes nothing
            Assert.Equal("Errore inaspettato ... verificare correttezza password ...", Answer(Sub() frm.ProteggiRefertoConPaswordToolStripMenuItem.PerformClick(), "Yes", "sbagliata", "nuova", "OK").Last())
            Assert.Equal(1, New PdfReader(dir & A, Text.Encoding.ASCII.GetBytes(frm.CreatePdfPassword(A.Replace(".pdf", "")))).NumberOfPages)
            ' A protected report refuses an attachment.
            Assert.Equal({"Pdf protetto da Password ... non modificabile!"}, Answer(Sub() frm.AggiungiAllegatoPDFToolStripMenuItem.PerformClick(), "OK"))

            Pick(frm.LstPDF, B)
            ' The first reply is the chosen attachment path. The result replaces B under the _+1
            ' name and has B's page plus the attachment's page.
            Answer(Sub() frm.AggiungiAllegatoPDFToolStripMenuItem.PerformClick(), frm.PathAllegati & "allegato.pdf", "Yes", "OK")
            Assert.False(File.Exists(dir & B))
            Assert.Equal(2, New PdfReader(dir & B.Replace(".pdf", "_+1.pdf")).NumberOfPages)

            Pick(frm.LstPDF, A)
            Assert.Equal(dir & A, OpenedByReader(dir, Sub() frm.ApriConPDFReaderToolStripMenuItem.PerformClick()))
            ' Deleting removes both the file and its list row, leaving only B's _+1 report.
            Answer(Sub() frm.EliminaToolStripMenuItem.PerformClick(), "Yes")
            Assert.False(File.Exists(dir & A))
            Assert.Equal({B.Replace(".pdf", "_+1.pdf")}, frm.LstPDF.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(9).Text))
        Finally
            Done(frm)
        End Try
    End Sub

    <Fact>
    Public Sub LabFormUploadsAndMailsTheProcessedReports()
        EnsureFtp()
        EnsureSmtp()
        Dim id = Guid.NewGuid().ToString("N").Substring(0, 8)
        ' The id goes into addresses, subjects and FTP names, so this run's mails and files are
        ' told apart. b1 gets an address in its empty e-mail field.
        Dim a1 = A.Replace("mario.rossi@", "mario.rossi." & id & "@"), b1 = B.Replace("_SC__", "_SC_anna." & id & "@example.com_")
        Dim frm = NewLab($"<Email><EmailEnabled>true</EmailEnabled><SmtpServer>127.0.0.1</SmtpServer><SmtpPort>{SmtpPort}</SmtpPort>" &
                         $"<EmailSender>lab@example.com</EmailSender><EmailObject>Notifica {id}</EmailObject><EmailBody>Referto pronto</EmailBody>" &
                         $"<EmailObject2>Referto {id}</EmailObject2><EmailBody2>Referto allegato</EmailBody2></Email>", a1, b1)
        Dim dir = frm.PdfPath
        ' The encrypted upload name is built from the fiscal code, date, acceptance number, "--",
        ' surname and first name.
        Dim encName = $"RSSMRA80A01H501U_15-03-2024_A123_--_ROSSI_MARIO.enc"
        Try
            ' A password is assigned to a1, and btnAddReady then lists both reports.
            frm.PasswordAssign(dir & a1, "", frm.CreatePdfPassword(a1))
            frm.TabFiles.SelectedTab = frm.Upload
            frm.btnAddReady.PerformClick()
            Assert.Equal(2, frm.lstCollection.Items.Count)
            Assert.Equal({NotEnabled}, Answer(Sub() frm.btnUpload.PerformClick(), "OK"))
            Assert.Equal({NotEnabled}, Answer(Sub() frm.CmdEmail2.PerformClick(), "OK"))
            frm.fGosanital = True
            frm.fDecWeb = True
            frm.fDecMail = True

            ' encrypted, under the year's folder, with a notification to each patient
            Directory.CreateDirectory(Path.Combine(FtpRoot, "Referti/2024"))
            ' Removes any leftover from an earlier run, so the byte comparison sees this upload.
            File.Delete(Path.Combine(FtpRoot, "Referti/2024", encName))
            Dim shown = Answer(Sub() frm.btnUpload.PerformClick(), "Yes", "OK")
            Assert.Equal("Upload di 2 File(s) terminato con successo! ", shown.Last())
            Dim enc = File.ReadAllBytes(Path.Combine(FtpRoot, "Referti/2024", encName))
            Assert.Equal(File.ReadAllBytes(dir & a1.Replace(".pdf", ".enc")), enc)
            ' The upload equals the .enc file written beside the report, and its first 8 bytes
            ' differ from the PDF's: the content was transformed, not copied.
            Assert.NotEqual(File.ReadAllBytes(dir & a1).Take(8), enc.Take(8))
            ' One notification per patient, matched by this run's subject.
            Assert.Equal(2, ReceivedMails().Where(Function(m) m.Contains("Subject: Notifica " & id)).Count())

            ' GoSanital: the report itself under its plain name
            frm.goSanital = True
            frm.ChkEmail.Checked = False
            Answer(Sub() frm.btnUpload.PerformClick(), "Yes", "OK")
            ' The GoSanital name is first name, surname, fiscal code, address, REFERTOMEDICO and
            ' PartIVA, and it holds the plain report's bytes.
            Assert.Equal(File.ReadAllBytes(dir & b1), File.ReadAllBytes(Path.Combine(FtpRoot, $"ANNA_BIANCHI_BNCNNA75B41F205X_anna.{id}@example.com_REFERTOMEDICO_01234567890.pdf")))

            ' only the protected report goes out, attached; it then leaves the folder
            shown = Answer(Sub() frm.CmdEmail2.PerformClick(), "Yes", "OK", "OK")
            Assert.Contains("Referto NON PROTETTO da password per: BIANCHI ANNA", shown)
            Dim mails = ReceivedMails().Where(Function(m) m.Contains("Subject: Referto " & id)).ToList()
            Assert.Single(mails)
            Assert.Contains("mario.rossi." & id & "@example.com", mails(0))
            Assert.Contains("Referto_Analisi.pdf", mails(0))
            ' The mailed report leaves the folder; the unmailed one stays.
            Assert.False(File.Exists(dir & a1))
            Assert.True(File.Exists(dir & b1))
        Finally
            Done(frm)
            ' Also removes the GoSanital upload, whose name contains the id.
            Array.ForEach(Directory.GetFiles(FtpRoot, "*" & id & "*"), AddressOf File.Delete)
        End Try
    End Sub

    <Fact>
    Public Sub LabFormDeletesOnlyTheReportsItUploaded()
        EnsureFtp()
        Dim signed = "VERDI_LUCA_VRDLCU70C03H501Z_17-03-2024_A125__luca@example.com_3331112223_F.pdf"
        ' The extra Ftp element turns on UploadSigned and DeleteFiles, and the prompts below show
        ' the form acting on them.
        Dim frm = NewLab("<Ftp><UploadSigned>true</UploadSigned><DeleteFiles>true</DeleteFiles></Ftp>", signed, B)
        Dim dir = frm.PdfPath
        Try
            frm.fGosanital = True
            frm.fDecWeb = True
            ' an unsigned report is listed once protected, and not uploaded
            frm.PasswordAssign(dir & B, "", frm.CreatePdfPassword(B))
            frm.TabFiles.SelectedTab = frm.Upload
            frm.btnAddReady.PerformClick()
            Assert.Equal(2, frm.lstCollection.Items.Count)
            Directory.CreateDirectory(Path.Combine(FtpRoot, "Referti/2024"))
            ' The replies are Yes to upload, Yes to delete the uploaded files, and OK.
            Dim shown = Answer(Sub() frm.btnUpload.PerformClick(), "Yes", "Yes", "OK")
            Assert.StartsWith("Upload di 1 File(s) terminato con successo! ... procedere con la cancellazione", shown(1))
            Assert.True(File.Exists(Path.Combine(FtpRoot, "Referti/2024/VRDLCU70C03H501Z_17-03-2024_A125_--_VERDI_LUCA.enc")))
            ' Only B remains: it was listed but not uploaded, and the uploaded signed report was
            ' deleted.
            Assert.Equal({dir & B}, Directory.GetFiles(dir, "*.pdf"))

            ' a report that cannot be encrypted (its acceptance number makes a key of the wrong size) is an error
            Dim odd = "NERI_ANNA_NRENNA80A41H501Y_18-03-2024_A1260__anna@example.com_3330000000_F.pdf"
            MakePdf(dir & odd, odd)
            frm.btnAddReady.PerformClick()
            shown = Answer(Sub() frm.btnUpload.PerformClick(), "Yes", "OK")
            Assert.StartsWith("Upload di 1 File(s) terminato con errori!", shown.Last())
            ' A report whose upload failed stays in the folder.
            Assert.True(File.Exists(dir & odd))
        Finally
            Done(frm)
            File.Delete(Path.Combine(FtpRoot, "Referti/2024/VRDLCU70C03H501Z_17-03-2024_A125_--_VERDI_LUCA.enc"))
        End Try
    End Sub

    <Fact>
    Public Sub LabFormActionButtonUploadsTheFilesChosenFromAnotherFolder()
        EnsureFtp()
        Dim frm = NewLab("")
        ' A random acceptance number keeps repeated runs from colliding in the FTP folder. The
        ' file lands under the 2024 folder, which matches its date.
        Dim name = $"RSSMRA80A01H501U_15-03-2024_L{Guid.NewGuid().ToString("N").Substring(0, 6)}_--_ROSSI_MARIO.enc"
        File.WriteAllBytes(frm.PdfPath & name, {1, 2, 3})
        Directory.CreateDirectory(Path.Combine(FtpRoot, "Referti/2024"))
        Try
            ' The reply to btnAddFile is the path given to its file chooser.
            Answer(Sub() Click(frm.btnAddFile), frm.PdfPath & name)
            ' UntilCompleted waits for bWorker to finish, and "Finish!" is the only message shown.
            Assert.Equal({"Finish!"}, UntilCompleted(frm.bWorker, Sub() Click(frm.btnAction)))
            Assert.Equal("File caricato!", frm.lstCollection.Items(0).SubItems(2).Text)
            Assert.Equal({1, 2, 3}, File.ReadAllBytes(Path.Combine(FtpRoot, "Referti/2024", name)))
        Finally
            Done(frm)
            File.Delete(Path.Combine(FtpRoot, "Referti/2024", name))
        End Try
    End Sub

    <Fact>
    Public Sub SettingsDialogSavesWhereTheFormReadsThem()
        Dim frm = NewLab("")
        Try
            Dim before = ""
            Answer(Sub() frm.btnSettings.PerformClick(),
                   New Action(Of Form)(Sub(f)
                                           Dim s = CType(f, FrmLABFtpEmailSettings)
                                           before = s.txtFTPServer.Text
                                           s.txtFTPServer.Text = "ftp://127.0.0.1:2122"
                                           s.txtFTPPassword.Text = "nuova-pw"
                                           s.btnOk.PerformClick()
                                       End Sub))
            ' The dialog opens showing the server read from RefertiWeb.xml.
            Assert.Equal($"ftp://127.0.0.1:{FtpPort}", before)
            Assert.Equal("ftp://127.0.0.1:2122", frm.txtFTPServer.Text)
            Dim xml = XElement.Load(frm.IniFileName)
            Assert.Equal("ftp://127.0.0.1:2122", xml.<Ftp>.<ServerName>.Value)
            Assert.Equal("_F", xml.<Ftp>.<SignedString>.Value)
            ' The password is not stored as typed, while the form keeps the typed value in
            ' FtpPassword.
            Assert.NotEqual("nuova-pw", xml.<Ftp>.<Password>.Value)
            Assert.Equal("nuova-pw", frm.FtpPassword)
            Assert.Equal(CnsName.Value, frm.CName)
            ' after Cancel the form answers and the dialog opens again
            Answer(Sub() frm.btnSettings.PerformClick(), New Action(Of Form)(Sub(f) CType(f, FrmLABFtpEmailSettings).btnCancel.PerformClick()))
            ' After Cancel the form is enabled again, and the next click shows the settings dialog
            ' once more, listed by its type name.
            Assert.True(frm.Enabled)
            Assert.Equal({"FrmLABFtpEmailSettings"}, Answer(Sub() frm.btnSettings.PerformClick()))
        Finally
            Done(frm)
        End Try
    End Sub

    <Fact>
    Public Sub PdfViewerSignsProtectsAndAttaches()
        Dim host As New Global.TortaRix.TortaRix() With {.PDF_PasswordEnabled = True}
        Dim frm = NewLab("", A, B)
        Dim dir = frm.PdfPath, cwd = Environment.CurrentDirectory
        Try
            ' The double click opens a FrmPDF viewer, which is the last one in OpenForms.
            DoubleClick(frm.LstPDF, A)
            Dim pdf = Application.OpenForms.OfType(Of FrmPDF).Last()
            Dim pw = frm.CreatePdfPassword(A.Replace(".pdf", ""))
            ' the host's working directory is one the program cannot write to
            Environment.CurrentDirectory = "/proc"
            Answer(Sub() pdf.btnPw.PerformClick(), "OK", "OK")
            Environment.CurrentDirectory = cwd
            Assert.True(IsProtected(dir & A))
            ' a wrong current password changes nothing
            Assert.Equal("Errore inaspettato ... verificare correttezza password ...", Answer(Sub() pdf.btnPw.PerformClick(), "Yes", "sbagliata", "nuova", "OK").Last())
            ' Yes confirms signing, and pw answers the request for the current password.
            Dim shown = Answer(Sub() pdf.btnSign.PerformClick(), "Yes", pw)
            Assert.Equal({"Conferma apposizione firma digitale?", "Digitare l'attuale Password di protezione"}, shown)
            Dim signed = dir & A.Replace(".pdf", "_F.pdf")
            ' The viewer's Text becomes the path of the file it shows, which is now the protected
            ' signed copy.
            Assert.True(File.Exists(pdf.Text) AndAlso File.Exists(signed) AndAlso IsProtected(signed))
            Assert.EndsWith(A.Replace(".pdf", "_F.pdf"), pdf.Text)
            Assert.Contains("Firmato digitalmente da " & CnsName.Value, SignedText(signed, pw))
            ' A signed report refuses a password, since adding one would break the signature.
            Assert.Equal({"Documento firmato .. l'aggiunta della password invaliderebbe la firma!!"}, Answer(Sub() pdf.btnPw.PerformClick(), "OK"))

            DoubleClick(frm.LstPDF, B)
            pdf = Application.OpenForms.OfType(Of FrmPDF).Last()
            Answer(Sub() pdf.btnAllega.PerformClick(), frm.PathAllegati & "allegato.pdf", "Yes", "OK")
            Assert.EndsWith(B.Replace(".pdf", "_+1.pdf"), pdf.Text)
            Assert.Equal(2, New PdfReader(dir & B.Replace(".pdf", "_+1.pdf")).NumberOfPages)
            ' the files are closed: the new report takes an attachment again
            Answer(Sub() pdf.btnAllega.PerformClick(), frm.PathAllegati & "allegato.pdf", "Yes", "OK")
            Assert.Equal(3, New PdfReader(dir & B.Replace(".pdf", "_+2.pdf")).NumberOfPages)
            pdf.btnEsc.PerformClick()
            ' Esc only hides the viewer, and Done disposes it.
            Assert.False(pdf.Visible)
        Finally
            Environment.CurrentDirectory = cwd
            Done(frm)
        End Try
    End Sub
End Class
