' Stand-in for iTextSharp 5's text extraction (iTextSharp.text.pdf.parser), on PdfPig.
Imports UglyToad.PdfPig.Core
Imports UglyToad.PdfPig.PdfFonts

Namespace iTextSharp.text.pdf.parser
    Public Interface ITextExtractionStrategy
    End Interface

    ''' <summary>iText's simple strategy: the text in the order the page draws it, "\n" where the
    ''' baseline changes and " " across a gap on one line. Like iText's, it keeps what it was given,
    ''' so one strategy used for several pages returns them all.</summary>
    Public Class SimpleTextExtractionStrategy
        Implements ITextExtractionStrategy

        Private ReadOnly resultado As New System.Text.StringBuilder()
        Private inicioAnterior, finAnterior As PdfPoint

        ''' <summary>One run of text with its baseline from inicio to fin, as iText's renderText.</summary>
        Friend Sub Agregar(texto As String, inicio As PdfPoint, fin As PdfPoint, anchoEspacio As Double)
            If resultado.Length > 0 Then
                ' Distance (squared) of the new start from the line of the previous baseline.
                Dim dx = finAnterior.X - inicioAnterior.X, dy = finAnterior.Y - inicioAnterior.Y
                Dim cruz = dx * (inicioAnterior.Y - inicio.Y) - dy * (inicioAnterior.X - inicio.X)
                If cruz * cruz / (dx * dx + dy * dy) > 1 Then
                    resultado.Append(ControlChars.Lf)
                ElseIf resultado(resultado.Length - 1) <> " "c AndAlso texto.Length > 0 AndAlso texto(0) <> " "c Then
                    Dim hueco = Math.Sqrt((finAnterior.X - inicio.X) ^ 2 + (finAnterior.Y - inicio.Y) ^ 2)
                    If hueco > anchoEspacio / 2 Then resultado.Append(" "c)
                End If
            End If
            resultado.Append(texto)
            inicioAnterior = inicio
            finAnterior = fin
        End Sub

        Friend Function Texto() As String
            Return resultado.ToString()
        End Function
    End Class

    Public NotInheritable Class PdfTextExtractor
        ''' <summary>The text of the page (counted from 1) as the strategy gives it. Each letter is
        ''' handed on as a run of its own, in content-stream order.</summary>
        Public Shared Function GetTextFromPage(reader As PdfReader, pageNumber As Integer, strategy As ITextExtractionStrategy) As String
            Dim simple = DirectCast(strategy, SimpleTextExtractionStrategy)
            Dim espacios As New Dictionary(Of IFont, Double)
            For Each letra In reader.Documento.GetPage(pageNumber).Letters
                ' The font's space width (in ems); 0.25 em when the font gives none.
                Dim fuente = letra.GetFont()
                Dim ancho As Double = 0.25
                If fuente IsNot Nothing AndAlso Not espacios.TryGetValue(fuente, ancho) Then
                    Try
                        ancho = fuente.GetBoundingBox(32).Width
                    Catch
                        ancho = 0
                    End Try
                    If Not (ancho > 0 AndAlso ancho < 1) Then ancho = 0.25
                    espacios(fuente) = ancho
                End If
                simple.Agregar(letra.Value, letra.StartBaseLine, letra.EndBaseLine, ancho * letra.PointSize)
            Next
            Return simple.Texto()
        End Function
    End Class
End Namespace
