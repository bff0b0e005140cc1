' Stand-in for iTextSharp 5's PdfConcatenate, which the served iTextSharp port lacks: it hands on
' to PdfCopy, copying the selected pages of each reader into one output document.
Imports System.IO

Namespace iTextSharp.text.pdf
    Public Class PdfConcatenate
        Private ReadOnly m_document As iTextSharp.text.Document
        Private ReadOnly m_copy As PdfCopy

        Public Sub New(os As Stream)
            m_document = New iTextSharp.text.Document()
            m_copy = New PdfCopy(m_document, os)
        End Sub

        Public Sub AddPages(reader As PdfReader)
            If Not m_document.IsOpen() Then m_document.Open()
            For i As Integer = 1 To reader.NumberOfPages
                m_copy.AddPage(m_copy.GetImportedPage(reader, i))
            Next
            m_copy.FreeReader(reader)
        End Sub

        Public Sub Close()
            m_document.Close()
        End Sub
    End Class
End Namespace
