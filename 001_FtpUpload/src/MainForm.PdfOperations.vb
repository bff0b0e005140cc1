Imports System.IO

Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Mail
Imports System.Text
Imports iTextSharp.text.pdf
Imports iTextSharp.text
Imports System.Threading
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds one message from the SMTP and address settings held in form fields and sends it.
    ''' Returns True only when Send succeeds. On a send failure it shows the exception text and
    ''' returns False, which lets a caller keep the PDF. Attachments are disposed on both paths, so
    ''' the attached file is released either way.
    ''' </summary>
    Private Function SendEmail(DestEmail As String, DestName As String, AttachFileName As String) As Boolean
        Dim smtp As New SmtpClient()
        Dim mailAttachment As System.Net.Mail.Attachment
        Dim mailMsg As New MailMessage()
        Dim emailSenderAddress As New MailAddress(emailSender, emailSenderName)
        Dim emailDestinatario As New MailAddress(DestEmail, DestName)

        smtp.Credentials = New System.Net.NetworkCredential(emailUsername, emailPassword)
        smtp.Port = smtpPort
        smtp.Host = smtpServerName
        smtp.EnableSsl = smtpSSL
        smtp.Timeout = smtpTimeout

        mailMsg = New MailMessage()
        mailMsg.From = emailSenderAddress
        mailMsg.[To].Add(emailDestinatario)
        ' CC and BCC each take one address string, and an empty string adds nothing.
        If emailCC <> "" Then mailMsg.CC.Add(emailCC)
        If emailCCN <> "" Then mailMsg.Bcc.Add(emailCCN)

        ' An empty AttachFileName selects the first subject and body templates, and a file name
        ' selects the second pair. In either case every "§N&C" becomes the recipient name, so
        ' "Dear §N&C" sent to "Smith" reads "Dear Smith".
        mailMsg.Subject = StrSubst(IIf(AttachFileName = "", emailObject, emailObject2), "§N&C", DestName)
        mailMsg.Body = StrSubst(IIf(AttachFileName = "", emailBody, emailBody2), "§N&C", DestName)

        If AttachFileName <> "" Then
            ' The attachment reads the file from its path, and the file stays open until the
            ' attachments are disposed below.
            mailAttachment = New System.Net.Mail.Attachment(AttachFileName)
            mailMsg.Attachments.Add(mailAttachment)
        End If
        Try
            smtp.Send(mailMsg)
            ' Disposing each attachment closes its file, which must happen before a caller can
            ' delete or move the PDF.
            For Each mailAttachment In mailMsg.Attachments
                mailAttachment.Dispose()
            Next

            mailMsg.Attachments.Dispose()
            mailMsg.Dispose()
            mailMsg = Nothing
            smtp = Nothing
            Return True
        Catch er As Exception
            MsgBox("Errore su invio Email .... il file .pdf non verrà cancellato .... (riprovare più tardi o controllare  le impostazioni della posta in uscita ..)" & vbCrLf & vbCrLf + er.ToString)
            For Each mailAttachment In mailMsg.Attachments
                mailAttachment.Dispose()
            Next

            mailMsg.Attachments.Dispose()
            mailMsg.Dispose()
            mailMsg = Nothing
            smtp = Nothing
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Replaces every occurrence of sOld, so "a§N&amp;Cb§N&amp;C" with "X" gives "aXbX". The
    ''' IndexOf test only skips Replace when there is no match, in which case s comes back
    ''' unchanged.
    ''' </summary>
    Function StrSubst(ByVal s As String, ByVal sOld As String, ByVal sNew As String) As String
        Dim t As String

        t = s
        If t.IndexOf(sOld) >= 0 Then
            t = t.Replace(sOld, sNew)
        End If

        StrSubst = t

    End Function
    Private Sub TabFiles_Click(sender As Object, e As EventArgs) Handles TabFiles.Click
        ' Tab index 1 is filled by LoadReadyFiles, and every other tab reloads the PDF list.
        If TabFiles.SelectedIndex = 1 Then
            LoadReadyFiles()
        Else
            LoadPDFFiles()
        End If
    End Sub
    Private Sub CmdEmail2_Click(sender As Object, e As EventArgs) Handles CmdEmail2.Click
        Dim lst As ListView
        Dim fCheck As Boolean
        If fDecMail = False Then
            MsgBox("Funzione non abilitata ... contattare GalreTix!")
            Exit Sub
        End If
        ' The sender's Name chooses the source. "cmdEmail" uses LstPDF with checking turned on,
        ' and any other name uses lstCollection with checking off. The same list is reloaded after
        ' sending so that it shows the new state of the folder.
        lst = IIf(sender.name = "cmdEmail", LstPDF, lstCollection)
        fCheck = (sender.name = "cmdEmail")
        ' An empty list stops here, before sendEmails is reached.
        If lst.Items.Count = 0 Then
            MsgBox("Nessun file pronto per l'invio!")
            Exit Sub
        End If

        sendEmails(sender, lst, fCheck)
        If sender.name = "cmdEmail" Then
            LoadPDFFiles()
        Else
            LoadReadyFiles()
        End If
    End Sub

    Private Sub AggiungiAllegatoPDFToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AggiungiAllegatoPDFToolStripMenuItem.Click
        ' When the fDecPdf flag is False, the handler stops before touching the selected row.
        If fDecPdf = False Then
            MsgBox("Funzione non abilitata ... contattare GalreTix!")
            Exit Sub
        End If
        Dim fSource As String
        ' Column 9 of the selected row holds the file name, and a row must be selected or
        ' SelectedItems(0) throws. A base name that contains a non-empty SignedString is refused,
        ' so signed reports are never merged.
        fSource = System.IO.Path.GetFileNameWithoutExtension(LstPDF.SelectedItems(0).SubItems(9).Text)
        If SignedString.Length > 0 AndAlso fSource.Contains(SignedString) Then
            MsgBox("Il referto risulta firmato digitalmente ... !!")
        Else
            Dim resultFileName As String
            resultFileName = AppendFiles(fSource, PathAllegati)
            If resultFileName <> "" Then
                btnLoadPdf.PerformClick()
                ' The viewer is redirected only when it is visible and titled with the old base
                ' name. It then gets the merged file's full path.
                If FrmPdf.Visible And FrmPdf.Text = fSource Then
                    FrmPdf.Text = resultFileName
                    FrmPdf.PdfReader.src = resultFileName
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Merges the report at txtPdfPath plus fileName plus ".pdf" with PDFs picked in a dialog
    ''' opened at iniPath. The merged file's name carries a running "_+N" count of appended files.
    ''' The new path is returned on success. A protected report, a cancelled dialog, a No answer or
    ''' a failed merge all return the original report path.
    ''' </summary>
    Public Function AppendFiles(fileName As String, iniPath As String) As String
        Dim allegato As String
        AppendFiles = txtPdfPath.Text & fileName & ".pdf"
        If IsPasswordProtected(AppendFiles) Then
            MsgBox("Pdf protetto da Password ... non modificabile!")
            Exit Function
        End If

        With New OpenFileDialog()
            .Multiselect = True
            .InitialDirectory = iniPath
            If .ShowDialog() = DialogResult.OK Then
                If MsgBox("Confermare l'accodamento di n. " & .FileNames.Count & " Files PDF?", MsgBoxStyle.YesNo) = vbNo Then
                    Exit Function
                End If
                Dim s As Integer
                Dim n As Integer
                Dim targetFile As String
                ' For "Report_+2", n is 7, s is Val("2") = 2 and the base is "Report". Without the
                ' marker, n is 0, which counts as False, and s stays 0.
                n = InStr(fileName, "_+")
                If n Then
                    s = Val(Mid(fileName, n + 2))
                    AppendFiles = Mid(fileName, 1, n - 1)
                Else
                    AppendFiles = Path.GetFileNameWithoutExtension(AppendFiles)
                End If
                targetFile = txtPdfPath.Text & fileName & ".pdf"
                ' The + binds before the &, so s plus the count is added first. "Report_+2" with 3
                ' files becomes "Report_+5.pdf", and a plain "Report" with 3 files becomes
                ' "Report_+3.pdf".
                AppendFiles = txtPdfPath.Text & AppendFiles & "_+" & s + .FileNames.Count & ".pdf"
                Dim fileList As New List(Of String)()
                ' The report goes first so its pages lead the output, followed by the picked files
                ' in dialog order.
                fileList.Add(targetFile)
                For Each allegato In .FileNames
                    fileList.Add(allegato)
                Next
                ' The original is deleted only after the merged file has been fully written. On
                ' failure AppendToDocument has already removed any partial output, and the
                ' original path is returned.
                If AppendToDocument(targetFile, fileList, AppendFiles) Then
                    Kill(targetFile)
                    MsgBox("Elaborazione terminata!")
                Else
                    AppendFiles = targetFile
                End If

            End If
        End With
    End Function

    ''' <summary>
    ''' Copies sourcePdfPath into outputPdfPath through a PdfStamper and embeds allegato.xml under
    ''' the name "MioAllegato.xml". The XML is read from the process's current directory, which is
    ''' not necessarily the executable's folder.
    ''' </summary>
    Private Function AttachToDocument(ByVal sourcePdfPath As String, ByVal pdfList As List(Of String), ByVal outputPdfPath As String) As Boolean
        Dim appPath = System.Environment.CurrentDirectory
        Dim reader As New PdfReader(sourcePdfPath)
        Dim outputStream As New FileStream(outputPdfPath, FileMode.OpenOrCreate)
        Dim stamper As New PdfStamper(reader, outputStream)

        Dim writer As PdfWriter = stamper.Writer
        Dim doc = New Document(PageSize.A4, 50, 50, 50, 50)
        Dim pdf = New iTextSharp.text.pdf.PdfCopy(doc, outputStream)
        pdf.Open()
        Dim FileSpec As PdfFileSpecification
        FileSpec = iTextSharp.text.pdf.PdfFileSpecification.FileEmbedded(writer, (appPath & "\allegato.xml"), "MioAllegato.xml", Nothing)

        stamper.AddFileAttachment(appPath & "\allegato.xml", FileSpec)
        stamper.Close()
        outputStream.Close()
        Return True
    End Function

    ''' <summary>
    ''' Shared, so it can run without a form instance. It opens the file through
    ''' RandomAccessFileOrArray with no password and walks every cross-reference entry looking for
    ''' image streams. Any failure opening or scanning the file shows its message and still returns
    ''' the list.
    ''' </summary>
    Public Shared Function ExtractImages(ByVal sourcePdf As String) As List(Of iTextSharp.text.Image)
        Dim result As List(Of iTextSharp.text.Image) = New List(Of iTextSharp.text.Image)()
        Dim raf As iTextSharp.text.pdf.RandomAccessFileOrArray = Nothing
        Dim reader As iTextSharp.text.pdf.PdfReader = Nothing
        Dim obj As iTextSharp.text.pdf.PdfObject = Nothing
        Dim pdfStream As iTextSharp.text.pdf.PdfStream = Nothing
        Dim si As Integer
        Try
            raf = New iTextSharp.text.pdf.RandomAccessFileOrArray(sourcePdf)
            reader = New iTextSharp.text.pdf.PdfReader(raf, Nothing)

            ' Object numbers run from 0 to XrefSize - 1. Free or unreadable entries come back as
            ' Nothing and are skipped.
            For si = 0 To reader.XrefSize - 1
                obj = reader.GetPdfObject(si)

                If Not IsNothing(obj) AndAlso obj.IsStream() Then
                    pdfStream = DirectCast(obj, iTextSharp.text.pdf.PdfStream)
                    Dim subtype As iTextSharp.text.pdf.PdfObject
                    subtype = pdfStream.Get(iTextSharp.text.pdf.PdfName.SUBTYPE)

                    ' The /Subtype value is compared by its string form against /Image.
                    If Not IsNothing(subtype) AndAlso subtype.ToString() = iTextSharp.text.pdf.PdfName.IMAGE.ToString() Then
                        ' GetStreamBytesRaw returns the bytes without applying the stream's
                        ' filters, so they are still in their stored encoding.
                        Dim rawStream As Byte() = iTextSharp.text.pdf.PdfReader.GetStreamBytesRaw(pdfStream)

                        If Not IsNothing(rawStream) Then

                            Try
                                Using ms As New MemoryStream(rawStream)

                                    ms.Position = 0
                                End Using
                            Catch ex As Exception
                            End Try
                        End If
                    End If
                End If
            Next

            reader.Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

        Return result

    End Function
    ''' <summary>
    ''' Appends every page of each file in pdfList, in list order, to outputPdfPath, creating or
    ''' overwriting it. Any exception shows a message, closes the output, tries to delete the
    ''' partial file and returns False.
    ''' </summary>
    Private Function AppendToDocument(ByVal sourcePdfPath As String, ByVal pdfList As List(Of String), ByVal outputPdfPath As String) As Boolean
        Dim outStream As New FileStream(outputPdfPath, FileMode.Create)
        Dim pdfDoc As New PdfConcatenate(outStream)
        Dim pages As List(Of Integer)
        Try
            For Each pdfFile In pdfList
                ' FileMode.Open on a path asks for read-write access. A missing, read-only or
                ' locked file therefore throws here, as a password-protected file does in
                ' PdfReader, and both cases fall into the Catch.
                Dim inputStream As FileStream = New FileStream(pdfFile, FileMode.Open)
                Dim reader As New PdfReader(inputStream)
                pages = New List(Of Integer)
                ' Pages are numbered from 1, so selecting 1 through NumberOfPages keeps the whole
                ' document.
                For index = 1 To reader.NumberOfPages
                    pages.Add(index)
                Next
                reader.SelectPages(pages)
                pdfDoc.AddPages(reader)
                reader.Close()
                inputStream.Close()
            Next
            pdfDoc.Close()
            outStream.Close()
            Return True
        Catch
            MsgBox("Si è verificato un errore durante l'elaborazione .... assicurarsi che i file .pdf non siano aperti da altre applicazioni e siano privi di password!")
            ' If the delete fails, the error is swallowed and the method still returns False.
            If File.Exists(outputPdfPath) Then
                outStream.Close()
                Try
                    File.Delete(outputPdfPath)
                Catch
                End Try
            End If
            Return False
        End Try
    End Function

    Private Sub EliminaToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EliminaToolStripMenuItem.Click
        Dim fFile As String
        ' The visible list decides which selection is deleted, and a row must be selected. A
        ' failed Kill shows a message, and the list is refreshed afterwards through its load
        ' button either way.
        If LstPDF.Visible Then
            fFile = txtPdfPath.Text & LstPDF.SelectedItems(0).SubItems(9).Text
        Else
            fFile = txtPdfPath.Text & lstCollection.SelectedItems(0).SubItems(9).Text
        End If

        If MsgBox("Conferma eliminazione del file: " & fFile & "?", vbYesNo) = vbYes Then
            Try
                Kill(fFile)
            Catch
                MsgBox("Errore inaspettato ... verificare che il file non sia aperto da altre applicazioni ...")
            End Try

            If LstPDF.Visible Then
                btnLoadPdf.PerformClick()
            Else
                btnAddReady.PerformClick()
            End If
        End If


    End Sub

    Private Sub ProteggiRefertoConPaswordToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ProteggiRefertoConPaswordToolStripMenuItem.Click
        If fDecPdf = False Then
            MsgBox("Funzione non abilitata ... contattare GalreTix!")
            Exit Sub
        End If
        ' Needs a selected LstPDF row. Column 9 joined to txtPdfPath gives the full path.
        PasswordMng(txtPdfPath.Text & LstPDF.SelectedItems(0).SubItems(9).Text)
    End Sub
    ''' <summary>
    ''' Runs the interactive password change for one report and stores the typed password in the
    ''' pdfPassword form field. Both prompts are prefilled with the password derived from the file
    ''' name. The result is True when the user declines a confirmation, when an empty password is
    ''' given for an unprotected file, and after a blank new password has been applied. Every other
    ''' path returns False, including refusals and failures.
    ''' </summary>
    Public Function PasswordMng(InputPdf As String) As Boolean
        Dim pdfFileName As String

        pdfFileName = Path.GetFileNameWithoutExtension(InputPdf)

        If SignedString.Length > 0 AndAlso pdfFileName.Contains(SignedString) Then
            MsgBox("Il referto risulta firmato digitalmente ... !!")
            PasswordMng = False
            Exit Function
        End If

        If Not IsPasswordProtected(InputPdf) Then
            pdfPassword = CreatePdfPassword(pdfFileName)
            ' InputBox returns "" on Cancel, so cancelling and clearing the box lead to the same
            ' exit.
            pdfPassword = InputBox("Digitare la nuova Password di protezione", "", pdfPassword)
            If pdfPassword = "" Then
                PasswordMng = True
                Exit Function
            Else
                If PasswordAssign(InputPdf, "", pdfPassword) Then
                    MsgBox("Il documento è ora protetto dalla Password: " & pdfPassword)
                    PasswordMng = False
                    Exit Function
                End If
            End If
        Else
            If MsgBox("Referto già protetto ... proseguire?", vbYesNo) = vbNo Then
                PasswordMng = True
                Exit Function
            End If
            pdfPassword = CreatePdfPassword(pdfFileName)
            Dim oldPsw As String = pdfPassword
            oldPsw = InputBox("Digitare l'attuale Password di protezione", "", oldPsw)
            pdfPassword = InputBox("Digitare la nuova Password di protezione", "", pdfPassword)
            ' If the current and new entries are equal, nothing is rewritten, because nothing
            ' would change.
            If oldPsw = pdfPassword Then
                MsgBox("Nessuna variazione richiesta !!")
                PasswordMng = False
                Exit Function
            End If
            If pdfPassword = "" Then
                If MsgBox("Annullare la protezione?", vbYesNo) = vbNo Then
                    PasswordMng = True
                    Exit Function
                End If
            End If
            ' A failed re-encryption leaves the function's default value, False.
            If Not PasswordAssign(InputPdf, oldPsw, pdfPassword) Then Exit Function
            If pdfPassword = "" Then
                PasswordMng = True
                Exit Function
            End If
            MsgBox("Il documento è ora protetto dalla Password: " & pdfPassword)
            PasswordMng = False
            Exit Function
        End If
        PasswordMng = False
    End Function

    ''' <summary>
    ''' Re-encrypts inputPdf into a .tmp file beside it, with pdfPassword as the user password and
    ''' an empty owner string. Printing and screen readers are allowed. The result is then swapped
    ''' in: the original moves to temp.pdf in txtPdfPath, the .tmp takes its name, and temp.pdf is
    ''' deleted. Any exception closes the streams, shows a message and returns False.
    ''' </summary>
    Public Function PasswordAssign(inputPdf As String, oldPassword As String, pdfPassword As String) As Boolean
        Dim inputStream As FileStream = Nothing, outputStream As FileStream = Nothing

        Try
            Dim tempFile As String

            inputStream = New FileStream(inputPdf, FileMode.Open, _
                                            FileAccess.Read, FileShare.Read)

            tempFile = Path.GetDirectoryName(inputPdf) & "\" & Path.GetFileNameWithoutExtension(inputPdf) & ".tmp"
            outputStream = New FileStream(tempFile, FileMode.Create, _
                                          FileAccess.Write)
            ' An empty oldPassword becomes an empty byte array, which is what an unencrypted file
            ' is opened with.
            Dim oldPwd As Byte() = System.Text.Encoding.ASCII.GetBytes(oldPassword)

            Dim reader As New PdfReader(inputStream, oldPwd)

            'Se - ad esempio - le password erano differenti ... Potrebbe essere forzato l'accesso al file 
            'senza l'offerta della password di encrypt con la riga seguente, non è però garantita la sicurezza.
            If reader.IsEncrypted Then PdfReader.AllowOpenWithFullPermissions = True

            ' In iTextSharp, True as the third argument selects 128-bit encryption.
            PdfEncryptor.Encrypt(reader, outputStream, True, pdfPassword, "", _
                                 PdfWriter.ALLOW_PRINTING Or _
                                  PdfWriter.ALLOW_SCREENREADERS)
            ' Both streams must be closed before the renames, because open handles would block
            ' moving the files.
            inputStream.Close()
            outputStream.Close()
            ' A leftover temp.pdf is removed first, because Rename fails when its target already
            ' exists.
            If File.Exists(txtPdfPath.Text & "temp.pdf") Then File.Delete(txtPdfPath.Text & "temp.pdf")

            Rename(inputPdf, txtPdfPath.Text & "temp.pdf")
            File.Delete(inputPdf)
            Rename(tempFile, inputPdf)

            File.Delete(txtPdfPath.Text & "temp.pdf")

            Return True
        Catch er As Exception
            If inputStream IsNot Nothing Then inputStream.Close()
            If outputStream IsNot Nothing Then outputStream.Close()
            MsgBox("Errore inaspettato ... verificare correttezza password ...")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Builds an 8-character lowercase hex password from items 0, 1, 3 and 4 of the file name as
    ''' returned by StringItemNum, or from the six characters after "#PU". Any exception, such as an
    ''' item that is too short, returns "00000000".
    ''' </summary>
    Public Function CreatePdfPassword(fileName As String) As String
        Try
            Dim puCode As String
            Dim acceptDate As String
            Dim surname As String = StringItemNum(fileName, 0)
            Dim firstName As String = StringItemNum(fileName, 1)
            Dim userPart1 As Long
            Dim userPart2 As Long
            Dim passwordPart1 As Long
            Dim passwordPart2 As Long

            ' Calcolo username
            userPart1 = (Val(Asc(surname.Substring(0, 1))) + _
                        Val(Asc(surname.Substring(surname.Length - 1, 1)))) * _
                        999999


            userPart2 = (Val(Asc(firstName.Substring(0, 1))) + _
                       Val(Asc(firstName.Substring(firstName.Length - 1, 1)))) * _
                       999999

            ' Calcolo password (con e senza #PU)
            If fileName.Contains("#PU") = False Then
                acceptDate = StringItemNum(fileName, 3)
                ' IIf evaluates both branches. If Paziente_ID gives more than 18159, that value is
                ' used as is; otherwise it is multiplied by 99999. "A123" gives 10123, so the part
                ' is 1012289877.
                passwordPart1 = IIf(Val(Paziente_ID(StringItemNum(fileName, 4))) > 18159, Val(Paziente_ID(StringItemNum(fileName, 4))), Paziente_ID(StringItemNum(fileName, 4)) * 99999L)

                ' The two characters at the start and the two at index 3 are added and multiplied
                ' by 9999, so "12x05" gives 17 * 9999 = 169983.
                passwordPart2 = (Val(acceptDate.Substring(0, 2)) + Val(acceptDate.Substring(3, 2))) * 9999

            Else
                ' "#PU123456" gives 12 * 99999 = 1199988 and (34 + 56) * 9999 = 899910. Fewer than
                ' six characters after the marker throw and land in the Catch.
                puCode = fileName.Substring(fileName.IndexOf("#PU") + 3, 6)
                passwordPart1 = Val(puCode.Substring(0, 2)) * 99999
                passwordPart2 = (Val(puCode.Substring(2, 2)) + Val(puCode.Substring(4, 2))) * 9999
            End If
            ' Hex of the sum is padded with zeros and cut to 8 characters. A sum of 255 gives
            ' "FF000000", which becomes "ff000000", and a longer hex value keeps only its first 8
            ' digits.
            Return ((Hex(userPart1 + userPart2 + passwordPart1 + passwordPart2) & "00000000").Substring(0, 8)).ToLower
        Catch
            Return "00000000"
        End Try
    End Function
    ''' <summary>
    ''' Turns a 4-character ID into an integer, and any other length gives 0. A first character
    ''' sorting above "9", such as a capital letter, adds (code - 55) * 1000 to the value of the
    ''' last three characters. "A123" gives 10 * 1000 + 123 = 10123, while "0456" gives 456.
    ''' </summary>
    Public Function Paziente_ID(ID As String) As Integer
        Dim f As Integer
        If Len(ID) <> 4 Then
            Paziente_ID = 0
            Exit Function

        End If

        If ID.Substring(0, 1) > "9" Then
            f = Val(Mid(ID, 2))
            f = ((Asc(ID.Substring(0, 1)) - 55) * 1000) + f
            Paziente_ID = f
        Else
            Paziente_ID = Val(ID)
        End If
    End Function

    Private Sub txtPdfPath_TextChanged(sender As Object, e As EventArgs) Handles txtPdfPath.TextChanged
        ' A trailing backslash lets the rest of the code join txtPdfPath.Text directly with a file
        ' name. Setting Text raises TextChanged again, but the second pass finds the backslash and
        ' stops.
        If txtPdfPath.Text.Length > 0 AndAlso Mid(txtPdfPath.Text, txtPdfPath.Text.Length, 1) <> "\" Then txtPdfPath.Text = txtPdfPath.Text & "\"
    End Sub

    Private Sub ApriConPDFReaderToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ApriConPDFReaderToolStripMenuItem.Click
        Dim pathPdf As String

        If LstPDF.Visible Then
            pathPdf = txtPdfPath.Text & LstPDF.SelectedItems(0).SubItems(9).Text
        Else
            pathPdf = txtPdfPath.Text & lstCollection.SelectedItems(0).SubItems(9).Text
        End If

        If File.Exists(pathPdf) Then
            ' The derived password is put on the clipboard before the file opens, so it can be
            ' pasted if the reader asks for one. Nothing happens when the file is missing.
            Clipboard.SetText(CreatePdfPassword(Path.GetFileNameWithoutExtension(pathPdf)))
            OpenWithReader(pathPdf)
        End If

    End Sub

    ' Hands a document to the system's PDF reader. Mono 6 no longer does it by itself for a
    ' document (mono/mono#19836): there the desktop's opener is asked.
    Private Sub OpenWithReader(fileName As String)
        If Environment.OSVersion.Platform = PlatformID.Unix Then Process.Start("xdg-open", """" & fileName.Replace("\", "/") & """") Else Process.Start(fileName)
    End Sub

    Private Sub ContextMenuStrip1_Opened(sender As Object, e As EventArgs) Handles ContextMenuStrip1.Opened
        ' Adding attachments, protecting and duplicating apply only to LstPDF rows, so these items
        ' are disabled while the other list is shown.
        If LstPDF.Visible Then
            AggiungiAllegatoPDFToolStripMenuItem.Enabled = True
            ProteggiRefertoConPaswordToolStripMenuItem.Enabled = True
            DuplicaMenuItem.Enabled = True
        Else
            AggiungiAllegatoPDFToolStripMenuItem.Enabled = False
            ProteggiRefertoConPaswordToolStripMenuItem.Enabled = False
            DuplicaMenuItem.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Opening the file with no password succeeds for an unprotected file and returns False. A
    ''' BadPasswordException means a password is required, so the method returns True. Any other
    ''' exception, such as a missing file, is not caught here.
    ''' </summary>
    Public Shared Function IsPasswordProtected(pdfFullname As String) As Boolean
        Try
            Dim reader As New PdfReader(pdfFullname)
            reader.Close()
            Return False

        Catch ex As iTextSharp.text.pdf.BadPasswordException
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Encrypts inputFile into outputFile with Triple DES through a CryptoStream. The function has
    ''' no As clause, so its Boolean result is returned as Object. The ASCII key must be 16 or 24
    ''' bytes and the IV 8 bytes, otherwise the setters throw and the Catch shows the message and
    ''' returns False.
    ''' </summary>
    Private Function EncryptFile(ByVal inputFile As String, ByVal outputFile As String, Key As String, KeyIV As String)
        Try
            Dim des As New System.Security.Cryptography.TripleDESCryptoServiceProvider
            des.Key = System.Text.Encoding.ASCII.GetBytes(Key)
            des.IV = System.Text.Encoding.ASCII.GetBytes(KeyIV)
            ' Encrypt the file.
            Dim fsOutput As New System.IO.FileStream(outputFile, System.IO.FileMode.Create)
            Dim cs As New System.Security.Cryptography.CryptoStream(fsOutput, _
                                 des.CreateEncryptor(), _
                                 System.Security.Cryptography.CryptoStreamMode.Write)
            Dim fsInput As New System.IO.FileStream(inputFile, System.IO.FileMode.Open)

            Dim data As Integer
            Dim bytePos As Long
            ' One byte is read and written per pass, Length passes in all.
            For bytePos = 1 To fsInput.Length
                data = fsInput.ReadByte()
                cs.WriteByte(CType(data, Byte))
            Next
            fsInput.Close()
            ' Closing the CryptoStream writes the final padded block. It must happen before the
            ' output file is closed, or the last block is lost.
            cs.Close()
            fsOutput.Close()

            Return True

        Catch e As Exception
            MessageBox.Show(e.Message)
            Return False
        End Try

    End Function

End Class
