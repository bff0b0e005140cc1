Imports System.IO
Imports System.Reflection

' Makes what the tests work on: a folder of reports named by the program's convention and a
' RefertiWeb.xml pointing MainForm at it; starts and stops MainForm.
Friend Module TestReports
    Public Function NewFolder() As String
        Dim dir = Path.Combine(Path.GetTempPath(), "ftpu-" & Guid.NewGuid().ToString("N")) & "/"
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    Public Function WriteSettings(dir As String, Optional extraFtp As String = "", Optional sections As String = "") As String
        Dim ini = dir & "RefertiWeb.xml"
        File.WriteAllText(ini, "<Settings><Ftp><ServerName>127.0.0.1</ServerName><PdfPath>" & dir & "</PdfPath>" &
                          "<SignedString>-signed</SignedString><UploadSigned>false</UploadSigned>" & extraFtp & "</Ftp>" & sections & "</Settings>")
        Return ini
    End Function

    ' The program's main form, as My.Application creates it, loaded on the given settings, started
    ' with these command-line switches (Nothing: the test host's own command line, which holds
    ' none of the program's switches and is not empty).
    Public Function Start(ini As String, Optional switches As String() = Nothing) As FtpUpload.MainForm
        GetType(ApplicationServices.ConsoleApplicationBase).GetProperty("InternalCommandLine", BindingFlags.NonPublic Or BindingFlags.Instance).
            SetValue(FtpUpload.My.MyProject.Application, If(switches Is Nothing, Nothing, New ObjectModel.ReadOnlyCollection(Of String)(switches)))
        Dim frm = FtpUpload.My.MyProject.Forms.MainForm
        frm.IniFileName = ini
        frm.Show()
        Return frm
    End Function

    ' Closes MainForm and drops the default instances of the forms it opened, so that the next
    ' start makes them anew.
    Public Sub CloseMainForm()
        FtpUpload.My.MyProject.Forms.FrmPdf = Nothing
        FtpUpload.My.MyProject.Forms.FrmSettings = Nothing
        FtpUpload.My.MyProject.Forms.MainForm.Close()
        FtpUpload.My.MyProject.Forms.MainForm = Nothing
    End Sub

    Public Sub [Stop](dir As String)
        CloseMainForm()
        Directory.Delete(dir, True)
    End Sub
End Module
