' Reads settlement PDFs for health (SALUD) and pension (PENSION) coverage, with one public method
' per document layout for inclusions, exclusions and renewals. Each method opens the file with
' iTextSharp's PdfReader and extracts each page's text with SimpleTextExtractionStrategy. On pages
' that carry its marker text, it locates the policy, liquidation number, client, dates and premium
' by positions and line offsets relative to fixed labels. Results go through variables declared
' outside these methods (vPoliza, vLIQ, posini, posfin and the rest), which are shared with
' helpers such as fDevuelveLinea and KUTICHIY, and are then passed to LlenaMatriz_SP and
' LlenaMatriz_IA. The reader is closed on both the success and the error path, and any exception
' is rethrown.
Imports iTextSharp.text.pdf
Imports iTextSharp.text.pdf.parser
Imports System
Imports System.IO
Partial Module CiaRamoTipo

    ''' <summary>
    ''' Handles the inclusion layout where the fields sit at fixed line offsets after "Usuario :";
    ''' every page containing "LIQUIDACION DE PRIMA" adds one row through LlenaMatriz_SP and one
    ''' through LlenaMatriz_IA.
    ''' </summary>
    Public Sub RIMAC_SALUD_PENSION_INCLUSION_CVARIOS(vFilename As String, vTipodoc As String, xCia As String)
        Dim pdfReader As PdfReader = New PdfReader(vFilename)
        Dim n = pdfReader.NumberOfPages
        Dim PaginaActual As String
        Dim vExt As String = System.IO.Path.GetExtension(vFilename)
        ' Keeps the extension upper case and without its dot, so "file.pdf" gives "PDF", which is
        ' then passed to LlenaMatriz_IA.
        vExt = vExt.Replace(".", "").ToUpper
        ' Set to "SI" only when the document has more than one page; this variable is not local to
        ' this method.
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")

        Dim paginfodic As New Dictionary(Of String, String)
        paginfodic = pdfReader.Info
        Try
            For page = 1 To n
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                PaginaActual = PdfTextExtractor.GetTextFromPage(pdfReader, page, strategy)
                ' Runs before any field of the current page is filled, once per page.
                InicializaVariables()

                If PaginaActual.IndexOf("LIQUIDACION DE PRIMA") > -1 Then
                    vMoneda = "SOL"
                    vRamo = fDevuelveLinea(PaginaActual, "Usuario :", 0, 2)
                    ' Any line other than exactly "SALUD" after trimming is treated as PENSION,
                    ' including an empty or missing line.
                    vRamo = IIf(vRamo.Trim = "SALUD", "SALUD", "PENSION")

                    ' Adding 9 skips the 9 characters of "RIESGO N°"; the policy is the rest of
                    ' that line. This assumes the label is present on the page.
                    posini = PaginaActual.IndexOf("RIESGO N°") + 9
                    posfin = PaginaActual.IndexOf(vbLf, posini)
                    vPoliza = PaginaActual.Substring(posini, posfin - posini).Trim()
                    vCliente = fDevuelveLinea(PaginaActual, "Usuario :", 0, 3)

                    ' Two layouts place the start date differently: after "Vencimiento" when
                    ' "Vigencia *" appears, otherwise further down from "Moneda".
                    If PaginaActual.IndexOf("Vigencia *") > -1 Then
                        posini = PaginaActual.IndexOf("Vencimiento")
                        posini = fPaseEnter(PaginaActual, posini, 2)
                        vFecIni = PaginaActual.Substring(posini, 10).Trim
                    Else
                        posini = PaginaActual.IndexOf("Moneda")
                        posini = fPaseEnter(PaginaActual, posini, 5)
                        vFecIni = PaginaActual.Substring(posini, 10).Trim

                    End If
                    ' Skips the 10-character start date plus 4 separator characters. For example,
                    ' a start date at index 200 means the end date is read from indexes 214 to
                    ' 223.
                    posini = posini + 14
                    vFecFin = PaginaActual.Substring(posini, 10).Trim

                    posini = PaginaActual.IndexOf("PRIMA N°") + 8
                    posfin = PaginaActual.IndexOf(vbLf, posini)
                    vLIQ = fDevuelveLinea(PaginaActual, "Usuario :", 0, 1)
                    ' The premium sits one line lower on SALUD pages, at offset 6 instead of 5.
                    If vRamo = "SALUD" Then
                        vPrima = fDevuelveLinea(PaginaActual, "Usuario :", 0, 6)
                    Else
                        vPrima = fDevuelveLinea(PaginaActual, "Usuario :", 0, 5)
                    End If

                    ' A date that IsDate rejects becomes "01/01/1900", so later steps always
                    ' receive a parseable date.
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    ' The pension flag argument is "SI" only when the branch resolved to PENSION;
                    ' the trailing arguments are fixed values.
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, IIf(vRamo = "PENSION", "SI", "NO"), vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExt, vRamo, xCia)

                End If
            Next
            pdfReader.Close()

        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Handles inclusion documents in a second layout, where one page may match both the SALUD
    ''' block and the PENSION block. Duplicates are skipped by checking vMtz_SP for the same policy
    ''' and liquidation pair.
    ''' </summary>
    Public Sub RIMAC_SALUD_PENSION_INCLUSION_PDFCreator(vFilename As String, vTipodoc As String, xCia As String)


        Dim pdfReader As PdfReader = New PdfReader(vFilename)
        Dim n = pdfReader.NumberOfPages
        Dim PaginaActual As String
        Dim xFila As String = ""
        Dim vExt As String = System.IO.Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")

        Dim paginfodic As New Dictionary(Of String, String)
        paginfodic = pdfReader.Info
        Try
            For page = 1 To n
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                PaginaActual = PdfTextExtractor.GetTextFromPage(pdfReader, page, strategy)
                InicializaVariables()

                If PaginaActual.IndexOf("LIQUIDACION DE PRIMA") > -1 Then
                    vMoneda = "SOL"
                    vRamo = "SALUD"
                    ' Fields are taken at different line offsets from "CONTRATO :": offset 7 for
                    ' the policy, 6 for the client and 4 for the start date.
                    vPoliza = fDevuelveLinea(PaginaActual, "CONTRATO :", 0, 7)
                    vLIQ = KUTICHIY(0, posfin, PaginaActual, "LIQUIDACION NRO : ", " ")
                    vCliente = fDevuelveLinea(PaginaActual, "CONTRATO :", 0, 6)
                    vFecIni = fDevuelveLinea(PaginaActual, "CONTRATO :", 0, 4)
                    ' The end date is the first 10 characters of the line at offset 5 from "TASA
                    ' :". Any text after the date on that line is dropped.
                    xFila = fDevuelveLinea(PaginaActual, "TASA :", 0, 5)
                    vFecFin = xFila.Substring(0, 10).Trim
                    vPrima = fDevuelveLinea(PaginaActual, "TASA :", 0, 2)

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    ' Only adds rows when this policy and liquidation pair is not already in
                    ' vMtz_SP. A page that also matches the pension block below therefore cannot
                    ' add the same pair twice.
                    If Not buscaPolizaLiquidacion_Matriz(vMtz_SP, vPoliza, vLIQ) Then
                        LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, IIf(vRamo = "PENSION", "SI", "NO"), vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                        LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExt, vRamo, xCia)
                    End If

                End If
                'PENSION
                If PaginaActual.IndexOf("SCTR PENSIONES") > -1 And PaginaActual.IndexOf("LIQUIDACION NRO :") > -1 Then
                    vMoneda = "SOL"
                    vRamo = "PENSION"
                    vPoliza = fDevuelveLinea(PaginaActual, "CONTRATO :", 0, 3)
                    vLIQ = KUTICHIY(0, posfin, PaginaActual, "LIQUIDACION NRO : ", " ")
                    vCliente = fDevuelveLinea(PaginaActual, "CONTRATO :", 0, 2)
                    vFecIni = KUTICHIY(0, posfin, PaginaActual, "Nº CONTRATO : ", " ")
                    vFecFin = KUTICHIY(0, posfin, PaginaActual, vFecIni & " ", " ")
                    ' Removes the "S/" currency prefix so only the amount remains.
                    vPrima = fDevuelveLinea(PaginaActual, "I.G.V.", 0, 1).Replace("S/", "").Trim

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    If Not buscaPolizaLiquidacion_Matriz(vMtz_SP, vPoliza, vLIQ) Then
                        LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, IIf(vRamo = "PENSION", "SI", "NO"), vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                        LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExt, vRamo, xCia)
                    End If
                End If
            Next
            pdfReader.Close()

        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try


    End Sub

    ''' <summary>
    ''' Handles the exclusion layout, where the values are read line by line using IndexOf and
    ''' Substring instead of the line helpers. Every page containing "LIQUIDACION NRO" adds one row
    ''' to each matrix.
    ''' </summary>
    Public Sub RIMAC_SALUD_PENSION_EXCLUSION(vFilename As String, vTipodoc As String, xCia As String)
        Dim pdfReader As PdfReader = New PdfReader(vFilename)
        Dim n = pdfReader.NumberOfPages
        Dim PaginaActual As String
        Dim vExt As String = System.IO.Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim paginfodic As New Dictionary(Of String, String)
        paginfodic = pdfReader.Info
        Try
            For page = 1 To n
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                PaginaActual = PdfTextExtractor.GetTextFromPage(pdfReader, page, strategy)
                InicializaVariables()

                If PaginaActual.IndexOf("LIQUIDACION NRO") > -1 Then
                    vMoneda = "SOL"
                    ' The branch is SALUD only when "SCTR SALUD" appears anywhere on the page;
                    ' otherwise it is PENSION.
                    vRamo = IIf(PaginaActual.IndexOf("SCTR SALUD") > -1, "SALUD", "PENSION")
                    posini = PaginaActual.IndexOf("N° CONTRATO:")
                    ' The contract number is the whole line after the one holding "N° CONTRATO:".
                    ' Adding 1 steps past the line feed.
                    posini = PaginaActual.IndexOf(vbLf, posini) + 1
                    posfin = PaginaActual.IndexOf(vbLf, posini)
                    vPoliza = PaginaActual.Substring(posini, posfin - posini).Trim()

                    posini = PaginaActual.IndexOf("PRIMA TOTAL:")
                    posini = fPaseEnter(PaginaActual, posini, 4)
                    posfin = PaginaActual.IndexOf(vbLf, posini)
                    vCliente = PaginaActual.Substring(posini, posfin - posini).Trim()

                    ' Adding 11 skips "VIGENCIA : "; the end date follows 14 characters after the
                    ' start date, as in the inclusion layout.
                    posini = PaginaActual.IndexOf("VIGENCIA : ") + 11
                    vFecIni = PaginaActual.Substring(posini, 10).Trim
                    posini = posini + 14
                    vFecFin = PaginaActual.Substring(posini, 10).Trim

                    ' Adding 18 skips "LIQUIDACION NRO : ", including its trailing space; the
                    ' number runs to the end of that line.
                    posini = PaginaActual.IndexOf("LIQUIDACION NRO : ") + 18
                    posfin = PaginaActual.IndexOf(vbLf, posini)
                    vLIQ = PaginaActual.Substring(posini, posfin - posini).Trim()
                    ' Only SALUD pages fill vPrimaTOTAL, taken from the line after "LIQUIDACION DE
                    ' PRIMA TOTAL:". PENSION pages keep whatever value vPrimaTOTAL had before this
                    ' block.
                    If vRamo = "SALUD" Then
                        posini = PosicionCadena(0, PaginaActual, "INGRESO DE SOLICITUD : ")
                        posfin = PaginaActual.IndexOf(vbLf, posini)
                        vPrima = PaginaActual.Substring(posini, posfin - posini).Trim()

                        posini = PaginaActual.IndexOf("LIQUIDACION DE PRIMA TOTAL:")
                        posini = PaginaActual.IndexOf(vbLf, posini) + 1
                        posfin = PaginaActual.IndexOf(vbLf, posini)
                        vPrimaTOTAL = PaginaActual.Substring(posini, posfin - posini).Trim()
                    Else
                        ' For pension, the premium is the line after "PRIMA TOTAL: "; the trailing
                        ' space in the label is part of the match.
                        posini = PaginaActual.IndexOf("PRIMA TOTAL: ")
                        posini = PaginaActual.IndexOf(vbLf, posini) + 1
                        posfin = PaginaActual.IndexOf(vbLf, posini)
                        vPrima = PaginaActual.Substring(posini, posfin - posini).Trim()

                    End If

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, IIf(vRamo = "PENSION", "SI", "NO"), vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExt, vRamo, xCia)
                End If
            Next
            pdfReader.Close()

        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Handles exclusion documents in a second layout and stops after the first page containing
    ''' "LIQUIDACION NRO", so each file adds at most one row to each matrix.
    ''' </summary>
    Public Sub RIMAC_SALUD_EXCLUSION_PDFCREATOR(vFilename As String, vTipodoc As String, xCia As String)
        Dim pdfReader As PdfReader = New PdfReader(vFilename)
        Dim n = pdfReader.NumberOfPages
        Dim PaginaActual As String
        Dim xFila As String = ""
        Dim vExt As String = System.IO.Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")

        Dim paginfodic As New Dictionary(Of String, String)
        paginfodic = pdfReader.Info
        Try
            For page = 1 To n
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                PaginaActual = PdfTextExtractor.GetTextFromPage(pdfReader, page, strategy)
                InicializaVariables()

                If PaginaActual.IndexOf("LIQUIDACION NRO") > -1 Then
                    vMoneda = "SOL"
                    vRamo = IIf(PaginaActual.IndexOf("SCTR SALUD") > -1, "SALUD", "PENSION")
                    If vRamo = "SALUD" Then

                        ' The SALUD layout reads the policy, client and start date from line
                        ' offsets 7, 6 and 4 after "Nº CONTRATO". Note that this label uses "Nº",
                        ' not the "N°" used in other methods.
                        vPoliza = fDevuelveLinea(PaginaActual, "Nº CONTRATO", 0, 7)
                        vCliente = fDevuelveLinea(PaginaActual, "Nº CONTRATO", 0, 6)
                        vFecIni = fDevuelveLinea(PaginaActual, "Nº CONTRATO", 0, 4)
                        xFila = fDevuelveLinea(PaginaActual, "( - )", 0, 1)
                        ' The end date is the first 10 characters of the line after "( - )", so
                        ' that line must be at least 10 characters long.
                        vFecFin = xFila.Substring(0, 10).Trim
                        vLIQ = KUTICHIY(0, posfin, PaginaActual, "LIQUIDACION NRO : ", " ")
                        vPrima = fDevuelveLinea(PaginaActual, "TASA :", 0, 2)
                        vPrimaTOTAL = KUTICHIY(0, posfin, PaginaActual, "( - ) ", " ")

                    Else
                        vPoliza = fDevuelveLinea(PaginaActual, "Nº CONTRATO", 0, 3)
                        vCliente = fDevuelveLinea(PaginaActual, "Nº CONTRATO", 0, 2)
                        vFecIni = KUTICHIY(0, posfin, PaginaActual, "Nº CONTRATO : ", " ")
                        ' As in the pension inclusion, the end date follows the start-date text,
                        ' so it depends on vFecIni being extracted on the line before.
                        vFecFin = KUTICHIY(0, posfin, PaginaActual, vFecIni & " ", " ")
                        vLIQ = KUTICHIY(0, posfin, PaginaActual, "LIQUIDACION NRO : ", " ")
                        ' Pension amounts run from their label to the end of the line (vbLf), not
                        ' to the next space, so amounts containing spaces are kept whole.
                        vPrima = KUTICHIY(0, posfin, PaginaActual, "PRIMA COMERCIAL   : ", vbLf)
                        vPrimaTOTAL = KUTICHIY(0, posfin, PaginaActual, "( - ) ", vbLf)

                    End If

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, IIf(vRamo = "PENSION", "SI", "NO"), vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExt, vRamo, xCia)
                    ' Leaves the page loop after the first matching page; later pages are never
                    ' read.
                    Exit For
                End If
            Next
            pdfReader.Close()

        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try


    End Sub

    ''' <summary>
    ''' Handles pension renewal and issuance documents. It adds one LlenaMatriz_SP row for each
    ''' matching page and, after all pages are read, a single LlenaMatriz_IA row. That row uses the
    ''' last policy found, the first liquidation number, and all liquidation numbers joined with
    ''' "/".
    ''' </summary>
    Public Sub RIMAC_SCTR_PENSION_RENOVACION_JASPER(vFilename As String, vTipodoc As String, xCia As String)
        Dim pdfReader As PdfReader = New PdfReader(vFilename)
        Dim n = pdfReader.NumberOfPages
        Dim PaginaActual As String
        Dim j As Integer = 0
        ' Declared once before the page loop, so after any page sets it to False it stays False
        ' for later pages.
        Dim sw As Boolean = True
        Dim CadenaLiquidacion As String = ""
        Dim xLiquidacion As String = ""
        Dim xColumnas As Integer = 0
        Dim vExt As String = System.IO.Path.GetExtension(vFilename)

        vExt = vExt.Replace(".", "").ToUpper
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")

        Dim paginfodic As New Dictionary(Of String, String)
        paginfodic = pdfReader.Info
        Try
            For page = 1 To n
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                PaginaActual = PdfTextExtractor.GetTextFromPage(pdfReader, page, strategy)
                InicializaVariables()
                ' Set after InicializaVariables so the per-page reset cannot change the branch;
                ' every row from this method is PENSION.
                vRamo = "PENSION"
                If PaginaActual.IndexOf("RENOVACION - LIQUIDACION") > -1 Or PaginaActual.IndexOf("EMISION - LIQUIDACION DE PRIMA") > -1 Then
                    vMoneda = "SOL"

                    ' Adding 2 skips "N°" at its first occurrence on the page; the policy is the
                    ' rest of that line.
                    posini = PaginaActual.IndexOf("N°") + 2  '"RIESGO N°
                    posfin = PaginaActual.IndexOf(vbLf, posini)
                    vPoliza = PaginaActual.Substring(posini, posfin - posini).Trim()
                    If PaginaActual.IndexOf("LIQUIDACION DE PRIMA N°") > -1 Then

                        ' The number of "SEDE" occurrences later decides how the premium is
                        ' located: exactly one uses a fixed line offset, any other count uses
                        ' other searches.
                        xColumnas = fContarPalabras(PaginaActual, "SEDE")
                        If PaginaActual.IndexOf("Vigencia *") > -1 Then
                            posini = PaginaActual.IndexOf("Vencimiento")
                            posini = PaginaActual.IndexOf(vbLf, posini) + 1
                            ' If the line after "Vencimiento" does not start with a date, the date
                            ' is taken from the following line instead.
                            If Not IsDate(PaginaActual.Substring(posini, 10).Trim) Then
                                posini = PaginaActual.IndexOf(vbLf, posini) + 1
                            End If
                        Else
                            posini = PaginaActual.IndexOf("PENSIÓN")
                            posini = fPaseEnter(PaginaActual, posini, 4)

                        End If

                        vFecIni = PaginaActual.Substring(posini, 10).Trim
                        posini = posini + 14
                        vFecFin = PaginaActual.Substring(posini, 10).Trim
                        'En 1 sola pagina
                        posini = PaginaActual.IndexOf("LIQUIDACION DE PRIMA N°") + 23
                        posfin = PaginaActual.IndexOf(vbLf, posini)

                        ' Scans from the start of the number up to the line feed and stops at the
                        ' first space. The liquidation number is therefore only the first word
                        ' after the label.
                        For j = posini To posfin
                            If PaginaActual.Substring(j, 1) = " " Then
                                posfin = j
                                sw = False
                                Exit For
                            End If
                        Next

                        vLIQ = PaginaActual.Substring(posini, posfin - posini).Trim

                        ' Both branches land on the start of the line after the liquidation line.
                        ' If no space was found, posfin is already that line's feed and +1 moves
                        ' past it; otherwise the next feed is searched from posini.
                        If sw = True Then
                            posini = posfin + 1
                        Else
                            posini = PaginaActual.IndexOf(vbLf, posini) + 1
                        End If
                        posfin = PaginaActual.IndexOf(vbLf, posini)
                        vCliente = PaginaActual.Substring(posini, posfin - posini).Trim()

                    Else
                        posini = PaginaActual.IndexOf("Moneda")
                        ' The start date begins 2 characters before the first "/" after "Moneda".
                        ' For example, in "05/03/2024" the slash is at relative index 2, so the
                        ' date starts at relative index 0.
                        posini = PaginaActual.IndexOf("/", posini) - 2
                        vFecIni = PaginaActual.Substring(posini, 10).Trim
                        posini = posini + 14
                        vFecFin = PaginaActual.Substring(posini, 10).Trim

                        posini = PaginaActual.IndexOf("Usuario :")
                        posini = PaginaActual.IndexOf(vbLf, posini) + 1
                        posfin = PaginaActual.IndexOf(vbLf, posini)
                        vLIQ = PaginaActual.Substring(posini, posfin - posini).Trim()
                        ' Two line feeds are skipped after the liquidation line, so the client is
                        ' read from the third line after "Usuario :".
                        posini = PaginaActual.IndexOf(vbLf, posini) + 1
                        posini = PaginaActual.IndexOf(vbLf, posini) + 1
                        posfin = PaginaActual.IndexOf(vbLf, posini)
                        vCliente = PaginaActual.Substring(posini, posfin - posini).Trim()

                    End If

                    If PaginaActual.IndexOf("LIQUIDACION DE PRIMA N°") > -1 Then
                        If xColumnas = 1 Then
                            vPrima = fDevuelveLinea(PaginaActual, "Prima Comercial Total", 0, 2)

                        Else
                            ' When this page's text lacks "Prima Comercial", the page text is
                            ' replaced by what ExtraeTXT_PDF returns for the file. The premium is
                            ' then read from there, and the emission-cost note is removed from it.
                            If PaginaActual.IndexOf("Prima Comercial") = -1 Then
                                PaginaActual = ExtraeTXT_PDF(vFilename, "")
                                vPrima = fDevuelveLinea(PaginaActual, "Prima Comercial Total", 0, 3)
                                vPrima = vPrima.Replace("(Incluye 3% gasto de emisión)", "").Trim
                            Else
                                vPrima = KUTICHIY(0, posfin, PaginaActual, "Prima Comercial ", " ")
                            End If

                        End If
                    Else
                        vPrima = fDevuelveLinea(PaginaActual, "Usuario :", 0, 4)
                    End If

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    ' Each matching page appends its liquidation number and a "/". For example,
                    ' pages yielding "123" and then "456" build "123/456/".
                    CadenaLiquidacion = CadenaLiquidacion & vLIQ & "/"
                    ' Holds the policy of the last matching page. It stays empty when no page
                    ' matched, and that blocks the LlenaMatriz_IA call after the loop.
                    xLiquidacion = vPoliza

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                End If

            Next
            pdfReader.Close()
            If xLiquidacion <> "" Then
                ' Drops the trailing "/"; "123/456/" becomes "123/456". The first number, "123",
                ' becomes vLIQ, while the full chain is passed as the fourth argument.
                CadenaLiquidacion = CadenaLiquidacion.Substring(0, CadenaLiquidacion.Length - 1)
                If CadenaLiquidacion.IndexOf("/") > -1 Then
                    posini = CadenaLiquidacion.IndexOf("/")
                    vLIQ = CadenaLiquidacion.Substring(0, posini)
                Else
                    vLIQ = CadenaLiquidacion
                End If

                ' Called once for the whole file, after the reader has been closed. vRamo still
                ' holds "PENSION" from the last page.
                LlenaMatriz_IA(xLiquidacion, vLIQ, "LIQ", CadenaLiquidacion, vFilename, vExt, vRamo, xCia)
            End If
        Catch ex As Exception
            pdfReader.Close()
            Throw

        End Try
    End Sub

End Module
