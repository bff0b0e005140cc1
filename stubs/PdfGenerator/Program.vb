' Stands in for the Java tool pdf-generator.jar, run by TortaRix.FSE_AttachFile as
' "java.exe -jar pdf-generator.jar -c cda.xml -p in.pdf -o out.pdf": writes a copy of the PDF with the
' CDA XML embedded as an attached file. The launcher "java.exe " beside this file (named, trailing
' space included, as the command the control runs) hands its arguments on: put this folder on PATH.
Imports iTextSharp.text.pdf

Module Program
    Function Main(args As String()) As Integer
        Dim arg = Function(name As String) args(Array.IndexOf(args, name) + 1)
        Try
            Dim cda = File.ReadAllBytes(arg("-c"))
            Xml.Linq.XDocument.Load(arg("-c")) ' the CDA must be well-formed XML
            Dim reader As New PdfReader(arg("-p"))
            Using out As New FileStream(arg("-o"), FileMode.Create)
                Dim stamper As New PdfStamper(reader, out)
                stamper.AddFileAttachment("CDA", cda, arg("-c"), Path.GetFileName(arg("-c")))
                stamper.Close()
            End Using
            reader.Close()
            Return 0
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
            If File.Exists(arg("-o")) Then File.Delete(arg("-o"))
            Return 1
        End Try
    End Function
End Module
