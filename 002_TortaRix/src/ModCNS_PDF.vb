Imports System.Security
Imports System.Security.Cryptography
Imports System.Windows.Forms
Imports System.IO
Imports System.Text
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml
Imports System.Security.Cryptography.Xml
Imports iTextSharp.text.pdf
Imports iTextSharp

Module ModCNS_PDF


    ''' <summary>
    ''' PIN for the smart card. CNS_GetCert passes it to the key container when it is not empty.
    ''' </summary>
    Public m_CNS_Pin As String
    ''' <summary>
    ''' Signing certificate chosen by CNS_GetCert. It is set to Nothing before each lookup and stays
    ''' Nothing when no match is found.
    ''' </summary>
    Public m_CNS_Cert As X509Certificate2 = New X509Certificate2()
    ''' <summary>
    ''' Subject text used by CNS_GetCert to look up the certificate. PDF_AddTextSign also writes it
    ''' into the stamped text.
    ''' </summary>
    Public m_CNS_CName As String
    ''' <summary>
    ''' Last certificate error. CNS_GetCert clears it and FindCertificateBySubject sets it on a
    ''' miss. CNS_GetCert returns True even after a PIN failure, so callers must check this field.
    ''' </summary>
    Public m_CNS_Error As String
    Public m_CNS_FilePath As String
    Public m_CNS_SignedFilePath As String
    ''' <summary>
    ''' Suffix that marks a signed file. The signing methods add it to the output name, and
    ''' m_PDF_PasswordMng and StringItemNum look for it in file names.
    ''' </summary>
    Public m_CNS_SignType As String
    Public m_CNS_SignedString As String

    ''' <summary>
    ''' Folder prefix for the temporary temp.pdf in m_PDF_PasswordAssign. It is joined by plain
    ''' string concatenation, so it must end with a path separator.
    ''' </summary>
    Public m_PDF_DefaultPath As String

    Public m_PDF_FilePath As String
    Public PDF_FlagSignText As Boolean
    ''' <summary>
    ''' Last password entered. The password prompts in m_PDF_PasswordMng show it as their default.
    ''' </summary>
    Public m_PDF_Password As String
    ''' <summary>
    ''' Default shown when m_PDF_PasswordMng asks for the current password.
    ''' </summary>
    Public PDF_OldPassword As String
    Public m_PDF_Enabled As Boolean
    Public m_PDF_PasswordEnabled As Boolean
    Public m_PDF_PathAllegati As String

    Public m_PDF_SignText As String
    Public m_PDF_ShowMaximized As Boolean
    Public m_PDF_ShowExtScreen As Boolean

    Public DecFrmPdf As FrmPDF '& Per apertura documento

    ''' <summary>
    ''' Concatenates every page of each file in pdfList, in list order, into outputPdfPath. On any
    ''' error it closes the output stream and tries to delete the partial file, so a False result
    ''' leaves no half-written output behind.
    ''' </summary>
    Private Function PDF_AppendToDocument(sourcePdfPath As String, ByVal pdfList As List(Of String), outputPdfPath As String) As Boolean
        Dim stream As New FileStream(outputPdfPath, FileMode.Create)
        Dim doc As New PdfConcatenate(stream)

        Dim reader As PdfReader
        Dim inputStream As FileStream

        Try
            For Each filePath In pdfList

                inputStream = New System.IO.FileStream(filePath, System.IO.FileMode.Open)
                reader = New PdfReader(inputStream)

                Dim pages As New List(Of Integer)()
                ' iText pages are 1-based, so selecting 1..NumberOfPages keeps the whole document.
                For p As Integer = 1 To reader.NumberOfPages
                    pages.Add(p)
                Next

                reader.SelectPages(pages)
                doc.AddPages(reader)
                reader.Close()
                inputStream.Close()
            Next
            doc.Close()
            stream.Close()
            Return True
        Catch ex As Exception
            MsgBox("Si è verificato un errore durante l'elaborazione .... assicurarsi che i file .pdf non siano aperti da altre applicazioni e siano privi di password!")
            If File.Exists(outputPdfPath) Then
                stream.Close()
                Try
                    File.Delete(outputPdfPath)
                Catch
                End Try

            End If
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Appends user-picked PDFs to filePath and returns the path the caller should now use. That is
    ''' the new merged file on success, or filePath when the file is password-protected, the dialog
    ''' is cancelled, the user declines or the merge fails.
    ''' </summary>
    Public Function PDF_AppendFiles(filePath As String, iniPath As String) As String
        If PdfIsPasswordProtected(filePath) Then
            MsgBox("Pdf protetto da Password ... non modificabile!")
            Return filePath
        End If
        Dim openFileDialog1 As OpenFileDialog = New OpenFileDialog()
        Dim Num As Integer = 0
        openFileDialog1.Multiselect = True
        With openFileDialog1
            .InitialDirectory = iniPath
            If .ShowDialog() = DialogResult.OK Then

                For Each file In openFileDialog1.FileNames
                    Num += 1
                Next
                ' Counting the selected files gives Num, which is both shown for confirmation and
                ' added to the running suffix number below.
                If MsgBox("Confermare l'accodamento di n. " & Num & " Files PDF?", vbYesNo) = vbNo Then Return filePath
                '
                Dim NumFile As Integer
                Dim PosFile As Integer
                Dim NameFile, outputPdfPath As String
                ' A file that was already merged carries a "_+N" suffix. For "Ref_+2.pdf", PosFile
                ' finds "_+", Val("2.pdf") gives NumFile = 2 and NameFile = "Ref". Appending 3
                ' files then produces "Ref_+5.pdf".
                PosFile = InStr(Path.GetFileName(filePath), "_+")
                If PosFile Then
                    NumFile = Val(Mid(Path.GetFileName(filePath), PosFile + 2))
                    NameFile = Mid(Path.GetFileName(filePath), 1, PosFile - 1)
                Else
                    ' With no suffix, NumFile stays 0, so appending 3 files to "Ref.pdf" yields
                    ' "Ref_+3.pdf" in the same folder.
                    NameFile = Path.GetFileNameWithoutExtension(filePath)
                End If
                '
                outputPdfPath = Path.GetDirectoryName(filePath) & "\" & NameFile & "_+" & CStr(NumFile + Num) & ".pdf"

                '
                Dim filestoMerge As List(Of String) = New List(Of String)
                ' The original goes first so its pages lead the merged document.
                filestoMerge.Add(filePath)
                For Each file In openFileDialog1.FileNames
                    filestoMerge.Add(file)
                Next

                If PDF_AppendToDocument(filePath, filestoMerge, outputPdfPath) Then
                    ' The original is deleted only after a successful merge. On failure the caller
                    ' keeps the untouched original.
                    Kill(filePath)
                    MsgBox("Elaborazione terminata!")
                Else
                    outputPdfPath = filePath
                End If
                Return outputPdfPath

            Else
                Return filePath
            End If
        End With


    End Function

    ''' <summary>
    ''' Re-encrypts inputPdf with pdfPassword as the user password and an empty owner password,
    ''' allowing printing and screen readers. It first opens the file with oldPassword, writes to a
    ''' sibling ".tmp", then swaps the files.
    ''' </summary>
    Public Function m_PDF_PasswordAssign(inputPdf As String, ByVal oldPassword As String, ByVal pdfPassword As String) As Boolean
        Dim inputStream As FileStream = Nothing, outputStream As FileStream = Nothing
        Try
            Dim rootName = Path.GetFileNameWithoutExtension(inputPdf)

            ' Open the existing PDF without requiring a password
            inputStream = New FileStream(inputPdf, FileMode.Open, FileAccess.Read, FileShare.Read)
            ' For "C:\R\Ref.pdf" the encrypted copy is written to "C:\R\Ref.tmp". It gets the
            ' original name only after both streams are closed.
            Dim outputPdf As String = Path.GetDirectoryName(inputPdf) & "\" & Path.GetFileNameWithoutExtension(inputPdf) & ".tmp"

            outputStream = New FileStream(outputPdf, FileMode.Create, FileAccess.Write)


            ' Current password of the document
            Dim password As Byte() = System.Text.Encoding.ASCII.GetBytes(oldPassword)

            ' create a reader because permissions only apply while reading
            Dim reader As New PdfReader(inputStream, password)
            ' AllowOpenWithFullPermissions is a shared iTextSharp flag. Once set here, it stays
            ' set for every later PdfReader in the process.
            If reader.IsEncrypted Then iTextSharp.text.pdf.PdfReader.AllowOpenWithFullPermissions = True

            PdfEncryptor.Encrypt(reader, outputStream, True, pdfPassword, "",
                                PdfWriter.ALLOW_PRINTING Or PdfWriter.ALLOW_SCREENREADERS)
            inputStream.Close()
            outputStream.Close()
            If File.Exists(m_PDF_DefaultPath & "temp.pdf") Then
                File.Delete(m_PDF_DefaultPath & "temp.pdf")
            End If
            ' The original is moved aside to temp.pdf before the new copy takes its name, so the
            ' target name is free for the rename that follows.
            Rename(inputPdf, m_PDF_DefaultPath & "temp.pdf")
            File.Delete(inputPdf)
            Rename(outputPdf, inputPdf)
            File.Delete(m_PDF_DefaultPath & "temp.pdf")
            Return True
        Catch ex As Exception
            If inputStream IsNot Nothing Then inputStream.Close()
            If outputStream IsNot Nothing Then outputStream.Close()
            MsgBox("Errore inaspettato ... verificare correttezza password ...")
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Interactive password workflow. It refuses files whose name contains the signed marker, sets
    ''' a first password on unprotected files, and changes or removes the password on protected
    ''' ones. It returns True when the user leaves with an empty password, declines to continue or
    ''' removes protection. It returns False after a password is set, for signed files, when nothing
    ''' changed, or when the re-encryption fails.
    ''' </summary>
    Public Function m_PDF_PasswordMng(InputPdf As String) As Boolean
        Dim InputFile = Path.GetFileNameWithoutExtension(InputPdf)
        If m_CNS_SignedString <> "" Then
            If InputFile.Contains(m_CNS_SignedString) Then
                MsgBox("Il referto risulta firmato digitalmente ... !!")
                Return False
            End If
        End If
        Dim OldPassword As String
        If Not PdfIsPasswordProtected(InputPdf) Then
            m_PDF_Password = InputBox("Digitare la nuova Password di protezione", , m_PDF_Password)
            ' An empty answer means the user does not want protection, so the file is left
            ' untouched.
            If m_PDF_Password = "" Then
                Return True
            End If
            If m_PDF_PasswordAssign(InputPdf, "", m_PDF_Password) Then
                MsgBox("Il documento è ora protetto dalla Password: " & m_PDF_Password)
                Return False
            End If

        Else
            If MsgBox("Referto già protetto ... proseguire?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                Return True
            End If

            OldPassword = m_PDF_Password
            OldPassword = InputBox("Digitare l'attuale Password di protezione", , PDF_OldPassword)
            m_PDF_Password = InputBox("Digitare la nuova Password di protezione", , m_PDF_Password)

            ' Entering the same text for the old and new password is treated as no request.
            If OldPassword = m_PDF_Password Then
                MsgBox("Nessuna variazione richiesta !!")
                Return False
            End If
            If m_PDF_Password = "" Then
                If MsgBox("Annullare la protezione?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                    Return True
                End If
            End If
            ' An empty new password is passed through to m_PDF_PasswordAssign once the user
            ' confirms removing protection.
            If Not m_PDF_PasswordAssign(InputPdf, OldPassword, m_PDF_Password) Then Return False
            If m_PDF_Password = "" Then
                Return True
            Else
                MsgBox("Il documento è ora protetto dalla Password: " & m_PDF_Password)
                Return False
            End If

        End If
        Return False
    End Function

    ''' <summary>
    ''' Detects protection by opening the file without a password. Only BadPasswordException counts
    ''' as protected. Any other failure, such as a missing or damaged file, reports False.
    ''' </summary>
    Public Function PdfIsPasswordProtected(pdfFullname As String) As Boolean
        Try
            Dim reader As New PdfReader(pdfFullname)
            reader.Close()
            Return False
        Catch ex As BadPasswordException
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    '/ Implemento metodi di firma con CNS
    Public Function PDF_SignWithSC(ByVal NomeFile As String, Password As String, cert As X509Certificate2, CertCN As String) As Boolean
        Try
            ' NomeFile is a path without ".pdf". For "C:\R\Ref.tmp" the input is
            ' "C:\R\Ref.tmp.pdf" and the output is "C:\R\Ref" plus the signed marker plus ".pdf".
            ' This matches the name returned by PDF_AddTextSign.
            Dim pdfFilePath As String = NomeFile & ".pdf"
            Dim signedPdfFilePath As String = IIf(NomeFile.Contains(".tmp"), NomeFile.Replace(".tmp", ""), NomeFile) + m_CNS_SignedString + ".pdf"
            ' The chain embedded in the signature holds only the signing certificate itself.
            Dim chain As Org.BouncyCastle.X509.X509Certificate() = New Org.BouncyCastle.X509.X509Certificate() {New Org.BouncyCastle.X509.X509CertificateParser().ReadCertificate(cert.RawData)}
            Dim signature As iTextSharp.text.pdf.security.IExternalSignature = New iTextSharp.text.pdf.security.X509Certificate2Signature(cert, "SHA-256")
            'create the signature They Have Your Private Key
            ' This accesses SmartCard/EToken/Hardware Store only once per signature

            Dim psw As Byte()
            psw = System.Text.Encoding.ASCII.GetBytes("")
            ' The password is supplied only when the file is protected. Otherwise the reader opens
            ' with an empty byte array.
            If PdfIsPasswordProtected(pdfFilePath) Then psw = System.Text.Encoding.ASCII.GetBytes(Password)

            Dim inputReader As New PdfReader(pdfFilePath, psw)
            If inputReader.IsEncrypted Then iTextSharp.text.pdf.PdfReader.AllowOpenWithFullPermissions = True

            Dim fstream As New System.IO.FileStream(signedPdfFilePath, System.IO.FileMode.Create)
            Dim pdfStamp As PdfStamper = PdfStamper.CreateSignature(inputReader, fstream, Nothing)
            ' The signed copy is re-encrypted with the same password as the user password, so
            ' protection carries over to the output.
            If inputReader.IsEncrypted Then pdfStamp.SetEncryption(True, Password, "", PdfWriter.ALLOW_PRINTING Or PdfWriter.ALLOW_SCREENREADERS)

            Dim signatureAppearance As PdfSignatureAppearance = pdfStamp.SignatureAppearance

            With signatureAppearance
                .Reason = ""
                .Location = ""
                .SignatureCreator = CertCN
                .Render = PdfSignatureAppearance.SignatureRender.Description 'assign value to Rendering Mode to .DESCRIPTION or .NAME_AND_DESCRIPTION or .GRAPHIC
            End With

            ' Produces a detached CAdES signature with no CRL, OCSP or timestamp. Passing 0 as the
            ' estimated size lets iText pick the reserved space.
            iTextSharp.text.pdf.security.MakeSignature.SignDetached(signatureAppearance,
                                                       signature, chain, Nothing, Nothing, Nothing, 0, iTextSharp.text.pdf.security.CryptoStandard.CADES)
            fstream.Close()


            ' Only the intermediate ".tmp.pdf" made by PDF_AddTextSign is removed. A plain ".pdf"
            ' source is kept.
            If pdfFilePath.Contains(".tmp.pdf") Then
                Dim DelOk = False
                While Not DelOk
                    Try
                        Kill(pdfFilePath)
                        DelOk = True
                    Catch
                        ' Retry leaves DelOk False so the loop tries again, and Cancel ends the
                        ' loop with the file left in place.
                        DelOk = (MsgBox("Errore su cancellazione del file non firmato ... chiudere il documento se aperto in visualizzazione ....", MsgBoxStyle.RetryCancel) = vbCancel)
                    End Try
                End While

            End If

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns the underscore-separated item at position index of s, counting from 0. For
    ''' "Rossi_Mario_M_12-05-1970_3", index 3 gives "12-05-1970" and index 4 gives "3". The last
    ''' item is returned only if it does not begin with the signed marker; otherwise the result is
    ''' "".
    ''' </summary>
    Private Function StringItemNum(s As String, index As Integer) As String
        Dim InS = s
        Dim i = 0
        Dim startPos As Integer
        While InS.Length > 0
            startPos = InStr(InS, "_")
            If startPos > 0 Then
                If i = index Then
                    Return Mid(InS, 1, startPos - 1)
                Else
                    InS = Mid(InS, startPos + 1)
                    i += 1
                End If
            Else
                startPos = InStr(InS, m_CNS_SignedString)
                Return IIf(i = index And startPos <> 1, InS, "")
            End If
        End While
        Return InS
    End Function
    ''' <summary>
    ''' Derives an 8-character lowercase hex password from name items 0, 1, 3 and 4. For items 0 and
    ''' 1 it adds the character codes of the first and last letters. For item 3 it adds the numbers
    ''' at positions 0-1 and 3-4. Each sum is scaled by its factor, and all four are summed. Short
    ''' hex results are padded with zeros on the right to 8 characters.
    ''' </summary>
    Public Function PDF_CreatePassword(ByVal fileName As String) As String
        Dim sSurname = StringItemNum(fileName, 0)
        Dim sName = StringItemNum(fileName, 1)
        Dim sDate = StringItemNum(fileName, 3)

        ' For "Rossi": Asc("R") = 82 and Asc("i") = 105, so Tm1 = 187 * 999999 = 186999813. An
        ' empty item makes Substring throw.
        Dim Tm1 = CLng((Val(Asc(sSurname.Substring(0, 1))) + Val(Asc(sSurname.Substring(sSurname.Length - 1, 1)))) * 999999)
        Dim Tm2 = CLng((Val(Asc(sName.Substring(0, 1))) + Val(Asc(sName.Substring(sName.Length - 1, 1)))) * 999999)
        Dim Tm3 = CLng(Val(StringItemNum(fileName, 4)) * 99999)
        ' For a date item "12-05-1970": (12 + 5) * 9999 = 169983.
        Dim Tm4 = CLng((Val(sDate.Substring(0, 2)) + Val(sDate.Substring(3, 2))) * 9999)
        Return (Hex(Tm1 + Tm2 + Tm3 + Tm4) & "00000000").Substring(0, 8).ToLower
    End Function

    ''' <summary>
    ''' Stamps one line of text at the bottom-left of every page of nomeFile &amp; ".pdf" and writes
    ''' the result to nomeFile &amp; ".tmp.pdf". It returns nomeFile &amp; ".tmp", ready to pass to
    ''' PDF_SignWithSC, or "" on any error.
    ''' </summary>
    Public Function PDF_AddTextSign(nomeFile As String, Password As String, textSign As String) As String
        Try
            Dim FontSize As Single = 10
            Dim Stext As String
            Stext = textSign
            ' The markers §FS8 and §FS7 select font size 8 or 7 (the default is 10) and are
            ' removed from the text.
            If textSign.Contains("§FS8") Then
                FontSize = 8
                Stext = Stext.Replace("§FS8", "")
            ElseIf textSign.Contains("§FS7") Then
                FontSize = 7
                Stext = Stext.Replace("§FS7", "")
            End If
            ' §CN is replaced by the certificate name. Without that marker, the name is appended
            ' to the end of the text.
            Stext = IIf(textSign.Contains("§CN"), Stext.Replace("§CN", m_CNS_CName), Stext & m_CNS_CName)

            Dim psw As Byte()
            psw = System.Text.Encoding.ASCII.GetBytes(Password)
            Dim reader As New PdfReader(nomeFile & ".pdf", psw)
            If reader.IsEncrypted Then iTextSharp.text.pdf.PdfReader.AllowOpenWithFullPermissions = True

            Dim dest As String = nomeFile & ".tmp.pdf"
            If File.Exists(dest) Then File.Delete(dest)
            Dim stream As New FileStream(dest, FileMode.Create, FileAccess.Write)
            Dim stamper As New PdfStamper(reader, stream)
            ' An encrypted source keeps the same password and permissions in the stamped copy.
            If reader.IsEncrypted Then stamper.SetEncryption(True, Password, "", PdfWriter.ALLOW_PRINTING Or PdfWriter.ALLOW_SCREENREADERS)
            Dim bf As BaseFont = BaseFont.CreateFont(BaseFont.HELVETICA, BaseFont.CP1252, BaseFont.NOT_EMBEDDED)
            Dim cb As PdfContentByte
            Dim i As Integer = 0
            While i < reader.NumberOfPages
                cb = stamper.GetOverContent(i + 1)
                cb.SaveState()
                cb.BeginText()
                cb.SetFontAndSize(bf, FontSize)
                ' Coordinates (5, 5) are in PDF points from the bottom-left corner of the page.
                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, Stext, 5, 5, 0)
                cb.EndText()
                cb.RestoreState()
                System.Threading.Interlocked.Increment(i)
            End While
            stamper.Close()
            stream.Close()
            reader.Close()
            Return nomeFile & ".tmp"

        Catch ex As Exception
            Return ""
        End Try
    End Function



    ''' <summary>
    ''' Finds the certificate for CertName and checks that it has a private key. When a PIN is
    ''' given, it opens the key container with that PIN. A PIN failure only sets CertError, and the
    ''' certificate is still returned.
    ''' </summary>
    Public Function GetCertificate(ByVal CertName As String, ByVal CertPin As String, ByRef CertError As String) As X509Certificate2
        Cursor.Current = Cursors.WaitCursor
        Dim Cert As X509Certificate2 = FindCertificateBySubject(CertName)
        If Cert Is Nothing Then
            CertError = "Certificato non trovato !!"
            Return Nothing
        End If
        If Not Cert.HasPrivateKey Then
            CertError = "Certificato non valido (Chiave Privata assente)!"
            Return Nothing
        End If
        Dim myWait As FrmWaitMsg = New FrmWaitMsg
        myWait.Text = "Acquisizione certificato di firma ..."
        myWait.lblText.Text = "Acquisizione certificato di firma: " & vbCrLf & CertName
        myWait.Show()
        myWait.Refresh()
        If Not CertPin = "" Then
            Dim pin As SecureString = New SecureString
            For Each c As Char In CertPin
                pin.AppendChar(c)
            Next
            Try
                ' Any exception in this block, including a key that is not an
                ' RSACryptoServiceProvider, lands in the Catch.
                Dim rsaPrv = CType(Cert.PrivateKey, RSACryptoServiceProvider)
                Dim keyfilename As String = rsaPrv.CspKeyContainerInfo.KeyContainerName
                Dim providername As String = rsaPrv.CspKeyContainerInfo.ProviderName
                Dim providertype As Integer = rsaPrv.CspKeyContainerInfo.ProviderType

                ' Rebuilds the CSP parameters for the same key container with the PIN attached, so
                ' the provider is created with the supplied PIN.
                Dim parm As New CspParameters(providertype, providername, keyfilename, New System.Security.AccessControl.CryptoKeySecurity(), pin)

                Dim signatureProvider As New RSACryptoServiceProvider(parm)
            Catch
                CertError = "Certificato Assente o PIN Errato"
            End Try
        End If
        myWait.Hide()
        Return Cert
    End Function

    ''' <summary>
    ''' Same check as GetCertificate but driven by module fields. It returns False only when no
    ''' certificate is found or it has no private key. A PIN problem still returns True, with
    ''' m_CNS_Error set.
    ''' </summary>
    Public Function CNS_GetCert() As Boolean
        m_CNS_Error = ""
        Cursor.Current = Cursors.WaitCursor
        m_CNS_Cert = Nothing
        m_CNS_Cert = FindCertificateBySubject(m_CNS_CName)
        If m_CNS_Cert Is Nothing Then
            Return False
        End If
        If Not m_CNS_Cert.HasPrivateKey Then
            m_CNS_Error = "Certificato non valido (Chiave Privata assente)!"
            Return False
        End If

        Dim myWait As FrmWaitMsg = New FrmWaitMsg
        myWait.Text = "Acquisizione certificato di firma ..."
        myWait.lblText.Text = "Acquisizione certificato di firma: " & vbCrLf & m_CNS_CName
        myWait.Show()
        myWait.Refresh()

        Dim pin As SecureString = New SecureString
        If Not m_CNS_Pin = "" Then
            For Each c As Char In m_CNS_Pin
                pin.AppendChar(c)
            Next
        End If
        Try
            Dim rsaPrv = CType(m_CNS_Cert.PrivateKey, RSACryptoServiceProvider)
            Dim keyfilename As String = rsaPrv.CspKeyContainerInfo.KeyContainerName
            Dim providername As String = rsaPrv.CspKeyContainerInfo.ProviderName
            Dim providertype As Integer = rsaPrv.CspKeyContainerInfo.ProviderType

            Dim parm As New CspParameters(providertype, providername, keyfilename, New System.Security.AccessControl.CryptoKeySecurity(), pin)

            Dim signatureProvider As New RSACryptoServiceProvider(parm)
            m_CNS_Error = ""

        Catch
            m_CNS_Error = "CNS Assente o PIN Errato"
        End Try
        myWait.Hide()

        Return True


    End Function

    'Metodo per reperire il certificato tramite la dicitura e le informazioni al suo interno.
    Public Function FindCertificateBySubject(ByVal subject As String) As X509Certificate2
        Dim certCol As New List(Of X509CertificateCollection)
        certCol.Add(CertificateCollection(StoreName.TrustedPeople, StoreLocation.LocalMachine))
        certCol.Add(CertificateCollection(StoreName.My, StoreLocation.LocalMachine))
        certCol.Add(CertificateCollection(StoreName.TrustedPeople, StoreLocation.CurrentUser))
        certCol.Add(CertificateCollection(StoreName.My, StoreLocation.CurrentUser))
        certCol.Add(CertificateCollection(StoreName.Root, StoreLocation.LocalMachine))
        certCol.Add(CertificateCollection(StoreName.Root, StoreLocation.CurrentUser))

        For Each scol As X509CertificateCollection In certCol
            For Each scert As X509Certificate2 In scol
                If InStr(scert.Subject, "CN=" & subject) > 0 Then
                    Return scert
                End If
            Next
        Next

        For Each scol As X509CertificateCollection In certCol
            For Each scert As X509Certificate2 In scol

                If InStr(scert.Subject, subject) > 0 Then
                    Return scert
                End If
            Next
        Next
        ' Also reached from GetCertificate, so a miss there sets this module field as well.
        m_CNS_Error = "CNS non trovata ..."
        Return Nothing

    End Function

    'Metodo per ottenere un Request in un datastore aperto (in input mette i tre, ottiene il certificato)
    Public Function CertificateCollection(storeName As StoreName, storeLocation As StoreLocation) As System.Security.Cryptography.X509Certificates.X509CertificateCollection
        ' Returns the certificates of the given store, opened read-only.
        Dim store As New X509Store(storeName, storeLocation)

        store.Open(OpenFlags.ReadOnly)
        Return store.Certificates

    End Function
    ''' <summary>
    ''' Adds an enveloped RSA-SHA256 XML signature to xmlFileName &amp; ".xml". It uses exclusive
    ''' canonicalization and a SHA-256 digest over the whole document, marked by the empty reference
    ''' Uri.
    ''' </summary>
    Public Function CNS_SignXml(ByVal xmlFileName As String, ByVal cert As X509Certificate2) As Boolean


        If Not cert.HasPrivateKey Then

            MsgBox("Chiave privata non trovata su certificato/CNS")
            Return False
        Else


            Dim xmlDoc As New XmlDocument()

            xmlDoc.Load(xmlFileName & ".xml")

            'codice precedentemente elencato per l'ottenimento del certificato
            Dim rsaPrv As RSACryptoServiceProvider = CType(cert.PrivateKey, RSACryptoServiceProvider)

            Dim xmlDigitalSignature As XmlElement = Nothing

            xmlDoc.PreserveWhitespace = False

            Dim signedXml As New SignedXml(xmlDoc)
            signedXml.SignedInfo.SignatureMethod = "http://www.w3.org/2001/04/xmldsig-more#rsa-sha256"
            signedXml.SignedInfo.CanonicalizationMethod = SignedXml.XmlDsigExcC14NTransformUrl
            Dim c14 As XmlDsigExcC14NTransform = CType(signedXml.SignedInfo.CanonicalizationMethodObject, XmlDsigExcC14NTransform)

            Dim reference As New Reference()
            reference.DigestMethod = "http://www.w3.org/2001/04/xmlenc#sha256"
            reference.Uri = ""
            ' The signature goes inside the document it signs, so it is left out of the digest.
            reference.AddTransform(New XmlDsigEnvelopedSignatureTransform())

            signedXml.AddReference(reference)
            signedXml.SigningKey = rsaPrv


            Dim keyInfo As New KeyInfo()
            keyInfo.AddClause(New KeyInfoX509Data(cert))
            ' KeyInfo carries both the certificate and the RSA public key value, so a verifier can
            ' check the signature from the file alone.
            keyInfo.AddClause(New RSAKeyValue(rsaPrv))

            signedXml.KeyInfo = keyInfo

            Try

                signedXml.ComputeSignature()

                xmlDigitalSignature = signedXml.GetXml()
                Dim isOk = signedXml.CheckSignature
                ' Append the computed signature to the document element.
                xmlDoc.DocumentElement.AppendChild(xmlDoc.ImportNode(xmlDigitalSignature, True))


                ' The result goes to a new file carrying the signed marker. When the marker is
                ' empty, it overwrites the source .xml.
                xmlDoc.Save(xmlFileName + IIf(m_CNS_SignedString = "", ".xml", m_CNS_SignedString & ".xml"))


                Return True
            Catch ex As Exception
                MsgBox("Errore: " & ex.Message & "  durante la firma XADES")
                Return False
            End Try

        End If


    End Function


End Module
