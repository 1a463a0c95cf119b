' Reads PDF premium settlements for the "VIDA LEY" line and turns each matching page into output
' rows. Every routine opens the file with iTextSharp's PdfReader, extracts each page's plain text
' and calls InicializaVariables(). It then fills the shared fields vPoliza, vFecIni, vFecFin,
' vMoneda, vLIQ, vCliente and vPrima, and in the exclusion routine also vPrimaTOTAL, by finding
' fixed labels and cutting text between positions kept in posini and posfin. A page contributes
' only when it contains a header text the routine recognises, and each routine expects different
' label spellings. Filled fields go to LlenaMatriz_SP and then LlenaMatriz_IA for each recognised
' page block, and the reader is closed before any exception is rethrown.
Partial Module RH_VIDALEY
    ''' <summary>
    ''' Handles two sub-layouts under the double-spaced header and, separately, a single-spaced
    ''' header; a page containing both spellings runs both blocks and writes two rows. vPrimaTOTAL
    ''' is never assigned here, so it is passed on with whatever value it holds after
    ''' InicializaVariables().
    ''' </summary>
    Sub PACIFICO_VIDALEY_RENOVACION_NINGUNO(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        ' The reader is created outside the Try, so a file that cannot be opened raises before
        ' there is anything to close.
        Dim doc2 As iTextSharp.text.pdf.PdfReader = New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim totalLen As Integer = doc2.NumberOfPages
        Dim page_content As String
        Dim vTextoArchivo As String = ""
        ' For "liq.pdf", GetExtension gives ".pdf" and this yields "PDF"; the value is only passed
        ' to LlenaMatriz_IA.
        Dim vExt$ = IO.Path.GetExtension(vFilename).Replace(".", "").ToUpper()
        ' Shared flag set once per file, before any page is read: "SI" for more than one page,
        ' "NO" otherwise.
        vVariasPaginas = IIf(doc2.NumberOfPages > 1, "SI", "NO")
        Dim info As New Dictionary(Of String, String)
        info = doc2.Info


        Try
            For vFila = 1 To totalLen
                ' A fresh strategy per page is required because SimpleTextExtractionStrategy
                ' accumulates the text it receives, so a reused one would return earlier pages'
                ' text along with the current page.
                Dim strategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                page_content = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(doc2, vFila, strategy)
                ' Called at the start of each page, before vRamo and the parsed fields are set, so
                ' whatever it prepares applies per page.
                InicializaVariables()
                vRamo = "VIDA LEY"
                ' The double-spaced "LIQUIDACION  DE  PRIMA" and the single-spaced form tested
                ' further down are different literals; a page can match either, both or neither.
                If page_content.IndexOf("LIQUIDACION  DE  PRIMA") > -1 Then
                    vCliente = fDevuelveLinea(page_content, "Asegurado Asegurado", 0, 2)
                    ' "ERR" here selects the layout in which the client is taken instead from the
                    ' "Contratante" line.
                    If vCliente = "ERR" Then
                        ' Dates are 10-character windows starting two characters before a slash:
                        ' if the first "/" is at index 50, the start date is Substring(48, 10),
                        ' covering indexes 48 to 57.
                        posini = page_content.IndexOf("/") - 2
                        vFecIni = page_content.Substring(posini, 10).Trim
                        ' Moving posini past that window (to 58 in the example) makes the next
                        ' IndexOf find the end date's first slash, not a later slash inside the
                        ' start date.
                        posini = posini + 10
                        posini = page_content.IndexOf("/", posini) - 2
                        vFecFin = page_content.Substring(posini, 10).Trim
                        vMoneda = IIf(page_content.IndexOf("SOLES") > -1, "SOL", "DOL")
                        vLIQ = General.KUTICHIY(0, posfin, page_content, "  Nº ", vbLf)
                        vTextoArchivo = fDevuelveLinea(page_content, "LIQUIDACION  DE", page_content.IndexOf("LIQUIDACION  DE") + 2, 1).Trim
                        ' vPoliza is the first word of that line: for "123 ABC", posini is 3 and
                        ' Left returns "123".
                        posini = vTextoArchivo.IndexOf(" ")
                        vPoliza = Left(vTextoArchivo, posini)
                        vCliente = fDevuelveLinea(page_content, "Contratante", 0, 1)
                        vPrima = fDevuelveLinea(page_content, "Queda  anotado", page_content.IndexOf("Queda  anotado") + 2, 2).Trim
                    Else
                        ' PosicionCadena's search starts two characters past the first "Vigencia
                        ' : ", or at 1 when the label is absent, because IndexOf returns -1.
                        posini = page_content.IndexOf("Vigencia  : ") + 2
                        posini = General.PosicionCadena(posini, page_content, "Vigencia  :")
                        ' The start date ends at the "al" that separates the two dates; posini
                        ' then skips three characters, "al" and one space, so if "al" is at 40 the
                        ' end date is read from 43 to the next line feed.
                        posfin = page_content.IndexOf("al", posini)
                        vFecIni = page_content.Substring(posini, posfin - posini).Trim()
                        posini = posfin + 3
                        posfin = page_content.IndexOf(vbLf, posini)
                        vFecFin = page_content.Substring(posini, posfin - posini).Trim()
                        ' This layout detects soles by "S/", while the other layout looks for the
                        ' word "SOLES"; anything else is recorded as "DOL".
                        vMoneda = IIf(page_content.IndexOf("S/") > -1, "SOL", "DOL")
                        posini = General.PosicionCadena(0, page_content, "LIQUIDACION  DE  PRIMA      Nº ")
                        posfin = page_content.IndexOf(" ", posini)
                        vLIQ = page_content.Substring(posini, posfin - posini).Trim()
                        ' When the label is printed twice, the value follows the second copy and
                        ' ends at a space; with a single label it runs to the end of the line. If
                        ' that leaves only blanks, KUTICHIY is tried with the single label and a
                        ' space terminator.
                        If page_content.IndexOf("POLIZA N° POLIZA N° ") > -1 Then
                            posini = General.PosicionCadena(0, page_content, "POLIZA N° POLIZA N° ")
                            posfin = page_content.IndexOf(" ", posini)
                        Else
                            posini = General.PosicionCadena(0, page_content, "POLIZA N°")
                            posfin = page_content.IndexOf(vbLf, posini)
                        End If
                        vPoliza = page_content.Substring(posini, posfin - posini).Trim
                        If vPoliza.Trim.Length = 0 Then
                            vPoliza = General.KUTICHIY(0, posfin, page_content, "POLIZA N° ", " ")
                        End If
                        ' The premium is the rest of the line after "PRIMA COMERCIAL : "; if no
                        ' line feed follows, IndexOf returns -1, the negative length makes
                        ' Substring throw, and the file ends there.
                        posini = General.PosicionCadena(0, page_content, "PRIMA COMERCIAL : ")
                        posfin = page_content.IndexOf(vbLf, posini)
                        vPrima = page_content.Substring(posini, posfin - posini).Trim
                    End If
                    ' IsDate follows the current culture's date rules; text that fails becomes
                    ' "01/01/1900", the same placeholder passed as a fixed date argument to
                    ' LlenaMatriz_SP.
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    ' The writers are called once per recognised block, LlenaMatriz_SP first and
                    ' then LlenaMatriz_IA, both with the same vPoliza and vLIQ.
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia,
                                   "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExt, vRamo, xCia)
                End If
                ' Independent of the block above: it runs whenever the single-spaced header
                ' appears, replaces the shared fields and writes its own row even if the
                ' double-spaced block already wrote one for this page.
                If page_content.IndexOf("LIQUIDACION DE PRIMA") > -1 Then
                    vCliente = General.KUTICHIY(0, posfin, page_content, "Contratante : ", vbLf)
                    vFecIni = General.KUTICHIY(0, posfin, page_content, "Vigencia : ", " ")
                    vFecFin = General.KUTICHIY(0, posfin, page_content, "al ", vbLf)
                    vMoneda = IIf(page_content.IndexOf("S/") > -1, "SOL", "DOL")
                    vLIQ = General.KUTICHIY(0, posfin, page_content, "DE PRIMA Nº ", vbLf)
                    vPoliza = General.KUTICHIY(0, posfin, page_content, "POLIZA N° ", vbLf)
                    posini = General.PosicionCadena(0, page_content, "PRIMA COMERCIAL : ")
                    posfin = page_content.IndexOf(vbLf, posini)
                    vPrima = page_content.Substring(posini, posfin - posini).Trim
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia,
                                   "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExt, vRamo, xCia)
                End If
            Next
            ' Close is called on both paths. An exception on any page ends the whole file and is
            ' passed on to the caller; the rows already added for earlier pages are kept.
            doc2.Close()
        Catch ex As Exception
            doc2.Close()
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Handles only pages with the double-spaced header, in a layout where the end date follows
    ''' "Vigencia  : al " directly; pages with the single-spaced header are skipped. As in the
    ''' NINGUNO routine, vPrimaTOTAL is not assigned.
    ''' </summary>
    Sub PACIFICO_VIDALEY_RENOVACION_PDFCREATOR(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim doc2 As iTextSharp.text.pdf.PdfReader = New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim totalLen As Integer = doc2.NumberOfPages
        Dim page_content As String
        Dim vTextoArchivo As String = ""
        Dim vExt$ = IO.Path.GetExtension(vFilename).Replace(".", "").ToUpper()
        vVariasPaginas = IIf(doc2.NumberOfPages > 1, "SI", "NO")
        Dim info As New Dictionary(Of String, String)
        info = doc2.Info


        Try
            For vFila = 1 To totalLen
                Dim strategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                page_content = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(doc2, vFila, strategy)
                InicializaVariables()
                vRamo = "VIDA LEY"
                If page_content.IndexOf("LIQUIDACION  DE  PRIMA") > -1 Then
                    vCliente = fDevuelveLinea(page_content, "Asegurado Asegurado", 0, 2)
                    ' The end date is the token right after "Vigencia  : al "; posini is then set
                    ' 10 characters past where "Vigencia  : " starts, and the start date is
                    ' searched from there after "al ".
                    vFecFin = General.KUTICHIY(0, posfin, page_content, "Vigencia  : al ", " ")
                    posini = page_content.IndexOf("Vigencia  : ") + 10
                    vFecIni = General.KUTICHIY(posini, 2000, page_content, "al ", vbLf)
                    ' When the "al " search does not produce a valid date, the start date is
                    ' re-read as the token directly after "Vigencia  : ".
                    If Not IsDate(vFecIni) Then vFecIni = General.KUTICHIY(posini, 0, page_content, "Vigencia  : ", " ")
                    vMoneda = IIf(page_content.IndexOf("S/") > -1, "SOL", "DOL")
                    ' The liquidation number is the token following "LIQUIDACION  DE  PRIMA
                    ' Nº ", up to the next space.
                    posini = General.PosicionCadena(0, page_content, "LIQUIDACION  DE  PRIMA      Nº ")
                    posfin = page_content.IndexOf(" ", posini)
                    vLIQ = page_content.Substring(posini, posfin - posini).Trim
                    vPoliza = General.KUTICHIY(0, posfin, page_content, "POLIZA N° ", " ")
                    posini = General.PosicionCadena(0, page_content, "PRIMA COMERCIAL : ")
                    posfin = page_content.IndexOf(vbLf, posini)
                    vPrima = page_content.Substring(posini, posfin - posini).Trim
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia,
                                   "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExt, vRamo, xCia)
                End If
            Next
            doc2.Close()
        Catch ex As Exception
            doc2.Close()
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Same shape as the PDFCREATOR routine but keyed on single-spaced labels ("LIQUIDACION DE
    ''' PRIMA", "Vigencia : al ") and with no start-date fallback; vPrimaTOTAL stays unassigned.
    ''' </summary>
    Sub PACIFICO_VIDALEY_RENOVACION_PScript5(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim doc2 As iTextSharp.text.pdf.PdfReader = New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim totalLen As Integer = doc2.NumberOfPages
        Dim page_content As String
        Dim vTextoArchivo As String = ""
        Dim vExt$ = IO.Path.GetExtension(vFilename).Replace(".", "").ToUpper()
        vVariasPaginas = IIf(doc2.NumberOfPages > 1, "SI", "NO")
        Dim info As New Dictionary(Of String, String)
        info = doc2.Info


        Try
            For vFila = 1 To totalLen
                Dim strategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                page_content = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(doc2, vFila, strategy)
                InicializaVariables()
                vRamo = "VIDA LEY"
                If page_content.IndexOf("LIQUIDACION DE PRIMA") > -1 Then
                    vCliente = fDevuelveLinea(page_content, "Asegurado Asegurado", 0, 2)
                    vFecFin = General.KUTICHIY(0, posfin, page_content, "Vigencia : al ", " ")
                    ' The +10 is counted from the start of "Vigencia : al "; if that label is
                    ' absent, IndexOf's -1 turns into 9.
                    posini = page_content.IndexOf("Vigencia : al ") + 10
                    vFecIni = General.KUTICHIY(posini, 2000, page_content, "Vigencia : ", " ")
                    vMoneda = IIf(page_content.IndexOf("S/") > -1, "SOL", "DOL")
                    ' vLIQ and vPoliza are each the token after their label, ending at a space.
                    vLIQ = General.KUTICHIY(0, posfin, page_content, "PRIMA Nº ", " ")
                    vPoliza = General.KUTICHIY(0, posfin, page_content, "POLIZA N° ", " ")
                    posini = General.PosicionCadena(0, page_content, "PRIMA COMERCIAL : ")
                    posfin = page_content.IndexOf(vbLf, posini)
                    vPrima = page_content.Substring(posini, posfin - posini).Trim
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia,
                                   "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExt, vRamo, xCia)
                End If
            Next
            doc2.Close()
        Catch ex As Exception
            doc2.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Handles the double-spaced header in two layouts and the single-spaced header in a third.
    ''' Unlike NINGUNO, the header blocks only fill fields, and one combined check writes a single
    ''' row per page even when both headers appear. In that case the single-spaced block's values
    ''' are written because it runs second.
    ''' </summary>
    Sub PACIFICO_VIDALEY_RENOVACION_CRYSTALREPORT(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim doc2 As iTextSharp.text.pdf.PdfReader = New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim totalLen As Integer = doc2.NumberOfPages
        Dim page_content As String
        Dim vTextoArchivo As String = ""
        Dim vExt$ = IO.Path.GetExtension(vFilename).Replace(".", "").ToUpper()
        vVariasPaginas = IIf(doc2.NumberOfPages > 1, "SI", "NO")
        Dim info As New Dictionary(Of String, String)
        info = doc2.Info


        Try
            For vFila = 1 To totalLen
                Dim strategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                page_content = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(doc2, vFila, strategy)
                InicializaVariables()
                vRamo = "VIDA LEY"
                If page_content.IndexOf("LIQUIDACION  DE  PRIMA") > -1 Then
                    ' The first-layout fields are parsed only when the "Asegurado Asegurado" line
                    ' is found; otherwise the fallback below runs.
                    vCliente = fDevuelveLinea(page_content, "Asegurado Asegurado", 0, 1).Trim
                    If vCliente <> "ERR" Then
                    ' The same "Vigencia  :" search as NINGUNO's second layout: the start date
                    ' ends before "al", and the end date runs from three characters after it to
                    ' the line end.
                    posini = page_content.IndexOf("Vigencia  : ") + 2
                    posini = General.PosicionCadena(posini, page_content, "Vigencia  :")
                    posfin = page_content.IndexOf("al", posini)
                    vFecIni = page_content.Substring(posini, posfin - posini).Trim()
                    posini = posfin + 3
                    posfin = page_content.IndexOf(vbLf, posini)
                    vFecFin = page_content.Substring(posini, posfin - posini).Trim()
                    vMoneda = IIf(page_content.IndexOf("S/") > -1, "SOL", "DOL")
                    vTextoArchivo = fDevuelveLinea(page_content, "LIQUIDACION", 0, 1).Trim
                    ' vLIQ is the first word of the line fetched at "LIQUIDACION": for "456 X",
                    ' IndexOf(" ") is 3 and Left yields "456"; a line with no space gives -1,
                    ' which Left rejects with an exception.
                    vLIQ = Left(vTextoArchivo, vTextoArchivo.IndexOf(" "))
                    vTextoArchivo = fDevuelveLinea(page_content, "POLIZA", page_content.IndexOf("POLIZA") + 2, 1).Trim
                    vPoliza = Left(vTextoArchivo, vTextoArchivo.IndexOf(" "))
                    ' The +1 skips one more character after the repeated "PRIMA COMERCIAL PRIMA
                    ' COMERCIAL :" label before the value is read to the line end.
                    posini = General.PosicionCadena(0, page_content, "PRIMA COMERCIAL PRIMA COMERCIAL :") + 1
                    posfin = page_content.IndexOf(vbLf, posini)
                    vPrima = page_content.Substring(posini, posfin - posini).Trim

                    ' The alternative layout sets every field itself.
                    Else
                        vLIQ = General.KUTICHIY(0, posfin, page_content, "Nº ", vbLf)
                        vCliente = fDevuelveLinea(page_content, "Contratante", 0, 2).Trim
                        vTextoArchivo = fDevuelveLinea(page_content, "POLIZA", 0, 1).Trim
                        ' Both dates come from the one line fetched at "POLIZA": the start date is
                        ' cut after "al ", and the end date is the line's last 10 characters, the
                        ' width of a dd/mm/yyyy date.
                        vFecIni = General.KUTICHIY(0, posfin, vTextoArchivo, "al ", " ")
                        vFecFin = Right(vTextoArchivo, 10)
                        vMoneda = IIf(page_content.IndexOf("S/") > -1, "SOL", "DOL")
                        vTextoArchivo = fDevuelveLinea(page_content, "LIQUIDACION", page_content.IndexOf("LIQUIDACION") + 2, 1).Trim
                        vPoliza = Left(vTextoArchivo, vTextoArchivo.IndexOf(" "))
                        ' The premium is the first word of the line fetched at "Fecha Emision".
                        vTextoArchivo = fDevuelveLinea(page_content, "Fecha Emision", page_content.IndexOf("Fecha Emision") + 2, 1).Trim
                        vPrima = Left(vTextoArchivo, vTextoArchivo.IndexOf(" "))
                    End If
                End If
                If page_content.IndexOf("LIQUIDACION DE PRIMA") > -1 Then
                    ' This block overwrites every field set above, so on a page with both headers
                    ' its values are the ones written.
                    vPoliza = General.KUTICHIY(0, posfin, page_content, "N° ", vbLf)
                    vLIQ = General.KUTICHIY(0, posfin, page_content, "PRIMA      Nº ", vbLf)
                    vCliente = fDevuelveLinea(page_content, ": dirección", 0, 1)
                    vFecIni = General.KUTICHIY(0, posfin, page_content, "Vigencia  : ", " ")
                    vFecFin = General.KUTICHIY(0, posfin, page_content, "al ", vbLf)
                    vMoneda = IIf(page_content.IndexOf("S/") > -1, "SOL", "DOL")
                    ' The text fetched at "GASTOS DE GESTION" still carries the ": PRIMA NETA"
                    ' label, which is removed before trimming.
                    vTextoArchivo = fDevuelveLinea(page_content, "GASTOS DE GESTION", 0, 2)
                    vPrima = vTextoArchivo.Replace(": PRIMA NETA", "").Trim
                End If

                ' These steps run only for a page that carries one of the two headers.
                If page_content.IndexOf("LIQUIDACION  DE  PRIMA") > -1 OrElse page_content.IndexOf("LIQUIDACION DE PRIMA") > -1 Then
                    ' The date check sits after both blocks, so it covers whichever one filled the
                    ' fields.
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia,
                                   "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExt, vRamo, xCia)
                End If
            Next
            doc2.Close()
        Catch ex As Exception
            doc2.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reads settlements under the double-spaced header that carry a "TOTAL  A DEVOLVER" amount. It
    ''' is the only routine here that fills vPrimaTOTAL, and both amounts are stored without minus
    ''' signs. Each numeric field has a position-based read plus a fallback used when that result is
    ''' not numeric.
    ''' </summary>
    Sub PACIFICO_VIDALEY_EXCLUSION(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim doc2 As iTextSharp.text.pdf.PdfReader = New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim totalLen As Integer = doc2.NumberOfPages
        Dim page_content As String
        Dim vTextoArchivo As String = ""
        Dim vExt$ = IO.Path.GetExtension(vFilename).Replace(".", "").ToUpper()
        vVariasPaginas = IIf(doc2.NumberOfPages > 1, "SI", "NO")
        Dim info As New Dictionary(Of String, String)
        info = doc2.Info


        Try
            For vFila = 1 To totalLen
                Dim strategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                page_content = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(doc2, vFila, strategy)
                InicializaVariables()
                vRamo = "VIDA LEY"
                If page_content.IndexOf("LIQUIDACION  DE  PRIMA") > -1 Then
                    ' IsNumeric rejects anything non-numeric, including "ERR", and the token after
                    ' "Nº " up to the line end is then used.
                    vLIQ = fDevuelveLinea(page_content, "LIQUIDACION", 0, 1)
                    If Not IsNumeric(vLIQ) Then
                        vLIQ = General.KUTICHIY(0, posfin, page_content, "Nº ", vbLf)
                    End If
                    ' Dates use the same slash-based 10-character windows as NINGUNO's "ERR"
                    ' layout.
                    posini = page_content.IndexOf("/") - 2
                    vFecIni = page_content.Substring(posini, 10).Trim
                    posini = posini + 10
                    posini = page_content.IndexOf("/", posini) - 2
                    vFecFin = page_content.Substring(posini, 10).Trim
                    ' The policy sits on the line after the second header occurrence: the +1 makes
                    ' the next IndexOf skip the first one, and the +2 moves past the line feed and
                    ' one more character. With only one occurrence, IndexOf(vbLf, -1) throws.
                    posini = page_content.IndexOf("LIQUIDACION  DE  PRIMA") + 1
                    posini = page_content.IndexOf("LIQUIDACION  DE  PRIMA", posini)
                    posini = page_content.IndexOf(vbLf, posini) + 2
                    posfin = page_content.IndexOf(" ", posini)
                    vPoliza = page_content.Substring(posini, posfin - posini).Trim
                    vMoneda = IIf(page_content.IndexOf("SOLES") > -1, "SOL", "DOL")
                    ' "Asegurado" is 9 characters, so +10 starts one character after the label;
                    ' the client name runs to the line end.
                    posini = page_content.IndexOf("Asegurado") + 10
                    posfin = page_content.IndexOf(vbLf, posini)
                    vCliente = page_content.Substring(posini, posfin - posini).Trim
                    ' The total is read from the position fPaseEnter returns for a count of 6,
                    ' starting just past "TOTAL  A DEVOLVER"; if that text is not numeric, the
                    ' line fetched with fDevuelveLinea and 4 is used instead.
                    posini = page_content.IndexOf("TOTAL  A DEVOLVER") + 1
                    posini = fPaseEnter(page_content, posini, 6)
                    posfin = page_content.IndexOf(vbLf, posini)
                    vPrimaTOTAL = page_content.Substring(posini, posfin - posini).Trim
                    If Not IsNumeric(vPrimaTOTAL) Then
                        vPrimaTOTAL = fDevuelveLinea(page_content, "TOTAL  A DEVOLVER", page_content.IndexOf("TOTAL  A DEVOLVER") + 2, 4)
                    End If
                    ' Minus signs are stripped, so "-150.00" is stored as "150.00"; vPrima gets
                    ' the same treatment below.
                    vPrimaTOTAL = vPrimaTOTAL.Replace("-", "")
                    ' The premium is located from the second "Fecha Vencimiento" (the +2 moves the
                    ' search past the first match), then through fPaseEnter with a count of 2.
                    posini = page_content.IndexOf("Fecha Vencimiento") + 2
                    posini = page_content.IndexOf("Fecha Vencimiento", posini)
                    posini = fPaseEnter(page_content, posini, 2)
                    posfin = page_content.IndexOf(vbLf, posini)
                    vPrima = page_content.Substring(posini, posfin - posini).Trim
                    ' Fallback: the premium is the text between "-" and the next space in the line
                    ' fetched with 14 after "TOTAL  A DEVOLVER".
                    If Not IsNumeric(vPrima) Then
                        vTextoArchivo = fDevuelveLinea(page_content, "TOTAL  A DEVOLVER", page_content.IndexOf("TOTAL  A DEVOLVER") + 2, 14)
                        vPrima = General.KUTICHIY(0, posfin, vTextoArchivo, "-", " ")
                    End If
                    vPrima = vPrima.Replace("-", "")
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia,
                               "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExt, vRamo, xCia)
                End If
            Next
            doc2.Close()
        Catch ex As Exception
            doc2.Close()
            Throw
        End Try
    End Sub
End Module
