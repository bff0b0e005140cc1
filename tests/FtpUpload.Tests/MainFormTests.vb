Imports System.IO

''' <summary>
''' Sharing the xUnit collection "MainForm" with SettingsTests keeps these tests from running in
''' parallel with the other tests that start the main form.
''' </summary>
<Collection("MainForm")>
Public Class MainFormTests

    <Fact>
    Public Sub StartListsTheReportsOfTheConfiguredFolder()
        Dim dir = NewFolder()
        MakePdf(dir & "ROSSI_MARIO_RSSMRA80A01H501U_15-03-2024_A123__mario.rossi@example.com_§3331234567.pdf", "Referto 1")
        MakePdf(dir & "BIANCHI_ANNA_BNCNNA75B41F205X_16-03-2024_A124_SC__3339876543.pdf", "Referto 2")
        ' the address in the S.C. field: the fields are taken as they stand
        MakePdf(dir & "VERDI_LUCA_VRDLCU70C03H501Z_17-03-2024_A125_luca@example.com_3331112223.pdf", "Referto 3")
        Try
            Dim frm = Start(WriteSettings(dir))
            ' Each row joins all its columns with "|", and the rows are sorted, so the check does
            ' not depend on the order in which the list view shows the reports.
            Dim rows = frm.LstPDF.Items.Cast(Of ListViewItem).
                Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text))).
                OrderBy(Function(s) s).ToList()
            ' The name splits on "_" into surname, name, code, date, number, S.C., address and
            ' phone, followed by an empty column and then the file name: in "A123__mario.rossi…"
            ' the double underscore leaves S.C. empty, and the § before the phone is kept.
            Assert.Equal({"BIANCHI|ANNA|BNCNNA75B41F205X|16-03-2024|A124|SC||3339876543||BIANCHI_ANNA_BNCNNA75B41F205X_16-03-2024_A124_SC__3339876543.pdf",
                          "ROSSI|MARIO|RSSMRA80A01H501U|15-03-2024|A123||mario.rossi@example.com|§3331234567||ROSSI_MARIO_RSSMRA80A01H501U_15-03-2024_A123__mario.rossi@example.com_§3331234567.pdf",
                          "VERDI|LUCA|VRDLCU70C03H501Z|17-03-2024|A125|luca@example.com|3331112223|||VERDI_LUCA_VRDLCU70C03H501Z_17-03-2024_A125_luca@example.com_3331112223.pdf"}, rows)
        Finally
            [Stop](dir)
        End Try
    End Sub
End Class
