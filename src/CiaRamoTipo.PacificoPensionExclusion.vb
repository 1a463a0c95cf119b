' Reads Pacifico insurance PDFs page by page with iTextSharp and pulls policy, validity dates,
' premium, currency, insured name and liquidation number out of each page's plain text by fixed
' markers and character offsets. Each sub handles one document layout and keeps a page only when
' its marker is present. The values live in module-level fields (vPoliza, vFecIni, vPrima, posini,
' posfin and others) that InicializaVariables resets per page. Each kept page then becomes one
' record through LlenaMatriz_SP and LlenaMatriz_IA. The reader is closed on normal exit and on
' error, and any error is rethrown to the caller.
Imports System.IO
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.pdf.parser
Imports CapaNegocio


Partial Module CiaRamoTipo

    'PÓLIZA	
    'FEC. INIC. DE VIGENCIA	
    'FEC. FIN. DE VIGENCIA.	
    'PRIMA	
    'NETO	
    'ITEM	
    'MONEDA	
    'ASEGURADO
    'RAMO


    Sub PACIFICO_SCTR_PENSION_EXCLUSION(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)

        ' The reader is opened before the Try, so if the constructor throws there is nothing to
        ' close and the exception goes straight to the caller.
        Dim lector As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim nroPaginas As Integer = lector.NumberOfPages
        Dim strContenido As String
        Dim vexte As String = Path.GetExtension(vFilename)

        vexte = vexte.Replace(".", "").ToUpper
        ' Set once per file in a shared field: "SI" when the PDF has more than one page, otherwise
        ' "NO".
        vVariasPaginas = IIf(lector.NumberOfPages > 1, "SI", "NO")

        Dim metadatos As New Dictionary(Of String, String)
        metadatos = lector.Info

        Try


            ' Pages are independent, so one PDF can yield several records: one for each page that
            ' carries the marker.
            For i As Integer = 1 To nroPaginas

                ' A new strategy is made for every page because SimpleTextExtractionStrategy
                ' accumulates text, and reusing it would mix earlier pages into this one.
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                strContenido = PdfTextExtractor.GetTextFromPage(lector, i, strategy)

                ' vRamo is assigned after the reset so each page starts from freshly reset shared
                ' fields and then gets this routine's line of business.
                InicializaVariables()
                vRamo = "PENSION"

                ' The marker has two spaces between its words, matching how this layout's text is
                ' extracted; the PScript variant looks for single spaces.
                If strContenido.IndexOf("LIQUIDACION  DE  PRIMA") > -1 Then
                    ' vLIQ comes from KUTICHIY, called with start 0, the "Nº " marker and a line
                    ' feed; posfin is the shared field.
                    vLIQ = KUTICHIY(0, posfin, strContenido, "Nº ", vbLf)

                    ' The first "/" on the page is taken as the start date, backed up two
                    ' characters to the day. For example, a slash at index 42 gives posini 40, and
                    ' Substring(40, 10) reads "15/03/2023". With no "/" on the page, posini is -3
                    ' and Substring throws, which reaches the Catch.
                    posini = strContenido.IndexOf("/") - 2
                    vFecIni = strContenido.Substring(posini, 10).Trim
                    ' Moving 10 past the start date makes the next "/" search find the end date
                    ' instead of a slash inside the first date.
                    posini = posini + 10
                    posini = strContenido.IndexOf("/", posini) - 2
                    vFecFin = strContenido.Substring(posini, 10).Trim

                    ' Adding 1 and searching again finds the second occurrence of the marker. With
                    ' only one occurrence, the second IndexOf returns -1 and the following
                    ' IndexOf(vbLf, -1) throws.
                    posini = strContenido.IndexOf("LIQUIDACION  DE  PRIMA") + 1
                    posini = strContenido.IndexOf("LIQUIDACION  DE  PRIMA", posini)
                    ' The policy number begins two characters past the line feed after the second
                    ' marker and runs to the next space.
                    posini = strContenido.IndexOf(vbLf, posini) + 2
                    posfin = strContenido.IndexOf(" ", posini)
                    vPoliza = strContenido.Substring(posini, posfin - posini).Trim

                    ' Any page without the word "SOLES" is recorded in dollars.
                    vMoneda = IIf(strContenido.IndexOf("SOLES") > -1, "SOL", "DOL")

                    ' The offset of 10 skips the 9 letters of "Asegurado" plus one separator
                    ' character; the name runs to the end of that line.
                    posini = strContenido.IndexOf("Asegurado") + 10
                    posfin = strContenido.IndexOf(vbLf, posini)
                    vCliente = strContenido.Substring(posini, posfin - posini).Trim

                    ' Both amounts come from the line read through fDevuelveLinea for "TOTAL  A
                    ' DEVOLVER", at offsets 6 and 14. Minus signs are stripped so refunds are
                    ' stored as positive, e.g. "-1,250.00" becomes "1,250.00".
                    vPrimaTOTAL = fDevuelveLinea(strContenido, "TOTAL  A DEVOLVER", 0, 6)
                    vPrimaTOTAL = vPrimaTOTAL.Replace("-", "").Trim
                    vPrima = fDevuelveLinea(strContenido, "TOTAL  A DEVOLVER", 0, 14)
                    vPrima = vPrima.Replace("-", "").Trim

                    ' Text that IsDate rejects under the current culture is replaced by the
                    ' sentinel "01/01/1900", so later steps always receive a date string.
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    ' The pension routines pass "SI" in the eighth argument, while the SALUD and
                    ' EPS routines pass "NO"; the trailing arguments are fixed constants in every
                    ' routine.
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI", vFilename, vCliente,
                                   vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")

                    ' vLIQ is passed both as the second and the fourth argument, with "LIQ"
                    ' between them.
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vexte, vRamo, xCia)

                End If

            Next

            lector.Close()

        Catch ex As Exception

            ' The reader is closed before rethrowing; a bare Throw keeps the original stack trace
            ' for the caller.
            lector.Close()
            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Same flow as PACIFICO_SCTR_PENSION_EXCLUSION, but for a layout whose markers use single
    ''' spaces and whose amounts sit next to "Fecha Emision" and "TOTAL A DEVOLVER".
    ''' </summary>
    Sub PACIFICO_SCTR_PENSION_EXCLUSION_PScript(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)

        Dim lector As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim nroPaginas As Integer = lector.NumberOfPages
        Dim strContenido As String
        Dim LineaxTexto As String = ""
        Dim vexte As String = Path.GetExtension(vFilename)

        vexte = vexte.Replace(".", "").ToUpper
        vVariasPaginas = IIf(lector.NumberOfPages > 1, "SI", "NO")

        Dim metadatos As New Dictionary(Of String, String)
        metadatos = lector.Info

        Try


            For i As Integer = 1 To nroPaginas

                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                strContenido = PdfTextExtractor.GetTextFromPage(lector, i, strategy)

                InicializaVariables()
                vRamo = "PENSION"

                If strContenido.IndexOf("LIQUIDACION DE PRIMA") > -1 Then

                    ' Here vLIQ is read through fDevuelveLinea at offset 1 from the marker, not
                    ' through KUTICHIY.
                    vLIQ = fDevuelveLinea(strContenido, "LIQUIDACION DE PRIMA", 0, 1).Trim


                    posini = strContenido.IndexOf("/") - 2
                    vFecIni = strContenido.Substring(posini, 10).Trim
                    posini = posini + 10
                    posini = strContenido.IndexOf("/", posini) - 2
                    vFecFin = strContenido.Substring(posini, 10).Trim

                    ' The policy is the first space-delimited token of the text read at offset 2.
                    ' If that text has no space, IndexOf returns -1 and Substring(0, -1) throws.
                    posini = strContenido.IndexOf("LIQUIDACION DE PRIMA") + 2
                    LineaxTexto = fDevuelveLinea(strContenido, "LIQUIDACION DE PRIMA", posini, 2).Trim
                    vPoliza = LineaxTexto.Substring(0, LineaxTexto.IndexOf(" ")).Trim


                    vMoneda = IIf(strContenido.IndexOf("SOLES") > -1, "SOL", "DOL")

                    posini = strContenido.IndexOf("Asegurado") + 10
                    posfin = strContenido.IndexOf(vbLf, posini)
                    vCliente = strContenido.Substring(posini, posfin - posini).Trim


                    ' Adding 5 moves past the first "Fecha Emision" so the second search lands on
                    ' the next occurrence. KUTICHIY then starts from that position and also
                    ' receives posfin, which still holds the end of the Asegurado line.
                    posini = strContenido.IndexOf("Fecha Emision") + 5
                    posini = strContenido.IndexOf("Fecha Emision", posini)
                    vPrima = KUTICHIY(posini, posfin, strContenido, "-", " ")

                    ' Unlike the first routine, the total has its minus signs removed but is not
                    ' trimmed.
                    posini = strContenido.IndexOf("TOTAL A DEVOLVER") + 5
                    vPrimaTOTAL = fDevuelveLinea(strContenido, "TOTAL A DEVOLVER", posini, 4)
                    vPrimaTOTAL = vPrimaTOTAL.Replace("-", "")

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI", vFilename, vCliente,
                                   vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")

                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vexte, vRamo, xCia)

                End If

            Next

            lector.Close()

        Catch ex As Exception

            lector.Close()
            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Same steps as the PScript routine, but every marker keeps the double spacing of this layout
    ''' ("LIQUIDACION  DE  PRIMA", "TOTAL  A DEVOLVER").
    ''' </summary>
    Sub PACIFICO_SCTR_PENSION_EXCLUSION_CRYSTAL(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)

        Dim lector As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim nroPaginas As Integer = lector.NumberOfPages
        Dim strContenido As String
        Dim LineaxTexto As String = ""
        Dim vexte As String = Path.GetExtension(vFilename)

        vexte = vexte.Replace(".", "").ToUpper
        vVariasPaginas = IIf(lector.NumberOfPages > 1, "SI", "NO")

        Dim metadatos As New Dictionary(Of String, String)
        metadatos = lector.Info

        Try


            For i As Integer = 1 To nroPaginas

                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                strContenido = PdfTextExtractor.GetTextFromPage(lector, i, strategy)

                InicializaVariables()
                vRamo = "PENSION"

                If strContenido.IndexOf("LIQUIDACION  DE  PRIMA") > -1 Then

                    vLIQ = fDevuelveLinea(strContenido, "LIQUIDACION  DE  PRIMA", 0, 1).Trim


                    posini = strContenido.IndexOf("/") - 2
                    vFecIni = strContenido.Substring(posini, 10).Trim
                    posini = posini + 10
                    posini = strContenido.IndexOf("/", posini) - 2
                    vFecFin = strContenido.Substring(posini, 10).Trim

                    ' Searching from two characters past the first marker start lets
                    ' fDevuelveLinea work from that position for the policy line.
                    posini = strContenido.IndexOf("LIQUIDACION  DE  PRIMA") + 2
                    LineaxTexto = fDevuelveLinea(strContenido, "LIQUIDACION  DE  PRIMA", posini, 2).Trim
                    vPoliza = LineaxTexto.Substring(0, LineaxTexto.IndexOf(" ")).Trim


                    vMoneda = IIf(strContenido.IndexOf("SOLES") > -1, "SOL", "DOL")

                    posini = strContenido.IndexOf("Asegurado") + 10
                    posfin = strContenido.IndexOf(vbLf, posini)
                    vCliente = strContenido.Substring(posini, posfin - posini).Trim


                    posini = strContenido.IndexOf("Fecha Emision") + 5
                    posini = strContenido.IndexOf("Fecha Emision", posini)
                    vPrima = KUTICHIY(posini, posfin, strContenido, "-", " ")

                    posini = strContenido.IndexOf("TOTAL  A DEVOLVER") + 5
                    vPrimaTOTAL = fDevuelveLinea(strContenido, "TOTAL  A DEVOLVER", posini, 4)
                    vPrimaTOTAL = vPrimaTOTAL.Replace("-", "")

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI", vFilename, vCliente,
                                   vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")

                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vexte, vRamo, xCia)

                End If

            Next


            lector.Close()

        Catch ex As Exception

            lector.Close()
            Throw

        End Try

    End Sub


    ''' <summary>
    ''' Follows the CRYSTAL exclusion layout up to the premium, but reads no total.
    ''' </summary>
    Sub PACIFICO_SCTR_PENSION_AJUSTENEGATIVO_CRYSTAL(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)

        Dim lector As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim nroPaginas As Integer = lector.NumberOfPages
        Dim strContenido As String
        Dim LineaxTexto As String = ""
        Dim vexte As String = Path.GetExtension(vFilename)

        vexte = vexte.Replace(".", "").ToUpper
        vVariasPaginas = IIf(lector.NumberOfPages > 1, "SI", "NO")

        Dim metadatos As New Dictionary(Of String, String)
        metadatos = lector.Info

        Try


            For i As Integer = 1 To nroPaginas

                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                strContenido = PdfTextExtractor.GetTextFromPage(lector, i, strategy)

                InicializaVariables()
                vRamo = "PENSION"

                If strContenido.IndexOf("LIQUIDACION  DE  PRIMA") > -1 Then

                    vLIQ = fDevuelveLinea(strContenido, "LIQUIDACION  DE  PRIMA", 0, 1).Trim


                    posini = strContenido.IndexOf("/") - 2
                    vFecIni = strContenido.Substring(posini, 10).Trim
                    posini = posini + 10
                    posini = strContenido.IndexOf("/", posini) - 2
                    vFecFin = strContenido.Substring(posini, 10).Trim

                    posini = strContenido.IndexOf("LIQUIDACION  DE  PRIMA") + 2
                    LineaxTexto = fDevuelveLinea(strContenido, "LIQUIDACION  DE  PRIMA", posini, 2).Trim
                    vPoliza = LineaxTexto.Substring(0, LineaxTexto.IndexOf(" ")).Trim


                    vMoneda = IIf(strContenido.IndexOf("SOLES") > -1, "SOL", "DOL")

                    posini = strContenido.IndexOf("Asegurado") + 10
                    posfin = strContenido.IndexOf(vbLf, posini)
                    vCliente = strContenido.Substring(posini, posfin - posini).Trim


                    posini = strContenido.IndexOf("Fecha Emision") + 5
                    posini = strContenido.IndexOf("Fecha Emision", posini)
                    ' No "TOTAL  A DEVOLVER" step follows, so vPrimaTOTAL reaches LlenaMatriz_SP
                    ' with whatever value InicializaVariables left in it.
                    vPrima = KUTICHIY(posini, posfin, strContenido, "-", " ")


                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI", vFilename, vCliente,
                                   vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")

                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vexte, vRamo, xCia)

                End If

            Next


            lector.Close()

        Catch ex As Exception

            lector.Close()
            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Combines both approaches: vLIQ is read through KUTICHIY as in the first routine, the policy
    ''' through fDevuelveLinea at offset 1, and the premium from the text near "Queda  anotado".
    ''' </summary>
    Sub PACIFICO_SCTR_PENSION_AJUSTENEGATIVO_NINGUNO(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)

        Dim lector As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim nroPaginas As Integer = lector.NumberOfPages
        Dim strContenido As String
        Dim LineaxTexto As String = ""
        Dim vexte As String = Path.GetExtension(vFilename)

        vexte = vexte.Replace(".", "").ToUpper
        vVariasPaginas = IIf(lector.NumberOfPages > 1, "SI", "NO")

        Dim metadatos As New Dictionary(Of String, String)
        metadatos = lector.Info

        Try


            For i As Integer = 1 To nroPaginas

                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                strContenido = PdfTextExtractor.GetTextFromPage(lector, i, strategy)

                InicializaVariables()
                vRamo = "PENSION"

                If strContenido.IndexOf("LIQUIDACION  DE  PRIMA") > -1 Then
                    vLIQ = KUTICHIY(0, posfin, strContenido, "Nº ", vbLf)

                    posini = strContenido.IndexOf("/") - 2
                    vFecIni = strContenido.Substring(posini, 10).Trim
                    posini = posini + 10
                    posini = strContenido.IndexOf("/", posini) - 2
                    vFecFin = strContenido.Substring(posini, 10).Trim

                    posini = strContenido.IndexOf("LIQUIDACION  DE  PRIMA") + 2
                    LineaxTexto = fDevuelveLinea(strContenido, "LIQUIDACION  DE  PRIMA", posini, 1).Trim
                    vPoliza = LineaxTexto.Substring(0, LineaxTexto.IndexOf(" ")).Trim


                    vMoneda = IIf(strContenido.IndexOf("SOLES") > -1, "SOL", "DOL")

                    posini = strContenido.IndexOf("Asegurado") + 10
                    posfin = strContenido.IndexOf(vbLf, posini)
                    vCliente = strContenido.Substring(posini, posfin - posini).Trim


                    ' The premium is the text at offset 2 from "Queda  anotado" with minus signs
                    ' removed. vPrimaTOTAL is again left as reset.
                    posini = strContenido.IndexOf("Queda  anotado") + 2
                    LineaxTexto = fDevuelveLinea(strContenido, "Queda  anotado", posini, 2).Trim
                    vPrima = LineaxTexto.Replace("-", "")

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI", vFilename, vCliente,
                                   vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")

                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vexte, vRamo, xCia)

                End If

            Next


            lector.Close()

        Catch ex As Exception

            lector.Close()
            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Handles health invoices and credit notes, keeping a page that contains either title. Fields
    ''' are found through labels such as "Moneda:", "Vigencia:", "V. Venta" and "Prima:", and the
    ''' eighth argument is "NO".
    ''' </summary>
    Sub PACIFICO_SCTR_SALUD_RENOVACION(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim lector As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim nroPaginas As Integer = lector.NumberOfPages
        Dim strContenido As String
        Dim vexte As String = Path.GetExtension(vFilename)

        vexte = vexte.Replace(".", "").ToUpper
        vVariasPaginas = IIf(lector.NumberOfPages > 1, "SI", "NO")

        Dim metadatos As New Dictionary(Of String, String)
        metadatos = lector.Info

        Try


            For i As Integer = 1 To nroPaginas

                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                strContenido = PdfTextExtractor.GetTextFromPage(lector, i, strategy)

                InicializaVariables()
                vRamo = "SALUD"


                ' Or evaluates both searches; a page matching either title is processed the same
                ' way.
                If strContenido.IndexOf("FACTURA ELECTRÓNICA") > -1 Or strContenido.IndexOf("NOTA DE CRÉDITO") > -1 Then


                    ' The insured name is the second line below the line holding "Moneda:": each
                    ' IndexOf(vbLf) + 1 advances to the start of the next line.
                    posini = strContenido.IndexOf("Moneda:")
                    posini = strContenido.IndexOf(vbLf, posini) + 1
                    posini = strContenido.IndexOf(vbLf, posini) + 1
                    posfin = strContenido.IndexOf(vbLf, posini)
                    vCliente = strContenido.Substring(posini, posfin - posini).Trim


                    ' The date search begins at "Vigencia:", so slashes earlier on the invoice are
                    ' not mistaken for the validity dates.
                    posini = strContenido.IndexOf("Vigencia:")
                    posini = strContenido.IndexOf("/", posini) - 2
                    vFecIni = strContenido.Substring(posini, 10).Trim
                    posini = posini + 10
                    posini = strContenido.IndexOf("/", posini) - 2
                    vFecFin = strContenido.Substring(posini, 10).Trim


                    ' Soles are detected only when "SOL" is followed directly by a line feed and
                    ' "N°"; any other arrangement falls back to "DOL".
                    vMoneda = IIf(strContenido.IndexOf("SOL" & vbLf & "N°") > -1, "SOL", "DOL")

                    ' The liquidation number is the first token on the line after "V. Venta".
                    posini = strContenido.IndexOf("V. Venta")
                    posini = strContenido.IndexOf(vbLf, posini) + 1
                    posfin = strContenido.IndexOf(" ", posini)
                    vLIQ = strContenido.Substring(posini, posfin - posini).Trim

                    ' The policy is the whole line immediately after the "Vigencia:" line.
                    posini = strContenido.IndexOf("Vigencia:")
                    posini = strContenido.IndexOf(vbLf, posini) + 1
                    posfin = strContenido.IndexOf(vbLf, posini)
                    vPoliza = strContenido.Substring(posini, posfin - posini).Trim


                    ' The offset of 6 is the length of "Prima:"; the amount is the rest of that
                    ' line, trimmed.
                    posini = strContenido.IndexOf("Prima:") + 6
                    posfin = strContenido.IndexOf(vbLf, posini)
                    vPrima = strContenido.Substring(posini, posfin - posini).Trim


                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente,
                                   vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")

                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vexte, vRamo, xCia)

                End If

            Next


            lector.Close()

        Catch ex As Exception

            lector.Close()
            Throw

        End Try
    End Sub

    ''' <summary>
    ''' Handles EPS invoices, but only while every page carries "FACTURA ELECTRÓNICA". At the first
    ''' page that lacks it, the whole file is handed to PACIFICO_EPS_EPS_RENOVACION.
    ''' </summary>
    Sub PACIFICO_EPS_EPS_RENOVACION_NINGUNO(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)

        Dim lector As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim nroPaginas As Integer = lector.NumberOfPages
        Dim LineaxTexto As String = ""
        Dim strContenido As String
        Dim vexte As String = Path.GetExtension(vFilename)

        vexte = vexte.Replace(".", "").ToUpper

        vVariasPaginas = IIf(lector.NumberOfPages > 1, "SI", "NO")
        Dim metadatos As New Dictionary(Of String, String)
        metadatos = lector.Info

        Try


            For i As Integer = 1 To nroPaginas

                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                strContenido = PdfTextExtractor.GetTextFromPage(lector, i, strategy)

                InicializaVariables()
                vRamo = "EPS"

                If strContenido.IndexOf("FACTURA ELECTRÓNICA") > -1 Then

                    ' PosicionCadena supplies the start of the insured name, which runs to the end
                    ' of its line.
                    posini = PosicionCadena(0, strContenido, "Asegurado: ")
                    posfin = strContenido.IndexOf(vbLf, posini)
                    vCliente = strContenido.Substring(posini, posfin - posini).Trim

                    ' Dates are located relative to the first "SCTR" through fPaseEnter with 3.
                    ' The second date is taken 13 characters after the first: 10 for the date plus
                    ' 3 separating characters.
                    posini = strContenido.IndexOf("SCTR")
                    posini = fPaseEnter(strContenido, posini, 3)
                    vFecIni = strContenido.Substring(posini, 10).Trim
                    posini = posini + 13
                    vFecFin = strContenido.Substring(posini, 10).Trim

                    vMoneda = IIf(strContenido.IndexOf("Moneda: SOL") > -1, "SOL", "DOL")


                    ' The liquidation number is the first token of the text fDevuelveLinea returns
                    ' for the "------" marker. A missing space makes posfin -1 and the Substring
                    ' throws.
                    LineaxTexto = fDevuelveLinea(strContenido, "------", 0, 1)
                    posfin = LineaxTexto.IndexOf(" ", 0)
                    vLIQ = LineaxTexto.Substring(0, posfin - 0).Trim

                    ' The policy uses the same "SCTR" anchor but with 2 passed to fPaseEnter, and
                    ' takes the text up to the next line feed.
                    posini = strContenido.IndexOf("SCTR")
                    posini = fPaseEnter(strContenido, posini, 2)
                    posfin = strContenido.IndexOf(vbLf, posini)
                    vPoliza = strContenido.Substring(posini, posfin - posini).Trim

                    ' The premium is the whole line following "N° Relación:".
                    posini = strContenido.IndexOf("N° Relación:")
                    posini = strContenido.IndexOf(vbLf, posini) + 1
                    posfin = strContenido.IndexOf(vbLf, posini)
                    vPrima = strContenido.Substring(posini, posfin - posini).Trim

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente,
                                   vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")

                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vexte, vRamo, xCia)

                Else

                    ' Records already added for earlier pages remain. The reader is closed before
                    ' PACIFICO_EPS_EPS_RENOVACION processes the same file from its first page, and
                    ' Exit For stops this loop.
                    lector.Close()


                    PACIFICO_EPS_EPS_RENOVACION(vFilename, vTipodoc, xCia)
                    Exit For


                End If

            Next

            lector.Close()

        Catch ex As Exception

            lector.Close()
            Throw

        End Try
    End Sub
End Module
