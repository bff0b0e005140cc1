Imports System.IO
Imports iTextSharp.text.pdf

' Settings dialog, start switches, help and the folder button of MainForm.
<Collection("MainForm")>
Public Class SettingsTests

    <Fact>
    Public Sub SettingsDialogWritesWhatItShowsAndShowsItAgainAfterRestart()
        Dim dir = NewFolder()
        Directory.CreateDirectory(dir & "Allegati") : Directory.CreateDirectory(dir & "Archivio")
        Dim ini = WriteSettings(dir)
        Dim shown As String() = Nothing, again As String() = Nothing, archOff As Boolean, archOn As Boolean, panelSign As Boolean
        Try
            ' A start with no switch opens FrmPw, as the next test shows, but here "/decweb" is
            ' passed and no window has to be answered.
            Dim frm = Start(ini, {"/decweb"})
            ' The first answer fills FrmSettings and is posted to the form's thread, so the timer
            ' can still answer the two folder browsers that btnAllegati and btnArch open, with the
            ' second and third answers in that order.
            Dim seen = Answer(Sub() frm.btnSettings.PerformClick(),
                              New Action(Of Form)(Sub(f)
                                  Dim s = DirectCast(f, FtpUpload.FrmSettings)
                                  s.txtFTPServer.Text = $"ftp://127.0.0.1:{FtpPort}" : s.txtFTPUsername.Text = FtpUser : s.txtFTPPassword.Text = FtpPassword
                                  s.TxtPIN.Text = "1234" : s.txtEmailPassword.Text = "mail-pw" : s.txtSmsPassword.Text = "sms-pw" : s.txtSmsUser.Text = "lab"
                                  s.ChkEmail.Checked = True : s.txtSmtp.Text = "127.0.0.1" : s.txtPort.Text = CStr(SmtpPort) : s.txtTimeout.Text = "30000"
                                  s.txtEmail.Text = "laboratorio@example.com" : s.TxtEmailObj2.Text = "Referto di §N&C" : s.TxtSigned.Text = "_FD" : s.ChkSigned.Checked = True
                                  s.txtSMSEmail.Text = "Codice §PW" : s.txtSMSWeb.Text = "Referto §NA, codice §PW" : s.ChkSign.Checked = True
                                  ' PanelSign is read only after ChkSign has been checked, so the
                                  ' check tests that the panel follows that box.
                                  panelSign = s.PanelSign.Enabled
                                  s.btnAllegati.PerformClick()
                                  ' The flags are read before and after ChkArch is checked, so
                                  ' btnArch must go from disabled to enabled.
                                  archOff = s.btnArch.Enabled : s.ChkArch.Checked = True : archOn = s.btnArch.Enabled
                                  s.btnArch.PerformClick()
                                  ' The values are taken before OK, so they are what the dialog
                                  ' showed when it saved.
                                  shown = Values(s)
                                  s.btnOk.PerformClick()
                              End Sub),
                              New Action(Of Form)(Sub(f) PickFolder(f, dir & "Allegati")), New Action(Of Form)(Sub(f) PickFolder(f, dir & "Archivio")))
            ' FrmSettings and the folder browsers are not message or input boxes, so Answer
            ' reports them by type name.
            Assert.Equal({"FrmSettings", "DialogForm", "DialogForm"}, seen)
            Assert.True(panelSign And archOn And Not archOff)
            Assert.Contains("txtAllegati=" & dir & "Allegati", shown)
            Assert.Contains("txtPathArch=" & dir & "Archivio", shown)
            Assert.Contains("lblTotEmail=15", shown)
            Assert.Contains("lblTotWeb=32", shown)

            ' the passwords are stored through EncryptData, read back through DecryptData
            Dim x = XElement.Load(ini)
            ' For each section, element and plain value, the stored text must differ from the
            ' plain value, and the form's DecryptData must give the plain value back.
            For Each p In {("Ftp", "Password", FtpPassword), ("CNS", "PIN", "1234"), ("Email", "EmailPassword", "mail-pw"), ("SMS", "Password", "sms-pw")}
                Dim stored = x.Element(p.Item1).Element(p.Item2).Value
                Assert.NotEqual(p.Item3, stored)
                Assert.Equal(p.Item3, frm.DecryptData(stored))
            Next
            ' The running form takes up the new password and timeout as soon as OK is pressed,
            ' without a restart.
            Assert.Equal(FtpPassword, frm.FtpPassword)
            Assert.Equal(30000, frm.smtpTimeout)

            ' a new start shows the same values; Cancel leaves the file as it was
            CloseMainForm()
            frm = Start(ini, {"/decweb"})
            ' The file's bytes are kept so that Cancel, after a password was changed, can be shown
            ' to leave the file byte for byte as it was.
            Dim before = File.ReadAllBytes(ini)
            Answer(Sub() frm.btnSettings.PerformClick(), New Action(Of Form)(Sub(f)
                                                             Dim s = DirectCast(f, FtpUpload.FrmSettings)
                                                             again = Values(s)
                                                             s.txtFTPPassword.Text = "altro"
                                                             s.btnCancel.PerformClick()
                                                         End Sub))
            ' Every control's value after the restart, folder paths included, must equal what the
            ' dialog showed before OK.
            Assert.Equal(shown, again)
            Assert.Equal(before, File.ReadAllBytes(ini))
            ' after Cancel the main window answers and the dialog opens again
            Assert.True(frm.Enabled)
            ' With no answer given, the timer closes the dialog, and its type name shows that it
            ' opened.
            Assert.Equal({"FrmSettings"}, Answer(Sub() frm.btnSettings.PerformClick()))
            ' an empty timeout is saved as 0, which the program reads as its default
            Dim settings = FtpUpload.My.MyProject.Forms.FrmSettings
            settings.Show()
            settings.txtTimeout.Text = ""
            settings.btnOk.PerformClick()
            Assert.Equal("0", XElement.Load(ini).Element("Email").Element("SmtpTimeout").Value)
        Finally
            [Stop](dir)
        End Try
    End Sub

    <Fact>
    Public Sub EachFunctionIsRefusedWithoutItsSwitch()
        Dim dir = NewFolder()
        ' Each of the four functions (upload, email, sign and password protection) is clicked on
        ' its own tab.
        Dim jobs = Sub(frm As FtpUpload.MainForm)
                       frm.TabFiles.SelectedTab = frm.Upload : frm.btnUpload.PerformClick() : frm.CmdEmail2.PerformClick()
                       frm.TabFiles.SelectedTab = frm.Firma : frm.CmdSign.PerformClick() : frm.CmdPassword.PerformClick()
                   End Sub
        Try
            Dim frm As FtpUpload.MainForm = Nothing
            ' The form is assigned inside the action because FrmPw opens during the start; with no
            ' answer left, FrmPw is closed.
            Assert.Equal({"FrmPw"}, Answer(Sub() frm = Start(WriteSettings(dir), {})))
            Dim refused = Answer(Sub() jobs(frm), "OK", "OK", "OK", "OK")
            Assert.Equal(4, refused.Count)
            Assert.All(refused, Sub(m) Assert.StartsWith("Funzione non abilitata", m))

            CloseMainForm()
            ' With the switches the functions pass their check, and since no PDF was put in this
            ' folder each one reports that there is nothing to do.
            frm = Start(WriteSettings(dir), {"/decweb", "/decmail", "/decpdf"})
            Assert.Equal({"Nessun file pronto per l'Upload!", "Nessun file pronto per l'invio!", "Selezionare i files da firmare ... ",
                          "Selezionare i files da proteggere con Password ... "}, Answer(Sub() jobs(frm), "OK", "OK", "OK", "OK"))
        Finally
            [Stop](dir)
        End Try
    End Sub

    <Fact>
    Public Sub HelpButtonAsksTheSystemToOpenTheShippedPdf()
        ' The help PDF comes from the application's build output, found relative to the tests' own
        ' folder.
        Dim help = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../001_FtpUpload/src/bin/Debug/net48/FtpUpload.pdf"))
        ' The titles are looked for as plain text in the raw content of the first page.
        Dim page = System.Text.Encoding.ASCII.GetString(New PdfReader(help).GetPageContent(1))
        For Each s In {"FtpUpload", "Elabora Referti", "Upload / Email", "SMS Log"}
            Assert.Contains(s, page)
        Next
        Dim dir = NewFolder()
        Try
            Dim frm = Start(WriteSettings(dir), {"/decweb"})
            ' Under the test host StartupPath is the host's folder.
            Assert.Equal(IO.Path.Combine(Application.StartupPath, "FtpUpload.pdf"), OpenedByReader(dir, Sub() frm.btnHelp.PerformClick()))
        Finally
            [Stop](dir)
        End Try
    End Sub

    <Fact>
    Public Sub OpenButtonShowsTheReportFolder()
        Dim dir = NewFolder()
        MakePdf(dir & "ROSSI_MARIO_RSSMRA80A01H501U_15-03-2024_A123___3331234567.pdf", "Referto")
        Dim listed As String() = Nothing
        Try
            Dim frm = Start(WriteSettings(dir), {"/decpdf"})
            Answer(Sub() frm.btnFolder.PerformClick(), New Action(Of Form)(Sub(f)
                                                          listed = f.Controls.OfType(Of ListView).Single().Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray()
                                                          f.Close()
                                                      End Sub))
            ' OrderBy compares by culture, ignoring case at first, so "Re…" sorts before "RO…"; an
            ' ordinal order would reverse them.
            Assert.Equal({"RefertiWeb.xml", "ROSSI_MARIO_RSSMRA80A01H501U_15-03-2024_A123___3331234567.pdf"}, listed.OrderBy(Function(s) s))
        Finally
            [Stop](dir)
        End Try
    End Sub

    ' What the dialog shows: every text box, check box, list and label, by name.
    Private Shared Function Values(c As Control) As String()
        ' Text boxes, labels and combo boxes give Name=Text, check boxes give Name=True or
        ' Name=False, and any other control adds only what its children give.
        Dim own = If(TypeOf c Is TextBox OrElse TypeOf c Is Label OrElse TypeOf c Is ComboBox, {c.Name & "=" & c.Text},
                     If(TypeOf c Is CheckBox, {c.Name & "=" & CType(c, CheckBox).Checked}, {}))
        Return own.Concat(c.Controls.Cast(Of Control).SelectMany(Function(k) Values(k))).ToArray()
    End Function

    ' Picks a folder in Mono's folder browser as the user does: down from "My Computer".
    Private Shared Sub PickFolder(dlg As Form, folder As String)
        Dim tree = dlg.Controls.OfType(Of TreeView).Single()
        Dim node = tree.Nodes(0).Nodes.Cast(Of TreeNode).First(Function(n) CStr(n.Tag) = "MyComputer://")
        Do Until CStr(node.Tag) = folder
            node.Expand()
            ' A "/" is appended on both sides so that a node "/tmp/x" matches "/tmp/x/Allegati/"
            ' but not "/tmp/xy/…"; the root "/" trims to "" and becomes "/", which matches every
            ' path.
            node = node.Nodes.Cast(Of TreeNode).First(Function(n) (folder & "/").StartsWith(CStr(n.Tag).TrimEnd("/"c) & "/"))
        Loop
        tree.SelectedNode = node
        dlg.Controls.OfType(Of Button).First(Function(b) b.Text = "OK").PerformClick()
    End Sub
End Class
