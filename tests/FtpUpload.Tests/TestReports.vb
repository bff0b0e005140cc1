Imports System.IO

' Makes what the tests work on: a folder of reports named by the program's convention and a
' RefertiWeb.xml pointing MainForm at it.
Friend Module TestReports
    Public Function NewFolder() As String
        Dim dir = Path.Combine(Path.GetTempPath(), "ftpu-" & Guid.NewGuid().ToString("N")) & "/"
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    Public Function WriteSettings(dir As String, Optional extraFtp As String = "") As String
        Dim ini = dir & "RefertiWeb.xml"
        File.WriteAllText(ini, "<Settings><Ftp><ServerName>127.0.0.1</ServerName><PdfPath>" & dir & "</PdfPath>" &
                          "<SignedString>_F</SignedString><UploadSigned>false</UploadSigned>" & extraFtp & "</Ftp></Settings>")
        Return ini
    End Function

    ' The program's main form, as My.Application creates it, loaded on the given settings.
    Public Function LoadMainForm(ini As String) As FtpUpload.MainForm
        Dim frm = FtpUpload.My.MyProject.Forms.MainForm
        frm.IniFileName = ini
        frm.Show()
        Return frm
    End Function

    Public Sub CloseMainForm()
        FtpUpload.My.MyProject.Forms.MainForm.Close()
        FtpUpload.My.MyProject.Forms.MainForm = Nothing
    End Sub
End Module
