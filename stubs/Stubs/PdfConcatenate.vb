' Stand-in for iTextSharp 5's PdfConcatenate, which the LGPL port lacks: hands the pages on to PdfCopy.
Imports System.IO

Namespace iTextSharp.text.pdf
    Public Class PdfConcatenate
        Private ReadOnly m_doc As iTextSharp.text.Document
        Private ReadOnly m_copy As PdfCopy

        Public Sub New(os As Stream)
            m_doc = New iTextSharp.text.Document()
            m_copy = New PdfCopy(m_doc, os)
        End Sub

        Public Sub AddPages(reader As PdfReader)
            If Not m_doc.IsOpen() Then m_doc.Open()
            For p As Integer = 1 To reader.NumberOfPages
                m_copy.AddPage(m_copy.GetImportedPage(reader, p))
            Next
            m_copy.FreeReader(reader)
        End Sub

        Public Sub Close()
            m_doc.Close()
        End Sub
    End Class
End Namespace
