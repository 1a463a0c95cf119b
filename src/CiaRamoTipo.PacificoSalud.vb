' Reads Pacifico SCTR pension and health PDFs with iTextSharp and turns each page that carries a
' known heading into one row through LlenaMatriz_SP and LlenaMatriz_IA. Every Sub follows the same
' path: open a PdfReader, set vVariasPaginas from the page count, then for each page extract plain
' text, reset the shared fields with InicializaVariables, set vRamo and, only when the heading is
' present, cut out client, currency, dates, settlement number, policy and premium. The extracted
' values and the positions posini and posfin are module-level state shared with the parsing
' helpers. The Subs differ in marker text, line offsets and how a line is split into fields.
Imports Capa_Negocio
Imports iTextSharp.text.pdf

Partial Module CiaRamoTipo
    'Acortar procesos                      
#Region "SCTR-SALUD "
    ''' <summary>
    ''' Handles pension settlement pages, which are found by the "LIQUIDACION  DE  PRIMA" heading
    ''' with its double spaces and parsed by raw character positions rather than by line helpers.
    ''' </summary>
    Sub PACIFICO_SCTR_PENSION_INCLUSION_NINGUNO(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim reader As New PdfReader(vFilename)
        Dim npag As Integer = reader.NumberOfPages
        Dim paginaactual As String
        Dim extension As String = IO.Path.GetExtension(vFilename)
        extension = extension.Replace(".", "").ToUpper
        ' vVariasPaginas is module-level state, so it holds "SI" for a file of two or more pages
        ' and "NO" for one page until the next file is opened.
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")
        Dim infoPdf As New System.Collections.Generic.Dictionary(Of String, String)
        infoPdf = reader.Info
        Try
            For i As Integer = 1 To npag
                Dim tkExtractStrategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy
                tkExtractStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy
                ' A new SimpleTextExtractionStrategy is made for each page so text from one page
                ' does not carry over into the next page's result.
                paginaactual = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(reader, i, tkExtractStrategy)
                'LIMPIAMOS VARIABLES
                InicializaVariables()
                vRamo = "PENSION"
                If paginaactual.IndexOf("LIQUIDACION  DE  PRIMA") > -1 Then
                    ' The +3 steps past the two characters of "Nº" and one separator, and the
                    ' number runs to the next line feed; if "Nº" is absent, IndexOf gives -1, the
                    ' start becomes 2 and the substring is wrong or throws.
                    posini = paginaactual.IndexOf("Nº") + 3
                    posfin = paginaactual.IndexOf(Chr(10), posini)
                    vLIQ = paginaactual.Substring(posini, posfin - posini).Trim
                    posini = PosicionCadena(0, paginaactual, "Vigencia  : al")
                    ' Dates are taken as fixed 10-character dd/mm/yyyy slices starting where
                    ' PosicionCadena points.
                    vFecIni = paginaactual.Substring(posini, 10).Trim
                    posini += 12
                    ' Worked example: if the first date starts at p in "dd/mm/yyyy al dd/mm/yyyy",
                    ' posini becomes p+12, the next slash is at p+16 and subtracting 2 lands on
                    ' p+14, the first character of the end date.
                    posini = paginaactual.IndexOf("/", posini) - 2
                    vFecFin = paginaactual.Substring(posini, 10).Trim
                    ' Searching again from the first hit plus 5 finds the second "POLIZA :" on the
                    ' page; the policy number sits two lines below that one.
                    posini = paginaactual.IndexOf("POLIZA :") + 5
                    posini = paginaactual.IndexOf("POLIZA :", posini)
                    posini = fPaseEnter(paginaactual, posini, 2) + 1 ' SALTA DOS LINEAS
                    ' The policy ends at the first space after its start, so a number with an
                    ' inner space would be cut short.
                    posfin = paginaactual.IndexOf(" ", posini)
                    vPoliza = paginaactual.Substring(posini, posfin - posini).Trim
                    ' Any page without "SOLES" anywhere is treated as dollars.
                    vMoneda = IIf(paginaactual.IndexOf("SOLES") > -1, "SOL", "DOL")
                    posini = PosicionCadena(0, paginaactual, ": Asegurado ")
                    posfin = paginaactual.IndexOf(Chr(10), posini)
                    vCliente = paginaactual.Substring(posini, posfin - posini).Trim
                    ' As with the policy, the premium is read two lines below the second
                    ' occurrence of the sentence, up to the line feed.
                    posini = paginaactual.IndexOf("registros  de  esta  compañía.") + 5
                    posini = paginaactual.IndexOf("registros  de  esta  compañía.", posini)
                    posini = fPaseEnter(paginaactual, posini, 2) ' SALTA DOS LINEAS
                    posfin = paginaactual.IndexOf(Chr(10), posini)
                    vPrima = paginaactual.Substring(posini, posfin - posini).Trim
                    'LLENAMOS MATRIZ
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    ' One row per matching page: a file with three matching pages produces three
                    ' calls here. vPrimaTOTAL is passed as left by InicializaVariables because
                    ' this Sub never sets it.
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    ' The same settlement number vLIQ is passed both as the key and as the value,
                    ' under the "LIQ" label, along with the upper-cased file extension computed at
                    ' the top.
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extension, vRamo, xCia)
                End If
            Next
            ' Closed here on success; the catch below closes it on failure, so each path closes
            ' the reader exactly once.
            reader.Close()
        Catch ex As Exception
            ' Any failure on a page, such as a marker not found or a Substring out of range, lands
            ' here. Pages already queued stay queued, later pages are skipped, and the exception
            ' is rethrown to the caller. The reader is closed on both paths.
            reader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Health renewal invoices found by "FACTURA ELECTRÓNICA": dates come four lines from "A/Cob"
    ''' and the policy three lines from it.
    ''' </summary>
    Sub PACIFICO_SCTR_SALUD_RENOVACION_PDFCreator(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim reader As New PdfReader(vFilename)
        Dim npag As Integer = reader.NumberOfPages
        Dim paginaactual As String
        Dim xComp As String = ""
        Dim extension As String = IO.Path.GetExtension(vFilename)
        extension = extension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")
        Dim infoPdf As New System.Collections.Generic.Dictionary(Of String, String)
        infoPdf = reader.Info
        Try
            For i As Integer = 1 To npag
                Dim tkExtractStrategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy
                tkExtractStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy
                paginaactual = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(reader, i, tkExtractStrategy)
                'LIMPIAMOS VARIABLES
                InicializaVariables()
                vRamo = "SALUD"
                If paginaactual.IndexOf("FACTURA ELECTRÓNICA") > -1 Then
                    ' KUTICHIY receives the "Cliente: " marker and a line feed, with posfin passed
                    ' along from earlier on the page.
                    vCliente = KUTICHIY(0, posfin, paginaactual, "Cliente: ", Chr(10))
                    ' Currency is SOL only when the exact text "Moneda: SOL" is present; any other
                    ' value, or a missing label, gives DOL.
                    vMoneda = IIf(paginaactual.IndexOf("Moneda: SOL") > -1, "SOL", "DOL")
                    xComp = fDevuelveLinea(paginaactual, "A/Cob", 0, 4)
                    vFecIni = xComp.Substring(0, 10).Trim
                    ' The range line has the form "dd/mm/yyyy - dd/mm/yyyy": the start date fills
                    ' columns 0 to 9, " - " fills 10 to 12, and the end date starts at 13. A line
                    ' shorter than 23 characters throws.
                    vFecFin = xComp.Substring(13, 10).Trim
                    xComp = fDevuelveLinea(paginaactual, "Producto:", 0, 4)
                    ' When the line four down from "Producto:" is a dashed separator, the line
                    ' five down is used instead; only this Sub has that fallback.
                    If Left(xComp, 3) = "---" Then xComp = fDevuelveLinea(paginaactual, "Producto:", 0, 5)
                    ' The settlement number is the text before the first space; a line with no
                    ' space gives IndexOf -1, Substring throws and the whole file stops.
                    vLIQ = xComp.Substring(0, xComp.IndexOf(" ")).Trim
                    vPoliza = fDevuelveLinea(paginaactual, "A/Cob", 0, 3)
                    vPrima = KUTICHIY(0, posfin, paginaactual, "Op. Gravadas: ", Chr(10))
                    'LLENAMOS MATRIZ
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extension, vRamo, xCia)
                End If
            Next
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Same invoice heading with a different layout: client two lines from "FACTURA", dates two
    ''' lines from "Vigencia:", policy one line from "Vigencia:", and the premium read after "Prima:
    ''' ".
    ''' </summary>
    Sub PACIFICO_SCTR_SALUD_RENOVACION_PDFIUM(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim reader As New PdfReader(vFilename)
        Dim npag As Integer = reader.NumberOfPages
        Dim paginaactual As String
        Dim xComp As String = ""
        Dim extension As String = IO.Path.GetExtension(vFilename)
        extension = extension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")
        Dim infoPdf As New System.Collections.Generic.Dictionary(Of String, String)
        infoPdf = reader.Info
        Try
            For i As Integer = 1 To npag
                Dim tkExtractStrategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy
                tkExtractStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy
                paginaactual = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(reader, i, tkExtractStrategy)
                'LIMPIAMOS VARIABLES
                InicializaVariables()
                vRamo = "SALUD"

                If paginaactual.IndexOf("FACTURA ELECTRÓNICA") > -1 Then
                    vCliente = fDevuelveLinea(paginaactual, "FACTURA", 0, 2)
                    ' Currency is fixed to SOL here whatever the page says.
                    vMoneda = "SOL"
                    xComp = fDevuelveLinea(paginaactual, "Vigencia:", 0, 2)
                    vFecIni = xComp.Substring(0, 10).Trim
                    vFecFin = xComp.Substring(13, 10).Trim
                    ' "A/COB" is matched in upper case here, unlike the "A/Cob" used by the other
                    ' invoice variants.
                    xComp = fDevuelveLinea(paginaactual, "A/COB", 0, 1)
                    vLIQ = xComp.Substring(0, xComp.IndexOf(" ")).Trim
                    vPoliza = fDevuelveLinea(paginaactual, "Vigencia:", 0, 1)
                    vPrima = KUTICHIY(0, posfin, paginaactual, "Prima: ", Chr(10))

                    'LLENAMOS MATRIZ
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extension, vRamo, xCia)
                End If
            Next
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Same fields as the PDFCreator renewal but each "A/Cob" offset is one line further: dates at
    ''' five lines, policy at four.
    ''' </summary>
    Sub PACIFICO_SCTR_SALUD_RENOVACION_Print2PDF(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim reader As New PdfReader(vFilename)
        Dim npag As Integer = reader.NumberOfPages
        Dim paginaactual As String
        Dim xComp As String = ""
        Dim extension As String = IO.Path.GetExtension(vFilename)
        extension = extension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")
        Dim infoPdf As New System.Collections.Generic.Dictionary(Of String, String)
        infoPdf = reader.Info
        Try
            For i As Integer = 1 To npag
                Dim tkExtractStrategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy
                tkExtractStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy
                paginaactual = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(reader, i, tkExtractStrategy)
                'LIMPIAMOS VARIABLES
                InicializaVariables()
                vRamo = "SALUD"
                If paginaactual.IndexOf("FACTURA ELECTRÓNICA") > -1 Then
                    vCliente = KUTICHIY(0, posfin, paginaactual, "Cliente: ", Chr(10))
                    vMoneda = IIf(paginaactual.IndexOf("Moneda: SOL") > -1, "SOL", "DOL")
                    xComp = fDevuelveLinea(paginaactual, "A/Cob", 0, 5)
                    vFecIni = xComp.Substring(0, 10).Trim
                    vFecFin = xComp.Substring(13, 10).Trim
                    ' No dashed-separator fallback here, so a separator line four down from
                    ' "Producto:" becomes vLIQ, or throws if it has no space.
                    xComp = fDevuelveLinea(paginaactual, "Producto:", 0, 4)
                    vLIQ = xComp.Substring(0, xComp.IndexOf(" ")).Trim
                    vPoliza = fDevuelveLinea(paginaactual, "A/Cob", 0, 4)
                    vPrima = KUTICHIY(0, posfin, paginaactual, "Op. Gravadas: ", Chr(10))

                    'LLENAMOS MATRIZ
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extension, vRamo, xCia)
                End If
            Next
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Inclusion invoices share the renewal Print2PDF offsets: dates five lines and policy four
    ''' lines from "A/Cob", settlement four lines from "Producto:".
    ''' </summary>
    Sub PACIFICO_SCTR_SALUD_INCLUSION_Print2PDF(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim reader As New PdfReader(vFilename)
        Dim npag As Integer = reader.NumberOfPages
        Dim paginaactual As String
        Dim xComp As String = ""
        Dim extension As String = IO.Path.GetExtension(vFilename)
        extension = extension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")
        Dim infoPdf As New System.Collections.Generic.Dictionary(Of String, String)
        infoPdf = reader.Info
        Try
            For i As Integer = 1 To npag
                Dim tkExtractStrategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy
                tkExtractStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy
                paginaactual = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(reader, i, tkExtractStrategy)
                'LIMPIAMOS VARIABLES
                InicializaVariables()
                vRamo = "SALUD"
                If paginaactual.IndexOf("FACTURA ELECTRÓNICA") > -1 Then
                    vCliente = KUTICHIY(0, posfin, paginaactual, "Cliente: ", Chr(10))
                    xComp = fDevuelveLinea(paginaactual, "A/Cob", 0, 5)
                    vFecIni = xComp.Substring(0, 10).Trim
                    vFecFin = xComp.Substring(13, 10).Trim
                    ' Reading the currency after the dates does not change the result, since it
                    ' checks the whole page text.
                    vMoneda = IIf(paginaactual.IndexOf("Moneda: SOL") > -1, "SOL", "DOL")
                    xComp = fDevuelveLinea(paginaactual, "Producto:", 0, 4)
                    vLIQ = xComp.Substring(0, xComp.IndexOf(" ")).Trim
                    vPoliza = fDevuelveLinea(paginaactual, "A/Cob", 0, 4)
                    vPrima = KUTICHIY(0, posfin, paginaactual, "Op. Gravadas: ", Chr(10))

                    'LLENAMOS MATRIZ
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extension, vRamo, xCia)
                End If
            Next
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Uses the PDFCreator renewal offsets (dates four lines and policy three lines from "A/Cob")
    ''' but lacks the dashed-line fallback on "Producto:".
    ''' </summary>
    Sub PACIFICO_SCTR_SALUD_INCLUSION_PDFCreator(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim reader As New PdfReader(vFilename)
        Dim npag As Integer = reader.NumberOfPages
        Dim paginaactual As String
        Dim xComp As String = ""
        Dim extension As String = IO.Path.GetExtension(vFilename)
        extension = extension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")
        Dim infoPdf As New System.Collections.Generic.Dictionary(Of String, String)
        infoPdf = reader.Info
        Try
            For i As Integer = 1 To npag
                Dim tkExtractStrategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy
                tkExtractStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy
                paginaactual = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(reader, i, tkExtractStrategy)
                'LIMPIAMOS VARIABLES
                InicializaVariables()
                vRamo = "SALUD"
                If paginaactual.IndexOf("FACTURA ELECTRÓNICA") > -1 Then
                    vCliente = KUTICHIY(0, posfin, paginaactual, "Cliente: ", Chr(10))
                    xComp = fDevuelveLinea(paginaactual, "A/Cob", 0, 4)
                    vFecIni = xComp.Substring(0, 10).Trim
                    vFecFin = xComp.Substring(13, 10).Trim
                    vMoneda = IIf(paginaactual.IndexOf("Moneda: SOL") > -1, "SOL", "DOL")
                    xComp = fDevuelveLinea(paginaactual, "Producto:", 0, 4)
                    vLIQ = xComp.Substring(0, xComp.IndexOf(" ")).Trim
                    vPoliza = fDevuelveLinea(paginaactual, "A/Cob", 0, 3)
                    vPrima = KUTICHIY(0, posfin, paginaactual, "Op. Gravadas: ", Chr(10))

                    'LLENAMOS MATRIZ
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extension, vRamo, xCia)
                End If
            Next
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Credit notes are found by "NOTA DE CRÉDITO ELECTRÓNICA"; this variant splits lines on
    ''' separators instead of taking fixed slices, and it is the one variant that also fills
    ''' vPrimaTOTAL.
    ''' </summary>
    Sub PACIFICO_SCTR_SALUD_EXCLUSION(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim reader As New PdfReader(vFilename)
        Dim npag As Integer = reader.NumberOfPages
        Dim paginaactual As String
        Dim xComp As String = ""
        Dim extension As String = IO.Path.GetExtension(vFilename)
        extension = extension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")
        Dim infoPdf As New System.Collections.Generic.Dictionary(Of String, String)
        infoPdf = reader.Info
        Try
            For i As Integer = 1 To npag
                Dim tkExtractStrategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy
                tkExtractStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy
                paginaactual = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(reader, i, tkExtractStrategy)
                'LIMPIAMOS VARIABLES
                InicializaVariables()
                vRamo = "SALUD"
                If paginaactual.IndexOf("NOTA DE CRÉDITO ELECTRÓNICA") > -1 Then
                    vCliente = fDevuelveLinea(paginaactual, "NOTA DE CRÉDITO", 0, 2)
                    xComp = fDevuelveLinea(paginaactual, "Vigencia:", 0, 2)
                    ' Splitting on "-" gives the start date in part 0 and the end date in part 1,
                    ' untrimmed; a line with no hyphen leaves one part, vDatos(1) throws and the
                    ' file stops.
                    Dim vDatos() As String = System.Text.RegularExpressions.Regex.Split(xComp, "-")
                    vFecIni = vDatos(0)
                    vFecFin = vDatos(1)
                    ' The "00 SOLES" test matches an amount written in words ending in soles; any
                    ' other page is marked DOL.
                    vMoneda = IIf(paginaactual.IndexOf("00 SOLES") > -1, "SOL", "DOL")
                    xComp = fDevuelveLinea(paginaactual, "A/COB", 0, 1)
                    ' The line is split on single spaces, so part 0 is the settlement number and
                    ' part 1 the total; two spaces in a row would make part 1 empty.
                    Dim vDatos2() As String = System.Text.RegularExpressions.Regex.Split(xComp, " ")
                    vLIQ = vDatos2(0)
                    vPrimaTOTAL = vDatos2(1)
                    vPoliza = fDevuelveLinea(paginaactual, "Vigencia:", 0, 1)
                    ' The premium is the text five lines from "Importe Total", taken as is without
                    ' trimming.
                    vPrima = fDevuelveLinea(paginaactual, "Importe Total", 0, 5)

                    'LLENAMOS MATRIZ
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extension, vRamo, xCia)
                End If
            Next
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Credit notes laid out around "Giro:": dates four lines below it, policy three lines below
    ''' "Giro: " with a trailing space, client from "Asegurado: ", and premium from "Op. Gravadas:
    ''' ".
    ''' </summary>
    Sub PACIFICO_SCTR_SALUD_EXCLUSION_Print2PDF(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim reader As New PdfReader(vFilename)
        Dim npag As Integer = reader.NumberOfPages
        Dim paginaactual As String
        Dim xComp As String = ""
        Dim extension As String = IO.Path.GetExtension(vFilename)
        extension = extension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")
        Dim infoPdf As New System.Collections.Generic.Dictionary(Of String, String)
        infoPdf = reader.Info
        Try
            For i As Integer = 1 To npag
                Dim tkExtractStrategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy
                tkExtractStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy
                paginaactual = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(reader, i, tkExtractStrategy)
                'LIMPIAMOS VARIABLES
                InicializaVariables()
                vRamo = "SALUD"
                If paginaactual.IndexOf("NOTA DE CRÉDITO ELECTRÓNICA") > -1 Then
                    vCliente = KUTICHIY(0, posfin, paginaactual, "Asegurado: ", Chr(10))
                    xComp = fDevuelveLinea(paginaactual, "Giro:", 0, 4)
                    Dim vDatos() As String = System.Text.RegularExpressions.Regex.Split(xComp, "-")
                    vFecIni = vDatos(0)
                    vFecFin = vDatos(1)
                    vMoneda = IIf(paginaactual.IndexOf("00 SOLES") > -1, "SOL", "DOL")
                    ' Same space split as the other exclusion Sub, but taken three lines from
                    ' "Producto:"; part 1 becomes vPrimaTOTAL, and a line without a space throws
                    ' on vDatos2(1).
                    xComp = fDevuelveLinea(paginaactual, "Producto:", 0, 3)
                    Dim vDatos2() As String = System.Text.RegularExpressions.Regex.Split(xComp, " ")
                    vLIQ = vDatos2(0)
                    vPrimaTOTAL = vDatos2(1)
                    ' The marker here includes a trailing space, unlike the "Giro:" used for the
                    ' dates, so a page where no space follows the colon would not match it.
                    vPoliza = fDevuelveLinea(paginaactual, "Giro: ", 0, 3)
                    vPrima = KUTICHIY(0, posfin, paginaactual, "Op. Gravadas: ", Chr(10))

                    'LLENAMOS MATRIZ
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extension, vRamo, xCia)
                End If
            Next
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub
#End Region

End Module
