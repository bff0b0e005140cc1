' Signs, password-protects, views and e-mails PDF reports that are listed in ListViews on this
' form. Signing first finds a certificate by subject across several Windows stores. It then writes
' an attached CMS .p7m either through BouncyCastle with CmsSignedDataGenWithRsaCsp or through
' System.Security.Cryptography.Pkcs. Report rows use fixed sub-item columns: 0 and 1 hold the
' names, 2 to 4 the log fields, 6 the e-mail address, 7 the phone, 8 the status and 9 the file
' name, which is appended directly to txtPdfPath.Text, so that path must end with a separator.
' sendEmails mails each chosen report under a fixed attachment name, optionally sends its password
' by SMS and logs that, then deletes the working files. Form-level flags such as emailEnabled,
' UploadSigned, flagEmailNoPw and DeleteAfterEmail decide which rows are processed and what is
' kept.
Imports System.IO
Imports Org.BouncyCastle.Cms
Imports CryptoUpgNet.NonExportablePK
Imports Newtonsoft.Json.Linq
Imports Org.BouncyCastle.Asn1
Imports Org.BouncyCastle.Asn1.Cms
Imports Org.BouncyCastle.Asn1.Ess
Imports Org.BouncyCastle.Asn1.Pkcs
Imports Org.BouncyCastle.X509.Store

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region "FIRMA DECRIPTO"

    ''' <summary>
    ''' Stamps textSign on every page of the PDF by rebuilding it into a .tmp file in the same
    ''' folder, then deleting the original and renaming the .tmp to the original name. Any exception
    ''' returns False. If the failure comes before the delete, the original file is still in place.
    ''' </summary>
    Public Function exAddTextSign(ByVal nomeFile As String, ByVal textSign As String) As Boolean

        Try

            Dim inputPdf As New iTextSharp.text.pdf.PdfReader(nomeFile)

            'create the output stream of the new PDF file
            Dim newFile = System.IO.Path.GetDirectoryName(nomeFile) & "\" & System.IO.Path.GetFileNameWithoutExtension(nomeFile) & ".tmp"
            ' For C:\Ref\a.pdf the working file is C:\Ref\a.tmp. Any leftover file with that name
            ' is deleted first.
            If System.IO.File.Exists(newFile) Then
                System.IO.File.Delete(newFile)
            End If
            Dim pdfStream As New System.IO.FileStream(newFile, IO.FileMode.Create, IO.FileAccess.Write)

            ' Every output page takes the size and rotation of page 1, because NewPage reuses the
            ' size the document was created with.
            Dim pdfDocument As New iTextSharp.text.Document(inputPdf.GetPageSizeWithRotation(1))
            Dim pdfWriter As iTextSharp.text.pdf.PdfWriter = iTextSharp.text.pdf.PdfWriter.GetInstance(pdfDocument, pdfStream)

            ' The document must be open before NewPage and DirectContent are used in the loop.
            pdfDocument.Open()


            ' Append to PDF
            For i As Integer = 1 To inputPdf.NumberOfPages
                'කොපි  පේජ් එක
                Dim page1 = pdfWriter.GetImportedPage(inputPdf, i)
                pdfDocument.NewPage()
                Dim font As Object = iTextSharp.text.pdf.BaseFont.CreateFont(iTextSharp.text.pdf.BaseFont.HELVETICA, iTextSharp.text.pdf.BaseFont.CP1252, iTextSharp.text.pdf.BaseFont.NOT_EMBEDDED)
                Dim page As Object = pdfWriter.GetImportedPage(inputPdf, i)

                Dim cb As iTextSharp.text.pdf.PdfContentByte = pdfWriter.DirectContent
                ' The imported page is drawn at the origin without scaling, and the text is drawn
                ' after it so that it sits on top.
                cb.AddTemplate(page1, 0, 0)
                cb.BeginText()
                cb.SetFontAndSize(font, 12)
                ' Left-aligned at 5 points from the left and bottom edges with no rotation, in 12
                ' pt Helvetica using CP1252 encoding.
                cb.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_LEFT, textSign, 5, 5, 0)
                cb.EndText()
            Next

            ' Closing the document flushes the writer into the .tmp stream, and the reader is
            ' closed before the source file is deleted.
            pdfDocument.Close()
            pdfWriter.Close()
            inputPdf.Close()

            ' Cancella file originale

            System.IO.File.Delete(nomeFile)
            ' Rinonima
            Rename(newFile, nomeFile)
            ' Rename here is the Visual Basic runtime function. It moves the .tmp file onto the
            ' name that the delete has just freed.
            Return True
        Catch
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Writes NomeFile &amp; ".p7m", a CMS SignedData that contains the file. Its signed attributes
    ''' hold a signing-certificate-v2 entry with the SHA-256 hash of the signer's certificate.
    ''' Returns False on any exception, for example when cert.PrivateKey is not an
    ''' RSACryptoServiceProvider and the cast throws.
    ''' </summary>
    Public Function SignFileBC(ByVal NomeFile As String, ByVal cert As System.Security.Cryptography.X509Certificates.X509Certificate2) As Boolean
        Try

            Dim sha256Managed As New System.Security.Cryptography.SHA256Managed()

            ' The hash covers the certificate's DER bytes (RawData), which is what an ESSCertIDv2
            ' identifies. The OID beside it is the standard SHA-256 identifier, matching
            ' SHA256Managed.
            Dim hash As Byte() = sha256Managed.ComputeHash(cert.RawData)
            Dim esscertid As New EssCertIDv2(New Org.BouncyCastle.Asn1.X509.AlgorithmIdentifier(New Org.BouncyCastle.Asn1.DerObjectIdentifier("2.16.840.1.101.3.4.2.1")), hash)

            Dim essCertIDs As EssCertIDv2() = {esscertid}

            Dim signingCert As New SigningCertificateV2(essCertIDs)
            Dim attribute As New Org.BouncyCastle.Asn1.Cms.Attribute(PkcsObjectIdentifiers.IdAASigningCertificateV2, New Org.BouncyCastle.Asn1.DerSet(signingCert))

            Dim attrVector As New Asn1EncodableVector(New Asn1Encodable() {})
            ' The vector holds exactly one attribute, so the table built from it carries only the
            ' signing-certificate-v2 entry.
            attrVector.Add(New Asn1Encodable() {attribute})

            Dim sAttr As New Org.BouncyCastle.Asn1.Cms.AttributeTable(attrVector)

            Dim cmsGen As New CmsSignedDataGenWithRsaCsp
            ' Creare firma
            Dim rsa As System.Security.Cryptography.RSACryptoServiceProvider
            rsa = CType(cert.PrivateKey, System.Security.Cryptography.RSACryptoServiceProvider)
            Dim bcCert As Org.BouncyCastle.X509.X509Certificate = Org.BouncyCastle.Security.DotNetUtilities.FromX509Certificate(cert)
            ' Passes the RSA key object, the BouncyCastle form of the same certificate, the PKCS#1
            ' rsaEncryption OID, the SHA-256 OID and the attribute table. Everything else about
            ' signing happens inside CmsSignedDataGenWithRsaCsp.
            cmsGen.MyAddSigner(rsa, bcCert, "1.2.840.113549.1.1.1", "2.16.840.1.101.3.4.2.1", sAttr, Nothing)

            ' Creare Certificati 
            Dim certList As New List(Of Org.BouncyCastle.X509.X509Certificate)
            ' Only the signer's own certificate is embedded, with no chain.
            certList.Add(bcCert)
            Dim x509Certs = Org.BouncyCastle.Utilities.Collections.CollectionUtilities.CreateStore(certList)
            cmsGen.AddCertificates(x509Certs)
            ' Apri file da firmare
            Dim fileToSign As System.IO.FileInfo
            fileToSign = New System.IO.FileInfo(NomeFile)

            Dim cmsBytes As CmsProcessableFile
            cmsBytes = New CmsProcessableFile(fileToSign)
            ' genera firma digitale
            Dim signedData As CmsSignedData
            ' True encapsulates the file's bytes in the signature, so the .p7m carries the
            ' document itself. CmsProcessableFile reads the file during Generate.
            signedData = cmsGen.Generate(cmsBytes, True)
            'salva firma digitale
            Dim Bytes() As Byte
            Bytes = signedData.GetEncoded()

            ' For a.pdf the output is a.pdf.p7m, overwritten if it already exists. The source file
            ' is left untouched.
            System.IO.File.WriteAllBytes(NomeFile & ".p7m", Bytes)
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Produces the same kind of attached signature through .NET's SignedCms, adds a signing-time
    ''' attribute and writes it to FileName &amp; "_NoBC.p7m". There is no Try block, so errors such
    ''' as a missing private key reach the caller.
    ''' </summary>
    Public Function SignFile(ByVal FileName As String, ByVal cert As System.Security.Cryptography.X509Certificates.X509Certificate2) _
                  As String
        Dim data2Sign As Byte() = File2Array(FileName)
        Dim Content As New System.Security.Cryptography.Pkcs.ContentInfo(data2Sign)
        ' False for the detached flag keeps the content inside the CMS message, as SignFileBC
        ' does.
        Dim signedCms As New System.Security.Cryptography.Pkcs.SignedCms(Content, False)

        Dim cmsigner As New System.Security.Cryptography.Pkcs.CmsSigner(System.Security.Cryptography.Pkcs.SubjectIdentifierType.IssuerAndSerialNumber, cert)

        cmsigner.IncludeOption = System.Security.Cryptography.X509Certificates.X509IncludeOption.EndCertOnly
        cmsigner.DigestAlgorithm = New System.Security.Cryptography.Oid("2.16.840.1.101.3.4.2.1")
        cmsigner.SignedAttributes.Add(New System.Security.Cryptography.Pkcs.Pkcs9SigningTime)
        cmsigner.IncludeOption = System.Security.Cryptography.X509Certificates.X509IncludeOption.EndCertOnly
        cmsigner.Certificate.GetPublicKey.ToString()


        ' Passing False for silent lets Windows show a prompt, such as a PIN request, if the key
        ' store needs one.
        signedCms.ComputeSignature(cmsigner, False)
        Dim signature As Byte() = signedCms.Encode

        System.IO.File.WriteAllBytes(FileName & "_NoBC.p7m", signature)
        Return True
    End Function

    ''' <summary>
    ''' Uses the reverse of the usual convention: it returns False when the bytes have been written
    ''' and True when creating or writing the stream raises an error.
    ''' </summary>
    Private Function Array2File(ByVal byteData As Byte(), ByVal sFile As String) As Boolean

        ' Primo disimpegno manda in errore se non esiste il file

        On Error Resume Next
        System.IO.File.Delete(CurDir() & "\" & sFile)

        ' From here on, errors jump to L0 and set the True result instead of being skipped.
        On Error GoTo L0

        Dim fs As New FileStream(sFile, FileMode.Create)
        fs.Write(byteData, 0, byteData.Length)
        fs.Close()

        Array2File = False
        Exit Function

L0:
        'Comando in errore ...
        Array2File = True
    End Function

    ''' <summary>
    ''' Reads the whole file into an array sized to its length, so a 10-byte file gives ReDim
    ''' abytData(9) and indices 0 to 9. A zero-length file returns Nothing, which callers must
    ''' handle.
    ''' </summary>
    Private Function File2Array(ByVal sFile As String) As Byte()
        Dim lngLen As Long
        Dim abytData() As Byte

        Dim objFileInfo As New System.IO.FileInfo(sFile)
        Dim fs As System.IO.FileStream = objFileInfo.OpenRead()
        lngLen = fs.Length()
        If lngLen > 0 Then
            ReDim abytData(lngLen - 1)
            fs.Read(abytData, 0, lngLen)
            fs.Close()
        Else
            Return Nothing
        End If

        File2Array = abytData
        Exit Function

    End Function

    ''' <summary>
    ''' Searches six stores in a fixed order: TrustedPeople and My on LocalMachine, then the same
    ''' two on CurrentUser, then Root on both. It returns the first certificate whose Subject
    ''' contains "CN=" followed by subject. If none matches, it shows a message and returns Nothing,
    ''' so callers must check for Nothing.
    ''' </summary>
    Public Shared Function FindCertificateBySubject(ByVal subject As String) As System.Security.Cryptography.X509Certificates.X509Certificate2

        Dim alCollections As List(Of System.Security.Cryptography.X509Certificates.X509CertificateCollection) = New List(Of System.Security.Cryptography.X509Certificates.X509CertificateCollection)()

        ' Add the certificates of all stores that we should inspect into the list
        alCollections.Add(CertificateCollection(Security.Cryptography.X509Certificates.StoreName.TrustedPeople, Security.Cryptography.X509Certificates.StoreLocation.LocalMachine))
        alCollections.Add(CertificateCollection(Security.Cryptography.X509Certificates.StoreName.My, Security.Cryptography.X509Certificates.StoreLocation.LocalMachine))
        alCollections.Add(CertificateCollection(Security.Cryptography.X509Certificates.StoreName.TrustedPeople, Security.Cryptography.X509Certificates.StoreLocation.CurrentUser))
        alCollections.Add(CertificateCollection(Security.Cryptography.X509Certificates.StoreName.My, Security.Cryptography.X509Certificates.StoreLocation.CurrentUser))
        alCollections.Add(CertificateCollection(Security.Cryptography.X509Certificates.StoreName.Root, Security.Cryptography.X509Certificates.StoreLocation.LocalMachine))
        alCollections.Add(CertificateCollection(Security.Cryptography.X509Certificates.StoreName.Root, Security.Cryptography.X509Certificates.StoreLocation.CurrentUser))


        For Each certColl As System.Security.Cryptography.X509Certificates.X509CertificateCollection In alCollections

            Dim cert As System.Security.Cryptography.X509Certificates.X509Certificate2

            For Each cert In certColl
                ' InStr returns a 1-based position or 0, and this is a substring test, so subject
                ' "ABC" also matches a certificate whose subject has "CN=ABCD".
                If (InStr(cert.Subject, "CN=" + subject) > 0) Then
                    Return cert
                End If
            Next cert

        Next certColl

        MsgBox("Certificato CNS non installato ...")
        Return Nothing

    End Function


    ''' <summary>
    ''' Opens the store read-only, so the lookup never changes any store.
    ''' </summary>
    Public Shared Function CertificateCollection(ByVal storeName As Security.Cryptography.X509Certificates.StoreName, ByVal storeLocation As Security.Cryptography.X509Certificates.StoreLocation) As Security.Cryptography.X509Certificates.X509CertificateCollection
        Dim store As New Security.Cryptography.X509Certificates.X509Store(storeName, storeLocation)
        store.Open(Security.Cryptography.X509Certificates.OpenFlags.ReadOnly)
        Return store.Certificates
    End Function
#End Region

    ''' <summary>
    ''' Counts every file in the folder, not only PDFs. An empty folder clears the list and stops;
    ''' otherwise LoadPDFFiles fills it. A folder that does not exist makes GetFiles throw.
    ''' </summary>
    Private Sub btnLoadPdf_Click(sender As Object, e As EventArgs) Handles btnLoadPdf.Click
        Dim lst As String() = System.IO.Directory.GetFiles(txtPdfPath.Text)
        If lst.Count = 0 Then
            LstPDF.Items.Clear()
            MsgBox("Nessun file presente nella cartella preimpostata!")
            Exit Sub
        End If
        LoadPDFFiles()

    End Sub

    ''' <summary>
    ''' Signing needs fDecPdf to be enabled and at least one checked row. iCount serves only the
    ''' checks and the confirmation text, because SignFiles chooses its own rows.
    ''' </summary>
    Private Sub CmdSign_Click(sender As Object, e As EventArgs) Handles CmdSign.Click

        Dim iCount As Integer
        If fDecPdf = False Then
            MsgBox("Funzione non abilitata ... contattare Esempio Software!")
            Exit Sub
        End If
        For Each item As ListViewItem In LstPDF.Items
            If item.Checked = True Then iCount += 1
        Next
        If iCount = 0 Then
            MsgBox("Selezionare i files da firmare ... ")
            Exit Sub
        End If
        ' Riverifica controllo ......
        If MsgBox("Attenzione!! Chiudere eventuali documenti se aperti con altre applicazioni  ..." & vbCrLf & "Confermare elaborazione firma di " & iCount & " file(s) selezionati?", vbYesNo) = vbNo Then Exit Sub
        SignFiles()

    End Sub

    Private Sub btnChkAll_Click(sender As Object, e As EventArgs) Handles btnChkAll.Click
        For Each item As ListViewItem In LstPDF.Items
            item.Checked = True
        Next
    End Sub

    Private Sub btnUnchkAll_Click(sender As Object, e As EventArgs) Handles btnUnchkAll.Click
        For Each item As ListViewItem In LstPDF.Items
            item.Checked = False
        Next
    End Sub

    Private Sub LstPDF_SelectedIndexChanged(sender As Object, e As EventArgs)

    End Sub

    ''' <summary>
    ''' Opens the double-clicked row's report in FrmPdf and puts its password on the clipboard.
    ''' Unlike the LstPDF handler, it opens the file whatever ChkView is set to.
    ''' </summary>
    Private Sub lstCollection_DoubleClick(sender As Object, e As EventArgs) Handles lstCollection.DoubleClick
        Dim pathPdf As String = txtPdfPath.Text & lstCollection.SelectedItems(0).SubItems(9).Text
        If IO.File.Exists(pathPdf) Then
            ' lblClipboard is shown only for password-protected files.
            FrmPdf.lblClipboard.Visible = IsPasswordProtected(pathPdf)

            FrmPdf.Text = pathPdf
            FrmPdf.PdfReader.src = pathPdf
            ' The password comes from the file name without its extension, so for a.pdf
            ' CreatePdfPassword receives "a".
            Clipboard.SetText(CreatePdfPassword(IO.Path.GetFileNameWithoutExtension(pathPdf)))
            FrmPdf.Show()
        End If

    End Sub


    Private Sub lstCollection_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstCollection.SelectedIndexChanged

    End Sub

    Private Sub LstPDF_Click(sender As Object, e As EventArgs) Handles LstPDF.Click

    End Sub

    Private Sub LstPDF_DoubleClick(sender As Object, e As EventArgs) Handles LstPDF.DoubleClick
        Dim pathPdf As String = txtPdfPath.Text & LstPDF.SelectedItems(0).SubItems(9).Text
        ' And evaluates both operands. The file opens only when it exists and ChkView is checked.
        If IO.File.Exists(pathPdf) And ChkView.Checked Then
            FrmPdf.lblClipboard.Visible = IsPasswordProtected(pathPdf)
            FrmPdf.Text = pathPdf
            FrmPdf.PdfReader.src = pathPdf
            Clipboard.SetText(CreatePdfPassword(IO.Path.GetFileNameWithoutExtension(pathPdf)))
            FrmPdf.Show()
        End If

    End Sub

    Private Sub LstPDF_SelectedIndexChanged_1(sender As Object, e As EventArgs) Handles LstPDF.SelectedIndexChanged

    End Sub

#Region "Set Password"
    ''' <summary>
    ''' Protects each PDF that is not yet protected with a password built from its file name, then
    ''' writes the outcome into sub-item 8 as "Ok &gt; " plus the password, "Errore !!" or "Già
    ''' Protetto". While it runs, the wait form shows each password.
    ''' </summary>
    Private Sub AddFilesPassword(ByVal lst As ListView, ByVal fCheck As Boolean)
        Dim fProtected As Boolean
        Dim sPw As String
        Dim sPath As String

        For Each item As ListViewItem In lst.Items
            ' If fCheck is False, every row is processed; if it is True, only checked rows are.
            If (fCheck And item.Checked) Or fCheck = False Then

                sPath = txtPdfPath.Text & item.SubItems(9).Text
                fProtected = IsPasswordProtected(sPath)
                If Not fProtected Then
                    ' The full file name, extension included, goes to CreatePdfPassword, which is
                    ' the same input used when the SMS text is built in sendEmails.
                    sPw = CreatePdfPassword(item.SubItems(9).Text)
                    FrmWaitMsg.Show()
                    FrmWaitMsg.lblText.Text = "Protezione referto: " & item.SubItems(0).Text & " " & item.SubItems(1).Text & vbCrLf & "Password = " & sPw
                    FrmWaitMsg.Refresh()
                    ' An empty string is passed as the current password, since only unprotected
                    ' files reach this call.
                    If PasswordAssign(sPath, "", sPw) Then
                        item.SubItems(8).Text = "Ok > " & sPw
                    Else
                        item.SubItems(8).Text = "Errore !!"
                    End If
                Else
                    item.SubItems(8).Text = "Già Protetto"
                End If
            End If
        Next

        ' Runs after the loop even if no row was processed.
        FrmWaitMsg.Hide()
        MsgBox("Processo terminato.")
    End Sub

#End Region

    ''' <summary>
    ''' Filters rows in this order: emailEnabled, a single confirmation, the UploadSigned check on
    ''' the file name, the checked state and a valid address. Each row that passes is optionally
    ''' archived, copied to a fixed attachment name and mailed. If phone sub-item 7 starts with "§",
    ''' an SMS then carries the password and is logged. Finally the working files are deleted unless
    ''' the SMS step failed.
    ''' </summary>
    Private Sub sendEmails(sender As Object, lst As ListView, ByVal fCheck As Boolean)
        If emailEnabled Then
            If MsgBox("Confermare l'invio delle email con Referto in allegato?", vbYesNo) = MsgBoxResult.Yes Then
                Dim flagPuSent As Boolean = False
                For Each item As ListViewItem In lst.Items
                    ' When UploadSigned is True, only rows whose file name contains SignedString
                    ' go on. When it is False, every row does.
                    If (UploadSigned = False) Or (UploadSigned And item.SubItems(9).Text.Contains(SignedString)) Then

                        If (fCheck And item.Checked) Or fCheck = False Then
                            If IsValidEmailFormat(item.SubItems(6).Text) Then
                                Dim flagError As Boolean = False
                                Dim pathPdf As String = txtPdfPath.Text & item.SubItems(9).Text
                                ' The attachment keeps this fixed name in the report folder for
                                ' every recipient and is overwritten by each row.
                                Dim patReferto As String = txtPdfPath.Text & "Referto_Analisi.pdf"
                                Dim fProtect As Boolean = IsPasswordProtected(pathPdf)
                                ' ans starts as Yes, so protected reports and, when flagEmailNoPw
                                ' is set, unprotected ones go through.
                                Dim ans As MsgBoxResult = MsgBoxResult.Yes
                                If Not fProtect And Not flagEmailNoPw Then
                                    MsgBox("Referto NON PROTETTO da password per: " & item.SubItems(0).Text & " " & item.SubItems(1).Text, vbOKCancel)
                                    ' Whatever the user clicks, ans becomes No, so an unprotected
                                    ' report is sent only when flagEmailNoPw is True.
                                    ans = MsgBoxResult.No
                                End If
                                If fProtect Or ans = MsgBoxResult.Yes Then

                                    If flagArchPdf Then
                                        ' The archive copy is made before sending, so it exists
                                        ' even if the mail or SMS fails.
                                        FileCopy(pathPdf, PathArchPdf & "\" & item.SubItems(9).Text)
                                    End If
                                    FileCopy(pathPdf, patReferto)
                                    FrmWaitMsg.Text = "Invio Email"
                                    FrmWaitMsg.Show()
                                    FrmWaitMsg.lblText.Text = "Paziente: " & item.SubItems(0).Text & " " & item.SubItems(1).Text & vbCrLf & item.SubItems(6).Text
                                    FrmWaitMsg.Refresh()

                                    ' The second argument joins sub-item 1 before sub-item 0. If
                                    ' SendEmail returns False, the Else branch removes only the
                                    ' attachment copy and sends no SMS.
                                    If SendEmail(item.SubItems(6).Text, _
                                             item.SubItems(1).Text & " " & item.SubItems(0).Text, patReferto) Then


                                        Dim rSms As New SMSSent

                                        ' Rows with an empty phone or no leading "§" skip the SMS
                                        ' and go straight to cleanup, with flagError still False.
                                        If item.SubItems(7).Text.Length > 0 Then
                                            If item.SubItems(7).Text.Substring(0, 1) = "§" Then
                                                Try
                                                    ' Drops the marker, then cuts at "#PU" and removes
                                                    ' SignedString, so "§123#PU9" becomes "123".
                                                    Dim NumTel As String = item.SubItems(7).Text.Substring(1, item.SubItems(7).Text.Length - 1)
                                                    If NumTel.Contains("#PU") Then NumTel = NumTel.Substring(0, NumTel.IndexOf("#PU"))
                                                    If NumTel.Contains(SignedString) Then NumTel = NumTel.Replace(SignedString, "")

                                                    FrmWaitMsg.Text = "Invio SMS"
                                                    FrmWaitMsg.lblText.Text = "Numero: " & NumTel & " ( " & item.SubItems(1).Text & " " & item.SubItems(0).Text & " )"
                                                    FrmWaitMsg.Refresh()

                                                    ' Genera pw
                                                    Dim pwPdf As String = CreatePdfPassword(item.SubItems(9).Text)
                                                    ' Invio SMS
                                                    rSms = SMSSend(NumTel, smsEmail.Replace("§PW", pwPdf))
                                                    ' Any result other than exactly "OK" counts as a
                                                    ' failure. Calling Equals on the literal also copes
                                                    ' with a Nothing result.
                                                    If Not "OK".Equals(rSms.result) Then
                                                        flagError = True
                                                        MsgBox("Errore SMS: " & rSms.result)
                                                        ' GoTo leaves the Try to reach the cleanup label
                                                        ' directly, so a failed SMS writes no log record,
                                                        ' leaves flagPuSent as it was and keeps the report.
                                                        GoTo Nosms
                                                    End If
                                                    ' Set once any SMS succeeds, so the SMS counter
                                                    ' button is refreshed after the loop.
                                                    flagPuSent = True
                                                    flagError = False

                                                    ' The gateway's order_id is itself JSON and only its
                                                    ' "id" is logged. A parse failure is reported as an
                                                    ' SMS error, and the report is kept.
                                                    Dim orderId As JObject = JObject.Parse(rSms.order_id)
                                                    Dim SmsId As String = orderId("id").ToString

                                                    ' Registra Log SMS
                                                    UpdateLogFile(item.SubItems(4).Text, item.SubItems(3).Text, item.SubItems(2).Text, item.SubItems(0).Text, _
                                                                  item.SubItems(1).Text, NumTel, SmsId)


                                                Catch ex As Exception
                                                    ' A failure here also keeps the files, because
                                                    ' flagError blocks the cleanup. UpdateLogFile
                                                    ' catches its own errors, so a logging failure never
                                                    ' reaches this handler.
                                                    flagError = True
                                                    MsgBox("Errore SMS: " & ex.Message)
                                                End Try
                                            End If
                                        End If
Nosms:
                                        ' Cleanup runs unless flagError marks this report's SMS
                                        ' as failed.
                                        If Not flagError Then
                                            Dim flagDelete As Boolean = False
                                            ' Repeats until both deletions succeed or the user
                                            ' chooses Cancel. Cancel leaves whichever files
                                            ' remain.
                                            Do While Not flagDelete
                                                Try
                                                    If IO.File.Exists(patReferto) Then Kill(patReferto)
                                                    ' With DeleteAfterEmail set, the source report is
                                                    ' removed too. Any archive copy made earlier stays.
                                                    If DeleteAfterEmail Then Kill(pathPdf)
                                                    flagDelete = True
                                                Catch
                                                    flagDelete = (MsgBox("Errore su cancellazione del file  ... chiudere il documento se aperto in visualizzazione ....", vbRetryCancel) = vbCancel)
                                                End Try
                                            Loop
                                            ' Replaces the last four characters, so a.pdf becomes
                                            ' a.enc.
                                            pathPdf = Mid(pathPdf, 1, pathPdf.Length - 4) & ".enc"
                                            If IO.File.Exists(pathPdf) Then
                                                ' Only one attempt is made. The answer to the
                                                ' Retry/Cancel dialog does not lead to another try.
                                                Try
                                                    Kill(pathPdf)
                                                    flagDelete = True
                                                Catch
                                                    flagDelete = (MsgBox("Errore su cancellazione del file .enc", vbRetryCancel) = vbCancel)
                                                End Try
                                            End If
                                        End If

                                    Else
                                        ' The mail failed, so only the attachment copy is removed,
                                        ' while the original report and any .enc file stay.
                                        Kill(patReferto)

                                    End If


                                End If
                            Else
                                ' Rows with an empty address are skipped silently, and only
                                ' non-empty invalid addresses are reported.
                                If item.SubItems(6).Text.Length > 0 Then
                                    MsgBox("Indirizzo non valido: " & item.SubItems(6).Text)
                                End If
                            End If
                        End If
                    End If
                Next
                FrmWaitMsg.Hide()
                If flagPuSent Then cmdSms.Text = "SMS (" & HowManySMS() & ")"
                MsgBox("Processo terminato.")
                ' The list is cleared even for rows that were skipped or failed, so the folder has
                ' to be reloaded to see them again.
                lst.Items.Clear()
            End If

        End If
    End Sub

#Region "SMS LOG"

    ''' <summary>
    ''' Puts one semicolon-separated record at the top of a daily file,
    ''' CurDir\SMSLog\&lt;year&gt;\SMSLogMM-DD.csv, so for 5 March the file is SMSLog03-05.csv and
    ''' the newest lines come first. Errors are shown in a message box and not rethrown.
    ''' </summary>
    Public Sub UpdateLogFile(ByVal NumAcc As String, ByVal DataAcc As String, ByVal cf As String, ByVal Cognome As String, ByVal Nome As String, ByVal NumTel As String, ByVal smsId As String)
        Try
            Dim FileName As String
            ' Static keeps the variable between calls, but it is overwritten before any read, so
            ' no earlier record carries over.
            Static LogRecord As String
            Dim Folder As String
            ' CurDir is the process's current directory at the time of the call.
            Folder = CurDir() & "\SMSLog\" & Now.Year.ToString
            FileName = "SMSLog" & Format(Now.Month, "00") & "-" & Format(Now.Day, "00") & ".csv"
            MakePath(Folder)
            ' Fields are timestamp, NumAcc, DataAcc, cf, Cognome, Nome, NumTel and smsId. The
            ' timestamp text follows the current culture's date format.
            LogRecord = Now & ";" & NumAcc & ";" & DataAcc & ";" & cf & ";" & Cognome & ";" & Nome & ";" & NumTel & ";" & smsId & vbCrLf

            Dim MyStreamReader As System.IO.StreamReader
            Dim MyStreamWriter As System.IO.StreamWriter
            ' The old content is read before the writer opens, because StreamWriter with a path
            ' truncates the file. The new record plus the old text is then written back.
            If My.Computer.FileSystem.FileExists(Folder & "\" & FileName) Then
                MyStreamReader = New System.IO.StreamReader(Folder & "\" & FileName)
                LogRecord = LogRecord & MyStreamReader.ReadToEnd
                MyStreamReader.Close()
            End If
            MyStreamWriter = New System.IO.StreamWriter(Folder & "\" & FileName)
            MyStreamWriter.Write(LogRecord)
            MyStreamWriter.Close()

        Catch ex As Exception

            MsgBox("Errore su aggiornamento file Registro SMS:" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Creates each level of the path in turn, so "C:\A\B" checks "C:\", then "C:\A\", then
    ''' "C:\A\B\", and creates any level that is missing.
    ''' </summary>
    Public Sub MakePath(ByVal Folder As String)
        Dim s As String
        Dim MyPath As String = ""
        Dim parts As String() = Split(Folder, "\")
        For Each s In parts
            MyPath = MyPath & s & "\"
            If Not Directory.Exists(MyPath) Then
                Directory.CreateDirectory(MyPath)
            End If
        Next
    End Sub

#End Region

    Function IsValidEmailFormat(ByVal s As String) As Boolean

        Try
            Dim email As New System.Net.Mail.MailAddress(s)
        Catch
            Return False
        End Try
        Return True
    End Function

End Class
