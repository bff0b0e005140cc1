Imports Org.BouncyCastle.Asn1
Imports Org.BouncyCastle.Asn1.Cms
Imports Org.BouncyCastle.Asn1.Ess
Imports Org.BouncyCastle.Asn1.Pkcs

''' <summary>
''' Form that lists report PDFs from the configured folder and reads patient fields from the
''' underscore-separated parts of each file name. From it the user can stamp and sign reports with a
''' certificate, protect them with a password derived from the name, upload them by FTP (encrypted
''' unless goSanital is set) or send them by email. GetConfig fills the public fields. Every later
''' step reads list rows by column index, so it depends on the column layout that LoadPDFFiles and
''' LoadReadyFiles build.
''' </summary>
Public Class FrmLABFtpEmail
    ''' <summary>
    ''' pdfPassword holds the password being proposed, typed or applied in PasswordMng.
    ''' </summary>
    Dim sPassword, pdfPassword, pwd As String
    ''' <summary>
    ''' Public feature flags that the handlers check before acting. fDecPdf gates signing, password
    ''' protection and PDF appending. fDecMail gates the email button. fDecWeb, together with
    ''' fGosanital, gates the upload button and the offer to upload after signing.
    ''' </summary>
    Public fGosanital, fDecWeb, fDecPdf, fDecMail As Boolean
    ''' <summary>
    ''' When True, LoadReadyFiles asks to upload as soon as it has rebuilt the ready list.
    ''' </summary>
    Private fAutoLoad As Boolean
    Private PathUploadList As String
    Public SwHouse As String = "GalreTix Srl"

    ' Dati per Upload
    Public smtpServerName, smtpPort As String
    ''' <summary>
    ''' SMTP settings come from the Email section through GetConfig, and SendEmail reads them on
    ''' every call. smtpPort is kept as text and converted when it is assigned to the client.
    ''' </summary>
    Public smtpSSL As Boolean
    Public emailUsername As String
    Public emailEnabled As Boolean
    Public emailSender As String
    Public emailSenderName As String
    ''' <summary>
    ''' GetConfig keeps the DecryptData result, which is an empty string when the stored text cannot
    ''' be decrypted.
    ''' </summary>
    Public emailPassword As String
    ''' <summary>
    ''' Subject and body pairs: the first pair is used for notifications without an attachment, the
    ''' '2' pair when SendEmail is given a file to attach.
    ''' </summary>
    Public emailObject, emailBody, emailObject2, emailBody2 As String

    ' Frima digitale        
    Public flagSignText As Boolean
    ''' <summary>
    ''' Template that AddTextSign stamps when flagSignText is set. It may contain §FS8 or §FS7 to
    ''' shrink the font and §CN to place the certificate name.
    ''' </summary>
    Public signText As String
    ''' <summary>
    ''' With flagSC set, rows whose column 5 has exactly two characters are uploaded under a
    ''' four-character code taken from column 3 and get no notification email.
    ''' </summary>
    Public flagSC As Boolean

    ''' <summary>
    ''' FtpServerName is also copied into txtFTPServer, and every remote upload path is built from
    ''' that text box.
    ''' </summary>
    Public FtpServerName As String
    Public FtpUsername As String
    Public FtpPassword As String
    Public PdfPath As String
    Public PathAllegati As String
    ''' <summary>
    ''' DeleteFiles makes UploadFiles offer to remove the uploaded PDF and .enc files after a batch
    ''' with no errors.
    ''' </summary>
    Public DeleteFiles As Boolean
    Public UploadList As Boolean
    Public UploadSigned As Boolean
    ''' <summary>
    ''' SignedString is the marker SignPDFWithSC adds to a signed file's name. With UploadSigned
    ''' set, the ready list and the upload keep only names containing it; the ready list also keeps
    ''' password-protected files.
    ''' </summary>
    Public SignedString As String
    ''' <summary>
    ''' DigitalSign chooses which tab opens at load.
    ''' </summary>
    Public DigitalSign As Boolean
    ''' <summary>
    ''' goSanital makes uploads send the plain PDF under a name that includes pIva, and disables the
    ''' notification email.
    ''' </summary>
    Public goSanital As Boolean
    Public pIva As String

    ''' <summary>
    ''' CName is matched against certificate subjects and used in the stamped signer text. PIN is
    ''' decrypted from the CNS section and passed to the key's provider in GetCSN.
    ''' </summary>
    Public CName, PIN As String
    ''' <summary>
    ''' Resolved from the current directory when the form is created, so a later change of directory
    ''' does not move it.
    ''' </summary>
    Public IniFileName As String = CurDir() & "\RefertiWeb.xml"

    ''' <summary>
    ''' GetCSN replaces this with the certificate found for CName before any signing.
    ''' </summary>
    Public cnsCert As Security.Cryptography.X509Certificates.X509Certificate2 = New Security.Cryptography.X509Certificates.X509Certificate2()

    ''' <summary>
    ''' GetConfig must run first: the tab choice, the folder in txtPdfPath that LoadPDFFiles lists,
    ''' and the email flags all come from it.
    ''' </summary>
    Private Sub FrmLABFtpEmail_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        GetConfig()
        TabFiles.SelectedTab = IIf(DigitalSign, Firma, Upload)
        LoadPDFFiles()
        ' With goSanital the notification email is switched off and locked. Otherwise the checkbox
        ' starts checked only when email is enabled in the configuration.
        If goSanital Then
            ChkEmail.Checked = False
            ChkEmail.Enabled = False
        Else
            If emailEnabled Then ChkEmail.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Builds the ready list from chosen files in the layout that bWorker_DoWork and CmdUpload2
    ''' read: column 1 is the remote URL, column 2 the status, column 3 the local path.
    ''' LoadReadyFiles uses a different layout (status in column 8, name in column 9), so the worker
    ''' upload needs rows added here.
    ''' </summary>
    Private Sub btnAddFile_Click(sender As Object, e As EventArgs) Handles btnAddFile.Click
        Dim openFileDialog1 As New OpenFileDialog With
            {.Multiselect = True} ' Allowing multiple file selections.
        With openFileDialog1
            .InitialDirectory = Me.PdfPath
            ' Show the open file select dialog box.
            If openFileDialog1.ShowDialog = DialogResult.OK Then
                Dim lvi As ListViewItem
                ' Each selection replaces the list rather than extending it.
                lstCollection.Items.Clear()
                For Each File As String In .FileNames
                    If My.Computer.FileSystem.FileExists(File) Then
                        lvi = New ListViewItem(IO.Path.GetFileName(File))
                        ' IndexOf is zero-based and Mid is one-based, so Mid starts seven
                        ' characters past the first underscore. With '_' at index 3, Mid starts at
                        ' position 11 and takes the 7th to 10th characters after it. These are the
                        ' same four characters UploadFiles takes from column 3 as the folder under
                        ' /Referti.
                        lvi.SubItems.Add(Me.txtFTPServer.Text & "/Referti/" & Mid(lvi.Text, lvi.Text.IndexOf("_") + 8, 4) & "/" & lvi.Text)
                        lvi.SubItems.Add("")
                        lvi.SubItems.Add(File)
                        lstCollection.Items.Add(lvi)
                    End If
                Next
                lblCount.Text = "0 /" & lstCollection.Items.Count

            End If
        End With
    End Sub
    ''' <summary>
    ''' RunWorkerAsync raises an exception if the worker is already running, so clicks made during
    ''' an upload are ignored.
    ''' </summary>
    Private Sub btnAction_Click(sender As Object, e As EventArgs) Handles btnAction.Click
        If Not bWorker.IsBusy Then bWorker.RunWorkerAsync()
    End Sub
    ''' <summary>
    ''' Certificate validation callback: it accepts a server certificate only when there are no SSL
    ''' policy errors.
    ''' </summary>
    Private Shared Function CertificateHandler(sender As Object, certificate As System.Security.Cryptography.X509Certificates.X509Certificate, chain As System.Security.Cryptography.X509Certificates.X509Chain, SSLerror As System.Net.Security.SslPolicyErrors) As Boolean
        Return SSLerror = System.Net.Security.SslPolicyErrors.None
    End Function
    ''' <summary>
    ''' Uploads each row on the worker thread in 1024-byte chunks, using active-mode FTP without
    ''' SSL. It reports the percentage of the current file and the row's one-based position. A
    ''' failure goes into that row's status and the loop moves on to the next row.
    ''' </summary>
    Private Sub bWorker_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bWorker.DoWork
        ' The list is read, and each status written, on the form's thread.
        Dim items = CType(Invoke(New Func(Of ListViewItem())(Function() lstCollection.Items.Cast(Of ListViewItem).ToArray())), ListViewItem())
        For Each lvi As ListViewItem In items
            Dim status As String
            Try
                Dim FtpRequest As System.Net.FtpWebRequest = CType(System.Net.FtpWebRequest.Create(New Uri(lvi.SubItems(1).Text)), System.Net.FtpWebRequest)
                FtpRequest.Credentials = New Net.NetworkCredential(FtpUsername, FtpPassword)
                FtpRequest.Method = Net.WebRequestMethods.Ftp.UploadFile
                FtpRequest.UseBinary = True
                ' UsePassive False selects active mode: the server opens the data connection back
                ' to this machine.
                FtpRequest.UsePassive = False
                FtpRequest.EnableSsl = False
                Dim ReadBuffer(1023) As Byte
                ' Starting at 1 lets the loop make its first read; the loop ends when Read returns
                ' 0 at end of file.
                Dim Read As Long = 1
                Dim TotalRead As Long = 0
                Dim f As IO.FileInfo
                f = New IO.FileInfo(lvi.SubItems(3).Text)
                Dim FileStream As IO.FileStream = f.OpenRead()
                Dim DataStream As IO.Stream
                Dim totalLength As Long = FileStream.Length
                DataStream = FtpRequest.GetRequestStream()

                Do While Read >= 1
                    Read = FileStream.Read(ReadBuffer, 0, 1024)

                    If Read > 0 Then
                        DataStream.Write(ReadBuffer, 0, CInt(Read))
                        TotalRead += Read
                        ' This guard keeps an empty file from dividing by zero. For a 3000-byte
                        ' file, reads of 1024, 1024 and 952 bytes report 34, 68 and 100.
                        If totalLength > 0 Then
                            Dim percentage As Integer = CInt(TotalRead / totalLength * 100)
                            ' Array.IndexOf finds the row in the snapshot; adding 1 gives the
                            ' position shown as 'n / total'.
                            bWorker.ReportProgress(percentage, Array.IndexOf(items, lvi) + 1)
                        End If

                    End If
                Loop

                DataStream.Close()
                FileStream.Close()
                status = "File caricato!"
            Catch ex As Exception
                ' Inside a Catch block, Err is filled from the caught exception, so the number and
                ' description describe that failure.
                status = "Errore " & Err.Number & " - " & Err.Description
            End Try
            ' ListView subitems belong to the UI thread, so the status is written through Invoke.
            Invoke(New MethodInvoker(Sub() lvi.SubItems(2).Text = status))
        Next
    End Sub
    ''' <summary>
    ''' Runs on the UI thread. UserState is the one-based row position sent by DoWork.
    ''' </summary>
    Private Sub bWorker_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles bWorker.ProgressChanged
        pBar.Value = e.ProgressPercentage
        lblPercent.Text = e.ProgressPercentage & " %"
        lblCount.Text = CInt(e.UserState) & " / " & lstCollection.Items.Count

    End Sub
    ''' <summary>
    ''' Shown once every row has been processed, whether or not some failed; the per-row results are
    ''' in the status column.
    ''' </summary>
    Private Sub bWorker_RunWorkerCompleted(sender As Object, _
        e As System.ComponentModel.RunWorkerCompletedEventArgs) _
        Handles bWorker.RunWorkerCompleted

        MsgBox("Finish!")
    End Sub
    ''' <summary>
    ''' Uploads one file to a full FTP URL with a 20-second timeout. It updates pBar and lblPercent
    ''' directly, so it must run on the UI thread. Errors are shown in a message box rather than
    ''' returned.
    ''' </summary>
    Sub UploadFile(_FileName As String, _UploadPath As String, _FTPUser As String, _FTPPass As String)
        Dim _FileInfo As New System.IO.FileInfo(_FileName)
        Dim _FtpWebRequest As System.Net.FtpWebRequest

        _FtpWebRequest = CType(System.Net.FtpWebRequest.Create(New System.Uri(_UploadPath)), System.Net.FtpWebRequest)

        _FtpWebRequest.Credentials = New System.Net.NetworkCredential(_FTPUser, _FTPPass)

        _FtpWebRequest.KeepAlive = False
        _FtpWebRequest.Timeout = 20000
        _FtpWebRequest.Method = System.Net.WebRequestMethods.Ftp.UploadFile
        _FtpWebRequest.UseBinary = True
        _FtpWebRequest.ContentLength = _FileInfo.Length

        Dim buffLength As Integer = 2048
        Dim buff(buffLength - 1) As Byte
        Dim _FileStream As System.IO.FileStream
        _FileStream = _FileInfo.OpenRead()

        Try
            Dim _Stream As System.IO.Stream
            _Stream = _FtpWebRequest.GetRequestStream()

            Dim contentLen As Integer
            contentLen = _FileStream.Read(buff, 0, buffLength)

            Dim total As Long = 0

            ' Read returns 0 only at end of file, which ends the loop.
            Do While contentLen <> 0
                _Stream.Write(buff, 0, contentLen)
                total += contentLen

                If _FileInfo.Length > 0 Then
                    ' Assigning the Double quotient to an Integer rounds it to the nearest whole
                    ' percent.
                    Dim progress As Integer = total / _FileInfo.Length * 100
                    Me.pBar.Value = progress
                    Me.lblPercent.Text = CInt(progress)
                End If

                contentLen = _FileStream.Read(buff, 0, buffLength)
            Loop
            _Stream.Close()
            _Stream.Dispose()
            _FileStream.Close()
            _FileStream.Dispose()
        Catch _Exception As Exception
            MessageBox.Show(_Exception.Message, "Upload Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Checks the feature flags, then uploads the ready list after confirmation. The prompt
    ''' mentions the email only when ChkEmail is checked.
    ''' </summary>
    Private Sub btnUpload_Click(sender As Object, e As EventArgs) Handles btnUpload.Click
        If Not fGosanital Or Not fDecWeb Then
            MsgBox("Funzione non abilitata ... contattare GalreTix!")
            Return
        End If

        If lstCollection.Items.Count = 0 Then
            MsgBox("Nessun file pronto per l'Upload!")
            lstCollection.Items.Clear()
        Else
            If MsgBox("Confermare pubblicazione files" & IIf(ChkEmail.Checked, " ed invio Email di Notifica?", "?"), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then UploadFiles()
        End If
    End Sub
    ''' <summary>
    ''' Uploads each row with the framework helper, which shows its own progress dialog. It reads
    ''' columns 3 and 1, the layout built by btnAddFile. The last argument is the connection timeout
    ''' in milliseconds.
    ''' </summary>
    Private Sub CmdUpload2_Click(sender As Object, e As EventArgs) Handles CmdUpload2.Click
        For Each lvi As ListViewItem In lstCollection.Items
            My.Computer.Network.UploadFile(lvi.SubItems(3).Text, lvi.SubItems(1).Text, Me.FtpUsername, Me.FtpPassword, True, 100)
        Next
    End Sub

    ''' <summary>
    ''' The settings dialog writes the configuration file. GetConfig then reloads it, so new values
    ''' apply without reopening this form.
    ''' </summary>
    Private Sub btnSettings_Click(sender As Object, e As EventArgs) Handles btnSettings.Click
        Dim frm As New FrmLABFtpEmailSettings
        frm.MainForm = Me
        frm.ShowDialog()
        GetConfig()
    End Sub
    ''' <summary>
    ''' Loads the XML configuration into the fields and text boxes. Sections may sit under a
    ''' Settings root or directly under the document. Unknown element names are ignored, and a
    ''' missing element leaves its field unchanged, so a reload overwrites only what the file
    ''' contains.
    ''' </summary>
    Private Sub GetConfig()
        If Not IO.File.Exists(IniFileName) Then
            ' Declining leaves every field at its current value. Accepting opens the settings
            ' dialog, and if that still saves no file the method gives up.
            If MsgBox("File di Configurazione non trovato .... Creare ora?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then Return
            Dim frm As New FrmLABFtpEmailSettings
            frm.MainForm = Me
            frm.ShowDialog()
            If Not IO.File.Exists(IniFileName) Then Return
        End If

        Dim xml As New Xml.XmlDocument()
        ' With no resolver, DTDs and external entities referenced by the file are not fetched.
        xml.XmlResolver = Nothing
        xml.Load(IniFileName)
        Dim node = xml.SelectSingleNode("Settings")
        If IsNothing(node) Then node = xml
        For Each itemNode As Xml.XmlNode In node
            Select Case itemNode.Name
                ' Both section names are read the same way.
                Case "Ftp", "FtpSettings"
                    For Each item As System.Xml.XmlElement In itemNode
                        Select Case item.Name
                            Case "ServerName"
                                FtpServerName = item.InnerText
                                ' Setting txtFTPServer here makes the upload paths follow the
                                ' configured server.
                                Me.txtFTPServer.Text = Me.FtpServerName
                            Case "Username" : FtpUsername = item.InnerText
                            ' Passwords are stored encrypted. DecryptData returns an empty string
                            ' for text it cannot decrypt.
                            Case "Password" : FtpPassword = DecryptData(item.InnerText)
                            Case "PdfPath"
                                PdfPath = item.InnerText
                                ' Setting txtPdfPath raises TextChanged, which adds the trailing
                                ' separator.
                                Me.txtPdfPath.Text = Me.PdfPath
                            Case "PathAllegati" : PathAllegati = item.InnerText
                            ' Boolean fields are assigned from the text by late-bound conversion.
                            ' 'True', 'False' or a number convert; any other text raises
                            ' InvalidCastException out of GetConfig.
                            Case "UploadSigned" : UploadSigned = item.InnerText
                            Case "SignedString" : SignedString = item.InnerText
                            Case "DeleteFiles" : DeleteFiles = item.InnerText
                            Case "UploadList" : UploadList = item.InnerText
                            Case "FlagSC" : flagSC = item.InnerText
                            Case "DigitalSign" : DigitalSign = item.InnerText
                            Case "GoSanital" : goSanital = item.InnerText
                            Case "PartIVA" : pIva = item.InnerText
                        End Select
                    Next
                Case "CNS"
                    For Each item As System.Xml.XmlElement In itemNode
                        Select Case item.Name
                            Case "CName" : Me.CName = item.InnerText
                            Case "PIN" : Me.PIN = DecryptData(item.InnerText)
                            Case "FlagText" : Me.flagSignText = CBool(item.InnerText)
                            Case "SignText" : Me.signText = item.InnerText
                        End Select
                    Next
                Case "Email"
                    For Each item As System.Xml.XmlElement In itemNode
                        Select Case item.Name
                            Case "EmailEnabled" : Me.emailEnabled = item.InnerText
                            Case "SmtpServer" : Me.smtpServerName = item.InnerText
                            Case "SmtpPort" : Me.smtpPort = item.InnerText
                            Case "SmtpSSL" : Me.smtpSSL = item.InnerText
                            Case "EmailSender" : Me.emailSender = item.InnerText
                            Case "EmailUsername" : Me.emailUsername = item.InnerText
                            Case "EmailPassword" : Me.emailPassword = DecryptData(item.InnerText)
                            Case "EmailSenderName" : Me.emailSenderName = item.InnerText
                            Case "EmailObject" : Me.emailObject = item.InnerText
                            Case "EmailBody" : Me.emailBody = item.InnerText
                            Case "EmailObject2" : Me.emailObject2 = item.InnerText
                            Case "EmailBody2" : Me.emailBody2 = item.InnerText
                        End Select

                    Next
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Refuses an empty folder, then lets LoadReadyFiles apply the signed/protected filter.
    ''' </summary>
    Private Sub btnAddReady_Click(sender As Object, e As EventArgs) Handles btnAddReady.Click
        Dim AppoPath As String() = System.IO.Directory.GetFiles(Me.txtPdfPath.Text)
        If AppoPath.Length = 0 Then
            MsgBox("Nessun file preparato per l'upload!")
            lstCollection.Items.Clear()
            Return
        End If
        LoadReadyFiles()
    End Sub

    Private Sub FrmLABFtpEmail_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown

    End Sub

    ''' <summary>
    ''' Fills LstPDF with every .pdf in the folder, one row per file. Columns 0–5 are the first six
    ''' underscore fields of the name without its extension. Column 6 is the seventh field, rejoined
    ''' if it is an address split by underscores. Column 7 is the next field without the signed
    ''' marker. Column 8 shows 'Pw' and/or 'Firmato'. Column 9 is the full file name that every
    ''' later action uses.
    ''' </summary>
    Sub LoadPDFFiles()
        Dim AppoPath As String() = System.IO.Directory.GetFiles(Me.txtPdfPath.Text)
        LstPDF.Items.Clear()
        For Each strFullFileName As String In AppoPath
            Dim FileName As String = System.IO.Path.GetFileName(strFullFileName)
            ' The extension test ignores case.
            If Strings.Right(FileName.ToLower, 4) = ".pdf" Then
                FileName = System.IO.Path.GetFileNameWithoutExtension(strFullFileName)
                If Not UploadSigned Or (UploadSigned And InStr(FileName, SignedString)) = 0 Then
                    ' A name with too few fields, or any other parse failure, drops that file from
                    ' the list without a message.
                    Try
                        Dim item As New ListViewItem(StringItemNum(FileName, 0))
                        item.SubItems.Add(StringItemNum(FileName, 1))
                        item.SubItems.Add(StringItemNum(FileName, 2))
                        item.SubItems.Add(StringItemNum(FileName, 3))
                        item.SubItems.Add(StringItemNum(FileName, 4))
                        item.SubItems.Add(StringItemNum(FileName, 5))
                        Dim Appo1 As String = StringItemNum(FileName, 6)
                        Dim Appo2 As String = StringItemNum(FileName, 7)
                        ' An address can contain underscores and so be split over several fields.
                        ' If the name has an '@' but field 6 does not, the following fields are
                        ' appended until one does. Fields 6, 7, 8 = 'x', 'y@z', 'w' out of nine
                        ' give column 6 'x_y@z' and column 7 'w'.
                        If Appo1.Length > 0 And FileName.Contains("@") Then
                            Dim i As Integer = 7
                            While Not Appo1.Contains("@") And i < Split(FileName, "_").Length
                                Appo1 += "_" & Appo2
                                i += 1
                                Appo2 = StringItemNum(FileName, i)
                            End While
                        End If
                        item.SubItems.Add(Appo1)

                        item.SubItems.Add(Appo2.Replace(SignedString, ""))
                        ' IsPasswordProtected opens each file, so listing costs one PDF parse per
                        ' file.
                        Dim Appo3 As String = IIf(IsPasswordProtected(strFullFileName), "Pw ", "")
                        Appo3 += IIf(strFullFileName.Contains(SignedString), IIf(Appo3 = "", "Firmato", "/ Firmato"), "")
                        item.SubItems.Add(Appo3)
                        item.SubItems.Add(System.IO.Path.GetFileName(strFullFileName))
                        LstPDF.Items.Add(item)
                    Catch ex As Exception

                    End Try
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Returns the zero-based index-th field of s split on '_', or an empty string beyond the last
    ''' field. 'A_B_C' gives 'B' for 1, 'C' for 2 and '' for 5. The last field is returned whole
    ''' unless it starts with SignedString, in which case it comes back empty. A trailing underscore
    ''' makes the last field empty.
    ''' </summary>
    Private Function StringItemNum(ByVal s As String, index As Integer) As String
        Dim startPos As Integer
        Dim Appo As String = s
        Dim i As Integer = 0
        While Appo.Length > 0
            startPos = InStr(Appo, "_")
            If startPos > 0 Then
                If i = index Then Return Mid(Appo, 1, startPos - 1)
                Appo = Mid(Appo, startPos + 1)
                i += 1
            Else
                ' Only the final field is checked for the signed marker, and only at its start.
                startPos = InStr(Appo, SignedString)
                Return IIf(i = index And Not startPos = 1, Appo, "")
            End If
        End While
        Return Appo
    End Function

    ''' <summary>
    ''' Rebuilds lstCollection from the folder with the same columns as LoadPDFFiles. Here FileName
    ''' keeps its extension, so the last field ends in '.pdf' and column 7 drops SignedString
    ''' together with it. UploadFiles, the viewer, delete and email all read column 9 as the file
    ''' name.
    ''' </summary>
    Sub LoadReadyFiles()
        Dim AppoPath As String() = System.IO.Directory.GetFiles(Me.txtPdfPath.Text)
        lstCollection.Items.Clear()

        For Each strFullFileName As String In AppoPath
            If Strings.Right(strFullFileName.ToLower, 4) = ".pdf" Then
                Dim FileName As String = System.IO.Path.GetFileName(strFullFileName)

                ' SE non ho flag upload file firmati, o se è firmato o se ho upload e non è firmato ma è protetto da password
                If Not UploadSigned Or (UploadSigned And FileName.Contains(SignedString)) Or IsPasswordProtected(strFullFileName) Then
                    Try
                        Dim item As New ListViewItem(StringItemNum(FileName, 0))
                        item.SubItems.Add(StringItemNum(FileName, 1))
                        item.SubItems.Add(StringItemNum(FileName, 2))
                        item.SubItems.Add(StringItemNum(FileName, 3))
                        item.SubItems.Add(StringItemNum(FileName, 4))
                        item.SubItems.Add(StringItemNum(FileName, 5))
                        Dim Appo1 As String = StringItemNum(FileName, 6)
                        Dim Appo2 As String = StringItemNum(FileName, 7)
                        If Appo1.Length > 0 And FileName.Contains("@") Then
                            Dim i As Integer = 7
                            While Not Appo1.Contains("@") And i < Split(FileName, "_").Length
                                Appo1 += "_" & Appo2
                                i += 1
                                Appo2 = StringItemNum(FileName, i)
                            End While
                        End If
                        item.SubItems.Add(Appo1)
                        item.SubItems.Add(Appo2.Replace(SignedString & ".pdf", ""))
                        Dim Appo3 As String = IIf(IsPasswordProtected(strFullFileName), "Pw ", "")
                        Appo3 += IIf(strFullFileName.Contains(SignedString), IIf(Appo3 = "", "Firmato", "/ Firmato"), "")
                        item.SubItems.Add(Appo3)
                        item.SubItems.Add(System.IO.Path.GetFileName(strFullFileName))
                        lstCollection.Items.Add(item)
                    Catch ex As Exception

                    End Try
                End If
            End If
        Next
        If fAutoLoad Then
            ' The count shown covers every file in the folder, whatever the filter kept.
            Dim Appo = MsgBox(AppoPath.Length & " File(s) pronti per l'upload ... premere 'Ok' per pubblicare i files sul sito o Annulla per interrompere e modificare le impostazioni.", MsgBoxStyle.OkCancel)
            If Appo = MsgBoxResult.Ok Then UploadFiles()
        End If
    End Sub
    ''' <summary>
    ''' Uploads each listed row that passes the signed filter, one at a time on the UI thread.
    ''' Without goSanital, each PDF is first encrypted into a sibling .enc file, with key and IV
    ''' built from the row's fields, and uploaded under a name built from the same fields. With
    ''' goSanital the PDF is uploaded unchanged. Status goes into column 8, which the delete step
    ''' reads later. An encryption failure stops the whole batch.
    ''' </summary>
    Sub UploadFiles()
        If lstCollection.Items.Count = 0 Then
            MsgBox("Nessun file da caricare ...")
            Return
        End If
        Dim NumErr As Int32
        Dim _FtpWebRequest As System.Net.FtpWebRequest
        Dim NumPdf As Int32
        Dim nSC As Int32
        For Each lvi As ListViewItem In lstCollection.Items
            If Not UploadSigned Or (UploadSigned And lvi.SubItems(9).Text.Contains(SignedString)) Then
                NumPdf += 1

                ' txtPdfPath always ends with a separator, so appending the file name gives the
                ' full path.
                Dim TargetPdfPath = Me.txtPdfPath.Text & lvi.SubItems(9).Text
                Dim ftpPath As String

                If goSanital Then
                    ' The remote name is made of column 1, column 0, column 2, column 6, a fixed
                    ' tag and pIva.
                    ftpPath = Me.txtFTPServer.Text & "/" & lvi.SubItems(1).Text & "_" & lvi.SubItems(0).Text & "_" & lvi.SubItems(2).Text & "_" & lvi.SubItems(6).Text & "_" & "REFERTOMEDICO_" & pIva & ".pdf"
                Else
                    ' With flagSC and a two-character column 5, CF is characters 4–5 then 1–2 of
                    ' column 3 (four characters). Otherwise it is column 2.
                    Dim CF As String = IIf(lvi.SubItems(5).Text.Length = 2 And flagSC, Mid(lvi.SubItems(3).Text, 4, 2) & Mid(lvi.SubItems(3).Text, 1, 2), lvi.SubItems(2).Text)

                    Dim codRep As String
                    If CF.Length = 4 Then nSC += 1

                    ' Calcolo stringa da criptare
                    Dim keyEnc As String
                    keyEnc = Mid(CF & UnObfuscateString("9;=FHJLN:<>GIKMO", 127), 1, 16) & lvi.SubItems(4).Text & UnObfuscateString("<;:(", 127)
                    ' The IV is characters 1–2, 4–5 and 7–10 of column 3, eight in all, matching
                    ' the 8-byte TripleDES block. A shorter column 3 gives a shorter IV, and
                    ' EncryptFile fails.
                    codRep = Mid(lvi.SubItems(3).Text, 1, 2) & Mid(lvi.SubItems(3).Text, 4, 2) & Mid(lvi.SubItems(3).Text, 7, 4)
                    ' The encrypted copy sits next to the PDF, with .enc replacing the last four
                    ' characters of the path.
                    Dim TempEncPath As String = Mid(TargetPdfPath, 1, TargetPdfPath.Length - 4) & ".enc"
                    ' Encrypt File
                    If Not EncryptFile(TargetPdfPath, TempEncPath, keyEnc, codRep) Then NumErr += 1 : Exit For
                    ' Remote path: /Referti/<characters 7–10 of column
                    ' 3>/CF_column3_column4_column5_column0_column1.enc, with '--' in place of
                    ' column 5 when it is empty.
                    ftpPath = Me.txtFTPServer.Text & "/Referti/" & Mid(lvi.SubItems(3).Text, 7, 4) & "/" & CF & "_" & lvi.SubItems(3).Text & "_" & lvi.SubItems(4).Text & IIf(lvi.SubItems(5).Text <> "", "_" & lvi.SubItems(5).Text, "_--") & "_" & lvi.SubItems(0).Text & "_" & lvi.SubItems(1).Text & ".enc"

                    TargetPdfPath = TempEncPath
                End If

                Dim fi As New System.IO.FileInfo(TargetPdfPath)

                _FtpWebRequest = CType(System.Net.FtpWebRequest.Create(New System.Uri(ftpPath)), System.Net.FtpWebRequest)

                _FtpWebRequest.Credentials = New System.Net.NetworkCredential(FtpUsername, FtpPassword)

                _FtpWebRequest.KeepAlive = False
                _FtpWebRequest.Timeout = 20000
                _FtpWebRequest.Method = System.Net.WebRequestMethods.Ftp.UploadFile
                _FtpWebRequest.UseBinary = True
                _FtpWebRequest.ContentLength = fi.Length

                Dim buffLength As Integer = 2048
                Dim buffer(buffLength - 1) As Byte
                Dim _FileStream As System.IO.FileStream
                _FileStream = fi.OpenRead()

                Try
                    Dim _Stream As System.IO.Stream
                    _Stream = _FtpWebRequest.GetRequestStream()

                    Dim contentLen As Integer
                    contentLen = _FileStream.Read(buffer, 0, buffLength)

                    Dim total As Long = 0

                    Do While contentLen <> 0
                        _Stream.Write(buffer, 0, contentLen)
                        total += contentLen

                        If fi.Length > 0 Then
                            ' Rounded whole percent of the current file sent so far.
                            Dim progress As Int32 = total / fi.Length * 100
                            Me.pBar.Value = progress
                            Me.pBar.Refresh()
                            ' DoEvents keeps the form repainting and responsive during the upload.
                            ' It also processes clicks, so other handlers can run in the middle of
                            ' a batch.
                            Application.DoEvents()
                            Me.lblPercent.Text = CInt(progress)
                            Me.lblPercent.Refresh()
                            Me.lblCount.Text = NumPdf & " / " & lstCollection.Items.Count
                        End If

                        contentLen = _FileStream.Read(buffer, 0, buffLength)
                    Loop
                    Threading.Thread.Sleep(500)
                    Application.DoEvents()
                    _Stream.Close()
                    _Stream.Dispose()
                    _FileStream.Close()
                    _FileStream.Dispose()
                    ' The delete step matches this exact status text.
                    lvi.SubItems(8).Text = "File caricato!"

                    ' Sends a notification without attachment to the address in column 6, except
                    ' for the flagSC two-character rows. A send failure shows a message but is not
                    ' counted in NumErr.
                    If ChkEmail.Checked And Not (lvi.SubItems(5).Text.Length = 2 And flagSC) Then
                        Dim f As New FrmWaitMsg()
                        f.Show()
                        f.lblText.Text = "Invio Email al Paziente: " & lvi.SubItems(0).Text & " " & lvi.SubItems(1).Text & vbCrLf & lvi.SubItems(6).Text
                        f.Refresh()
                        If Not SendEmail(lvi.SubItems(6).Text, lvi.SubItems(0).Text & " " & lvi.SubItems(1).Text, "") Then
                            MsgBox("Errore su invio Email di notifica all'indirizzo:" & lvi.SubItems(6).Text)
                        End If
                        f.Hide()
                    End If

                Catch ex As Exception
                    ' Counted as a failure; the loop continues with the next row.
                    NumErr += 1
                    lvi.SubItems(8).Text = "Errore " & Err.Number & " - " & Err.Description

                End Try


            End If
        Next
        ' DeleteFiles turns the success box into a Yes/No offer to delete; without it the box has
        ' only OK.
        If NumErr = 0 Then
            Dim Appo = MsgBox("Upload di " & NumPdf & " File(s) terminato con successo! " & IIf(DeleteFiles, "... procedere con la cancellazione dei files dalla cartella di transito?", ""), IIf(DeleteFiles, MsgBoxStyle.YesNo, MsgBoxStyle.OkOnly))
            If Appo = MsgBoxResult.Yes Then
                For Each lvi As ListViewItem In lstCollection.Items
                    ' Only the reports uploaded above; the skipped ones stay.
                    If lvi.SubItems(8).Text <> "File caricato!" Then Continue For
                    ' Deletes the source PDF and, when present, its .enc copy. Each failure is
                    ' reported and the loop goes on.
                    Dim TargetPdfPath = Me.txtPdfPath.Text & lvi.SubItems(9).Text
                    Dim TargetEncPath = Mid(TargetPdfPath, 1, TargetPdfPath.Length - 4) & ".enc"
                    Try
                        My.Computer.FileSystem.DeleteFile(TargetPdfPath)
                    Catch
                        MsgBox("Errore durante l'eliminazione file: " & TargetPdfPath)
                    End Try
                    If IO.File.Exists(TargetEncPath) Then
                        Try
                            My.Computer.FileSystem.DeleteFile(TargetEncPath)
                        Catch
                            MsgBox("Errore durante l'eliminazione file: " & TargetEncPath)
                        End Try
                    End If

                Next
                MsgBox("Processo terminato.")
            End If
            ' Rebuilds the ready list so deleted files drop out of it.
            LoadReadyFiles()
        Else
            If NumErr <> 0 Then
                MsgBox("Upload di " & NumErr & " File(s) terminato con errori!" & vbCrLf & "Si consiglia di controllare le impostazioni (o attendere) e riprovare ...")
            Else
                MsgBox("Upload Referti completato con successo ...")
                LoadReadyFiles()
            End If
        End If


    End Sub

    ''' <summary>
    ''' Finds the certificate for CName and checks that it has a private key. If a PIN is
    ''' configured, it is copied into a SecureString and passed as KeyPassword in CspParameters for
    ''' the same key container, provider name and type, so the provider for that key receives the
    ''' PIN. Returns False when there is no certificate or no private key, True otherwise.
    ''' </summary>
    Public Function GetCSN() As Boolean
        ' SignFiles restores the default cursor when signing ends.
        Cursor.Current = Cursors.WaitCursor
        Me.cnsCert = FindCertificateBySubject(Me.CName)
        If cnsCert Is Nothing Then Return False
        If Not Me.cnsCert.HasPrivateKey Then
            MsgBox("Certificato non valido (Chiave Privata assente)!")
            Return False
        End If

        Dim f As New FrmWaitMsg()
        f.Text = "Acquisizione certificato di firma ..."
        f.lblText.Text = "Acquisizione certificato di firma: " & vbCrLf & Me.CName
        f.Show()
        f.Refresh()
        ' Without a configured PIN, this step is skipped.
        If Not Me.PIN = "" Then
            Dim securePIN As New Security.SecureString
            For Each p As Char In Me.PIN
                securePIN.AppendChar(p)
            Next

            ' associo il pin
            Dim rsaCsp As Security.Cryptography.RSACryptoServiceProvider = Me.cnsCert.PrivateKey
            ' recupero info sul certificato
            Dim keyName As String = rsaCsp.CspKeyContainerInfo.KeyContainerName
            Dim providerName As String = rsaCsp.CspKeyContainerInfo.ProviderName
            Dim providerType As Integer = rsaCsp.CspKeyContainerInfo.ProviderType
            ' KeyPassword carries the PIN to the provider that opens this key container.
            Dim param As New Security.Cryptography.CspParameters(providerType, providerName, keyName, New Security.AccessControl.CryptoKeySecurity(), securePIN)

            Dim myRSAcmpCSP As New Security.Cryptography.RSACryptoServiceProvider(param)
        End If

        f.Hide()

        Return True
    End Function

    ''' <summary>
    ''' Signs every checked LstPDF row that is not already signed: an optional text stamp, then a
    ''' CAdES signature written to a new file whose name adds SignedString. On success column 9
    ''' takes the new name, so viewing, upload and email find the signed file. Failures are counted
    ''' and reported at the end.
    ''' </summary>
    Public Sub SignFiles()
        If Not GetCSN() Then
            Exit Sub
        End If
        Dim total As Int32
        For Each item As ListViewItem In Me.LstPDF.Items
            If item.Checked Then
                ' Rows whose name already contains the marker are only labelled.
                If Not item.SubItems(9).Text.Contains(Me.SignedString) Then
                    Dim TgFile = System.IO.Path.GetFileName(item.SubItems(9).Text)
                    ' Path without extension: AddTextSign gets it with '.pdf' added, and
                    ' SignPDFWithSC adds the extensions itself.
                    Dim InputFile As String = Me.txtPdfPath.Text & System.IO.Path.GetFileNameWithoutExtension(item.SubItems(9).Text)
                    ' The same derived password used to protect the file, needed to open protected
                    ' reports.
                    Dim p As String = CreatePdfPassword(TgFile)
                    item.SubItems(8).Text = "In Elaborazione per Firma"
                    ' DoEvents repaints the status column between files.
                    Application.DoEvents()
                    If flagSignText Then
                        If Not AddTextSign(InputFile & ".pdf", p, Me.signText) Then MsgBox("Errore su apposizione testo di firma sul referto!")
                    End If
                    Dim r = SignPDFWithSC(InputFile, p, cnsCert, CName)
                    ' Success also requires the signed file to exist on disk.
                    If r And IO.File.Exists(InputFile & Me.SignedString & ".pdf") Then
                        item.SubItems(8).Text = "Firmato"
                        item.SubItems(9).Text = System.IO.Path.GetFileNameWithoutExtension(item.SubItems(9).Text) & Me.SignedString & ".pdf"
                        Application.DoEvents()
                    Else
                        item.SubItems(8).Text = "Errore"
                        Application.DoEvents()
                        total += 1
                    End If
                Else
                    item.SubItems(8).Text = "Già Firmato"
                End If
            End If
        Next
        Cursor.Current = Cursors.Default
        If total > 0 Then
            MsgBox(total & " Errore(i) durante la firma dei files")
        Else
            ' With no errors and upload enabled, offers to switch to the upload tab with a freshly
            ' loaded ready list.
            If fDecWeb Then
                Dim answer As MsgBoxResult = MsgBox("Elaborazione completata! ... proseguire con l'Upload/Email?", MsgBoxStyle.YesNo)
                If answer = MsgBoxResult.Yes Then
                    TabFiles.SelectedTab = Upload
                    Me.LoadReadyFiles()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes a signed copy of NomeFile.pdf to NomeFile &amp; SignedString &amp; '.pdf', using the
    ''' .NET certificate's key with SHA-256 and a CAdES detached signature, then deletes the
    ''' unsigned original. A protected source is opened with the given password, and the output is
    ''' encrypted again with it. Any exception returns False.
    ''' </summary>
    Public Overloads Function SignPDFWithSC(ByVal NomeFile As String, ByVal Password As String, cert As System.Security.Cryptography.X509Certificates.X509Certificate2, CertCN As String) As Boolean
        Try
            Dim OrgFile As String = NomeFile & ".pdf"
            Dim DestFile As String = NomeFile & Me.SignedString & ".pdf"

            ' creo un oggetto certificato
            Dim cp As New Org.BouncyCastle.X509.X509CertificateParser()
            ' The chain holds only the signer certificate, converted to the BouncyCastle type that
            ' iText expects.
            Dim chain(0) As Org.BouncyCastle.X509.X509Certificate
            chain(0) = cp.ReadCertificate(cert.RawData)

            ' creo firma digitale certificato
            Dim pks As New iTextSharp.text.pdf.security.X509Certificate2Signature(cert, "SHA-256")

            ' creo un oggetto PdfReader che apre il file PDF di origine
            Dim pwd As Byte() = System.Text.ASCIIEncoding.ASCII.GetBytes("")
            ' Only a protected file is opened with the password; other files get an empty one.
            If IsPasswordProtected(OrgFile) Then pwd = System.Text.ASCIIEncoding.ASCII.GetBytes(Password)
            Dim reader As New iTextSharp.text.pdf.PdfReader(OrgFile, pwd)
            ' AllowOpenWithFullPermissions is a Shared property, so setting it here affects every
            ' PdfReader created afterwards in the process.
            If reader.IsEncrypted() Then iTextSharp.text.pdf.PdfReader.AllowOpenWithFullPermissions = True

            ' creo uno stamper che firma il documento
            Dim fos As New IO.FileStream(DestFile, IO.FileMode.Create)
            Dim stamper As iTextSharp.text.pdf.PdfStamper = iTextSharp.text.pdf.PdfStamper.CreateSignature(reader, fos, Nothing)
            ' Keeps the output protected with the same user password, allowing printing and screen
            ' readers.
            If reader.IsEncrypted() Then stamper.SetEncryption(True, Password, "", iTextSharp.text.pdf.PdfWriter.AllowPrinting Or iTextSharp.text.pdf.PdfWriter.AllowScreenReaders)


            ' configuro l'aspetto della firma
            Dim appe As iTextSharp.text.pdf.PdfSignatureAppearance = stamper.SignatureAppearance
            appe.Reason = ""
            appe.Location = ""
            appe.SignatureCreator = CertCN
            ' The visible signature shows its description text.
            appe.Render = iTextSharp.text.pdf.PdfSignatureAppearance.SignatureRender.Description

            ' eseguo la firma vera e propria
            iTextSharp.text.pdf.security.MakeSignature.SignDetached(appe, pks, chain, Nothing, Nothing, Nothing, 0, iTextSharp.text.pdf.security.CryptoStandard.CADES)
            fos.Close()

            ' cancello il file non firmato
            Dim appo As Boolean
            ' Retries while the original cannot be deleted, for example because a viewer has it
            ' open. Cancel stops retrying and leaves the unsigned file next to the signed one; the
            ' method still returns True.
            Do While appo = False
                Try
                    Kill(OrgFile)
                    appo = True
                Catch ex As Exception
                    appo = (MsgBox("Errore su cancellazione del file non firmato ... chiudere il documento se aperto in visualizzazione ....", MsgBoxStyle.RetryCancel) = MsgBoxResult.Cancel)
                End Try
            Loop

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Stamps signer text at the bottom left of every page, writes the result to a .tmp sibling,
    ''' then replaces the original. '§FS8' or '§FS7' set the font size (default 10) and are removed.
    ''' '§CN' is replaced with CName; without '§CN', CName is appended. 'Signed by §CN §FS8' gives
    ''' size 8 and 'Signed by ' &amp; CName &amp; ' '. There is no Try, so an unreadable file or a
    ''' wrong password raises an exception instead of returning False.
    ''' </summary>
    Public Function AddTextSign(ByVal nomeFile As String, ByVal Password As String, ByVal textSign As String) As Boolean
        Dim FontSign As Single = 10
        Dim OrgFile As String
        Dim textToApply As String = textSign
        Dim j As Integer
        Dim TempFile As String
        Dim Myreader As iTextSharp.text.pdf.PdfReader
        Dim data As Byte()
        Dim fos As IO.FileStream
        Dim stamper As iTextSharp.text.pdf.PdfStamper
        Dim canvas As iTextSharp.text.pdf.PdfContentByte
        Dim tb As iTextSharp.text.pdf.BaseFont


        ' §FS8 takes precedence when both markers are present, and only the marker found is
        ' removed.
        If textSign.Contains("§FS8") Then
            FontSign = 8
            textToApply = textToApply.Replace("§FS8", "")
        ElseIf textSign.Contains("§FS7") Then
            FontSign = 7
            textToApply = textToApply.Replace("§FS7", "")
        End If

        textToApply = IIf(textSign.Contains("§CN"), textToApply.Replace("§CN", Me.CName), textToApply & Me.CName)

        OrgFile = nomeFile
        ' SignFiles passes the derived password for every file, protected or not.
        data = System.Text.ASCIIEncoding.ASCII.GetBytes(Password)
        Myreader = New iTextSharp.text.pdf.PdfReader(OrgFile, data)
        ' This Shared setting affects every PdfReader created afterwards, not just this one.
        If Myreader.IsEncrypted() Then iTextSharp.text.pdf.PdfReader.AllowOpenWithFullPermissions = True
        TempFile = IO.Path.GetDirectoryName(OrgFile) & "\" & IO.Path.GetFileNameWithoutExtension(OrgFile) & ".tmp"
        If IO.File.Exists(TempFile) Then IO.File.Delete(TempFile)
        fos = New IO.FileStream(TempFile, IO.FileMode.Create, IO.FileAccess.Write)
        stamper = New iTextSharp.text.pdf.PdfStamper(Myreader, fos)
        ' Re-encrypts with the same user password, so a protected report stays protected after
        ' stamping.
        If Myreader.IsEncrypted() Then stamper.SetEncryption(True, Password, "", iTextSharp.text.pdf.PdfWriter.AllowPrinting Or iTextSharp.text.pdf.PdfWriter.AllowScreenReaders)

        tb = iTextSharp.text.pdf.BaseFont.CreateFont(iTextSharp.text.pdf.BaseFont.HELVETICA, iTextSharp.text.pdf.BaseFont.CP1252, iTextSharp.text.pdf.BaseFont.NOT_EMBEDDED)

        For j = 0 To Myreader.NumberOfPages - 1
            ' Over content draws on top of the existing page. Pages are numbered from 1, hence j +
            ' 1.
            canvas = stamper.GetOverContent(j + 1)
            canvas.SaveState()
            canvas.BeginText()
            canvas.SetFontAndSize(tb, FontSign)
            ' (5, 5) is measured in PDF points from the bottom-left corner of the page.
            canvas.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_LEFT, textToApply, 5, 5, 0)
            canvas.EndText()
            canvas.RestoreState()
        Next

        stamper.Close()
        fos.Close()
        Myreader.Close()
        ' The original is deleted first because Rename fails when the target name already exists.
        IO.File.Delete(OrgFile)
        Rename(TempFile, OrgFile)

        Return True
    End Function


    ''' <summary>
    ''' Alternative stamping routine that builds a new document with PdfWriter, sized from page 1.
    ''' It writes textSign at (5, 5) in 12-point Helvetica on each new page and replaces nomeFile
    ''' with the result. Any exception returns False.
    ''' </summary>
    Public Function exAddTextSign(ByVal nomeFile As String, ByVal textSign As String) As Boolean
        Try
            Dim reader As New iTextSharp.text.pdf.PdfReader(nomeFile)
            Dim TempFile As String = IO.Path.GetDirectoryName(nomeFile) & "\" _
                                    & IO.Path.GetFileNameWithoutExtension(nomeFile) & ".tmp"
            If IO.File.Exists(TempFile) Then
                IO.File.Delete(TempFile)
            End If

            ' create stream for writing pdf
            Dim fs As New System.IO.FileStream(TempFile, IO.FileMode.Create, IO.FileAccess.Write)
            Dim document As New iTextSharp.text.Document(reader.GetPageSizeWithRotation(1))
            Dim writer As iTextSharp.text.pdf.PdfWriter = iTextSharp.text.pdf.PdfWriter.GetInstance(document, fs)

            ' document open'
            document.Open()
            For i As Integer = 1 To reader.NumberOfPages
                Dim page As iTextSharp.text.pdf.PdfImportedPage = writer.GetImportedPage(reader, i)
                document.NewPage()
                Dim bf = iTextSharp.text.pdf.BaseFont.CreateFont(iTextSharp.text.pdf.BaseFont.HELVETICA, iTextSharp.text.pdf.BaseFont.CP1252, iTextSharp.text.pdf.BaseFont.NOT_EMBEDDED)
                Dim importedPage = writer.GetImportedPage(reader, i)
                Dim cb = writer.DirectContent
                cb.BeginText()
                cb.SetFontAndSize(bf, 12)
                cb.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_LEFT, textSign, 5, 5, 0)
                cb.EndText()
            Next

            ' close and dispose all
            document.Close()
            writer.Close()
            reader.Close()
            IO.File.Delete(nomeFile)
            Rename(TempFile, nomeFile)

            Return True
        Catch
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Produces an attached CMS signature, NomeFile.p7m, with BouncyCastle and the certificate's
    ''' CSP key. The signed attributes include a signing-certificate-v2 entry holding the SHA-256
    ''' hash of the certificate (OID 2.16.840.1.101.3.4.2.1 is SHA-256), which ties the signer
    ''' certificate to the signature. The certificate itself is also added to the output. Any
    ''' exception returns False.
    ''' </summary>
    Public Function SignFileBC(NomeFile As String, cert As Security.Cryptography.X509Certificates.X509Certificate2) As Boolean
        Try
            ' Impostazione Attributi

            Dim sha256 = New Security.Cryptography.SHA256Managed()
            Dim certenchash = sha256.ComputeHash(cert.RawData)

            Dim essCertIdv2 = New EssCertIDv2(
             New Org.BouncyCastle.Asn1.X509.AlgorithmIdentifier(New DerObjectIdentifier("2.16.840.1.101.3.4.2.1")),
             certenchash)

            Dim signingCertificateV2 = New SigningCertificateV2(New EssCertIDv2() {essCertIdv2})

            Dim signingCertificateV2Attr =
            New Org.BouncyCastle.Asn1.Cms.Attribute(
              Org.BouncyCastle.Asn1.Pkcs.PkcsObjectIdentifiers.IdAASigningCertificateV2,
              New DerSet(signingCertificateV2))

            Dim v = New Asn1EncodableVector()
            v.Add(signingCertificateV2Attr)
            Dim attrval As AttributeTable
            attrval = New AttributeTable(v)

            Dim cmsGen As New CryptoUpgNet.NonExportablePK.CmsSignedDataGenWithRsaCsp

            Dim rsaCsp = DirectCast(cert.PrivateKey, Security.Cryptography.RSACryptoServiceProvider)

            Dim certChain As Org.BouncyCastle.X509.X509Certificate = Org.BouncyCastle.Security.DotNetUtilities.FromX509Certificate(cert)
            cmsGen.MyAddSigner(rsaCsp, certChain, Pkcs.PkcsObjectIdentifiers.RsaEncryption.Id, "2.16.840.1.101.3.4.2.1", attrval, Nothing)

            Dim chain As New List(Of Org.BouncyCastle.X509.X509Certificate)
            chain.Add(certChain)
            Dim store = Org.BouncyCastle.Utilities.Collections.CollectionUtilities.CreateStore(chain)
            cmsGen.AddCertificates(store)

            Dim myFile As New IO.FileInfo(NomeFile)
            Dim myCmsProcessableFile = New Org.BouncyCastle.Cms.CmsProcessableFile(myFile)
            ' True encapsulates the file content, so the .p7m holds the document as well as the
            ' signature.
            Dim signedCms As Org.BouncyCastle.Cms.CmsSignedData = cmsGen.Generate(myCmsProcessableFile, True)
            IO.File.WriteAllBytes(NomeFile & ".p7m", signedCms.GetEncoded())
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Produces an attached CMS signature with .NET SignedCms: the signer is identified by issuer
    ''' and serial number, the digest is SHA-256, a signing-time attribute is added, and only the
    ''' end certificate is included. The output is FileName &amp; '_NoBC.p7m'. An empty file makes
    ''' File2Array return Nothing, which ContentInfo rejects with an exception.
    ''' </summary>
    Public Function SignFile(FileName As String, cert As System.Security.Cryptography.X509Certificates.X509Certificate2) As String
        ' Leggo il contenuto del file
        Dim TargFile As Byte() = File2Array(FileName)
        ' leggo il content info del file
        Dim cont As New Security.Cryptography.Pkcs.ContentInfo(TargFile)

        ' creo un oggetto SignedCms
        Dim scms As New Security.Cryptography.Pkcs.SignedCms(cont, False)

        ' Definisco una nuova busta pkcs7 per il file che deve essere firmato
        Dim CmsSign As Security.Cryptography.Pkcs.CmsSigner
        ' Setto il CmsSigner col CertificatoDigitale
        CmsSign = New Security.Cryptography.Pkcs.CmsSigner(Security.Cryptography.Pkcs.SubjectIdentifierType.IssuerAndSerialNumber, cert)
        ' Setto Certificato incluso in BUSTA PKCS#7: CADES_BES
        CmsSign.IncludeOption = Security.Cryptography.X509Certificates.X509IncludeOption.EndCertOnly
        ' OID of SHA-256.
        CmsSign.DigestAlgorithm = New Security.Cryptography.Oid("2.16.840.1.101.3.4.2.1")
        CmsSign.SignedAttributes.Add(New Security.Cryptography.Pkcs.Pkcs9SigningTime)
        CmsSign.IncludeOption = Security.Cryptography.X509Certificates.X509IncludeOption.EndCertOnly
        Dim x = CmsSign.Certificate.GetPublicKey.ToString

        ' Firmo il file p7m
        scms.ComputeSignature(CmsSign, False)


        ' Codifico e scrivo su disco
        IO.File.WriteAllBytes(FileName & "_NoBC.p7m", scms.Encode())
        ' The function is declared As String, so this Boolean is returned as the text 'True'.
        Return True
    End Function
    ''' <summary>
    ''' Writes byteData to sFile after deleting the same name under the current directory, ignoring
    ''' any error from that delete. The result is inverted: False on success, True when the write
    ''' fails.
    ''' </summary>
    Private Function Array2File(ByVal byteData() As Byte, ByVal sFile As String) As Boolean

        'Apre il file per Scritture Binarie dalla Cartella Corrente

        On Error Resume Next
        IO.File.Delete(CurDir() & "\" & sFile)

        On Error GoTo Err_Array2File
        Dim fsWrite2 As New System.IO.FileStream(sFile, IO.FileMode.Create)
        'Scrive il Buffer nel file
        fsWrite2.Write(byteData, 0, byteData.Length)
        'Chiude il file
        fsWrite2.Close()

        'Passa alla funzione il valore false nel caso ok.
        Array2File = False
        Exit Function
Err_Array2File:
        Array2File = True
    End Function
    ''' <summary>
    ''' Reads a whole file into an array sized to its length. An empty file gives Nothing.
    ''' </summary>
    Private Function File2Array(ByVal sFile As String) As Byte()
        Dim FileLen As Long 'Variabili ricerca info su file

        'Apre il file per Letture Binarie dalla Cartella Corrente
        Dim oFileInfo As New System.IO.FileInfo(sFile)
        ' Istanza oggetto FileStream per accesso al file binario
        Dim oFileStream As System.IO.FileStream = oFileInfo.OpenRead

        FileLen = oFileStream.Length
        ' Se il file contiene dati...
        If FileLen > 0 Then
            ' dimensiona al giusto il buffer di lettura
            Dim ByteData(FileLen - 1) As Byte
            ' legge il file e alimenta il buffer ByteData()
            oFileStream.Read(ByteData, 0, FileLen)
            'Chiude il file
            oFileStream.Close()
            'Passa alla funzione il valore del Buffer
            Return ByteData
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Searches six stores in order: LocalMachine TrustedPeople and My, CurrentUser TrustedPeople
    ''' and My, then both Root stores. It returns the first certificate whose Subject contains 'CN='
    ''' followed by subject. This is a substring test, so 'CN=AB' also matches a subject containing
    ''' 'CN=ABC'. When nothing matches, it shows a message and returns Nothing.
    ''' </summary>
    Public Shared Function FindCertificateBySubject(ByVal subject As String) As System.Security.Cryptography.X509Certificates.X509Certificate2
        Dim certstore As New List(Of System.Security.Cryptography.X509Certificates.X509CertificateCollection)
        ' search in selected stores
        certstore.Add(CertificateCollection(Security.Cryptography.X509Certificates.StoreName.TrustedPeople, Security.Cryptography.X509Certificates.StoreLocation.LocalMachine))
        certstore.Add(CertificateCollection(Security.Cryptography.X509Certificates.StoreName.My, Security.Cryptography.X509Certificates.StoreLocation.LocalMachine))
        certstore.Add(CertificateCollection(Security.Cryptography.X509Certificates.StoreName.TrustedPeople, Security.Cryptography.X509Certificates.StoreLocation.CurrentUser))
        certstore.Add(CertificateCollection(Security.Cryptography.X509Certificates.StoreName.My, Security.Cryptography.X509Certificates.StoreLocation.CurrentUser))
        certstore.Add(CertificateCollection(Security.Cryptography.X509Certificates.StoreName.Root, Security.Cryptography.X509Certificates.StoreLocation.LocalMachine))
        certstore.Add(CertificateCollection(Security.Cryptography.X509Certificates.StoreName.Root, Security.Cryptography.X509Certificates.StoreLocation.CurrentUser))
        ' search the subject a particular field inside the certificates str
        For Each store As System.Security.Cryptography.X509Certificates.X509CertificateCollection In certstore
            For Each cert As System.Security.Cryptography.X509Certificates.X509Certificate2 In store
                ' You can use props for search the subject and it complete str or method like as Contains
                If InStr(cert.Subject, "CN=" & subject) > 0 Then Return cert
            Next
        Next
        MsgBox("Certificato CNS non installato ...")
        ' If not found subject then return null
        Return Nothing
    End Function

    ''' <summary>
    ''' Opens the store read-only and returns its certificates.
    ''' </summary>
    Public Shared Function CertificateCollection(ByVal storeName As System.Security.Cryptography.X509Certificates.StoreName, ByVal storeLocation As System.Security.Cryptography.X509Certificates.StoreLocation) As System.Security.Cryptography.X509Certificates.X509CertificateCollection
        Dim store As New System.Security.Cryptography.X509Certificates.X509Store(storeName, storeLocation)
        store.Open(System.Security.Cryptography.X509Certificates.OpenFlags.ReadOnly)
        Return store.Certificates
    End Function
    ''' <summary>
    ''' An empty folder clears the list and shows a message instead of listing.
    ''' </summary>
    Private Sub btnLoadPdf_Click(sender As Object, e As EventArgs) Handles btnLoadPdf.Click
        Dim AppoPath As String() = System.IO.Directory.GetFiles(Me.txtPdfPath.Text)
        If AppoPath.Length = 0 Then
            LstPDF.Items.Clear()
            MsgBox("Nessun file presente nella cartella preimpostata!")
        Else
            LoadPDFFiles()
        End If
    End Sub
    ''' <summary>
    ''' Needs fDecPdf, at least one checked row and a confirmation before signing.
    ''' </summary>
    Private Sub CmdSign_Click(sender As Object, e As EventArgs) Handles CmdSign.Click
        If Not fDecPdf Then
            MsgBox("Funzione non abilitata ... contattare GalreTix!")
            Return
        End If
        Dim nSelected As Int32
        For Each itm As ListViewItem In LstPDF.Items
            If itm.Checked Then nSelected += 1
        Next
        If nSelected = 0 Then
            MsgBox("Selezionare i files da firmare ... ")
            Exit Sub
        End If
        If MsgBox("Attenzione!! Chiudere eventuali documenti se aperti con altre applicazioni  ..." & vbCrLf & "Confermare elaborazione firma di " & nSelected & " file(s) selezionati?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then Exit Sub
        SignFiles()
    End Sub
    Private Sub btnChkAll_Click(sender As Object, e As EventArgs) Handles btnChkAll.Click
        For Each itm As ListViewItem In LstPDF.Items
            itm.Checked = True
        Next
    End Sub
    Private Sub btnUnchkAll_Click(sender As Object, e As EventArgs) Handles btnUnchkAll.Click
        For Each itm As ListViewItem In LstPDF.Items
            itm.Checked = False
        Next
    End Sub
    Private Sub LstPDF_SelectedIndexChanged(sender As Object, e As EventArgs)

    End Sub

    ''' <summary>
    ''' Opens the ready-list file in the built-in viewer. The derived password goes to the clipboard
    ''' for pasting, and the label about it shows only for protected files. SetPdfModule passes this
    ''' form's settings and the password to the viewer's module. Column 9 is the file name in the
    ''' LoadReadyFiles layout.
    ''' </summary>
    Private Sub lstCollection_DoubleClick(sender As Object, e As EventArgs) Handles lstCollection.DoubleClick
        Dim myFileName As String = Me.txtPdfPath.Text & Me.lstCollection.SelectedItems(0).SubItems(9).Text
        If IO.File.Exists(myFileName) Then
            Dim frm As New FrmPDF()
            frm.lblClipboard.Visible = IsPasswordProtected(myFileName)
            frm.Text = myFileName
            frm.PdfReader.src = myFileName
            Clipboard.SetText(CreatePdfPassword(System.IO.Path.GetFileNameWithoutExtension(myFileName)))
            SetPdfModule(myFileName)
            frm.Show()
        End If
    End Sub

    Private Sub lstCollection_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstCollection.SelectedIndexChanged

    End Sub

    Private Sub LstPDF_Click(sender As Object, e As EventArgs) Handles LstPDF.Click

    End Sub

    ''' <summary>
    ''' Same as the ready-list double-click, but only while ChkView is checked.
    ''' </summary>
    Private Sub LstPDF_DoubleClick(sender As Object, e As EventArgs) Handles LstPDF.DoubleClick
        Dim myFileName As String = Me.txtPdfPath.Text & Me.LstPDF.SelectedItems(0).SubItems(9).Text
        If IO.File.Exists(myFileName) And ChkView.Checked Then
            Dim frm As New FrmPDF()
            frm.lblClipboard.Visible = IsPasswordProtected(myFileName)
            frm.Text = myFileName
            frm.PdfReader.src = myFileName
            Clipboard.SetText(CreatePdfPassword(System.IO.Path.GetFileNameWithoutExtension(myFileName)))
            SetPdfModule(myFileName)
            frm.Show()
        End If
    End Sub

    ' FrmPDF works on ModCNS_PDF's values: it gets this form's settings and the report's password.
    Private Sub SetPdfModule(ByVal myFileName As String)
        m_CNS_CName = CName
        m_CNS_Pin = PIN
        m_CNS_SignedString = SignedString
        PDF_FlagSignText = flagSignText
        m_PDF_SignText = signText
        m_PDF_PathAllegati = PathAllegati
        m_PDF_DefaultPath = Me.txtPdfPath.Text
        ' Same derivation as the clipboard copy, so the viewer and the clipboard agree.
        m_PDF_Password = CreatePdfPassword(System.IO.Path.GetFileNameWithoutExtension(myFileName))
    End Sub

    Private Sub LstPDF_SelectedIndexChanged_1(sender As Object, e As EventArgs) Handles LstPDF.SelectedIndexChanged

    End Sub
    ''' <summary>
    ''' Protects each row that is not already protected with its derived password; when fCheck is
    ''' True, only checked rows. Column 8 gets 'Ok &gt; password', 'Errore !!' or 'Già Protetto'.
    ''' The wait form shows the current report and its password.
    ''' </summary>
    Private Sub AddFilesPassword(lst As ListView, fCheck As Boolean)
        Dim appo As Boolean
        Dim FullName, psw As String
        Dim f As New FrmWaitMsg()
        For Each itm As ListViewItem In lst.Items
            If (fCheck And itm.Checked) Or Not fCheck Then
                FullName = Me.txtPdfPath.Text & itm.SubItems(9).Text
                appo = IsPasswordProtected(FullName)
                If Not appo Then
                    psw = CreatePdfPassword(itm.SubItems(9).Text)
                    f.Show()
                    f.lblText.Text = "Protezione referto: " & itm.SubItems(0).Text & " " & itm.SubItems(1).Text & vbCrLf & "Password = " & psw
                    f.Refresh()
                    ' The old password is empty because the file opened without one.
                    appo = PasswordAssign(FullName, "", psw)
                    If appo Then
                        itm.SubItems(8).Text = "Ok > " & psw
                    Else
                        itm.SubItems(8).Text = "Errore !!"
                    End If
                Else
                    itm.SubItems(8).Text = "Già Protetto"
                End If
            End If
        Next
        f.Hide()
        MsgBox("Processo terminato.")
    End Sub

    ''' <summary>
    ''' Emails each row's report as an attachment; when fCheck is True, only checked rows. Each
    ''' report is copied to Referto_Analisi.pdf in the folder so the attachment always has that
    ''' name. After a successful send, the copy, the report and any .enc sibling are deleted; after
    ''' a failure only the copy is. The list is cleared at the end, so callers reload it.
    ''' </summary>
    Private Sub sendEmails(sender As Object, lst As ListView, fCheck As Boolean)
        If emailEnabled Then
            Dim Appo As Integer = MsgBox("Confermare l'invio delle email con Referto in allegato?", MsgBoxStyle.YesNo)
            If Appo = MsgBoxResult.Yes Then
                Dim f As New FrmWaitMsg()
                For Each itm As ListViewItem In lst.Items
                    If (fCheck And itm.Checked) Or Not fCheck Then
                        ' Rows with an address that cannot be parsed are skipped, with a message
                        ' only when the address is not empty.
                        If IsValidEmailFormat(itm.SubItems(6).Text) Then
                            Dim TargPdf As String = Me.txtPdfPath.Text & itm.SubItems(9).Text
                            Dim ReferPdf As String = Me.txtPdfPath.Text & "Referto_Analisi.pdf"
                            Dim PassProtect As Boolean = IsPasswordProtected(TargPdf)
                            Dim resultAttach As MsgBoxResult = MsgBoxResult.Yes

                            ' An unprotected report is announced in a message and then not sent.
                            If Not PassProtect Then
                                MsgBox("Referto NON PROTETTO da password per: " & itm.SubItems(0).Text & " " & itm.SubItems(1).Text, MsgBoxStyle.OkCancel)
                                resultAttach = MsgBoxResult.No
                            End If
                            If PassProtect Or resultAttach = MsgBoxResult.Yes Then
                                ' The same copy name is reused for every row.
                                FileCopy(TargPdf, ReferPdf)
                                f.Show()
                                f.lblText.Text = "Invio Email al Paziente: " & itm.SubItems(0).Text & " " & itm.SubItems(1).Text & vbCrLf & itm.SubItems(6).Text
                                f.Refresh()
                                If SendEmail(itm.SubItems(6).Text, itm.SubItems(0).Text & " " & itm.SubItems(1).Text, ReferPdf) Then
                                    Dim deleted As Boolean = False
                                    ' Retries until both deletions succeed or the user cancels;
                                    ' Cancel leaves the remaining files in place.
                                    Do While deleted = False
                                        Try
                                            If IO.File.Exists(ReferPdf) Then Kill(ReferPdf)
                                            Kill(TargPdf)
                                            deleted = True
                                        Catch ex As Exception
                                            deleted = (MsgBox("Errore su cancellazione del file  ... chiudere il documento se aperto in visualizzazione ....", MsgBoxStyle.RetryCancel) = MsgBoxResult.Cancel)
                                        End Try
                                    Loop

                                    ' se esite cancello .ENC
                                    TargPdf = Mid(TargPdf, 1, TargPdf.Length - 4) & ".enc"
                                    ' The .enc name is the report path with its last four
                                    ' characters replaced.
                                    If IO.File.Exists(TargPdf) Then
                                        Try
                                            Kill(TargPdf)
                                            deleted = True
                                        Catch ex As Exception
                                            deleted = (MsgBox("Errore su cancellazione del file .enc", MsgBoxStyle.RetryCancel) = MsgBoxResult.Cancel)
                                        End Try
                                    End If

                                Else
                                    ' The send failed, so only the copy is removed; the report
                                    ' stays for a later attempt.
                                    Kill(ReferPdf)
                                End If
                            End If
                        Else
                            If itm.SubItems(6).Text.Length > 0 Then MsgBox("Indirizzo non valido: " & itm.SubItems(6).Text)
                        End If
                    End If
                Next
                f.Hide()
                MsgBox("Processo terminato.")
                lst.Items.Clear()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Valid when MailAddress can parse the text. Empty or malformed text makes the constructor
    ''' throw, which gives False.
    ''' </summary>
    Function IsValidEmailFormat(s As String) As Boolean
        Try
            Dim mail As New System.Net.Mail.MailAddress(s)
        Catch
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Sends one message from the configured sender to DestEmail. An empty AttachFileName sends the
    ''' notification subject and body with no attachment; otherwise it sends the second pair with
    ''' the file attached. Only Send is inside the Try, so a bad sender or recipient address, or a
    ''' non-numeric port, raises an exception out of the call. A send failure shows the exception
    ''' and returns False.
    ''' </summary>
    Private Function SendEmail(ByVal DestEmail As String, ByVal DestName As String, ByVal AttachFileName As String) As Boolean
        Dim client As New System.Net.Mail.SmtpClient()
        Dim mailMessage As New System.Net.Mail.MailMessage()

        Dim fromAddress As New Net.Mail.MailAddress(emailSender, emailSenderName)
        Dim toAddress As New Net.Mail.MailAddress(DestEmail, DestName)

        client.Credentials = New System.Net.NetworkCredential(emailUsername, emailPassword)
        ' smtpPort is text and is converted to Integer here.
        client.Port = smtpPort
        client.Host = smtpServerName
        client.EnableSsl = smtpSSL
        ' Sets a 60-second limit on the send.
        client.Timeout = 60000
        mailMessage.From = fromAddress

        mailMessage.To.Add(toAddress)
        mailMessage.Subject = IIf(AttachFileName = "", emailObject, emailObject2)
        mailMessage.Body = IIf(AttachFileName = "", emailBody, emailBody2)
        If Not AttachFileName = "" Then
            mailMessage.Attachments.Add(New System.Net.Mail.Attachment(AttachFileName))
        End If
        Try
            client.Send(mailMessage)

            ' Disposing the attachments releases the file handle, so the caller can delete the
            ' attached copy straight away.
            For Each attachment As Net.Mail.Attachment In mailMessage.Attachments
                attachment.Dispose()
            Next

            mailMessage.Attachments.Dispose()
            mailMessage.Dispose()
            mailMessage = Nothing
            client = Nothing
            Return True
        Catch ex As Exception
            MsgBox("Errore su invio Email .... il file .pdf non verrà cancellato .... (riprovare più tardi o controllare  le impostazioni della posta in uscita ..)" & vbCrLf & vbCrLf & ex.ToString())
            For Each attachment As Net.Mail.Attachment In mailMessage.Attachments
                attachment.Dispose()
            Next

            mailMessage.Attachments.Dispose()
            mailMessage.Dispose()
            mailMessage = Nothing
            client = Nothing
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Tab index 1 is the upload tab and shows the ready list; any other tab reloads the PDF list.
    ''' </summary>
    Private Sub TabFiles_Click(sender As Object, e As EventArgs) Handles TabFiles.Click
        If TabFiles.SelectedIndex = 1 Then
            LoadReadyFiles()
        Else
            LoadPDFFiles()
        End If

    End Sub
    ''' <summary>
    ''' Chooses the list from the sender's name. A control named 'cmdEmail' works on the checked
    ''' rows of LstPDF; any other sender works on every row of lstCollection. The name is read
    ''' late-bound. The chosen list is reloaded afterwards because sendEmails clears it.
    ''' </summary>
    Private Sub CmdEmail2_Click(sender As Object, e As EventArgs) Handles CmdEmail2.Click
        If Not fDecMail Then
            MsgBox("Funzione non abilitata ... contattare GalreTix!")
            Return
        End If
        Dim lst As ListView = IIf(sender.name = "cmdEmail", LstPDF, lstCollection)
        Dim fCheck As Boolean = (sender.name = "cmdEmail")
        If lst.Items.Count = 0 Then
            MsgBox("Nessun file pronto per l'invio!")
            Return
        End If
        sendEmails(sender, lst, fCheck)
        If sender.name = "cmdEmail" Then
            LoadPDFFiles()
        Else
            LoadReadyFiles()
        End If
    End Sub

    ''' <summary>
    ''' Appending pages would change a signed report's content, so signed names are refused before
    ''' AppendFiles runs. A row must be selected.
    ''' </summary>
    Private Sub AggiungiAllegatoPDFToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AggiungiAllegatoPDFToolStripMenuItem.Click
        If Not fDecPdf Then
            MsgBox("Funzione non abilitata ... contattare GalreTix!")
            Return
        End If

        Dim InputFile As String
        InputFile = System.IO.Path.GetFileNameWithoutExtension(Me.LstPDF.SelectedItems(0).SubItems(9).Text)
        If SignedString.Length > 0 Then
            If InputFile.Contains(SignedString) Then
                MsgBox("Il referto risulta firmato digitalmente ... !!")
                Return
            End If
        End If
        AppendFiles(InputFile, Me.PathAllegati)
    End Sub

    ''' <summary>
    ''' Appends the pages of PDFs chosen by the user to fileName.pdf in the folder and returns the
    ''' resulting path. The new file is named '&lt;base&gt;_+&lt;n&gt;.pdf', where n counts every
    ''' file appended so far. Appending 2 files to 'A_B' gives 'A_B_+2.pdf'; appending 3 more to
    ''' that gives 'A_B_+5.pdf'. The original is deleted on success. For a protected file, a cancel
    ''' or a failure, the original path is returned.
    ''' </summary>
    Public Function AppendFiles(ByVal fileName As String, ByVal iniPath As String) As String
        Dim InputFile As String = Me.txtPdfPath.Text & fileName & ".pdf"
        If IsPasswordProtected(InputFile) Then
            MsgBox("Pdf protetto da Password ... non modificabile!")
            Return InputFile
        End If

        Dim openFileDialog1 As New OpenFileDialog With {.Multiselect = True}
        With openFileDialog1
            .InitialDirectory = iniPath
            If openFileDialog1.ShowDialog = DialogResult.OK Then
                Dim Appo As Long = MsgBox("Confermare l'accodamento di n. " & CStr(openFileDialog1.FileNames.Length) & " Files PDF?", MsgBoxStyle.YesNo)
                If Appo = MsgBoxResult.No Then Return InputFile
                ' Val reads the leading digits after '_+', so the earlier count carries over; the
                ' base name is the text before the suffix.
                Dim scan As Integer = InStr(fileName, "_+")
                Dim offset As Integer
                If Not scan = 0 Then
                    offset = Val(Mid(fileName, scan + 2))
                    InputFile = Mid(fileName, 1, scan - 1)
                Else
                    InputFile = System.IO.Path.GetFileNameWithoutExtension(InputFile)
                End If

                Dim OrgFile As String = Me.txtPdfPath.Text & fileName & ".pdf"
                InputFile = Me.txtPdfPath.Text & InputFile & "_+" & CStr(offset + openFileDialog1.FileNames.Length) & ".pdf"

                ' The original goes first, so its pages lead the combined document.
                Dim f As New List(Of String)
                f.Add(OrgFile)

                For Each File As String In openFileDialog1.FileNames
                    f.Add(File)
                Next

                If AppendToDocument(OrgFile, f, InputFile) Then
                    Kill(OrgFile)
                    MsgBox("Elaborazione terminata!")
                Else
                    InputFile = OrgFile
                End If

            End If
        End With
        Return InputFile

    End Function
    ''' <summary>
    ''' Concatenates every page of each file in pdfList, in list order, into outputPdfPath. On any
    ''' error it shows a message, closes the partial output and tries to delete it, then returns
    ''' False.
    ''' </summary>
    Private Function AppendToDocument(ByVal sourcePdfPath As String, ByVal pdfList As List(Of String), ByVal outputPdfPath As String) As Boolean
        Dim outputStream As New System.IO.FileStream(outputPdfPath, IO.FileMode.Create)
        Dim outputDoc As iTextSharp.text.pdf.PdfConcatenate = _
            New iTextSharp.text.pdf.PdfConcatenate(outputStream)
        Try
            For Each sourceFile As String In pdfList

                Dim FileStream As IO.FileStream
                FileStream = New IO.FileStream(sourceFile, IO.FileMode.Open)
                Dim inputDoc As iTextSharp.text.pdf.PdfReader
                inputDoc = New iTextSharp.text.pdf.PdfReader(FileStream)
                ' Selecting pages 1 to NumberOfPages keeps the whole document.
                Dim ListPage As List(Of Integer) = New List(Of Integer)

                For i As Integer = 1 To inputDoc.NumberOfPages
                    ListPage.Add(i)
                Next
                ' read input  pdf files here
                inputDoc.SelectPages(ListPage)
                ' add to output
                outputDoc.AddPages(inputDoc)
                inputDoc.Close()
                FileStream.Close()
            Next
            outputDoc.Close()
            outputStream.Close()
            Return True
        Catch
            MsgBox("Si è verificato un errore durante l'elaborazione .... assicurarsi che i file .pdf non siano aperti da altre applicazioni e siano privi di password!")
            If IO.File.Exists(outputPdfPath) Then
                outputStream.Close()
                Try
                    IO.File.Delete(outputPdfPath)
                Catch

                End Try
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes the selected file of whichever list is visible, after confirmation, then reloads
    ''' that list through its button. A row must be selected.
    ''' </summary>
    Private Sub EliminaToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EliminaToolStripMenuItem.Click

        Dim myFileName As String
        If Me.LstPDF.Visible Then
            myFileName = Me.txtPdfPath.Text & Me.LstPDF.SelectedItems(0).SubItems(9).Text
        Else
            myFileName = Me.txtPdfPath.Text & Me.lstCollection.SelectedItems(0).SubItems(9).Text
        End If
        Dim Appo As Long = MsgBox("Conferma eliminazione del file: " & myFileName & "?", MsgBoxStyle.YesNo)
        If Appo = MsgBoxResult.Yes Then
            Try
                Kill(myFileName)
            Catch
                MsgBox("Errore inaspettato ... verificare che il file non sia aperto da altre applicazioni ...")
            End Try
            If Me.LstPDF.Visible Then
                btnLoadPdf.PerformClick()
            Else
                btnAddReady.PerformClick()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Needs fDecPdf and a selected LstPDF row.
    ''' </summary>
    Private Sub ProteggiRefertoConPaswordToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ProteggiRefertoConPaswordToolStripMenuItem.Click
        If Not fDecPdf Then
            MsgBox("Funzione non abilitata ... contattare GalreTix!")
            Return
        End If

        PasswordMng(Me.txtPdfPath.Text & Me.LstPDF.SelectedItems(0).SubItems(9).Text)
    End Sub
    ''' <summary>
    ''' Changes one report's password interactively and refuses signed reports. An unprotected file
    ''' gets a new password, with the derived one proposed. A protected file asks for the current
    ''' and the new password, both prefilled with the derived one. InputBox returns an empty string
    ''' on Cancel, which ends the unprotected case. For a protected file, an empty new password is
    ''' passed on only after the user confirms removing protection.
    ''' </summary>
    Public Function PasswordMng(ByVal InputPdf As String) As Boolean

        Dim InputFile As String = System.IO.Path.GetFileNameWithoutExtension(InputPdf)
        If SignedString.Length > 0 Then
            If InputFile.Contains(SignedString) Then
                MsgBox("Il referto risulta firmato digitalmente ... !!")
                Return False
            End If
        End If
        If Not IsPasswordProtected(InputPdf) Then

            Me.pdfPassword = CreatePdfPassword(InputFile)
            Me.pdfPassword = InputBox("Digitare la nuova Password di protezione", , Me.pdfPassword)
            If Me.pdfPassword = "" Then Return True
            If PasswordAssign(InputPdf, "", Me.pdfPassword) Then
                MsgBox("Il documento è ora protetto dalla Password: " & Me.pdfPassword)
            End If
            Return False

        Else
            If MsgBox("Referto già protetto ... proseguire?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then Return True
            Me.pdfPassword = CreatePdfPassword(InputFile)
            Dim oldPassword As String = Me.pdfPassword
            oldPassword = InputBox("Digitare l'attuale Password di protezione", , oldPassword)
            Me.pdfPassword = InputBox("Digitare la nuova Password di protezione", , Me.pdfPassword)
            ' Identical old and new passwords mean there is nothing to change.
            If oldPassword = Me.pdfPassword Then
                MsgBox("Nessuna variazione richiesta !!")
                Return False
            End If
            If Me.pdfPassword = "" Then
                Dim appo As Boolean = (MsgBox("Annullare la protezione?", MsgBoxStyle.YesNo) = MsgBoxResult.No)
                If appo Then Return True
            End If
            If Not PasswordAssign(InputPdf, oldPassword, Me.pdfPassword) Then Return False
            If Me.pdfPassword = "" Then Return True
            MsgBox("Il documento è ora protetto dalla Password: " & Me.pdfPassword)
            Return False

        End If
        Return False

    End Function

    ''' <summary>
    ''' Rewrites inputPdf, opened with oldPassword, encrypted with pdfPassword as the user password
    ''' and with printing and screen readers allowed. The result goes to a .tmp sibling; then the
    ''' original is moved to temp.pdf in the folder, the .tmp is renamed into place and temp.pdf is
    ''' removed. On error both streams are closed, a message is shown and False is returned; the
    ''' original stays, and a .tmp may be left behind.
    ''' </summary>
    Public Function PasswordAssign(ByVal inputPdf As String, ByVal oldPassword As String, ByVal pdfPassword As String) As Boolean
        Dim fs As IO.FileStream = Nothing, fsTemp As IO.FileStream = Nothing
        Try
            Dim TargPdf As String = System.IO.Path.GetFileNameWithoutExtension(inputPdf)

            fs = New IO.FileStream(inputPdf, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
            Dim TempFile As String = System.IO.Path.GetDirectoryName(inputPdf) & "\" & System.IO.Path.GetFileNameWithoutExtension(inputPdf) & ".tmp"
            fsTemp = New IO.FileStream(TempFile, IO.FileMode.Create, IO.FileAccess.Write)

            Dim pwd As Byte() = System.Text.ASCIIEncoding.ASCII.GetBytes(oldPassword)
            Dim PdfDoc2 As New iTextSharp.text.pdf.PdfReader(fs, pwd)
            ' Shared setting that also affects every later PdfReader.
            If PdfDoc2.IsEncrypted() Then iTextSharp.text.pdf.PdfReader.AllowOpenWithFullPermissions = True
            iTextSharp.text.pdf.PdfEncryptor.Encrypt(PdfDoc2, fsTemp, True, pdfPassword, "", iTextSharp.text.pdf.PdfWriter.AllowPrinting Or iTextSharp.text.pdf.PdfWriter.AllowScreenReaders)
            fs.Close()
            fsTemp.Close()

            ' A leftover temp.pdf would make Rename fail, so it is removed first.
            If IO.File.Exists(Me.txtPdfPath.Text & "temp.pdf") Then IO.File.Delete(Me.txtPdfPath.Text & "temp.pdf")
            Rename(inputPdf, Me.txtPdfPath.Text & "temp.pdf")
            IO.File.Delete(inputPdf)
            Rename(TempFile, inputPdf)
            IO.File.Delete(Me.txtPdfPath.Text & "temp.pdf")

            Return True
        Catch ex As Exception
            If fs IsNot Nothing Then fs.Close()
            If fsTemp IsNot Nothing Then fsTemp.Close()
            MsgBox("Errore inaspettato ... verificare correttezza password ...")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Derives an 8-character lowercase hex password from fields 0, 1, 3 and 4 of the name. The sum
    ''' has four parts: the character codes of the first and last characters of field 0 times
    ''' 999999, and the same for field 1; field 4 as a number times 99999; and the numbers in
    ''' characters 1–2 and 4–5 of field 3 times 9999. For example, 'AB', 'CD', '10x20', '3' give
    ''' 130999869 + 134999865 + 299997 + 299970 = 266599701, hex FE3FD15, which becomes 'fe3fd150'.
    ''' </summary>
    Public Function CreatePdfPassword(ByVal fileName As String) As String

        ' Adding '.pdf', SignedString or a '_+n' suffix changes only the last field. So a name
        ' with more than five fields keeps its password through signing and appending.
        Dim Appo As String = StringItemNum(fileName, 0)
        ' Fields 0 and 1 must be non-empty and field 3 must have at least five characters, or
        ' Substring throws.
        Dim Metric1 As Long = (Val(Asc(Appo.Substring(0, 1))) + Val(Asc(Appo.Substring(Appo.Length - 1, 1)))) * 999999

        Dim Appo2 As String = StringItemNum(fileName, 1)
        Dim Metric2 As Long = (Val(Asc(Appo2.Substring(0, 1))) + Val(Asc(Appo2.Substring(Appo2.Length - 1, 1)))) * 999999

        Dim Appo3 As String = StringItemNum(fileName, 3)
        Dim Metric3 As Long = Val(StringItemNum(fileName, 4)) * 99999


        Dim Metric4 As Long = (Val(Appo3.Substring(0, 2)) + Val(Appo3.Substring(3, 2))) * 9999

        ' Appending zeros pads a shorter hex string to eight characters; a longer one is cut to
        ' its first eight.
        Return (Hex(Metric1 + Metric2 + Metric3 + Metric4) & "00000000").Substring(0, 8).ToLower
    End Function

    ''' <summary>
    ''' Keeps a trailing separator so file names can be appended directly to the folder text.
    ''' Setting Text raises this event once more, when the test already passes.
    ''' </summary>
    Private Sub txtPdfPath_TextChanged(sender As Object, e As EventArgs) Handles txtPdfPath.TextChanged
        If Not Mid(txtPdfPath.Text, txtPdfPath.Text.Length, 1) = IO.Path.DirectorySeparatorChar Then txtPdfPath.Text = txtPdfPath.Text & IO.Path.DirectorySeparatorChar
    End Sub

    ''' <summary>
    ''' Opens the selected file of the visible list with the system's default application.
    ''' </summary>
    Private Sub ApriConPDFReaderToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ApriConPDFReaderToolStripMenuItem.Click
        Dim File As String
        If Me.LstPDF.Visible Then
            File = Me.txtPdfPath.Text & Me.LstPDF.SelectedItems(0).SubItems(9).Text
        Else
            File = Me.txtPdfPath.Text & Me.lstCollection.SelectedItems(0).SubItems(9).Text
        End If
        If IO.File.Exists(File) Then
            ' Mono 6 no longer hands a document to the desktop's opener by itself (mono/mono#19836).
            If Environment.OSVersion.Platform = PlatformID.Unix Then System.Diagnostics.Process.Start("xdg-open", """" & File & """") Else System.Diagnostics.Process.Start(File)
        End If

    End Sub

    ''' <summary>
    ''' The attachment and password actions are offered only while LstPDF, the signing list, is
    ''' visible.
    ''' </summary>
    Private Sub ContextMenuStrip1_Opened(sender As Object, e As EventArgs) Handles ContextMenuStrip1.Opened
        Dim CTL As Control = Me.ContextMenuStrip1.SourceControl
        If Me.LstPDF.Visible Then
            Me.AggiungiAllegatoPDFToolStripMenuItem.Enabled = True
            Me.ProteggiRefertoConPaswordToolStripMenuItem.Enabled = True
        Else
            Me.AggiungiAllegatoPDFToolStripMenuItem.Enabled = False
            Me.ProteggiRefertoConPaswordToolStripMenuItem.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Tries to open the file without a password. BadPasswordException means a user password is
    ''' needed and gives True; a readable file gives False. Other errors, such as a missing or
    ''' damaged file, propagate to the caller.
    ''' </summary>
    Public Shared Function IsPasswordProtected(ByVal pdfFullname As String) As Boolean
        Try
            Dim reader As New iTextSharp.text.pdf.PdfReader(pdfFullname)
            reader.Close()
            Return False
        Catch e As iTextSharp.text.pdf.BadPasswordException
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Encrypts inputFile into outputFile with TripleDES, using the ASCII bytes of Key and KeyIV.
    ''' The key must be 16 or 24 bytes and the IV 8 bytes, or setting them throws. Errors are shown
    ''' and give False. The return type is not declared, so the Boolean comes back as Object.
    ''' </summary>
    Private Function EncryptFile(ByVal inputFile As String, ByVal outputFile As String, ByVal Key As String, ByVal KeyIV As String)
        Try
            ' Declare the cryptographic service provider
            Dim cryptic As New Security.Cryptography.TripleDESCryptoServiceProvider
            ' Setup the key
            cryptic.Key = System.Text.ASCIIEncoding.ASCII.GetBytes(Key)
            ' Setup the Initialization Vector
            cryptic.IV = System.Text.ASCIIEncoding.ASCII.GetBytes(KeyIV)

            ' Create the streams and encryptor
            Dim fsOut As New IO.FileStream(outputFile, IO.FileMode.Create)
            Dim ds As New System.Security.Cryptography.CryptoStream(fsOut, _
                cryptic.CreateEncryptor, Security.Cryptography.CryptoStreamMode.Write)

            Dim fsIn As New IO.FileStream(inputFile, IO.FileMode.Open)
            ' Copies byte by byte through the encrypting stream, exactly as many bytes as the
            ' input holds.
            For total_done As Long = 1 To fsIn.Length
                ds.WriteByte(CByte(fsIn.ReadByte()))
            Next
            fsIn.Close()

            ' Close the crypto stream to be sure
            ds.Close()
            ' The crypto stream is closed first, which writes the final padded block.
            fsOut.Close()

            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try
    End Function

    Public Function EncryptData(ByVal plaintext As String) As String

        Dim TripleDES As New Security.Cryptography.TripleDESCryptoServiceProvider
        TripleDES.Key = System.Text.ASCIIEncoding.ASCII.GetBytes(UnObfuscateString("QGGNOO-6:,,:MMFMF3,2+6<;", 127))
        TripleDES.IV = System.Text.ASCIIEncoding.ASCII.GetBytes(UnObfuscateString("MFMFGNOO", 127))
        Dim textBytes As Byte() = System.Text.UnicodeEncoding.Unicode.GetBytes(plaintext)
        Dim ms As New IO.MemoryStream
        Dim encStream As New Security.Cryptography.CryptoStream(ms, TripleDES.CreateEncryptor(), Security.Cryptography.CryptoStreamMode.Write)
        encStream.Write(textBytes, 0, textBytes.Length)
        encStream.FlushFinalBlock()

        Return Convert.ToBase64String(ms.ToArray)
    End Function

    ''' <summary>
    ''' Reverses EncryptData. Text that is not valid Base64, or that does not decrypt to correct
    ''' padding, gives an empty string instead of an error.
    ''' </summary>
    Public Function DecryptData(ByVal encryptedText As String) As String
        Dim TripleDES As New Security.Cryptography.TripleDESCryptoServiceProvider
        TripleDES.Key = System.Text.ASCIIEncoding.ASCII.GetBytes(UnObfuscateString("QGGNOO-6:,,:MMFMF3,2+6<;", 127))
        TripleDES.IV = System.Text.ASCIIEncoding.ASCII.GetBytes(UnObfuscateString("MFMFGNOO", 127))
        Try
            Dim encryptedBytes As Byte() = Convert.FromBase64String(encryptedText)
            Dim ms = New IO.MemoryStream
            Dim decStream = New Security.Cryptography.CryptoStream(ms, TripleDES.CreateDecryptor(), Security.Cryptography.CryptoStreamMode.Write)
            decStream.Write(encryptedBytes, 0, encryptedBytes.Length)
            decStream.FlushFinalBlock()
            Return System.Text.UnicodeEncoding.Unicode.GetString(ms.ToArray)
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' XORs each character code with x. Applying it twice with the same x returns the input, and
    ''' the length never changes.
    ''' </summary>
    Public Function xStr(sIn As String, x As Integer) As String
        Dim i As Integer
        Dim sRet As String
        Dim iLen As Integer
        sRet = ""
        iLen = Len(sIn)
        For i = 1 To iLen
            sRet = sRet & Chr(Asc(Mid(sIn, i, 1)) Xor x)
        Next
        xStr = sRet
    End Function

    ''' <summary>
    ''' Reorders sInput, taking the characters at positions n, n-2, … down to 1, then n-1, n-3, …,
    ''' and XORs the result with x. With n = 5, 'abcde' is reordered to 'ecadb' before the XOR.
    ''' </summary>
    Public Function ObfuscateString(sInput As String, x As Integer) As String
        Dim sA As String
        sA = ""
        Dim i, iLen As Integer
        iLen = Len(sInput)
        For i = iLen To 1 Step -2
            sA = sA & Mid(sInput, i, 1)
        Next
        For i = iLen - 1 To 1 Step -2
            sA = sA & Mid(sInput, i, 1)
        Next
        ObfuscateString = xStr(sA, x)
    End Function
    Public Function UnObfuscateString(sInput As String, x As Integer) As String
        Dim sReturn As String
        sReturn = ""
        Dim sA, sB As String
        sA = ""
        sB = ""
        Dim iLen, i, iMod, iDiv, iMarker As Integer
        iLen = Len(sInput)
        iMod = iLen Mod 2
        iDiv = iLen \ 2
        iMarker = iMod + iDiv
        ' For even lengths the partner at i + iDiv comes first. For odd lengths it comes second,
        ' and position 1 has no partner.
        For i = iMarker To 1 Step -1
            If iMod = 0 Then sReturn = sReturn & Mid(sInput, i + iDiv, 1)
            sReturn = sReturn & Mid(sInput, i, 1)
            If iMod = 1 And i <> 1 Then sReturn = sReturn & Mid(sInput, i + iDiv, 1)
        Next
        UnObfuscateString = xStr(sReturn, x)
    End Function

    ''' <summary>
    ''' Opens, through the shell, a PDF named after the product, relative to the current directory.
    ''' </summary>
    Private Sub btnHelp_Click(sender As Object, e As EventArgs) Handles btnHelp.Click
        System.Diagnostics.Process.Start(Application.ProductName & ".pdf")
    End Sub

    ''' <summary>
    ''' Needs fDecPdf, at least one checked row and a confirmation, then protects only the checked
    ''' rows.
    ''' </summary>
    Private Sub CmdPassword_Click(sender As Object, e As EventArgs) Handles CmdPassword.Click
        If Not fDecPdf Then
            MsgBox("Funzione non abilitata ... contattare GalreTix!")
            Return
        End If
        Dim nSelected As Int32
        For Each itm As ListViewItem In LstPDF.Items
            If itm.Checked Then nSelected += 1
        Next
        If nSelected = 0 Then
            MsgBox("Selezionare i files da proteggere con Password ... ")
            Exit Sub
        End If
        If MsgBox("Attenzione!! Chiudere eventuali documenti se aperti con altre applicazioni  ..." & vbCrLf & "Confermare assegnazione automatica Password per " & nSelected & " file(s) selezionati?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then Exit Sub
        AddFilesPassword(LstPDF, True)
    End Sub

    Private Sub btnFolder_Click(sender As Object, e As EventArgs) Handles btnFolder.Click
        ' Any error from showing the dialog is ignored.
        On Error Resume Next
        Dim openFileDialog1 As New OpenFileDialog With {.Multiselect = True}
        With openFileDialog1
            .InitialDirectory = Me.PdfPath
            .ShowDialog()
        End With


    End Sub
End Class
