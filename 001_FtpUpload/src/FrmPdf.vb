Imports System
Imports AxAcroPDFLib
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.Security.Cryptography.X509Certificates

Public Class FrmPdf

    Private Sub btnSign_Click(sender As Object, e As EventArgs) Handles btnSign.Click

        Dim strName As String, strPdw As String
        Dim ln As Long


        ' Signed state is read only from the window title, which gets the SignedString suffix once
        ' signing succeeds.
        If Me.Text.Contains(MainForm.SignedString) Then
            MsgBox("Documento già firmato ..!!")
            Exit Sub
        End If

        If MainForm.GetCSN = False Then Exit Sub

        ln = MsgBox("Conferma apposizione firma digitale?", MsgBoxStyle.YesNo)
        ' MsgBox returns 7 for No, so only an explicit No cancels; any other answer goes on to
        ' sign.
        If ln = 7 Then Exit Sub

        Cursor.Current = Cursors.WaitCursor

        ' Plain concatenation, so txtPdfPath.Text must already end with a directory separator.
        strName = MainForm.txtPdfPath.Text + System.IO.Path.GetFileNameWithoutExtension(Me.Text)

        strPdw = MainForm.CreatePdfPassword(System.IO.Path.GetFileName(Me.Text))
        strPdw = InputBox("Digitare l'attuale Password di protezione", , strPdw)
        ' Cancel (an empty answer) stops the signing.
        If strPdw = "" Then Cursor.Current = Cursors.Default : Exit Sub

        ' The text stamp goes on before the signature, since changing the file afterwards would
        ' invalidate it.
        If MainForm.flagSignText = True Then
            Dim flagSign As Boolean
            flagSign = MainForm.AddTextSign(strName + ".pdf", strPdw, MainForm.signText)
            If flagSign = False Then
                MsgBox("Errore su apposizione testo di firma sul referto!")
                Cursor.Current = Cursors.Default
                Exit Sub
            End If
        End If


        If MainForm.SignPDFWithSC(strName, strPdw, MainForm.decCert, MainForm.CName) = True Then
            ' Keeps the suffix in the title so later Sign, Password and Attach clicks are refused.
            Me.Text = strName + MainForm.SignedString + ".pdf"

            PdfReader.src = strName + MainForm.SignedString + ".pdf"
            PdfReader.Refresh()
        Else
            MsgBox("Errore inaspettato durante la firma del file .... ")
        End If

        Cursor.Current = Cursors.Default
    End Sub

    Private Sub btnEsc_Click(sender As Object, e As EventArgs) Handles btnEsc.Click

        MainForm.btnLoadPdf.PerformClick()
        Me.Hide()

    End Sub

    Private Sub btnPw_Click(sender As Object, e As EventArgs) Handles btnPw.Click

        If Me.Text.Contains(MainForm.SignedString) Then
            MsgBox("Documento firmato .. l'aggiunta della password invaliderebbe la firma!!")
            Exit Sub
        End If

        If MainForm.PasswordMng(Me.Text) = True Then
            PdfReader.src = Me.Text
            PdfReader.Refresh()
        End If

    End Sub

    Private Sub btnAllega_Click(sender As Object, e As EventArgs) Handles btnAllega.Click

        If Me.Text.Contains(MainForm.SignedString) Then
            MsgBox("Documento firmato .. l'aggiunta di documenti invaliderebbe la firma!!")
            Exit Sub
        End If

        If MainForm.fDecPdf = False Then
            MsgBox("Funzione non abilitata ... contattare ZALRAZO Sistemi!")
            Exit Sub
        End If

        Dim strAllegati As String
        strAllegati = MainForm.AppendFiles(System.IO.Path.GetFileNameWithoutExtension(Me.Text), MainForm.PathAllegati)
        ' The viewer reloads only when AppendFiles returns a path that differs from the current
        ' one, ignoring case.
        If strAllegati.ToLower <> Me.Text.ToLower Then
            Me.Text = strAllegati
            PdfReader.src = strAllegati
            PdfReader.Refresh()
        End If

    End Sub

    Private Sub lblClipboard_Click(sender As Object, e As EventArgs) Handles lblClipboard.Click

    End Sub
End Class
