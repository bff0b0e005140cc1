Imports System.Drawing.Printing, System.Runtime.InteropServices

Public Class FrmPDF

    Private Sub btnSign_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSign.Click
        Dim pdfPassword As String, pdfSign As String

        If m_CNS_CName = "" Then
            MsgBox("Nome CNS non impostato!")
            Exit Sub
        End If

        If m_CNS_SignedString = "" Then
            MsgBox("Contrassegno di file firmato non impostato!")
            Exit Sub
        End If

        ' The window title holds the open file's path, and a signed copy is saved with the marker
        ' in its name, so a title containing the marker means the document is already signed.
        If Me.Text.Contains(m_CNS_SignedString) Then
            MsgBox("Documento già firmato ..!!")
            Exit Sub
        End If

        If Not (CNS_GetCert()) Then Exit Sub

        If MsgBox("Conferma apposizione firma digitale?", MsgBoxStyle.YesNo) = vbNo Then
            Exit Sub
        End If

        'imposta il cursore
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor        ' set Cursor

        'preparazione file PDF da firmare: se la password e' preimpostata la toglie prima di firmare quindi la mette dopo

        'verifica Password preimpostata x togliere password se presente
        pdfPassword = m_PDF_Password
        'vede se il pdf e' protetto, se si lo toglie provvisoriamente altrimenti lo lascia .....
        If PdfIsPasswordProtected(Me.Text) Then
            ' The pre-set password is offered as default; the same value is used for the text
            ' stamp and the signature.
            pdfPassword = InputBox("Digitare l'attuale Password di protezione", , pdfPassword)
            ' Cancel (an empty answer) stops the signing.
            If pdfPassword = "" Then System.Windows.Forms.Cursor.Current = Cursors.Default : Exit Sub
        End If

        'Preparazione e determinazione path e nome del file  da firmare
        pdfSign = System.IO.Path.GetDirectoryName(Me.Text) & "\" & System.IO.Path.GetFileNameWithoutExtension(Me.Text)

        ' The signed file is pdfSign plus the marker plus ".pdf"; e.g. C:\Ref\r1 with marker "_F"
        ' gives C:\Ref\r1_F.pdf.
        If PDF_FlagSignText Then
            'se richiesto aggiunge il testo di firma sul referto
            pdfSign = PDF_AddTextSign(pdfSign, pdfPassword, m_PDF_SignText)
            ' An empty result means stamping failed; the cursor is reset before leaving.
            If pdfSign = "" Then
                MsgBox("Errore su apposizione testo di firma sul referto!")
                System.Windows.Forms.Cursor.Current = Cursors.Default  ' ripristina cursore
                Exit Sub
            End If
        End If

        'apposizione firma digitale
        If PDF_SignWithSC(pdfSign, pdfPassword, m_CNS_Cert, m_CNS_CName) Then
            ' Retitling to the signed path makes the password and attach buttons refuse further
            ' changes.
            Me.Text = pdfSign.Replace(".tmp", "") & m_CNS_SignedString & ".pdf"
            PdfReader.src = Me.Text
            PdfReader.Refresh()
        Else
            MsgBox("Errore inaspettato durante la firma del file .... ")
        End If

        System.Windows.Forms.Cursor.Current = Cursors.Default  ' ripristina cursore
    End Sub

    Private Sub btnEsc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEsc.Click
        Me.Hide()
    End Sub

    Private Sub btnPw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPw.Click
        ' Guarded because Contains("") is always True, which would treat every document as signed.
        If m_CNS_SignedString <> "" Then
            If Me.Text.Contains(m_CNS_SignedString) Then
                MsgBox("Documento firmato .. l'aggiunta della password invaliderebbe la firma!!")
                Exit Sub
            End If
        End If

        If m_PDF_PasswordMng(Me.Text) Then
            PdfReader.src = Me.Text
            PdfReader.Refresh()
        End If
    End Sub

    'allegazione file pdf: allega dal percorso specificato tutti i file pdf presenti (ordinamento alfabetico)
    Private Sub btnAllega_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAllega.Click
        Dim fileAllegato As String
        If m_CNS_SignedString <> "" Then
            If Me.Text.Contains(m_CNS_SignedString) Then
                MsgBox("Documento firmato .. l'aggiunta di documenti invaliderebbe la firma!!")
                Exit Sub
            End If
        End If

        fileAllegato = PDF_AppendFiles(Me.Text, m_PDF_PathAllegati)
        ' An unchanged path (any case) means nothing was appended, so the viewer is not reloaded.
        If fileAllegato.ToLower <> Me.Text.ToLower Then
            Me.Text = fileAllegato
            PdfReader.src = fileAllegato
            PdfReader.Refresh()
        End If
    End Sub

    Private Sub FrmPDF_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'imposta l'abilitazione del tasto password

        btnPw.Enabled = m_PDF_PasswordEnabled
    End Sub

    Private Sub FrmPDF_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Closing is cancelled so the same instance stays reusable; Load therefore runs only on
        ' first show, and btnPw.Enabled is not re-read later.
        e.Cancel = True
        Me.Hide()

    End Sub


End Class
