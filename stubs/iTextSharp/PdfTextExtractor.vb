' Stand-in for iTextSharp 5's text extraction (iTextSharp.text.pdf.parser), on PdfPig.
Namespace iTextSharp.text.pdf.parser
    Public Interface ITextExtractionStrategy
    End Interface
    Public Class SimpleTextExtractionStrategy
        Implements ITextExtractionStrategy
    End Class
    Public NotInheritable Class PdfTextExtractor
        Public Shared Function GetTextFromPage(reader As PdfReader, pageNumber As Integer, strategy As ITextExtractionStrategy) As String
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
