Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports iTextSharp.text.pdf

' The jobs of the tab "Elabora Referti", run from MainForm's own buttons, menu items and viewer.
<Collection("MainForm")>
Public Class ElaboraRefertiTests
    Private Const Rossi As String = "ROSSI_MARIO_RSSMRA80A01H501U_15-03-2024_A123__mario.rossi@example.com_§3331234567"
    Private Const Verdi As String = "VERDI_LUCA_VRDLCU70C10F205Z_17-03-2024_B201__luca.verdi@example.com_3471112223"
    Private Const Bianchi As String = "BIANCHI_ANNA_BNCNNA75B41F205X_16-03-2024_A124_SC_anna.b@example.com_3339876543"
    Private Const CertName As String = "Firma Prova CNS"
    ' The signer's card.
    Private Shared ReadOnly Store As New Lazy(Of String)(Function() AddCertificate(CertName))

    ''' <summary>
    ''' Loading shows each report's state in column 8: empty for a plain report, and "Pw " for one
    ''' protected with the password CreatePdfPassword derives from its name. A PDF whose name does
    ''' not follow the report pattern is still listed. Loading leaves the Upload tab's collection
    ''' empty.
    ''' </summary>
    <Fact>
    Public Sub LoadListsReportsWithTheirState()
        Dim dir = NewFolder(), frm = StartOn(dir, Rossi)
        Try
            MakeProtectedPdf(dir & Verdi & ".pdf", frm.CreatePdfPassword(Verdi))
            MakePdf(dir & "Documento.pdf", "Altro")
            frm.btnLoadPdf.PerformClick()
            Assert.Equal({"", "Pw ", ""}, {Row(frm, Rossi).SubItems(8).Text, Row(frm, Verdi).SubItems(8).Text, Row(frm, "Documento").SubItems(8).Text})
            ' Ten sub-items joined by nine bars: column 0 holds the name without ".pdf", column 9
            ' holds the file name, and the eight columns between them stay empty because the name
            ' has none of the report fields.
            Assert.Equal("Documento|||||||||Documento.pdf", String.Join("|", Row(frm, "Documento").SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text)))
            Assert.Empty(frm.lstCollection.Items)
        Finally
            [Stop](dir)
        End Try
    End Sub

    ''' <summary>
    ''' btnChkAll checks every loaded row and btnUnchkAll clears every check, so the counts go 2
    ''' then 0.
    ''' </summary>
    <Fact>
    Public Sub SelectAllAndNone()
        Dim dir = NewFolder(), frm = StartOn(dir, Rossi, Verdi)
        Try
            frm.btnChkAll.PerformClick()
            Assert.Equal(2, frm.LstPDF.CheckedItems.Count)
            frm.btnUnchkAll.PerformClick()
            Assert.Equal(0, frm.LstPDF.CheckedItems.Count)
        Finally
            [Stop](dir)
        End Try
    End Sub

    ''' <summary>
    ''' While signing is disabled, CmdSign stops at a single message. Once enabled, each checked
    ''' X.pdf is replaced by X-signed.pdf. A protected report keeps its password and gets the
    ''' signature text on page 1.
    ''' </summary>
    <Fact>
    Public Sub SignChecksStampsAndSignsKeepingPasswords()
        Dim dir = NewFolder(), frm = StartOn(dir, Rossi)
        Try
            Dim pw = frm.CreatePdfPassword(Verdi)
            MakeProtectedPdf(dir & Verdi & ".pdf", pw)
            frm.btnLoadPdf.PerformClick()
            frm.fDecPdf = False
            ' The list holding exactly one message shows that the click goes no further than that
            ' message.
            Assert.Equal({"Funzione non abilitata ... contattare Esempio Software!"}, Answer(AddressOf frm.CmdSign.PerformClick))
            UseCertificate(frm)
            frm.btnChkAll.PerformClick()
            ' "Yes" answers the confirmation. The last message then asks whether to go on to
            ' Upload or Email.
            Assert.Equal("Elaborazione completata! ... proseguire con l'Upload/Email?", Answer(AddressOf frm.CmdSign.PerformClick, "Yes").Last())
            Assert.Equal({"Firmato", "Firmato"}, frm.LstPDF.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(8).Text))
            ' Both originals must be gone once their signed copies exist.
            Assert.False(File.Exists(dir & Rossi & ".pdf") Or File.Exists(dir & Verdi & ".pdf"))
            AssertSigned(dir & Rossi & "-signed.pdf", "")
            AssertSigned(dir & Verdi & "-signed.pdf", pw)
            Assert.True(FtpUpload.MainForm.IsPasswordProtected(dir & Verdi & "-signed.pdf"))
            Assert.Contains("(Firmato da " & CertName & ")Tj", PageText(dir & Verdi & "-signed.pdf", pw, 1))
        Finally
            [Stop](dir)
        End Try
    End Sub

    ''' <summary>
    ''' When the derived password does not open the report, stamping the text fails. The row is
    ''' counted as an error and marked "Errore", no -signed file is written, and only the original
    ''' remains in the folder.
    ''' </summary>
    <Fact>
    Public Sub SignReportsAnErrorForAWrongPassword()
        Dim dir = NewFolder(), frm = StartOn(dir)
        Try
            MakeProtectedPdf(dir & Verdi & ".pdf", "altra")
            frm.btnLoadPdf.PerformClick()
            UseCertificate(frm)
            frm.btnChkAll.PerformClick()
            ' Skip(1) leaves out the first message, the one answered with "Yes".
            Assert.Equal({"Errore su apposizione testo di firma sul referto!", "1 Errore(i) durante la firma dei files"}, Answer(AddressOf frm.CmdSign.PerformClick, "Yes").Skip(1))
            Assert.Equal("Errore", Row(frm, Verdi).SubItems(8).Text)
            Assert.Equal({dir & Verdi & ".pdf"}, Directory.GetFiles(dir, "*.pdf"))
        Finally
            [Stop](dir)
        End Try
    End Sub

    ''' <summary>
    ''' AddTextSign reads codes at the start of the text. §FS sets the font size and §PY sets the y
    ''' position, with x staying 5. §CN becomes CName. The first call gives "7 Tf … 5 30 Tm". The
    ''' second call has no §PY and lands at y 5. It has no §CN either, and the name ends up right
    ''' after "Firmato: ".
    ''' </summary>
    <Fact>
    Public Sub SignatureTextFollowsItsCodes()
        Dim dir = NewFolder(), frm = StartOn(dir, Rossi, Verdi)
        Try
            frm.CName = CertName
            Assert.True(frm.AddTextSign(dir & Rossi & ".pdf", "", "§FS7§PY30Referto firmato da §CN il 01/04"))
            Assert.Matches("7 Tf\s+1 0 0 1 5 30 Tm\s+\(Referto firmato da " & CertName & " il 01/04\)Tj", PageText(dir & Rossi & ".pdf", "", 1))
            Assert.True(frm.AddTextSign(dir & Verdi & ".pdf", "", "§FS8Firmato: "))
            Assert.Matches("8 Tf\s+1 0 0 1 5 5 Tm\s+\(Firmato: " & CertName & "\)Tj", PageText(dir & Verdi & ".pdf", "", 1))
        Finally
            [Stop](dir)
        End Try
    End Sub

    ''' <summary>
    ''' CmdPassword protects each checked plain report with its derived password and shows "Ok &gt;
    ''' " plus that password. A report that is already protected is left alone as "Già Protetto".
    ''' Opening the protected report without a password then throws BadPasswordException.
    ''' </summary>
    <Fact>
    Public Sub PasswordProtectsCheckedReports()
        Dim dir = NewFolder(), frm = StartOn(dir, Rossi)
        Try
            MakeProtectedPdf(dir & Verdi & ".pdf", "altra")
            frm.btnLoadPdf.PerformClick()
            frm.btnChkAll.PerformClick()
            Assert.Equal("Processo terminato.", Answer(AddressOf frm.CmdPassword.PerformClick, "Yes").Last())
            Dim pw = frm.CreatePdfPassword(Rossi & ".pdf")
            Assert.Equal({"Ok > " & pw, "Già Protetto"}, {Row(frm, Rossi).SubItems(8).Text, Row(frm, Verdi).SubItems(8).Text})
            Assert.Throws(Of BadPasswordException)(Function() New PdfReader(dir & Rossi & ".pdf"))
            Assert.Contains("(Referto)Tj", PageText(dir & Rossi & ".pdf", pw, 1))
        Finally
            [Stop](dir)
        End Try
    End Sub

    ''' <summary>
    ''' On an unprotected report the menu item protects it with the derived password. On a protected
    ''' one, "Yes" leads to a prompt for the current password and then one for the new password. An
    ''' empty new password followed by "Yes" removes the protection.
    ''' </summary>
    <Fact>
    Public Sub ContextMenuPasswordProtectsChangesAndRemoves()
        Dim dir = NewFolder(), frm = StartOn(dir, Rossi)
        Try
            Dim file = dir & Rossi & ".pdf", pw = frm.CreatePdfPassword(Rossi)
            Row(frm, Rossi).Selected = True
            MenuClick(frm, frm.ProteggiRefertoConPaswordToolStripMenuItem, "OK", "OK")
            Assert.Contains("(Referto)Tj", PageText(file, pw, 1))
            Assert.True(FtpUpload.MainForm.IsPasswordProtected(file))
            ' The second answer stands for the current password. "OK" succeeds here, where the
            ' file carries the derived password, whereas "sbagliata" below fails and leaves the
            ' "nuova1" password in place.
            MenuClick(frm, frm.ProteggiRefertoConPaswordToolStripMenuItem, "Yes", "OK", "nuova1", "OK")
            Assert.Contains("(Referto)Tj", PageText(file, "nuova1", 1))
            ' a wrong current password changes nothing, and the file is free for the next try
            Assert.Equal("Errore inaspettato ... verificare correttezza password ...", MenuClick(frm, frm.ProteggiRefertoConPaswordToolStripMenuItem, "Yes", "sbagliata", "nuova2", "OK").Last())
            Assert.Contains("(Referto)Tj", PageText(file, "nuova1", 1))
            MenuClick(frm, frm.ProteggiRefertoConPaswordToolStripMenuItem, "Yes", "nuova1", "", "Yes")
            Assert.False(FtpUpload.MainForm.IsPasswordProtected(file))
        Finally
            [Stop](dir)
        End Try
    End Sub

    ''' <summary>
    ''' The selected attachments are appended after the report's pages, and the report is renamed
    ''' with "_+N". Rossi plus two attachments gives Rossi_+2 with 3 pages. Attaching one more gives
    ''' Rossi_+3 with 4 pages, so N counts every attachment added so far and replaces the old
    ''' suffix. Signed reports are refused, and so are protected ones.
    ''' </summary>
    <Fact>
    Public Sub AttachmentsAreAppendedToTheReport()
        Dim dir = NewFolder(), att = NewFolder(), frm = StartOn(dir, Rossi, Verdi & "-signed")
        Try
            MakePdf(att & "a1.pdf", "Allegato 1")
            MakePdf(att & "a2.pdf", "Allegato 2")
            frm.PathAllegati = att
            Row(frm, Rossi).Selected = True
            ' The file dialog answer lists several paths, each in quotes and separated by a space,
            ' as a multiple selection.
            Assert.Equal("Elaborazione terminata!", MenuClick(frm, frm.AggiungiAllegatoPDFToolStripMenuItem, $"""{att}a1.pdf"" ""{att}a2.pdf""", "Yes").Last())
            Dim result = dir & Rossi & "_+2.pdf"
            Assert.False(File.Exists(dir & Rossi & ".pdf"))
            Assert.Equal({"(Referto)", "(Allegato 1)", "(Allegato 2)"}, {1, 2, 3}.Select(Function(p) Regex.Match(PageText(result, "", p), "\(.*\)").Value))
            ' the files are closed: the new report takes an attachment again
            Row(frm, Rossi & "_+2").Selected = True
            MenuClick(frm, frm.AggiungiAllegatoPDFToolStripMenuItem, $"""{att}a1.pdf""", "Yes")
            ' The suffix becomes "_+3" rather than "_+2_+1", and the page count confirms the
            ' fourth page was appended.
            Assert.Equal(4, New PdfReader(dir & Rossi & "_+3.pdf").NumberOfPages)
            Row(frm, Verdi & "-signed").Selected = True
            Assert.Equal({"Il referto risulta firmato digitalmente ... !!"}, MenuClick(frm, frm.AggiungiAllegatoPDFToolStripMenuItem))
            MakeProtectedPdf(dir & Verdi & ".pdf", "x")
            frm.btnLoadPdf.PerformClick()
            Row(frm, Verdi).Selected = True
            Assert.Equal({"Pdf protetto da Password ... non modificabile!"}, MenuClick(frm, frm.AggiungiAllegatoPDFToolStripMenuItem))
        Finally
            [Stop](dir)
            Directory.Delete(att, True)
        End Try
    End Sub

    ''' <summary>
    ''' Duplicate copies a checked report marked "SC" under the same name with that field emptied;
    ''' Rossi's has no mark and is not copied, so two reports give three files. The copy's column 5
    ''' is empty while its email and phone columns are kept.
    ''' </summary>
    <Fact>
    Public Sub DuplicateCopiesScReportsForPatients()
        Dim dir = NewFolder(), frm = StartOn(dir, Rossi, Bianchi)
        Try
            frm.btnChkAll.PerformClick()
            MenuClick(frm, frm.DuplicaMenuItem, "Yes")
            Assert.Equal(3, Directory.GetFiles(dir, "*.pdf").Length)
            Dim copy = Row(frm, Bianchi.Replace("_SC_", "__"))
            Assert.Equal({"", "anna.b@example.com", "3339876543"}, {copy.SubItems(5).Text, copy.SubItems(6).Text, copy.SubItems(7).Text})
        Finally
            [Stop](dir)
        End Try
    End Sub

    <Fact>
    Public Sub DeleteAndOpenWithPdfReader()
        Dim dir = NewFolder(), frm = StartOn(dir, Rossi, Verdi)
        Try
            Row(frm, Verdi).Selected = True
            ' Opening with the reader hands over the folder, a slash, and then the file name. It
            ' also puts the report's derived password on the clipboard.
            Assert.Equal(dir & "/" & Verdi & ".pdf", OpenedByReader(dir, Sub() MenuClick(frm, frm.ApriConPDFReaderToolStripMenuItem)))
            Assert.Equal(frm.CreatePdfPassword(Verdi), Clipboard.GetText())
            ' Delete asks exactly one confirmation. Answering "Yes" removes the file and then its
            ' row, leaving only Rossi's in column 9.
            Assert.StartsWith("Conferma eliminazione del file: ", MenuClick(frm, frm.EliminaToolStripMenuItem, "Yes").Single())
            Assert.False(File.Exists(dir & Verdi & ".pdf"))
            Assert.Equal({Rossi & ".pdf"}, frm.LstPDF.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(9).Text))
        Finally
            [Stop](dir)
        End Try
    End Sub

    ''' <summary>
    ''' With ChkView set, a double click opens FrmPdf on the report, with the title and the viewer's
    ''' src both set to its path, and copies its password to the clipboard. The viewer's buttons
    ''' attach, protect and sign the shown file, and each step moves the title and src to the new
    ''' file.
    ''' </summary>
    <Fact>
    Public Sub ViewerShowsTheReportAndItsButtonsWork()
        ' The viewer's paths start with txtPdfPath's text, which is why they are built from pdfs
        ' and not from dir.
        Dim dir = NewFolder(), att = NewFolder(), frm = StartOn(dir, Rossi), pdfs = frm.txtPdfPath.Text
        Try
            MakePdf(att & "a1.pdf", "Allegato 1")
            frm.PathAllegati = att
            UseCertificate(frm)
            frm.ChkView.Checked = True
            Row(frm, Rossi).Selected = True
            Click(frm.LstPDF, "OnDoubleClick")
            Dim viewer = FtpUpload.My.MyProject.Forms.FrmPdf
            Assert.True(viewer.Visible)
            Assert.Equal({pdfs & Rossi & ".pdf", pdfs & Rossi & ".pdf"}, {viewer.Text, viewer.PdfReader.src})
            Assert.False(viewer.lblClipboard.Visible)
            Assert.Equal(frm.CreatePdfPassword(Rossi), Clipboard.GetText())

            Answer(AddressOf viewer.btnAllega.PerformClick, $"""{att}a1.pdf""", "Yes")
            Dim attached = pdfs & Rossi & "_+1.pdf"
            Assert.Equal({attached, attached}, {viewer.Text, viewer.PdfReader.src})
            Answer(AddressOf viewer.btnPw.PerformClick, "OK", "OK")
            ' The password now comes from the renamed report "_+1", not from the original name.
            Dim pw = frm.CreatePdfPassword(Rossi & "_+1")
            Assert.True(FtpUpload.MainForm.IsPasswordProtected(attached))
            Answer(AddressOf viewer.btnSign.PerformClick, "Yes", "OK")
            Assert.Equal(pdfs & Rossi & "_+1-signed.pdf", viewer.Text)
            AssertSigned(viewer.Text, pw)
            Assert.Equal({"(Referto)", "(Allegato 1)"}, {1, 2}.Select(Function(p) Regex.Match(PageText(viewer.Text, pw, p), "\((R|A).*?\)").Value))
            viewer.btnEsc.PerformClick()
            Assert.False(viewer.Visible)
            ' After Esc hides the viewer, the list shows the signed file with the combined state
            ' "Pw / Firmato".
            Assert.Equal("Pw / Firmato", Row(frm, Rossi & "_+1-signed").SubItems(8).Text)

            frm.TabFiles.SelectedTab = frm.Upload
            ' btnAddReady fills lstCollection. Opening its first item from the Upload tab shows
            ' the signed file with lblClipboard visible, whereas it stayed hidden when the viewer
            ' was opened from LstPDF.
            frm.btnAddReady.PerformClick()
            frm.lstCollection.Items(0).Selected = True
            Click(frm.lstCollection, "OnDoubleClick")
            Assert.True(viewer.Visible And viewer.lblClipboard.Visible)
            Assert.Equal(pdfs & Rossi & "_+1-signed.pdf", viewer.Text)
        Finally
            [Stop](dir)
            Directory.Delete(att, True)
        End Try
    End Sub

    ' MainForm started with the switches on a folder holding the given reports.
    Private Shared Function StartOn(dir As String, ParamArray reports As String()) As FtpUpload.MainForm
        ' Each report is a one-page PDF with the text "Referto", which the tests find in the page
        ' content as "(Referto)Tj".
        For Each r In reports
            MakePdf(dir & r & ".pdf", "Referto")
        Next
        Return Start(WriteSettings(dir), {"/decpdf", "/decweb", "/decmail"})
    End Function

    Private Shared Function Row(frm As FtpUpload.MainForm, name As String) As ListViewItem
        ' Rows are matched on the file name in column 9. SingleOrDefault gives Nothing when no row
        ' matches, so a missing row fails at the caller's SubItems access, and two rows with the
        ' same name throw.
        Return frm.LstPDF.Items.Cast(Of ListViewItem).SingleOrDefault(Function(i) IO.Path.GetFileName(i.SubItems(9).Text) = name & ".pdf")
    End Function

    ' The user's right click on the list, then a click on the item.
    Private Shared Function MenuClick(frm As FtpUpload.MainForm, item As ToolStripMenuItem, ParamArray answers As String()) As List(Of String)
        frm.ContextMenuStrip1.Show(frm.LstPDF, New Drawing.Point(10, 10))
        frm.ContextMenuStrip1.Close()
        Return Answer(AddressOf item.PerformClick, answers)
    End Function

    ''' <summary>
    ''' The plain source is written beside the target and encrypted into it with pw as the user
    ''' password and printing allowed. The source is then deleted so that only the protected file
    ''' stays in the folder.
    ''' </summary>
    Private Shared Sub MakeProtectedPdf(file As String, pw As String)
        MakePdf(file & ".src", "Referto")
        Using fs As New FileStream(file, FileMode.Create)
            PdfEncryptor.Encrypt(New PdfReader(file & ".src"), fs, True, pw, "", PdfWriter.ALLOW_PRINTING)
        End Using
        IO.File.Delete(file & ".src")
    End Sub

    ''' <summary>
    ''' The password goes in as ASCII bytes, and an empty string opens an unprotected file. The
    ''' page's content stream is decoded as code page 1252, so tests can match operators such as
    ''' "Tf", "Tm" and "(…)Tj" as text.
    ''' </summary>
    Private Shared Function PageText(file As String, pw As String, page As Integer) As String
        Dim r As New PdfReader(file, Encoding.ASCII.GetBytes(pw))
        PageText = Encoding.GetEncoding(1252).GetString(r.GetPageContent(page))
        r.Close()
    End Function

    ''' <summary>
    ''' Single requires exactly one signature field. The signature must verify, cover the whole
    ''' document, and carry CertName as the CN in the signing certificate's subject.
    ''' </summary>
    Private Shared Sub AssertSigned(file As String, pw As String)
        Dim r As New PdfReader(file, Encoding.ASCII.GetBytes(pw)), fields = r.AcroFields
        Dim name = fields.GetSignatureNames().Single()
        Dim pk = fields.VerifySignature(name)
        Assert.True(pk.Verify())
        Assert.True(fields.SignatureCoversWholeDocument(name))
        Assert.Contains("CN=" & CertName, pk.SigningCertificate.SubjectDN.ToString())
        r.Close()
    End Sub

    ''' <summary>
    ''' Reading Store.Value runs AddCertificate once for all tests in the class. Setting fDecPdf and
    ''' flagSignText turns signing and its text on. The text "§FS8Firmato da §CN" gives "(Firmato da
    ''' " plus CertName in size 8.
    ''' </summary>
    Private Shared Sub UseCertificate(frm As FtpUpload.MainForm)
        Assert.NotNull(Store.Value)
        frm.CName = CertName
        frm.PIN = "1234"
        frm.fDecPdf = True
        frm.flagSignText = True
        frm.signText = "§FS8Firmato da §CN"
    End Sub
End Class
