' Shows a PDF in an Acrobat viewer control and lets the user sign it, password-protect it or
' append attachments, passing each job to routines on MainForm. The form's title holds the current
' file path, and each action that changes the file points the viewer's src at the new path and
' refreshes it. Once the title contains MainForm.SignedString, all three actions are refused.
Imports System
Imports AxAcroPDFLib
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.Security.Cryptography.X509Certificates

Public Class FrmPdf

    Private Sub btnSign_Click(sender As Object, e As EventArgs) Handles btnSign.Click

        Dim strName As String, strPwd As String


        If Me.Text.Contains(MainForm.SignedString) Then
            MsgBox("Documento già firmato ..!!")
            Exit Sub
        End If

        If MainForm.GetCSN = False Then Exit Sub

        ' Only an explicit No cancels; any other answer goes on to sign.
        If MsgBox("Conferma apposizione firma digitale?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then Exit Sub

        Cursor.Current = Cursors.WaitCursor

        ' The folder text is joined directly to the bare file name, so it must end with a
        ' separator, e.g. "C:\pdf\" + "report" gives "C:\pdf\report".
        strName = MainForm.txtPdfPath.Text + System.IO.Path.GetFileNameWithoutExtension(Me.Text)

        ' A password derived from the full file name is offered as the default answer, and the
        ' user may change it.
        strPwd = MainForm.CreatePdfPassword(System.IO.Path.GetFileName(Me.Text))
        strPwd = InputBox("Digitare l'attuale Password di protezione", , strPwd)
        ' Cancel (an empty answer) stops the signing.
        If strPwd = "" Then Cursor.Current = Cursors.Default : Exit Sub

        ' The text stamp is applied before signing, so a stamp failure stops the process with no
        ' signature made.
        If MainForm.flagSignText = True Then
            If MainForm.AddTextSign(strName + ".pdf", strPwd, MainForm.signText) = False Then
                MsgBox("Errore su apposizione testo di firma sul referto!")
                Cursor.Current = Cursors.Default
                Exit Sub
            End If
        End If


        If MainForm.SignPDFWithSC(strName, strPwd, MainForm.decCert, MainForm.CName) = True Then
            ' The signed copy is named strName + SignedString + ".pdf", so the title now blocks a
            ' second signing.
            Me.Text = strName + MainForm.SignedString + ".pdf"

            PdfReader.src = strName + MainForm.SignedString + ".pdf"
            PdfReader.Refresh()
        Else
            MsgBox("Errore inaspettato durante la firma del file .... ")
        End If

        Cursor.Current = Cursors.Default
    End Sub

    Private Sub btnEsc_Click(sender As Object, e As EventArgs) Handles btnEsc.Click

        ' Hiding rather than closing keeps this form instance for reuse.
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

        Dim strPdfFile As String
        strPdfFile = MainForm.AppendFiles(System.IO.Path.GetFileNameWithoutExtension(Me.Text), MainForm.PathAllegati)
        ' The viewer reloads only when the returned path differs, compared case-insensitively.
        If strPdfFile.ToLower <> Me.Text.ToLower Then
            Me.Text = strPdfFile
            PdfReader.src = strPdfFile
            PdfReader.Refresh()
        End If

    End Sub

    Private Sub lblClipboard_Click(sender As Object, e As EventArgs) Handles lblClipboard.Click

    End Sub
End Class
