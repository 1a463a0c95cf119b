' Stand-in for iTextSharp 5's iTextSharp.text.pdf.PdfReader (iTextSharp 5 is not served here).
' Only the members PELRETRA calls; the work is handed on to PdfPig.
Imports UglyToad.PdfPig
Imports UglyToad.PdfPig.Tokens

Namespace iTextSharp.text.pdf
    Public Class PdfReader
        ' The file is read whole into memory, so no handle stays on it (the program moves the
        ' files afterwards, and some readers never call Close); the document stays open until Close.
        Friend ReadOnly Documento As PdfDocument
        Private ReadOnly informacion As New Dictionary(Of String, String)

        ''' <summary>Opens the PDF; a file that is not a PDF throws, as iText's reader does.</summary>
        Public Sub New(filename As String)
            Documento = PdfDocument.Open(IO.File.ReadAllBytes(filename))
            Dim diccionario = Documento.Information.DocumentInformationDictionary
            If diccionario Is Nothing Then Return
            For Each entrada In diccionario.Data
                Dim valor As IToken = entrada.Value
                Dim referencia = TryCast(valor, IndirectReferenceToken)
                If referencia IsNot Nothing Then valor = Documento.Structure.GetObject(referencia.Data)?.Data
                If valor Is Nothing OrElse TypeOf valor Is NullToken Then Continue For
                ' As iText: strings as their text, names without the slash, anything else as written.
                If TypeOf valor Is StringToken Then
                    informacion(entrada.Key) = DirectCast(valor, StringToken).Data
                ElseIf TypeOf valor Is HexToken Then
                    informacion(entrada.Key) = DirectCast(valor, HexToken).Data
                ElseIf TypeOf valor Is NameToken Then
                    informacion(entrada.Key) = DirectCast(valor, NameToken).Data
                Else
                    informacion(entrada.Key) = valor.ToString()
                End If
            Next
        End Sub

        Public ReadOnly Property NumberOfPages As Integer
            Get
                Return Documento.NumberOfPages
            End Get
        End Property

        ''' <summary>The document-information entries (Creator, Producer, Title, ...) as the file
        ''' has them; an entry the file lacks has no key. A new dictionary on each call, as iText.</summary>
        Public ReadOnly Property Info As Dictionary(Of String, String)
            Get
                Return New Dictionary(Of String, String)(informacion)
            End Get
        End Property

        Public Sub Close()
            Documento.Dispose()
        End Sub
    End Class
End Namespace
