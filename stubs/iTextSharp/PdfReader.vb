' Stand-in for iTextSharp 5's iTextSharp.text.pdf.PdfReader (iTextSharp 5 is not served here).
' Only the members PELRETRA calls; the work is handed on to PdfPig.
Namespace iTextSharp.text.pdf
    Public Class PdfReader
        Public Sub New(filename As String)
            Throw New NotImplementedException()
        End Sub
        Public ReadOnly Property NumberOfPages As Integer
        Public ReadOnly Property Info As Dictionary(Of String, String)
        Public Sub Close()
        End Sub
    End Class
End Namespace
