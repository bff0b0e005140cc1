Imports System.IO
Imports System.Net
Imports System.Threading
Imports System.Text
Imports System.Drawing.Printing
Imports System.Security
Imports System.Security.Cryptography
Imports Newtonsoft
Imports System.Net.Mail
Imports System.Security.Cryptography.X509Certificates
Imports SMS
Imports System.ComponentModel
Imports Microsoft
Imports Newtonsoft.Json.Linq

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    Private f As String


    Public Sub UploadFiles()
        ' An empty list ends the run before any counter, file or connection is touched.
        If lstCollection.Items.Count = 0 Then
            MsgBox("Nessun file da caricare ...")
            Exit Sub
        End If

        Dim myItem As ListViewItem
        Dim NumPdf As Integer
        Dim NumErr As Integer
        Dim NCode4 As Integer
        Dim smsSent As Boolean
        Dim smsSentFlagtoNotDelete As Boolean

        For Each myItem In lstCollection.Items

            ' A row is handled when its email column (6) holds a valid address or when
            ' flagNoUpload is off, so with flagNoUpload on, rows without a valid address are
            ' skipped entirely.
            If IsValidEmailFormat(myItem.SubItems(6).Text) Or Not flagNoUpload Then
                ' Each report starts with no SMS sent and none failed.
                smsSent = False
                smsSentFlagtoNotDelete = False

                Dim mittente As String
                mittente = txtPdfPath.Text & myItem.SubItems(9).Text
                Dim destinatario As String
                destinatario = txtPdfPath.Text & "Referto_Analisi.pdf"

                ' With UploadSigned set, only files whose name (column 9) contains SignedString
                ' are sent; NumPdf counts the files attempted, not those that succeed.
                If Not UploadSigned Or (UploadSigned And myItem.SubItems(9).Text.Contains(SignedString)) Then
                    NumPdf += 1
                    Dim NamePDf As String
                    Dim ftpPath As String

                    Dim nStream As Stream
                    Dim totalByteCount As Long
                    Dim bufferSize As Integer
                    Dim percentCompleted As Integer
                    Dim buffer As Byte()
                    Dim bytesRead As Integer

                    NamePDf = txtPdfPath.Text & myItem.SubItems(9).Text

                    ' This branch uploads nothing and stops the whole loop, leaving every later
                    ' row untouched.
                    If goSanital Then
                        MsgBox("Attenzione! Upload su GOSANITAL non più supportato")
                        Exit For
                    Else
                        Dim CodArt As String
                        ' CodArt is taken from column 3 when column 5 is two characters long and
                        ' chkSc is checked: characters 4-5 and then 1-2, so "11x22x3333" gives
                        ' "2211". Otherwise it is column 2 as it stands.
                        CodArt = IIf((myItem.SubItems(5).Text.Length = 2 And chkSc.Checked), Mid(myItem.SubItems(3).Text, 4, 2) & Mid(myItem.SubItems(3).Text, 1, 2), myItem.SubItems(2).Text)
                        If (CodArt.Length = 4) Then
                            NCode4 += 1
                        End If

                        Dim secretPW As String
                        ' The key text is CodArt followed by a fixed decoded constant, cut to its
                        ' first 16 characters, so a 4-character CodArt keeps 12 characters of the
                        ' constant. Column 4 and a second constant are then appended.
                        secretPW = Mid(CodArt & UnObfuscateString("9;=FHJLN:<>GIKMO", 127), 1, 16)
                        secretPW = secretPW & myItem.SubItems(4).Text & UnObfuscateString("<;:(", 127)

                        Dim initVector As String
                        ' The IV text joins characters 1-2, 4-5 and 7-10 of column 3, so
                        ' "11x22x3333" gives "11223333". A shorter column gives a shorter string,
                        ' since Mid does not fail past the end.
                        initVector = Mid(myItem.SubItems(3).Text, 1, 2) & Mid(myItem.SubItems(3).Text, 4, 2) & Mid(myItem.SubItems(3).Text, 7, 4)

                        Dim destEncFile As String
                        ' The last four characters, expected to be ".pdf", are swapped, so "x.pdf"
                        ' becomes "x.enc" in the same folder.
                        destEncFile = Mid(NamePDf, 1, NamePDf.Length - 4) & ".enc"

                        ' A failed encryption counts one error and stops all remaining rows, not
                        ' just this one.
                        If Not EncryptFile(NamePDf, destEncFile, secretPW, initVector) Then
                            NumErr += 1
                            Exit For
                        End If


                        ' The remote name is server/Referti/<characters 7-10 of column
                        ' 3>/CodArt_col3_col4_col5_col0_col1.enc, with "--" in place of an empty
                        ' column 5, so each file lands in a folder named by those four characters.
                        ftpPath = txtFTPServer.Text & "/Referti/" & Mid(myItem.SubItems(3).Text, 7, 4) & "/" & CodArt & "_" & myItem.SubItems(3).Text & "_" & myItem.SubItems(4).Text & IIf(myItem.SubItems(5).Text <> "", "_" & myItem.SubItems(5).Text, "_--") & "_" & myItem.SubItems(0).Text & "_" & myItem.SubItems(1).Text & ".enc"
                        ' From here NamePDf names the encrypted copy, so the transfer sends it and
                        ' the check after the Try deletes it.
                        NamePDf = destEncFile
                        ' The folder is created before the upload. CreateFTPDirectory also returns
                        ' True when the folder already exists, and its result is ignored here, so
                        ' a real failure only shows when the upload itself fails.
                        CreateFTPDirectory(txtFTPServer.Text & "/Referti/" & Mid(myItem.SubItems(3).Text, 7, 4))
                    End If
                    ' FileInfo now refers to the encrypted copy, so ContentLength and the progress
                    ' bar use its size, not the PDF's.
                    Dim myFileInfo As New FileInfo(NamePDf)
                    Dim request As FtpWebRequest = CType(WebRequest.Create(New Uri(ftpPath)), FtpWebRequest)
                    request.Credentials = New NetworkCredential(FtpUsername, FtpPassword)
                    ' KeepAlive off closes the control connection after this request, so each row
                    ' opens its own; Timeout is 20 seconds.
                    request.KeepAlive = False
                    request.Timeout = 20000
                    request.Method = WebRequestMethods.Ftp.UploadFile
                    request.UseBinary = True
                    request.ContentLength = myFileInfo.Length
                    bufferSize = 2048
                    buffer = New Byte(bufferSize - 1) {}

                    ' The file is opened outside the Try so the Catch can close it when the
                    ' transfer fails.
                    Dim myFileStream As FileStream = myFileInfo.OpenRead
                    Try
                        nStream = request.GetRequestStream
                        bytesRead = myFileStream.Read(buffer, 0, bufferSize)
                        totalByteCount = 0
                        ' The file is sent in 2048-byte chunks until Read returns 0. For a
                        ' 3000-byte file the bar shows 68 after the first chunk (2048/3000) and
                        ' 100 after the second.
                        Do While bytesRead <> 0
                            nStream.Write(buffer, 0, bytesRead)
                            totalByteCount += bytesRead
                            ' This guards the percentage against division by zero; an empty file
                            ' never enters the loop anyway, because its first Read returns 0.
                            If myFileInfo.Length > 0 Then
                                percentCompleted = CInt(((totalByteCount) / myFileInfo.Length) * 100)
                                pBar.Value = percentCompleted
                                pBar.Refresh()
                                ' DoEvents lets the form repaint and respond while the transfer
                                ' loop runs.
                                Application.DoEvents()
                                lblPercent.Text = percentCompleted
                                lblPercent.Refresh()
                                ' The counter shows attempted files against all listed rows,
                                ' skipped rows included.
                                lblCount.Text = NumPdf & " / " & lstCollection.Items.Count
                            End If
                            bytesRead = myFileStream.Read(buffer, 0, bufferSize)
                        Loop
                        Thread.Sleep(500)
                        Application.DoEvents()
                        ' Closing the request stream ends the data for this upload; the status
                        ' column is set only if this returns without an exception.
                        nStream.Close()
                        nStream.Dispose()
                        myFileStream.Close()
                        myFileStream.Dispose()
                        myItem.SubItems(8).Text = "File caricato!"
                        If flagArchPdf Then
                            ' The archive gets the original PDF named in column 9, not the
                            ' encrypted copy.
                            FileCopy(txtPdfPath.Text & myItem.SubItems(9).Text, PathArchPdf & "\" & myItem.SubItems(9).Text)
                        End If
                        'Invio Email da menu utente
                        If ChkEmail.Checked And (myItem.SubItems(5).Text.Length <> 2 Or Not chkSc.Checked) And IsValidEmailFormat(myItem.SubItems(6).Text) Then
                            ' Email goes out only when ChkEmail is checked, column 6 is a valid
                            ' address and the row is not the chkSc case with a two-character
                            ' column 5. The SMS step below runs only inside this same branch.
                            FrmWaitMsg.Show()
                            FrmWaitMsg.lblText.Text = "Invio Email al Paziente: " & myItem.SubItems(0).Text & " " & myItem.SubItems(1).Text & vbCrLf & myItem.SubItems(6).Text
                            FrmWaitMsg.Refresh()
                            ' A failed email is reported but is not counted as an upload error and
                            ' does not stop the SMS.
                            If Not SendEmail(myItem.SubItems(6).Text, myItem.SubItems(1).Text & " " & myItem.SubItems(0).Text, "") Then
                                MsgBox("Errore su invio Email di notifica all'indirizzo:" & myItem.SubItems(6).Text)
                            End If


                            'Invio SMS da menu utente
                            Dim ris As New SMSSent
                            ' A column 7 that starts with "§" asks for an SMS, and the phone
                            ' number is the rest of the text.
                            If myItem.SubItems(7).Text.Length > 0 AndAlso myItem.SubItems(7).Text.Substring(0, 1) = "§" Then
                                Try
                                    Dim telNum As String
                                    telNum = myItem.SubItems(7).Text.Substring(1, myItem.SubItems(7).Text.Length - 1)
                                    'remove #PU if contained ...
                                    If telNum.Contains("#PU") Then
                                        ' "#PU" and everything after it are dropped, so "§NNN#PUx"
                                        ' yields "NNN".
                                        telNum = telNum.Substring(0, telNum.IndexOf("#PU"))
                                    End If
                                    If telNum.Contains(SignedString) Then
                                        telNum = telNum.Replace(SignedString, "")
                                    End If
                                    FrmWaitMsg.Text = "Invio SMS"
                                    FrmWaitMsg.lblText.Text = "Numero: " & telNum & " ( " & myItem.SubItems(1).Text & " " & myItem.SubItems(0).Text & " )"
                                    FrmWaitMsg.Show()
                                    FrmWaitMsg.Refresh()

                                    'crifro il testo dell'sms ..
                                    Dim pwPdf As String
                                    ' The SMS carries the PDF password that CreatePdfPassword
                                    ' derives from the file name in column 9.
                                    pwPdf = CreatePdfPassword(myItem.SubItems(9).Text)
                                    Dim secretTxtSms As String
                                    ' This takes character 10 of column 3, then characters 4-5,
                                    ' then column 4: "11x22x3333" with column 4 "K" gives "322K".
                                    ' A column 3 shorter than 10 characters throws here and
                                    ' reaches the Catch below as an SMS error.
                                    secretTxtSms = myItem.SubItems(3).Text.Substring(9, 1) + myItem.SubItems(3).Text.Substring(3, 2) + myItem.SubItems(4).Text
                                    ' The smsWeb template has "§PW" replaced by the password and
                                    ' "§NA" by the text built above.
                                    ris = SMSSend(telNum, smsWeb.Replace("§PW", pwPdf).Replace("§NA", secretTxtSms))
                                    ' Any result other than "OK" marks the SMS as attempted but
                                    ' failed, which keeps the local files from being deleted
                                    ' below.
                                    If Not "OK".Equals(ris.result) Then
                                        smsSent = True
                                        smsSentFlagtoNotDelete = True
                                        MsgBox("Errore SMS: " & ris.result)
                                        GoTo SkipSMS
                                    Else
                                        ' qui va in esito ok
                                        Dim orderId As JObject = JObject.Parse(ris.order_id)
                                        Dim SmsId As String
                                        SmsId = orderId("id").ToString()
                                        smsSent = True
                                        smsSentFlagtoNotDelete = False
                                        UpdateLogFile(myItem.SubItems(4).Text, myItem.SubItems(3).Text, myItem.SubItems(2).Text, myItem.SubItems(0).Text, myItem.SubItems(1).Text, telNum, SmsId)
                                    End If

                                Catch ex As Exception
                                    ' Exceptions also count as a failed SMS, which keeps the
                                    ' files, but never as an upload error.
                                    smsSent = True
                                    smsSentFlagtoNotDelete = True
                                    MsgBox("Errore SMS: " & ex.Message)
                                End Try
                            End If

SkipSMS:
                            ' A failed SMS result jumps to this label past the success branch, so
                            ' the wait form is hidden in every case.
                            FrmWaitMsg.Hide()
                        End If

                        ' Files are deleted only when DeleteFiles is set and no SMS failed, that
                        ' is, when none was attempted or it succeeded.
                        If DeleteFiles And (Not smsSent Or (smsSent And Not smsSentFlagtoNotDelete)) Then
                            ' NamePDf points back at the original PDF here. The .enc check after
                            ' the Try then no longer matches, so the encrypted copy is removed in
                            ' this block instead.
                            NamePDf = txtPdfPath.Text & myItem.SubItems(9).Text
                            Dim destEncFile As String
                            destEncFile = Mid(NamePDf, 1, NamePDf.Length - 4) & ".enc"
                            Try
                                My.Computer.FileSystem.DeleteFile(NamePDf)
                            Catch
                                MsgBox("Errore durante l'eliminazione file: " & NamePDf)
                            End Try
                            If File.Exists(destEncFile) Then
                                Try
                                    My.Computer.FileSystem.DeleteFile(destEncFile)
                                Catch
                                    MsgBox("Errore durante l'eliminazione file: " & destEncFile)
                                End Try
                            End If
                        End If
                    Catch ex As Exception
                        ' Any exception in the transfer, archive copy, email or deletion steps
                        ' lands here and counts as an upload error; Err.Number and Err.Description
                        ' reflect that exception.
                        myFileStream.Close()
                        myFileStream.Dispose()
                        NumErr += 1
                        myItem.SubItems(8).Text = "Errore " & Err.Number & " - " & Err.Description
                    End Try
                    ' The encrypted copy is removed after each row, whether or not the transfer
                    ' worked, as long as NamePDf still names it.
                    If NamePDf.Substring(NamePDf.Length - 4, 4) = ".enc" Then
                        File.Delete(NamePDf)
                    End If

                End If
            End If
        Next


        If NumErr = 0 Then
            If MsgBox("Upload di " & NumPdf & " File(s) terminato con successo! ", vbOKCancel) = vbYes Then
                ' This deletes the original PDF and any encrypted copy for every listed row,
                ' including rows skipped above.
                For Each myItem In lstCollection.Items
                    Dim NamePDf As String
                    NamePDf = txtPdfPath.Text & myItem.SubItems(9).Text
                    Dim destEncFile As String
                    destEncFile = Mid(NamePDf, 1, NamePDf.Length - 4) & ".enc"
                    Try
                        My.Computer.FileSystem.DeleteFile(NamePDf)
                    Catch
                        MsgBox("Errore durante l'eliminazione file: " & NamePDf)
                    End Try
                    If File.Exists(destEncFile) Then
                        Try
                            My.Computer.FileSystem.DeleteFile(destEncFile)
                        Catch
                            MsgBox("Errore durante l'eliminazione file: " & destEncFile)
                        End Try
                    End If
                Next
                MsgBox("Processo terminato.")
            End If
            ' LoadReadyFiles rebuilds the list after a run with no errors.
            LoadReadyFiles()
        ElseIf NumErr <> 0 Then
            MsgBox("Upload di " & NumErr & " File(s) terminato con errori!" & vbCrLf & "Si consiglia di controllare le impostazioni (o attendere) e riprovare ...")
        Else
            MsgBox("Upload Referti completato con successo ...")
            LoadReadyFiles()
        End If
    End Sub

    ''' <summary>
    ''' Sends a MakeDirectory request and returns True when the folder is created or when the server
    ''' answers 550 (ActionNotTakenFileUnavailable), which is taken to mean it already exists. It
    ''' returns False when no reply came or another status was returned. Only WebException is
    ''' caught, so any other exception reaches the caller.
    ''' </summary>
    Private Function CreateFTPDirectory(ByVal directory As String) As Boolean
        Try
            ' create the directory
            Dim requestDir As FtpWebRequest = CType(FtpWebRequest.Create(New Uri(directory)), FtpWebRequest)
            requestDir.Method = WebRequestMethods.Ftp.MakeDirectory
            requestDir.Credentials = New NetworkCredential(FtpUsername, FtpPassword)
            requestDir.UsePassive = True
            requestDir.UseBinary = True
            requestDir.KeepAlive = False
            Dim response As FtpWebResponse = CType(requestDir.GetResponse(), FtpWebResponse)
            Dim ftpStream As Stream = response.GetResponseStream
            ftpStream.Close()
            response.Close()
            Return True
        Catch ex As WebException
            Dim response As FtpWebResponse = CType(ex.Response, FtpWebResponse)
            ' A WebException without a response, such as a connection or name failure, leaves no
            ' status code to test.
            If response Is Nothing Then
                Return False
            End If
            If response.StatusCode = FtpStatusCode.ActionNotTakenFileUnavailable Then 'directory already exist I know that is a weird code, but it is that one
                response.Close()
                Return True
            Else
                response.Close()
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Loads the certificate for CName into the shared decCert, which SignFiles passes to
    ''' SignPDFWithSC. It fails when no certificate matches or the match has no private key. The
    ''' wait cursor set here is reset at the end of SignFiles.
    ''' </summary>
    Public Function GetCSN() As Boolean
        Cursor.Current = Cursors.WaitCursor
        decCert = FindCertificateBySubject(CName)
        If decCert Is Nothing Then
            Return False
        End If
        If Not decCert.HasPrivateKey Then
            MsgBox("Certificato non valido (Chiave Privata assente)!")
            Return False
        End If
        FrmWaitMsg.Text = "Acquisizione certificato di firma ..."
        FrmWaitMsg.lblText.Text = "Acquisizione certificato di firma: " & vbCrLf & CName
        FrmWaitMsg.Show()
        FrmWaitMsg.Refresh()
        'protect smart card exchange ..
        If PIN <> "" Then
            Dim obSecurePin As New SecureString

            Dim kar As Char
            For Each kar In PIN
                obSecurePin.AppendChar(kar)
            Next

            Dim csp As RSACryptoServiceProvider
            ' The cast throws InvalidCastException when the private key is not an
            ' RSACryptoServiceProvider, and nothing in this method catches it.
            csp = CType(decCert.PrivateKey, RSACryptoServiceProvider)

            Dim containerName As String
            Dim providerName As String
            Dim providerType As Integer

            containerName = csp.CspKeyContainerInfo.KeyContainerName
            providerName = csp.CspKeyContainerInfo.ProviderName
            providerType = csp.CspKeyContainerInfo.ProviderType


            'instantiate new CspParameters as required
            Dim cspParams As CspParameters

            cspParams = New CspParameters(providerType, providerName, containerName, New System.Security.AccessControl.CryptoKeySecurity(), obSecurePin)


            Dim rsaProv As New RSACryptoServiceProvider(cspParams)

        End If
        FrmWaitMsg.Hide()

        Return True

    End Function

    Public Sub SignFiles()
        If Not GetCSN() Then
            Exit Sub
        End If

        Dim nErr As Integer
        For Each myItem As ListViewItem In LstPDF.Items
            ' Only checked rows are signed; rows whose file name already contains SignedString are
            ' marked and skipped.
            If myItem.Checked Then
                If Not myItem.SubItems(9).Text.Contains(SignedString) Then
                    Dim NamePDF As String
                    Dim PDFin As String
                    Dim password As String
                    NamePDF = Path.GetFileName(myItem.SubItems(9).Text)
                    ' PDFin is the folder plus the name without ".pdf". SignPDFWithSC adds ".pdf"
                    ' for its input and SignedString & ".pdf" for its output.
                    PDFin = txtPdfPath.Text & Path.GetFileNameWithoutExtension(myItem.SubItems(9).Text)
                    ' A non-empty status column marks the file as password protected, so it must
                    ' be read before the next line overwrites that column.
                    password = IIf(myItem.SubItems(8).Text <> "", CreatePdfPassword(NamePDF), "")
                    myItem.SubItems(8).Text = "In Elaborazione per Firma"
                    Application.DoEvents()
                    'apposizione testo sul certificato di firma ...
                    If flagSignText Then
                        Dim SignOK As Boolean
                        ' The text is stamped before signing because any later change to the file
                        ' would break the signature. A failed stamp is reported, but signing still
                        ' goes ahead.
                        SignOK = AddTextSign(PDFin & ".pdf", password, signText)
                        If Not SignOK Then
                            MsgBox("Errore su apposizione testo di firma sul referto!")
                        End If
                    End If
                    'Firma il PDF con della SmartCard lo conserva nella cartella pdf ...
                    Dim sigCheck As Boolean
                    sigCheck = SignPDFWithSC(PDFin, password, decCert, CName)
                    ' Success needs both a True return and the signed file on disk. The row's name
                    ' then carries SignedString, which the UploadSigned filter in UploadFiles
                    ' looks for.
                    If sigCheck And File.Exists(PDFin & SignedString & ".pdf") Then
                        myItem.SubItems(8).Text = "Firmato"
                        myItem.SubItems(9).Text = Path.GetFileNameWithoutExtension(myItem.SubItems(9).Text) & SignedString & ".pdf"
                        Application.DoEvents()
                    Else
                        myItem.SubItems(8).Text = "Errore"
                        Application.DoEvents()
                        nErr += 1
                    End If
                Else
                    myItem.SubItems(8).Text = "Già Firmato"
                End If
            End If
        Next
        Cursor.Current = Cursors.Default
        If nErr > 0 Then
            MsgBox(nErr & " Errore(i) durante la firma dei files")
        Else
            ' The prompt is offered only when every checked row signed without error.
            If fDecWeb Then
                Dim ris As MsgBoxResult
                ris = MsgBox("Elaborazione completata! ... proseguire con l'Upload/Email?", vbYesNo)
                If ris = vbYes Then
                    TabFiles.SelectedTab = Upload
                    LoadReadyFiles()
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Signs NomeFile &amp; ".pdf" into NomeFile &amp; SignedString &amp; ".pdf" with a detached
    ''' CAdES SHA-256 signature from the certificate's key, then deletes the unsigned input. Any
    ''' exception returns False and leaves the input in place.
    ''' </summary>
    Public Function SignPDFWithSC(ByVal NomeFile As String, ByVal Password As String, ByVal cert As X509Certificate2, ByVal CertCN As String) As Boolean
        Dim isProtected As Boolean
        Dim fileOut As String
        Dim chain As Org.BouncyCastle.X509.X509Certificate()
        Dim fileIn As String
        Dim certParser As New Org.BouncyCastle.X509.X509CertificateParser
        Dim pks As iTextSharp.text.pdf.security.IExternalSignature
        Dim passwordBytes As Byte()

        Try
            fileIn = NomeFile & ".pdf"
            fileOut = NomeFile & SignedString & ".pdf"

            ' The chain holds only the signing certificate, converted to the BouncyCastle type
            ' that iTextSharp expects.
            chain = New Org.BouncyCastle.X509.X509Certificate() {certParser.ReadCertificate(cert.RawData)}
            pks = New iTextSharp.text.pdf.security.X509Certificate2Signature(cert, "SHA-256")


            ' An unprotected file is opened with an empty password; the given password is used
            ' only when IsPasswordProtected reports protection.
            passwordBytes = System.Text.Encoding.ASCII.GetBytes("")
            isProtected = IsPasswordProtected(fileIn)
            If isProtected Then
                passwordBytes = System.Text.Encoding.ASCII.GetBytes(Password)
            End If
            Dim reader As iTextSharp.text.pdf.PdfReader
            reader = New iTextSharp.text.pdf.PdfReader(fileIn, passwordBytes)

            If reader.IsEncrypted() Then
                ' AllowOpenWithFullPermissions is a static flag, so once set it stays on for every
                ' later PdfReader in the process.
                iTextSharp.text.pdf.PdfReader.AllowOpenWithFullPermissions = True
            End If

            Dim fOut As New FileStream(fileOut, FileMode.Create)
            Dim stamper As iTextSharp.text.pdf.PdfStamper
            ' vbNullChar as the version character keeps the input's PDF version.
            stamper = iTextSharp.text.pdf.PdfStamper.CreateSignature(reader, fOut, vbNullChar)
            ' A protected report stays protected with its password.
            If isProtected Then stamper.SetEncryption(True, Password, "", iTextSharp.text.pdf.PdfWriter.ALLOW_PRINTING Or iTextSharp.text.pdf.PdfWriter.ALLOW_SCREENREADERS)
            Dim appear As iTextSharp.text.pdf.PdfSignatureAppearance
            appear = stamper.SignatureAppearance
            appear.Reason = ""
            appear.Location = ""
            appear.SignatureCreator = CertCN
            appear.Render = iTextSharp.text.pdf.PdfSignatureAppearance.SignatureRender.Description
            ' No CRL, OCSP or timestamp client is passed, and an estimated size of 0 lets
            ' iTextSharp choose the space reserved for the signature. This call also closes the
            ' stamper.
            iTextSharp.text.pdf.security.MakeSignature.SignDetached(appear, pks, chain, Nothing, Nothing, Nothing, 0, iTextSharp.text.pdf.security.CryptoStandard.CADES)
            fOut.Close()
            reader.Close()

            ' Deletion is retried for as long as the user picks Retry. Cancel ends the loop with
            ' the input still on disk, and the method still returns True.
            Dim flagok As Boolean = False
            Do Until flagok
                Try
                    Kill(fileIn)
                    flagok = True
                Catch
                    flagok = (MsgBox("Errore su cancellazione del file non firmato ... chiudere il documento se aperto in visualizzazione ....", vbRetryCancel) = vbCancel)
                End Try
            Loop
            Return True

        Catch exx As Exception
            Return False
        End Try


    End Function


    ''' <summary>
    ''' Writes one line of text at the bottom left of every page through a temporary file, which
    ''' then replaces nomeFile. It returns False only on a wrong password; other failures throw to
    ''' the caller.
    ''' </summary>
    Public Function AddTextSign(ByVal nomeFile As String, ByVal Password As String, ByVal textSign As String) As Boolean

        Dim xPos As Integer = 5
        Dim TestoFinale As String
        Dim sizeFont As Single = 10
        Dim yPos As Integer = 5

        TestoFinale = textSign
        ' "§FS8" or "§FS7" selects an 8- or 7-point font instead of 10. If both appear, only
        ' "§FS8" is applied and removed.
        If textSign.Contains("§FS8") Then
            sizeFont = 8
            TestoFinale = TestoFinale.Replace("§FS8", "")
        ElseIf textSign.Contains("§FS7") Then
            sizeFont = 7
            TestoFinale = TestoFinale.Replace("§FS7", "")
        End If

        If textSign.Contains("§PY") Then
            ' The two characters after "§PY" give the height in points above the page bottom, so
            ' "§PY40" sets yPos to 40, and that marker is then removed from the text.
            yPos = Val(Mid(textSign, InStr(textSign, "§PY") + 3, 2))
            TestoFinale = TestoFinale.Replace("§PY" & Trim(Str(yPos)), "")
        End If

        ' "§CN" is replaced by CName; without it the name is appended, so "Signed: " becomes
        ' "Signed: " followed by CName.
        TestoFinale = IIf(textSign.Contains("§CN"), TestoFinale.Replace("§CN", CName), TestoFinale & CName)

        Dim encPdfFilePassw As Byte()

        encPdfFilePassw = System.Text.Encoding.ASCII.GetBytes(Password)

        Dim reader As iTextSharp.text.pdf.PdfReader
        ' A wrong password fails the stamp, which the callers report.
        Try
            reader = New iTextSharp.text.pdf.PdfReader(nomeFile, encPdfFilePassw)
        Catch ex As iTextSharp.text.pdf.BadPasswordException
            Return False
        End Try
        If reader.IsEncrypted() Then
            iTextSharp.text.pdf.PdfReader.AllowOpenWithFullPermissions = True
        End If

        Dim tempFile As String
        ' The temporary file sits beside the input, with ".tmp" in place of the extension; a
        ' leftover one from an earlier run is removed first.
        tempFile = Path.GetDirectoryName(nomeFile) + "\" + Path.GetFileNameWithoutExtension(nomeFile) + ".tmp"
        If File.Exists(tempFile) Then
            File.Delete(tempFile)
        End If

        Dim fos As FileStream
        fos = New FileStream(tempFile, FileMode.Create, FileAccess.Write)

        Dim stamper As New iTextSharp.text.pdf.PdfStamper(reader, fos)
        ' A protected report stays protected with its password.
        If reader.IsEncrypted() Then stamper.SetEncryption(True, Password, "", iTextSharp.text.pdf.PdfWriter.ALLOW_PRINTING Or iTextSharp.text.pdf.PdfWriter.ALLOW_SCREENREADERS)
        Dim bf As iTextSharp.text.pdf.BaseFont
        ' Helvetica in CP1252 is a standard font that is not embedded, so characters outside that
        ' code page cannot be drawn.
        bf = iTextSharp.text.pdf.BaseFont.CreateFont(iTextSharp.text.pdf.BaseFont.HELVETICA, iTextSharp.text.pdf.BaseFont.CP1252, iTextSharp.text.pdf.BaseFont.NOT_EMBEDDED)

        Dim i As Integer = 0

        ' iTextSharp numbers pages from 1, hence i + 1; each page gets the text on its
        ' over-content layer at (5, yPos).
        While i < reader.NumberOfPages
            Dim cb As iTextSharp.text.pdf.PdfContentByte = stamper.GetOverContent(i + 1)

            cb.SaveState()
            cb.BeginText()
            cb.SetFontAndSize(bf, sizeFont)
            cb.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_LEFT, TestoFinale, xPos, yPos, 0)

            cb.EndText()
            cb.RestoreState()

            System.Threading.Interlocked.Increment(i)
        End While

        ' The stamper must close first to finish writing the temporary file; the input can be
        ' deleted only after the reader is closed too.
        stamper.Close()
        fos.Close()
        reader.Close()

        ' The original is deleted first because Rename fails when the target name already exists.
        File.Delete(nomeFile)
        Rename(tempFile, nomeFile)

        Return True

    End Function

End Class
