Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs once as the form opens, and the order matters. Command-line switches are read first.
    ''' GetConfig then fills the fields and text boxes that the later steps read. Only after that is
    ''' the PDF list loaded and the email checkbox set.
    ''' </summary>
    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim cmdArg As String

        ' FrmPw is shown modally only when there are no arguments at all, so any single argument
        ' skips it.
        If My.Application.CommandLineArgs.Count = 0 Then
            FrmPw.ShowDialog()
        End If

        ' Each argument is lower-cased and tested by substring, not exact match, so "/DecPdf:x"
        ' also counts. Because of the ElseIf chain, one argument sets at most one flag.
        For Each cmdArg In My.Application.CommandLineArgs
            If cmdArg.ToLower.Contains("/decweb") Then
                fDecWeb = True
            ElseIf cmdArg.ToLower.Contains("/decmail") Then
                fDecMail = True
            ElseIf cmdArg.ToLower.Contains("/gosanidec") Then
                ' This switch clears fGosanital. The checks on email below read goSanital, which
                ' GetConfig can clear through the GoMelrilin element.
                fGosanital = False
            ElseIf cmdArg.ToLower.Contains("/decpdf") Then
                fDecPdf = True
            End If
        Next
        ' GetConfig must come before LoadPDFFiles, which reads txtPdfPath.Text, UploadSigned and
        ' SignedString as set by the configuration.
        GetConfig()
        TabFiles.SelectedTab = Firma
        chkSc.Checked = flagSC
        LoadPDFFiles()
        ' When goSanital is set, email notification is forced off and locked. Otherwise the box is
        ' pre-checked only if the configuration enables email.
        If goSanital Then
            ChkEmail.Checked = False
            ChkEmail.Enabled = False
        Else
            If emailEnabled Then ChkEmail.Checked = True
        End If
    End Sub

    Private Sub btnAddFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddFile.Click
        Dim fd As OpenFileDialog = New OpenFileDialog()
        fd.Multiselect = True
        With fd
            Dim strFileName As String
            Dim lstItem As ListViewItem

            .InitialDirectory = PdfPath

            ' The list is replaced only when the dialog returns OK, so cancelling keeps the
            ' current selection.
            If .ShowDialog() = DialogResult.OK Then
                lstCollection.Items.Clear()
                For Each strFileName In .FileNames
                    If My.Computer.FileSystem.FileExists(strFileName) Then
                        lstItem = New ListViewItem(IO.Path.GetFileName(strFileName))
                        ' The remote folder comes from four characters starting seven characters
                        ' after the first underscore. For "A_123456789X.pdf" the underscore is at
                        ' index 1, so Mid starts at 9 and yields "789X". The URL is then
                        ' server/Referti/789X/A_123456789X.pdf.
                        lstItem.SubItems.Add(txtFTPServer.Text & "/Referti/" & Mid(lstItem.Text, lstItem.Text.IndexOf("_") + 8, 4) & "/" & lstItem.Text) ' Aggiungiamo Directory  sotto-sotto cartella
                        lstItem.SubItems.Add("")
                        ' Column layout for lstCollection: 0 file name, 1 remote URL, 2 status
                        ' (empty until uploaded), 3 local full path. bWorker_DoWork relies on this
                        ' order.
                        lstItem.SubItems.Add(strFileName)
                        lstCollection.Items.Add(lstItem) ' Aggiungiamo l'ItemListView alla ListView
                    End If
                Next
                ' The counter starts at zero. bWorker_ProgressChanged later shows the number of
                ' the item in progress.
                lblCount.Text = "0 /" & CStr(lstCollection.Items.Count)
            End If
        End With
    End Sub

    Private Sub btnAction_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAction.Click
        ' RunWorkerAsync throws while the worker is running, so a second click during an upload is
        ' ignored.
        If Not bWorker.IsBusy Then bWorker.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' Accepts a server certificate only when the SSL policy reported no errors at all.
    ''' </summary>
    Private Shared Function CertificateHandler(ByVal sender As Object, ByVal certificate As System.Security.Cryptography.X509Certificates.X509Certificate, ByVal chain As System.Security.Cryptography.X509Certificates.X509Chain, ByVal SSLerror As System.Net.Security.SslPolicyErrors) As Boolean
        Return SSLerror = System.Net.Security.SslPolicyErrors.None
    End Function

    ''' <summary>
    ''' Runs on the worker thread. Form controls are touched only through Invoke, both for the
    ''' initial snapshot and for each status write. Items are uploaded one after another, and a
    ''' failure on one item does not stop the rest.
    ''' </summary>
    Private Sub bWorker_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bWorker.DoWork
        ' Upload the files in a thread; the list is read, and each status written, on the form's thread
        Dim items = CType(Invoke(New Func(Of ListViewItem())(Function() lstCollection.Items.Cast(Of ListViewItem).ToArray())), ListViewItem())
        For Each lstItem As ListViewItem In items
            Dim status As String
            Try
                ' Each item gets its own request, built from the URL in column 1 and the
                ' credentials loaded by GetConfig.
                Dim ftp As Net.FtpWebRequest = DirectCast(Net.FtpWebRequest.Create(New Uri(lstItem.SubItems(1).Text)), Net.FtpWebRequest)
                ' Set our credentials and options
                ftp.Credentials = New Net.NetworkCredential(FtpUsername, FtpPassword)
                ftp.Method = Net.WebRequestMethods.Ftp.UploadFile
                ftp.UseBinary = True
                ' Active-mode FTP without TLS. The server must be able to open the data connection
                ' back to this machine.
                ftp.UsePassive = False
                ftp.EnableSsl = False
                ' Create buffer variables, 1KB 'sample' data
                Dim buffer As Byte() = New Byte(1023) {}
                ' Starting at 1 lets the loop run the first read. Read returns 0 at end of file,
                ' which ends the loop.
                Dim bytesRead As Long = 1L
                Dim ttlRead As Long = 0 ' This var is for reporting back progress.

                Dim fInfo As New IO.FileInfo(lstItem.SubItems(3).Text)
                Dim UploadFileReader As IO.FileStream = fInfo.OpenRead()
                Dim fileSize As Long = UploadFileReader.Length

                ' Get a requeststream that ftps (duh..) our 1KB 'samples'.
                Dim uploadStream As IO.Stream = ftp.GetRequestStream()

                While bytesRead >= 1L
                    bytesRead = UploadFileReader.Read(buffer, 0, 1024)
                    If bytesRead > 0L Then
                        uploadStream.Write(buffer, 0, CInt(bytesRead))
                        ttlRead = ttlRead + bytesRead
                        ' The percentage is taken after each 1 KB chunk. For a 2500-byte file the
                        ' reports are CInt(40.96)=41, CInt(81.92)=82 and 100. An empty file
                        ' reports nothing and avoids dividing by zero.
                        If fileSize > 0 Then
                            ' Make our 'percent' int and report that back to the background worker.
                            Dim percent As Integer = CInt((CDbl(ttlRead) / CDbl(fileSize) * 100))
                            ' The user state is the 1-based position of the item in the snapshot,
                            ' shown by the progress handler as "n / total".
                            bWorker.ReportProgress(percent, Array.IndexOf(items, lstItem) + 1)
                        End If
                    End If
                End While
                ' Close/dispose our uploadstream and fileReader
                uploadStream.Close()
                UploadFileReader.Close()
                status = "File caricato!"
            Catch ex As Exception
                ' Inside a Catch, VB's Err object reflects the caught exception, so its number and
                ' description describe the failure.
                status = "Errore " & CStr(Err.Number) & " - " & Err.Description
            End Try
            ' The result, success or error text, is always written to column 2 on the UI thread
            ' before the next item starts.
            Invoke(New MethodInvoker(Sub() lstItem.SubItems(2).Text = status))
        Next
    End Sub

    ''' <summary>
    ''' Runs on the UI thread, so it may update the bar and labels directly.
    ''' </summary>
    Private Sub bWorker_ProgressChanged(ByVal sender As System.Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles bWorker.ProgressChanged
        pBar.Value = e.ProgressPercentage
        lblPercent.Text = CStr(e.ProgressPercentage) & " %"
        ' The total is read live from the list, while the item number comes from the worker's
        ' snapshot.
        lblCount.Text = CStr(CInt(e.UserState)) & " / " & CStr(lstCollection.Items.Count)
    End Sub

    Private Sub bWorker_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bWorker.RunWorkerCompleted
        MsgBox("Finish!")
    End Sub

    '##################################
    ' Funziona
    '##################################

    Sub UploadFile(ByVal _FileName As String, ByVal _UploadPath As String, ByVal _FTPUser As String, ByVal _FTPPass As String)

        ' Uploads a single file synchronously on the calling thread. It writes to pBar and
        ' lblPercent directly, so it has to be called from the UI thread, and the form stays
        ' unresponsive until the transfer ends.
        Dim _FileInfo As New System.IO.FileInfo(_FileName)

        ' Create FtpWebRequest object from the Uri provided
        Dim _FtpWebRequest As System.Net.FtpWebRequest = CType(System.Net.FtpWebRequest.Create(New Uri(_UploadPath)), System.Net.FtpWebRequest)

        ' Provide the WebPermission Credintials
        _FtpWebRequest.Credentials = New System.Net.NetworkCredential(_FTPUser, _FTPPass)

        ' By default KeepAlive is true, where the control connection is not closed
        ' after a command is executed.
        _FtpWebRequest.KeepAlive = False

        ' set timeout for 20 seconds
        _FtpWebRequest.Timeout = 20000

        ' Specify the command to be executed.
        _FtpWebRequest.Method = System.Net.WebRequestMethods.Ftp.UploadFile

        ' Specify the data transfer type.
        _FtpWebRequest.UseBinary = True

        ' Notify the server about the size of the uploaded file
        _FtpWebRequest.ContentLength = _FileInfo.Length

        ' The buffer size is set to 2kb
        Dim buffLength As Integer = 2048
        ' In VB the bound is the upper index, so buffLength - 1 gives exactly 2048 bytes.
        Dim buff(buffLength - 1) As Byte

        ' Opens a file stream (System.IO.FileStream) to read the file to be uploaded
        Dim _FileStream As System.IO.FileStream = _FileInfo.OpenRead()

        ' The local file is opened before this Try, so a missing or locked file throws to the
        ' caller instead of showing the error box below.
        Try
            ' Stream to which the file to be upload is written
            Dim _Stream As System.IO.Stream = _FtpWebRequest.GetRequestStream()

            ' Read from the file stream 2kb at a time
            Dim contentLen As Integer = _FileStream.Read(buff, 0, buffLength)


            ' Initialize the bytes transferred counter
            Dim lngCountr As Long = 0


            ' Till Stream content ends
            Do While contentLen <> 0

                ' Write Content from the file stream to the FTP Upload Stream
                _Stream.Write(buff, 0, contentLen)

                ' Count the bytes transferred
                lngCountr += contentLen
                ' The guard avoids dividing by zero for an empty file. A 4096-byte file shows 50
                ' and then 100.
                If _FileInfo.Length > 0 Then
                    Dim percent As Integer = CInt((CDbl(lngCountr) / CDbl(_FileInfo.Length) * 100))
                    pBar.Value = percent
                    lblPercent.Text = CStr(percent)
                End If

                ' Read the next set of bytes from the file content
                contentLen = _FileStream.Read(buff, 0, buffLength)
            Loop

            ' Close the file stream and the Request Stream
            _Stream.Close()
            ' Closing the request stream completes the FTP upload on the server side.
            _Stream.Dispose()
            _FileStream.Close()
            _FileStream.Dispose()
        Catch ex As Exception
            ' Upload errors are only displayed, and the method returns normally either way.
            MessageBox.Show(ex.Message, "Upload Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub btnUpload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpload.Click
        ' Publishing stays disabled unless the /decweb switch was given at start.
        If Not fDecWeb Then
            MsgBox("Funzione non abilitata ... contattare GalreTix!")
            Exit Sub
        End If

        If lstCollection.Items.Count = 0 Then
            MsgBox("Nessun file pronto per l'Upload!")
            ' Clearing an already empty list only keeps the view consistent before leaving.
            lstCollection.Items.Clear()
            Exit Sub
        End If

        ' The confirmation text mentions Email/SMS only when ChkEmail is checked.
        If MsgBox("Confermare pubblicazione files" & IIf(ChkEmail.Checked, " ed invio Email/SMS di Notifica?", "?"), vbYesNo) = vbYes Then
            UploadFiles()
        End If


    End Sub

    Private Sub CmdUpload2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdUpload2.Click
        For Each lstItem As ListViewItem In lstCollection.Items
            ' My.Computer.Network.UploadFile with showUI True displays its own progress dialog.
            ' The last argument is a connection timeout of 100 milliseconds, and files go one
            ' after another on the UI thread.
            My.Computer.Network.UploadFile(lstItem.SubItems(3).Text, lstItem.SubItems(1).Text, FtpUsername, FtpPassword, True, 100)
        Next
    End Sub

    Private Sub btnSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSettings.Click
        FrmSettings.ShowDialog()
        ' Reloading right after the modal dialog closes applies any saved changes immediately.
        GetConfig()
    End Sub

    ''' <summary>
    ''' Reads the XML settings file into the form's fields and text boxes. Fields are not reset
    ''' first, so a setting removed from the file keeps its previous value when this runs again
    ''' after the settings dialog.
    ''' </summary>
    Private Sub GetConfig()

        Dim XMLDoc As New System.Xml.XmlDocument
        ' With no resolver, Load does not fetch external DTDs or entities referenced by the file.
        XMLDoc.XmlResolver = Nothing

        'Settings DeleteAfterEmail
        Dim flagDAE As Boolean = False

        ' A missing or malformed file throws here, and there is no Catch in this method.
        XMLDoc.Load(IniFileName)

        Dim xmlnode As System.Xml.XmlNode
        ' With no Settings root, the document's own children are scanned, so a file whose root is
        ' itself a section such as Ftp is still read.
        xmlnode = XMLDoc.SelectSingleNode("Settings")
        If IsNothing(xmlnode) Then
            xmlnode = XMLDoc
        End If

        ' Sections are matched by element name. Unknown sections and unknown names inside them are
        ' ignored.
        For Each node As System.Xml.XmlNode In xmlnode
            Select Case node.Name
                ' FTP Settings
                Case "Ftp", "FtpSettings"
                    ' Each child of a section is cast to XmlElement, so the sections are expected
                    ' to hold elements only.
                    For Each element As System.Xml.XmlElement In node
                        Select Case element.Name
                            Case "ServerName"
                                FtpServerName = element.InnerText
                                txtFTPServer.Text = FtpServerName
                            Case "Username"
                                FtpUsername = element.InnerText
                            Case "Password"
                                ' Passwords and the PIN are stored encrypted and pass through
                                ' DecryptData on load.
                                FtpPassword = DecryptData(element.InnerText)
                            Case "PdfPath"
                                PdfPath = element.InnerText
                                txtPdfPath.Text = PdfPath
                            Case "PathAllegati" : PathAllegati = element.InnerText
                            Case "PathArchPdf" : PathArchPdf = element.InnerText

                            ' CBool accepts "True"/"False" or a number. Any other text throws
                            ' InvalidCastException out of GetConfig.
                            Case "UploadSigned" : UploadSigned = CBool(element.InnerText)
                            Case "SignedString" : SignedString = element.InnerText

                            Case "DeleteFiles" : DeleteFiles = CBool(element.InnerText)
                            Case "DeleteAfterEmail"
                                DeleteAfterEmail = CBool(element.InnerText)
                                ' flagDAE records that DeleteAfterEmail was given explicitly, so
                                ' the DeleteFiles default at the end does not override it.
                                flagDAE = True
                            Case "UploadList" : UploadList = CBool(element.InnerText)
                            Case "FlagSC" : flagSC = CBool(element.InnerText)
                            Case "NoUpload" : flagNoUpload = CBool(element.InnerText)
                            Case "FlagArchPdf" : flagArchPdf = CBool(element.InnerText)

                            Case "DigitalSign" : DigitalSign = CBool(element.InnerText)
                            ' The mere presence of this element clears goSanital, and its text is
                            ' ignored.
                            Case "GoMelrilin" : goSanital = False

                            Case "PartIVA" : pIva = element.InnerText

                        End Select
                    Next
                Case "CNS"
                    For Each element As System.Xml.XmlElement In node
                        Select Case element.Name
                            Case "CName"
                                CName = element.InnerText
                            Case "PIN"
                                PIN = DecryptData(element.InnerText)
                            Case "FlagText"
                                flagSignText = CBool(element.InnerText)
                            Case "SignText"
                                signText = element.InnerText
                        End Select
                    Next

                Case "SMS" : ' Legge i dati di configurazione SMS
                    For Each element As System.Xml.XmlElement In node
                        Select Case element.Name
                            ' The SMS service number must be an integer, or CInt throws.
                            Case "Service" : smsService = CInt(element.InnerText)
                            Case "Sender" : smsSender = element.InnerText
                            Case "Username" : smsUsername = element.InnerText
                            Case "Password" : smsPassword = DecryptData(element.InnerText)
                            ' Both names fill the same message. sendEmails replaces "§PW" in it
                            ' with the PDF password.
                            Case "Msg", "EmailMsg" : smsEmail = element.InnerText
                            Case "WebMsg" : smsWeb = element.InnerText
                        End Select
                    Next

                Case "Email" : ' Legge i dati di configurazione EMAIL
                    For Each element As System.Xml.XmlElement In node
                        With element
                            Select Case .Name
                                ' When true, sendEmails mails reports even if they have no
                                ' password.
                                Case "EmailNoPassword" : flagEmailNoPw = CBool(.InnerText)

                                Case "EmailEnabled" : emailEnabled = CBool(.InnerText)
                                Case "SmtpServer" : smtpServerName = .InnerText
                                Case "SmtpPort" : smtpPort = .InnerText
                                Case "SmtpSSL" : smtpSSL = CBool(.InnerText)
                                ' A value of 0 is replaced with 20000 after the loop.
                                Case "SmtpTimeout" : smtpTimeout = CLng(.InnerText)
                                Case "EmailSender" : emailSender = .InnerText
                                Case "EmailUsername" : emailUsername = .InnerText
                                Case "EmailPassword" : emailPassword = DecryptData(.InnerText)
                                Case "EmailSenderName" : emailSenderName = .InnerText
                                Case "EmailObject" : emailObject = .InnerText
                                Case "EmailBody" : emailBody = .InnerText
                                Case "EmailObject2" : emailObject2 = .InnerText
                                Case "EmailBody2" : emailBody2 = .InnerText
                                Case "EmailObject3" : emailObject3 = .InnerText
                                Case "EmailBody3" : emailBody3 = .InnerText
                                Case "EmailCC" : emailCC = .InnerText
                                Case "EmailCCN" : emailCCN = .InnerText
                            End Select
                        End With
                    Next
            End Select
        Next
        ' For example, DeleteFiles True with no DeleteAfterEmail element gives True, but
        ' DeleteFiles True with DeleteAfterEmail False stays False.
        If DeleteFiles And Not flagDAE Then
            DeleteAfterEmail = True
        End If
        ' An unset or zero timeout becomes 20000.
        smtpTimeout = IIf(smtpTimeout = 0, 20000, smtpTimeout)
    End Sub

    Private Sub btnAddReady_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddReady.Click

        ' Every file counts here, not only PDFs, so a folder holding only other files still
        ' reaches LoadReadyFiles.
        Dim Files() As String = System.IO.Directory.GetFiles(txtPdfPath.Text)

        If Files.Count = 0 Then
            MsgBox("Nessun file preparato per l'upload!")
            lstCollection.Items.Clear()
            Exit Sub
        End If

        LoadReadyFiles()
    End Sub


    Private Sub MainForm_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
    End Sub

    ''' <summary>
    ''' Fills LstPDF with the PDFs waiting to be signed or protected. Each name is split on
    ''' underscores into the columns that the signing, password and email code read by index.
    ''' </summary>
    Sub LoadPDFFiles()
        Dim strFileName As String
        Dim strFullFileName As String

        Dim strPath As String
        Dim TempItem As ListViewItem

        ' Delete default file Referto_Analisi.pdf
        strFileName = txtPdfPath.Text & "Referto_Analisi.pdf"
        Try
            ' Removes the shared attachment copy that sendEmails writes for each report. A missing
            ' file is ignored.
            Kill(strFileName)
        Catch ex As Exception

        End Try

        ' The folder text is used as a string prefix for file names elsewhere, so it is expected
        ' to end with a backslash.
        strPath = txtPdfPath.Text
        Dim Files() As String = System.IO.Directory.GetFiles(strPath)
        LstPDF.Items.Clear()

        For Each strFullFileName In Files
            strFileName = System.IO.Path.GetFileName(strFullFileName)
            ' The extension test is case-insensitive on the last four characters, so "x.PDF"
            ' qualifies.
            If Microsoft.VisualBasic.Right(strFileName.ToLower, 4) = ".pdf" Then

                strFileName = System.IO.Path.GetFileNameWithoutExtension(strFullFileName)


                ' With UploadSigned set, only names without SignedString are listed, leaving
                ' signed copies to LoadReadyFiles.
                If Not UploadSigned Or (UploadSigned And (InStr(strFileName, SignedString) = 0)) Then
                    Try
                        ' Columns 0 to 4 are what sendEmails passes to UpdateLogFile as Cognome,
                        ' Nome, cf, DataAcc and NumAcc. Column 6 is the email address, 7 the
                        ' phone, 8 the status and 9 the file name.
                        TempItem = New ListViewItem(StringItemNum(strFileName, 0))
                        TempItem.SubItems.Add(StringItemNum(strFileName, 1))
                        TempItem.SubItems.Add(StringItemNum(strFileName, 2))
                        TempItem.SubItems.Add(StringItemNum(strFileName, 3))
                        TempItem.SubItems.Add(StringItemNum(strFileName, 4))
                        TempItem.SubItems.Add(StringItemNum(strFileName, 5))
                        Dim strEmail As String = StringItemNum(strFileName, 6)
                        Dim strTelefono = StringItemNum(strFileName, 7)
                        ' The phone field may end with #PU and a code: keep the number alone
                        If strTelefono.Contains("#PU") Then
                            ' For example, "333#PU7" becomes "333".
                            strTelefono = strTelefono.Substring(0, strTelefono.IndexOf("#PU"))
                        End If
                        If strEmail.Length > 0 And strFileName.Contains("@") Then
                            Dim iField = 7
                            ' The field count bounds the loop, so it stops even if no later field
                            ' contains "@".
                            While Not strEmail.Contains("@") And iField < Split(strFileName, "_").Length
                                strEmail = strEmail & "_" & strTelefono
                                iField = iField + 1
                                strTelefono = StringItemNum(strFileName, iField)
                            End While
                        End If
                        TempItem.SubItems.Add(strEmail)
                        ' Any SignedString text in the phone field is removed, so it never reaches
                        ' the SMS number.
                        TempItem.SubItems.Add(strTelefono.Replace(SignedString, ""))
                        Dim strStato As String
                        strStato = IIf(IsPasswordProtected(strFullFileName), "Pw ", "")
                        ' The result is "Pw ", "Firmato" or "Pw / Firmato", depending on
                        ' protection and on SignedString appearing in the full path.
                        strStato = strStato & IIf(strFullFileName.Contains(SignedString), IIf(strStato = "", "Firmato", "/ Firmato"), "")
                        TempItem.SubItems.Add(strStato)
                        ' Column 9 keeps the bare file name, which the double-click, password and
                        ' email code prefix with txtPdfPath.Text.
                        TempItem.SubItems.Add(System.IO.Path.GetFileName(strFullFileName))
                        LstPDF.Items.Add(TempItem)
                    Catch ex As Exception
                        ' nome errato !!!
                        Dim NewItem As New ListViewItem("Nome File Errato o Non Conforme")
                        ' Any exception while building the row puts a marker row into
                        ' lstCollection instead, holding the name without extension in column 3.
                        NewItem.SubItems.Add("*** NON CARICABILE ***")
                        NewItem.SubItems.Add("")
                        NewItem.SubItems.Add(strFileName)
                        lstCollection.Items.Add(NewItem)
                    End Try
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Returns the zero-based underscore-separated field at index, or "" when there are fewer
    ''' fields. For "A_B_C", index 1 gives "B", index 2 gives "C" and index 5 gives "". The last
    ''' field is returned only when it does not start with SignedString.
    ''' </summary>
    Private Function StringItemNum(ByVal s As String, ByVal index As Integer) As String
        Dim i, c As Integer
        Dim v As String
        v = s
        c = 0
        ' Each pass cuts the leading field off v and counts it in c, until the wanted field is
        ' reached or no underscore remains.
        While v.Length > 0
            i = InStr(v, "_")
            If i > 0 Then
                If c = index Then
                    Return Mid(v, 1, i - 1)
                Else
                    v = Mid(v, i + 1)
                    c = c + 1
                End If
            Else
                i = InStr(v, SignedString)
                ' With no underscore left, v is the last field. It is returned only when it is the
                ' requested one.
                Return IIf(c = index And Not i = 1, v, "")
            End If
        End While
        ' Reached only when v is emptied, as with an empty input or a trailing underscore, and
        ' then returns "".
        Return v
    End Function


    ''' <summary>
    ''' Fills lstCollection with PDFs ready for upload, using the same column layout as
    ''' LoadPDFFiles. Rows that fail to build are skipped silently.
    ''' </summary>
    Sub LoadReadyFiles()
        Dim strFileName As String
        Dim strFullFileName As String

        Dim strPath As String
        Dim TempItem As ListViewItem

        ' Delete default file Referto_Analisi.pdf
        strFileName = txtPdfPath.Text & "Referto_Analisi.pdf"
        Try
            Kill(strFileName)
        Catch ex As Exception
        End Try

        strPath = txtPdfPath.Text
        Dim Files() As String = System.IO.Directory.GetFiles(strPath)
        lstCollection.Items.Clear()
        For Each strFullFileName In Files
            If Microsoft.VisualBasic.Right(strFullFileName.ToLower, 4) = ".pdf" Then
                ' The filter below lists every PDF when UploadSigned is off. Otherwise it lists
                ' signed names plus any password-protected file. Or does not short-circuit, so
                ' every PDF is opened for the protection check.
                strFileName = System.IO.Path.GetFileNameWithoutExtension(strFullFileName)
                ' Verifica se Visualizzare i files firmati o normali

                If Not UploadSigned Or (UploadSigned And (strFileName.Contains(SignedString))) Or IsPasswordProtected(strFullFileName) Then
                    Try
                        TempItem = New ListViewItem(StringItemNum(strFileName, 0))
                        TempItem.SubItems.Add(StringItemNum(strFileName, 1))
                        TempItem.SubItems.Add(StringItemNum(strFileName, 2))
                        TempItem.SubItems.Add(StringItemNum(strFileName, 3))
                        TempItem.SubItems.Add(StringItemNum(strFileName, 4))
                        TempItem.SubItems.Add(StringItemNum(strFileName, 5))
                        Dim strEmail As String = StringItemNum(strFileName, 6)
                        Dim strTelefono = StringItemNum(strFileName, 7)
                        ' Unlike LoadPDFFiles, the "#PU" suffix is not trimmed here before the
                        ' email fields are rejoined.
                        If strEmail.Length > 0 And strFileName.Contains("@") Then
                            Dim iField = 7
                            While Not strEmail.Contains("@") And iField < Split(strFileName, "_").Length
                                strEmail = strEmail & "_" & strTelefono
                                iField = iField + 1
                                strTelefono = StringItemNum(strFileName, iField)
                            End While
                        End If
                        TempItem.SubItems.Add(strEmail)
                        TempItem.SubItems.Add(strTelefono.Replace(SignedString, ""))
                        Dim strStato As String = IIf(IsPasswordProtected(strFullFileName), "Pw ", "")
                        strStato = strStato & IIf(strFullFileName.Contains(SignedString), IIf(strStato = "", "Firmato", "/ Firmato"), "")
                        TempItem.SubItems.Add(strStato)
                        TempItem.SubItems.Add(System.IO.Path.GetFileName(strFullFileName))
                        lstCollection.Items.Add(TempItem)
                    Catch ex As Exception
                        ' nome errato !!!
                    End Try
                End If

            End If
        Next

        ' With fAutoLoad set, the upload starts right after loading once the user confirms.
        If fAutoLoad Then
            ' The count shown is every file in the folder, including non-PDFs and files the filter
            ' left out.
            If MsgBox(Files.Count & " File(s) pronti per l'upload ... premere 'Ok' per pubblicare i files sul sito o Annulla per interrompere e modificare le impostazioni.", vbOKCancel) = vbOK Then
                UploadFiles()
            End If
        End If

    End Sub
End Class
