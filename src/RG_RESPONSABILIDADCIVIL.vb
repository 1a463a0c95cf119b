' Reads PDF documents with iTextSharp, extracts the text of each page, and pulls policy number,
' client, dates, currency, premium, insured sum and liquidation numbers out of it by searching for
' fixed labels. Each public routine handles one document layout. It opens a PdfReader, calls
' InicializaVariables, walks the pages in order while filling the module-level fields, and on
' reaching its trigger page passes those fields to the registration calls (LlenaMatriz_SP,
' LlenaMatriz_SP_de_Liquidacion, LlenaLiquidaciones, LlenaMatriz_IA) and stops. If the trigger
' page never appears, nothing is registered. Because every routine shares the same fields, one
' call must finish before another starts.
Imports Microsoft.VisualBasic
Imports System.IO
Imports iTextSharp.text.pdf
Imports iTextSharp.text.pdf.parser
Imports CapaNegocio

Module RG_RESPONSABILIDADCIVIL

    ''' <summary>
    ''' Document fields shared by every routine in the module. A routine fills them from several
    ''' pages and reads them back when it registers, so a value found on page 1 is still there when
    ''' page 3 triggers registration.
    ''' </summary>
    Dim vPoliza As String
    Dim vFecIni As String
    Dim vFecFin As String
    Dim vPFecIni As Date
    Dim vPFecFin As Date
    Dim vPrima As String
    Dim vPrimaTOTAL As String
    Dim vPPrima As Double
    Dim vSumaasegurada As String
    Dim vInteres As String
    Dim vLIQ As String
    Dim VPLIQ As String

    Dim vMoneda As String
    Dim vCliente As String
    Dim vRamo As String
    Dim vPFilename As String
    Dim vPExtension As String
    Dim vPTipoDoc As String
    Dim VObs As String
    Dim vTieneEmision As String
    Dim vVariasPaginas As String
    Dim VCia As String
    ''' <summary>
    ''' posini and posfin are passed to KUTICHIY as position arguments. Only InicializaVariables
    ''' resets them, to 1, so a lookup that passes posini gets whatever posini holds at that moment,
    ''' not a fresh value.
    ''' </summary>
    Dim posini As Integer
    Dim posfin As Integer
    ''' <summary>
    ''' Financing fields. No routine other than the liquidation-row routine assigns them after the
    ''' reset. Two other routines pass them unchanged to LlenaMatriz_SP, so those routines report no
    ''' financing.
    ''' </summary>
    Dim VFinanciado As String
    Dim Vinicial As String
    Dim Vncupon As String
    Dim Vimporteprimeraletra As String
    Dim Vfechavencimientoprimeraletra As String

    ''' <summary>
    ''' Branch text each routine copies into vRamo. InicializaVariables clears vRamo, so the copy
    ''' must come after that call or the registration calls receive an empty branch.
    ''' </summary>
    Dim constvRamo As String = "RESPONSABILIDAD CIVIL"
    Dim vFecFinXX As String = ""
    Dim vCaracter As String = ""
    ''' <summary>
    ''' Must run at the start of each routine. It blanks the extracted fields and restores the
    ''' financing defaults ("N", "0", "01/01/1900"), so a label missing from the current PDF reaches
    ''' the registration calls as empty or default text instead of a value from the previous
    ''' document.
    ''' </summary>
    Public Sub InicializaVariables()
        vPoliza = ""
        vRamo = ""
        vMoneda = ""
        vCliente = ""
        vTieneEmision = ""
        vLIQ = ""
        vPrima = ""
        vPrimaTOTAL = ""
        vSumaasegurada = ""
        vInteres = ""
        vFecIni = ""
        vFecFin = ""
        posini = 1
        posfin = 1
        vFecFinXX = ""
        vCaracter = ""

        'VA SEGÚN CONVENIO
        VObs = ""
        VFinanciado = "N"
        Vinicial = "0"
        Vncupon = "0"
        Vimporteprimeraletra = "0"
        Vfechavencimientoprimeraletra = "01/01/1900"

    End Sub
    ''' <summary>
    ''' The conditions page supplies the header fields and the number of instalments, and a later
    ''' payment-schedule page yields one liquidation row per instalment. The conditions page must
    ''' come before the schedule page or be the same page. Until it is read, score2 is 0 and the
    ''' schedule block is skipped.
    ''' </summary>
    Public Sub MAPFRE_RESPONSABILIDADCIVIL_RENOVACION(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)


        ' The reader is opened outside the Try, so a file that cannot be opened throws to the
        ' caller. Any error inside the Try closes the reader and is then rethrown to the caller,
        ' and nothing further is registered.
        Dim pdfReader As PdfReader = New PdfReader(vFilename)
        Dim numberOfPages As Int32 = pdfReader.NumberOfPages
        Dim currentPageText As String
        Dim LineaExtraidaText As String = ""
        Dim lineaX As String = ""
        Dim extension As String
        Dim prima() As String
        Dim prima1 As Integer
        Dim score2 As Integer = 0
        Dim score3 As Integer = 0
        Dim vSTR As String
        Dim py1() As String

        extension = System.IO.Path.GetExtension(vFilename)
        extension = extension.Replace(".", "").ToUpper()
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim informationDictionary As Dictionary(Of String, String) = New Dictionary(Of String, String)()
        informationDictionary = pdfReader.Info
        Try
            InicializaVariables()

            vRamo = constvRamo

            For page = 1 To numberOfPages
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                currentPageText = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, page, strategy)
                ' Both labels must be on the same page. The capital label has two spaces between
                ' its words, and a single-space version would not match.
                If fExistWord(currentPageText, "CAPITAL  SOCIAL") And fExistWord(currentPageText, "CONDICIONES PARTICULARES") Then
                    vPoliza = fDevuelveLinea(currentPageText, "Direccion:", 0, 2)
                    vCliente = fDevuelveLinea(currentPageText, "CONTRATANTE", 0, 3)
                    lineaX = fDevuelveLinea(currentPageText, "Direccion:", 0, 3)
                    ' The start date is the first ten characters of that line, with no IsDate
                    ' check here. Left returns the whole line when it is shorter than ten
                    ' characters.
                    vFecIni = Left(lineaX, 10)
                    ' Passes posini, which the lookups in this routine never reset.
                    vFecFin = KUTICHIY(posini, posfin, lineaX, "Hrs. ", " ")
                    ' Any "S/" anywhere on the page marks soles; otherwise dollars is assumed.
                    vMoneda = IIf(currentPageText.IndexOf("S/") > -1, "SOL", "DOL")
                    lineaX = KUTICHIY(posini, posfin, currentPageText, "Renovacion ", " ")
                    ' In this routine score2 holds the instalment count, not a position. If the
                    ' lookup returns "3", three schedule rows are read. A non-numeric or missing
                    ' value gives 0, and no rows are produced.
                    score2 = If(IsNumeric(lineaX), CInt(lineaX), 0)
                End If
                ' This can be true on the conditions page itself, because that block does not
                ' leave the loop.
                If fExistWord(currentPageText, "NRO. CUOTA") And fExistWord(currentPageText, "Es grato informarle") And score2 > 0 Then
                    For row = 1 To score2
                        ' Rows are read at a fixed offset from the "FECHA DE" label: row 1 reads
                        ' offset 6, row 2 offset 7, and row 3 offset 8. The instalment lines must
                        ' therefore follow the header with no gaps.
                        lineaX = fDevuelveLinea(currentPageText, "FECHA DE", 0, row + 5)
                        py1 = System.Text.RegularExpressions.Regex.Split(lineaX, " ")
                        ' Fields are split on single spaces: token 0 is the liquidation, token 2
                        ' the premium and token 4 the due date. A row with fewer than five tokens
                        ' throws. The Catch then closes the reader and rethrows, so later rows and the
                        ' summary calls are skipped, but rows already sent to LlenaLiquidaciones
                        ' stay sent.
                        Vfechavencimientoprimeraletra = py1(4)
                        ' Vncupon carries the 1-based instalment number as text. Each row is sent
                        ' with the same header fields and the financing flag "N".
                        Vncupon = row.ToString
                        vLIQ = py1(0)
                        vPrima = py1(2)
                        ' vPrimaTOTAL is only ever set to "" by the reset, so every registration
                        ' call in this module passes it empty.
                        LlenaLiquidaciones(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", Vncupon, "0", Vfechavencimientoprimeraletra, vSumaasegurada.Trim, VObs, "0", "0")
                    Next
                    ' After the loop, vPrima and vLIQ still hold the last row's values. The
                    ' summary call and LlenaMatriz_IA therefore get the last instalment's premium
                    ' and liquidation, and vPrima is repeated as the final argument.
                    LlenaMatriz_SP_de_Liquidacion(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", vSumaasegurada.Trim, VObs, "0", vPrima)
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extension, vRamo, xCia)
                    Exit For
                End If
            Next page
            pdfReader.Close()
        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Gathers fields from collection-notice, payment-agreement and capital pages, in any order,
    ''' but registers only on the first page containing the branch section label. Pages after that
    ''' page are never read, so fields found only there stay at their reset values.
    ''' </summary>
    Public Sub PACIFICO_RESPONSABILIDADCIVIL_RENOVACION(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)


        Dim pdfReader As PdfReader = New PdfReader(vFilename)
        Dim numberOfPages As Int32 = pdfReader.NumberOfPages
        Dim currentPageText As String
        Dim LineaExtraidaText As String = ""
        Dim extension As String
        Dim prima1 As Integer
        Dim prima() As String
        Dim score2 As Integer = 0
        Dim xlinea As Boolean = True
        Dim vMoneda1 As String
        Dim vSTR As String
        Dim py1() As String

        extension = System.IO.Path.GetExtension(vFilename)
        extension = extension.Replace(".", "").ToUpper()
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim informationDictionary As Dictionary(Of String, String) = New Dictionary(Of String, String)()
        informationDictionary = pdfReader.Info
        Try
            InicializaVariables()

            vRamo = constvRamo

            For page = 1 To numberOfPages
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                currentPageText = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, page, strategy)
                ' A collection-notice page supplies the liquidation, currency and client. A later
                ' notice page overwrites all three.
                If currentPageText.IndexOf("AVISO DE COBRANZA") > -1 Then
                    score2 = 0
                    ' score2 is set to 0 just before each lookup here, so every such lookup gets
                    ' the same starting argument.
                    vLIQ = KUTICHIY(score2, posfin, currentPageText, "AVISO DE COBRANZA N° ", vbLf)
                    ' Unlike the previous routine, soles are detected by "S/." with the trailing
                    ' dot.
                    vMoneda = IIf(currentPageText.IndexOf("S/.") > -1, "SOL", "DOL")
                    vCliente = fDevuelveLinea(currentPageText, "Póliza  ", 0, 8)
                End If
                ' xlinea lets only the first payment-agreement page count, so a later agreement
                ' page cannot overwrite the policy or dates.
                If currentPageText.IndexOf("CONVENIO  DE  PAGO  DE  PRIMAS") > -1 And xlinea = True Then
                    score2 = 0
                    vPoliza = KUTICHIY(score2, posfin, currentPageText, "Póliza N° ", vbLf)
                    ' The two date lookups both pass posini, which is not reset between them.
                    vFecIni = KUTICHIY(posini, posfin, currentPageText, "vigencia del ", " ")
                    vFecFin = KUTICHIY(posini, posfin, currentPageText, "al ", " ")
                    ' A date that fails IsDate becomes "01/01/1900", the same placeholder used for
                    ' the first-letter due date.
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    xlinea = False
                End If
                If currentPageText.IndexOf("CAPITAL SOCIAL SUSCRITO Y PAGADO") > -1 Then
                    vPrima = fDevuelveLinea(currentPageText, "CAPITAL SOCIAL SUSCRITO Y PAGADO", 0, 1)
                    ' Removes the label text that appears on the same extracted line, leaving only
                    ' the amount.
                    vPrima = vPrima.Replace("PRIMA COMERCIAL", "").Trim
                End If
                If currentPageText.IndexOf("SECCION: RESPONSABILIDAD CIVIL") > -1 Then
                    VObs = fDevuelveLinea(currentPageText, "ASEGURADO:", 0, 2)
                    vSumaasegurada = fDevuelveLinea(currentPageText, "AGREGADO POR VIGENCIA", 0, 2)
                    vSumaasegurada = vSumaasegurada.Replace("US$", "").Trim
                    ' This layout sends a single summary row with literal financing values and
                    ' does not call LlenaLiquidaciones.
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", vSumaasegurada.Trim, VObs, "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extension, vRamo, xCia)
                    Exit For
                End If

            Next page
            pdfReader.Close()
        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' Reads header fields from the page carrying the renewal marker, then registers on the first
    ''' page containing "Suma Asegurada". That can be the same page or a later one. If the sum page
    ''' comes first, registration happens with the reset values.
    ''' </summary>
    Public Sub POSITIVA_RESPONSABILIDADCIVIL_RENOVACION(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim pdfReader As PdfReader = New PdfReader(vFilename)
        Dim numberOfPages As Int32 = pdfReader.NumberOfPages
        Dim currentPageText As String
        Dim LineaExtraidaText As String = ""
        Dim extension As String
        Dim prima1 As Integer
        Dim prima() As String
        Dim score2 As Integer = 0
        Dim xlinea As Boolean = True
        Dim vMoneda1 As String
        Dim vSTR As String
        Dim py1() As String

        extension = System.IO.Path.GetExtension(vFilename)
        extension = extension.Replace(".", "").ToUpper()
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim informationDictionary As Dictionary(Of String, String) = New Dictionary(Of String, String)()
        informationDictionary = pdfReader.Info
        Try
            InicializaVariables()
            vRamo = constvRamo
            For page = 1 To numberOfPages
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                currentPageText = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, page, strategy)
                ' Appending a line feed and a fixed trailer guarantees text after the page's last
                ' line, so a label on that line still has a vbLf after its value for the lookups
                ' that end at vbLf.
                currentPageText = currentPageText & vbLf & "Fin de hoja"
                If currentPageText.IndexOf("ENDOSO DE RENOVACIÓN") > -1 Then
                    score2 = 0
                    vPoliza = KUTICHIY(score2, posfin, currentPageText, "Póliza N° ", vbLf)
                    score2 = 0
                    vLIQ = KUTICHIY(score2, posfin, currentPageText, "ENDOSO DE RENOVACIÓN Nº ", vbLf)
                    ' The default is reversed from the other routines: only "US$" marks dollars,
                    ' and anything else is taken as soles.
                    vMoneda = IIf(currentPageText.IndexOf("US$") > -1, "DOL", "SOL")
                    score2 = 0
                    vCliente = KUTICHIY(score2, posfin, currentPageText, "Razón Social: ", vbLf)
                    score2 = 0
                    ' The premium is found only after the dollar-labelled "Comercial US$ " text. A
                    ' sol document gives whatever the lookup returns on a miss.
                    vPrima = KUTICHIY(score2, posfin, currentPageText, "Comercial US$ ", vbLf)
                    score2 = 0
                    VObs = KUTICHIY(score2, posfin, currentPageText, "Ubicación de riesgo: ", vbLf)

                    ' Both date lookups pass posini. Values that fail IsDate are replaced with the
                    ' placeholder below.
                    vFecIni = KUTICHIY(posini, posfin, currentPageText, "Vigencia-Inicio: ", " ")
                    vFecFin = KUTICHIY(posini, posfin, currentPageText, "hrs Término: ", " ")
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                End If
                If currentPageText.IndexOf("Suma Asegurada") > -1 Then
                    score2 = 0
                    vSumaasegurada = KUTICHIY(score2, posfin, currentPageText, "Suma Asegurada : US$   ", vbLf)
                    ' The code treats "ERR" as the lookup's miss result and retries with the
                    ' declared-value label.
                    If vSumaasegurada = "ERR" Then
                        score2 = 0
                        vSumaasegurada = KUTICHIY(score2, posfin, currentPageText, "Valor Declarado ", vbLf)
                    End If
                    ' If the location lookup on the renewal page missed, it is tried again on the
                    ' current page, which may be a later one.
                    If VObs = "ERR" Then
                        score2 = 0
                        VObs = KUTICHIY(score2, posfin, currentPageText, "Ubicación de riesgo: ", vbLf)
                    End If
                    ' Registration happens here whether or not the renewal page was seen, and the
                    ' loop then stops.
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", vSumaasegurada.Trim, VObs, "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extension, vRamo, xCia)
                    Exit For
                End If
            Next page
            pdfReader.Close()
        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Reads the header fields on each page with the renewal marker. It registers from there only
    ''' when the insured sum is numeric, or else on any page containing the referential-sum label.
    ''' </summary>
    Public Sub POSITIVA_RESPONSABILIDADCIVIL_RENOVACION_HPEXTREAM(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim LineaExtraidaText As String = ""
        Dim pdfReader As PdfReader = New PdfReader(vFilename)
        Dim numberOfPages As Int32 = pdfReader.NumberOfPages
        Dim currentPageText As String
        Dim extension As String
        Dim prima1 As Integer

        extension = System.IO.Path.GetExtension(vFilename)
        extension = extension.Replace(".", "").ToUpper()
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim informationDictionary As Dictionary(Of String, String) = New Dictionary(Of String, String)()
        informationDictionary = pdfReader.Info
        Try
            InicializaVariables()
            ' vRamo is re-set on every page. Only the branch text is written, so repeating it has
            ' no other effect.
            For page = 1 To numberOfPages
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                currentPageText = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, page, strategy)
                vRamo = constvRamo
                ' score2 is declared without an initializer, and every lookup below sets it to 0
                ' first.
                Dim score2 As Integer
                If currentPageText.IndexOf("ENDOSO DE RENOVACIÓN") > -1 Then
                    score2 = 0
                    vCliente = KUTICHIY(score2, posfin, currentPageText, "Razón Social: ", vbLf)
                    score2 = 0
                    ' Unlike the previous routine, the dates pass score2 reset to 0 and are not
                    ' validated with IsDate.
                    vFecIni = KUTICHIY(score2, posfin, currentPageText, "Inicio: ", " ")
                    score2 = 0
                    vFecFin = KUTICHIY(score2, posfin, currentPageText, "Término: ", " ")
                    vMoneda = IIf(currentPageText.IndexOf("US$") > -1, "DOL", "SOL")
                    score2 = 0
                    vLIQ = KUTICHIY(score2, posfin, currentPageText, "DE RENOVACIÓN Nº ", vbLf)
                    score2 = 0
                    vPoliza = KUTICHIY(score2, posfin, currentPageText, "Póliza N° ", vbLf)
                    score2 = 0
                    vPrima = KUTICHIY(score2, posfin, currentPageText, "Prima Comercial ", vbLf)
                    vPrima = vPrima.Replace("US$", "")
                    vPrima = vPrima.Replace("S/", "")
                    score2 = 0
                    VObs = KUTICHIY(score2, posfin, currentPageText, "Ubicación de riesgo:", vbLf)

                    If currentPageText.IndexOf("Suma Asegurada :") > -1 Then
                        score2 = 0
                        ' Currency prefixes are stripped before the numeric test. Replace leaves
                        ' "ERR" unchanged, so the miss check below still works after stripping.
                        vSumaasegurada = KUTICHIY(score2, posfin, currentPageText, "Edificio ", vbLf)
                        vSumaasegurada = vSumaasegurada.Replace("US$", "")
                        vSumaasegurada = vSumaasegurada.Replace("S/", "")
                        If vSumaasegurada = "ERR" Then
                            score2 = 0
                            vSumaasegurada = KUTICHIY(score2, posfin, currentPageText, "Suma Asegurada : US$   ", vbLf).Trim
                        End If
                    End If
                    ' When the sum is not numeric, nothing is registered from this block. Control
                    ' falls through to the referential-sum check on the same page, and later pages
                    ' repeat the header lookups only if they also carry the renewal marker.
                    If IsNumeric(vSumaasegurada) = True Then
                        ' Passes "SI" plus the untouched financing defaults and vInteres, which is
                        ' "" after the reset.
                        LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra, vSumaasegurada, VObs, vInteres, "0")
                        LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extension, vRamo, xCia)
                        Exit For
                    End If
                End If

                ' This can fire on a page without the renewal marker, using fields from earlier
                ' pages or their reset values.
                If currentPageText.IndexOf("Suma asegurada referencial en dólares") > -1 Then
                    score2 = 0
                    vSumaasegurada = KUTICHIY(score2, posfin, currentPageText, "Suma asegurada referencial en dólares: US$ ", vbLf).Trim
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra, vSumaasegurada, VObs, vInteres, "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extension, vRamo, xCia)
                    Exit For

                End If

            Next page
            pdfReader.Close()
        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Detects one of two layouts on page 1 and records it in vCapturo. The later pages are then
    ''' handled by the matching branch, which registers on the first page containing "Según Convenio
    ''' de Pago".
    ''' </summary>
    Public Sub RIMAC_RESPONSABILIDADCIVIL_RENOVACION(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim LineaExtraidaText As String = ""
        Dim pdfReader As PdfReader = New PdfReader(vFilename)
        Dim numberOfPages As Int32 = pdfReader.NumberOfPages
        Dim currentPageText As String
        Dim extension As String
        Dim prima1 As Integer
        Dim vSTR As String = ""
        ' "1" is the default layout. It becomes "2" only when the "1201-" policy lookup on page 1
        ' returns "ERR".
        Dim vCapturo As String = "1"
        Dim py1() As String

        extension = System.IO.Path.GetExtension(vFilename)
        extension = extension.Replace(".", "").ToUpper()
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim informationDictionary As Dictionary(Of String, String) = New Dictionary(Of String, String)()
        informationDictionary = pdfReader.Info
        Try
            InicializaVariables()
            For page = 1 To numberOfPages
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                currentPageText = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, page, strategy)
                vRamo = constvRamo
                Dim score2 As Integer
                ' Header fields are read only from page 1. Later pages go straight to the layout
                ' branches.
                If page = 1 Then
                    score2 = 0
                    ' The layout-2 fallback uses a different prefix and ends at a line feed
                    ' instead of a space.
                    vPoliza = KUTICHIY(score2, posfin, currentPageText, "1201-", " ")
                    If vPoliza = "ERR" Then
                        vCapturo = "2"
                        score2 = 0
                        vPoliza = KUTICHIY(score2, posfin, currentPageText, "1402 - ", vbLf)
                        vCliente = fDevuelveLinea(currentPageText, "Trámite", 0, 1)
                        vSTR = fDevuelveLinea(currentPageText, "Moneda", 0, 1)
                        score2 = 0
                        ' The dates are searched only within the single line after "Moneda", not
                        ' the whole page.
                        vFecIni = KUTICHIY(score2, posfin, vSTR, "del  ", " ")
                        score2 = 0
                        vFecFin = KUTICHIY(score2, posfin, vSTR, "al ", " ")
                        vMoneda = IIf(currentPageText.IndexOf("US$") > -1, "DOL", "SOL")
                    Else
                        vCliente = fDevuelveLinea(currentPageText, "PRIMA COMERCIAL", 0, 1)
                        vSTR = fDevuelveLinea(currentPageText, "DIRECCIÓN DE COBRANZA", 0, 1)
                        ' The line after the cobranza label is split on single spaces, with the
                        ' start date at token 0 and the end date at token 2. A line "x y z" gives
                        ' start x and end z. Fewer than three tokens throws, the Catch closes the
                        ' reader, and the error is rethrown with nothing registered.
                        py1 = System.Text.RegularExpressions.Regex.Split(vSTR, " ")
                        vFecIni = py1(0)
                        vFecFin = py1(2)
                        vMoneda = IIf(currentPageText.IndexOf("US$") > -1, "DOL", "SOL")

                        ' In layout 1 the premium is the line after "I.G.V.". Layout 2 reads it
                        ' later, from the agreement page.
                        vPrima = fDevuelveLinea(currentPageText, "I.G.V.", 0, 1).Trim

                    End If
                End If
                ' These checks also run on page 1 right after the header, so a one-page document
                ' can register on page 1.
                If vCapturo = "1" Then
                    ' The empty check keeps the first page that yields a non-empty insured sum.
                    ' Later "Suma Asegurada" pages do not overwrite it.
                    If currentPageText.IndexOf("Suma Asegurada") > -1 And vSumaasegurada = "" Then
                        If currentPageText.IndexOf("LOCAL 001") > -1 Then
                            VObs = fDevuelveLinea(currentPageText, "LOCAL 001", 0, 1).Trim

                        Else
                            VObs = fDevuelveLinea(currentPageText, "Trámite N°", 0, 3).Trim
                        End If
                        ' Only layout 1 turns a missed location lookup into an empty string.
                        ' Layout 2 passes the raw result through.
                        VObs = IIf(VObs = "ERR", "", VObs)

                        vSumaasegurada = fDevuelveLinea(currentPageText, "RESPONSABILIDAD CIVIL", 0, 1).Trim


                    End If
                    ' This page is the registration trigger for layout 1, and the loop ends after
                    ' it.
                    If currentPageText.IndexOf("Según Convenio de Pago") > -1 Then
                        If currentPageText.IndexOf("1 LQ ") > -1 Then
                            score2 = 0
                            vLIQ = KUTICHIY(score2, posfin, currentPageText, "1 LQ ", " ")
                        Else
                            ' When there is no "1 LQ " label, up to 40 lines after the suspension
                            ' text are scanned for the first numeric line longer than eight
                            ' characters. If none qualifies, vLIQ stays "" from the reset.
                            For xfila = 1 To 40
                                vSTR = fDevuelveLinea(currentPageText, "automáticamente suspe", 0, xfila)
                                ' The length test uses the trimmed text, but vLIQ stores the
                                ' untrimmed line. For example, "12345678" is rejected (8
                                ' characters) and "123456789" is accepted.
                                If vSTR.Trim.Length > 8 And IsNumeric(vSTR) = True Then
                                    vLIQ = vSTR
                                    Exit For
                                End If
                            Next
                        End If
                        LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra, vSumaasegurada, VObs, vInteres, "0")
                        LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extension, vRamo, xCia)
                        Exit For
                    End If
                End If
                'CAPTURA 2
                If vCapturo = "2" Then
                    ' Same first-wins rule as layout 1, but the sum is read after the domiciliary
                    ' section label instead.
                    If currentPageText.IndexOf("Suma Asegurada") > -1 And vSumaasegurada = "" Then

                        If currentPageText.IndexOf("LOCAL 001") > -1 Then
                            VObs = fDevuelveLinea(currentPageText, "LOCAL 001", 0, 1).Trim

                        Else
                            VObs = fDevuelveLinea(currentPageText, "Trámite N°", 0, 3).Trim
                        End If
                        vSumaasegurada = fDevuelveLinea(currentPageText, "DOMICILIARIO Sección", 0, 1).Trim

                    End If
                    ' Registration trigger for layout 2. The liquidation search is the same as in
                    ' layout 1.
                    If currentPageText.IndexOf("Según Convenio de Pago") > -1 Then
                        If currentPageText.IndexOf("1 LQ ") > -1 Then
                            score2 = 0
                            vLIQ = KUTICHIY(score2, posfin, currentPageText, "1 LQ ", " ")
                        Else
                            For xfila = 1 To 40
                                vSTR = fDevuelveLinea(currentPageText, "automáticamente suspe", 0, xfila)
                                If vSTR.Trim.Length > 8 And IsNumeric(vSTR) = True Then
                                    vLIQ = vSTR
                                    Exit For
                                End If
                            Next
                        End If
                        score2 = 0
                        ' Layout 2 never set the premium on page 1, so it is read here from the
                        ' agreement page, after a label followed by a fixed run of spaces.
                        vPrima = KUTICHIY(score2, posfin, currentPageText, "Comercial             ", vbLf)
                        LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra, vSumaasegurada, VObs, vInteres, "0")
                        LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extension, vRamo, xCia)
                        Exit For
                    End If
                End If

            Next page
            pdfReader.Close()
        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Reads only page 1. The text after "1201-" up to the line feed is used as both the policy and
    ''' the liquidation number and sent with the caller's document type. A PDF with no pages
    ''' registers nothing.
    ''' </summary>
    Public Sub RIMAC_RESPONSABILIDADCIVIL_CG(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim pdfReader As PdfReader = New PdfReader(vFilename)
        Dim numberOfPages As Int32 = pdfReader.NumberOfPages
        Dim currentPageText As String
        Dim LineaExtraidaText As String = ""
        Dim extension As String
        Dim prima1 As Integer = 0

        extension = System.IO.Path.GetExtension(vFilename)
        extension = extension.Replace(".", "").ToUpper()
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim informationDictionary As Dictionary(Of String, String) = New Dictionary(Of String, String)()
        informationDictionary = pdfReader.Info
        Try
            InicializaVariables()

            For page = 1 To numberOfPages
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                currentPageText = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, page, strategy)
                vRamo = constvRamo

                If page = 1 Then
                    Dim score2 As Integer = 0
                    ' A fresh local score2 of 0 is passed, while posfin keeps its module-level
                    ' value.
                    vPoliza = KUTICHIY(score2, posfin, currentPageText, "1201-", vbLf)
                    vLIQ = vPoliza

                    ' The third argument is vTipodoc, not the "LIQ" literal the renewal routines
                    ' pass, and no LlenaMatriz_SP call is made.
                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, extension, vRamo, xCia)
                    Exit For
                End If

            Next page
            pdfReader.Close()
        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Same single-page flow as the previous routine, except the policy prefix has spaces around
    ''' the dash.
    ''' </summary>
    Public Sub RIMAC_RESPONSABILIDADCIVIL_CP(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim pdfReader As PdfReader = New PdfReader(vFilename)
        Dim numberOfPages As Int32 = pdfReader.NumberOfPages
        Dim currentPageText As String
        Dim LineaExtraidaText As String = ""
        Dim extension As String
        Dim prima1 As Integer = 0

        extension = System.IO.Path.GetExtension(vFilename)
        extension = extension.Replace(".", "").ToUpper()
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim informationDictionary As Dictionary(Of String, String) = New Dictionary(Of String, String)()
        informationDictionary = pdfReader.Info
        Try
            InicializaVariables()

            For page = 1 To numberOfPages
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                currentPageText = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, page, strategy)
                vRamo = constvRamo

                If page = 1 Then
                    Dim score2 As Integer = 0
                    ' If the spaced prefix is absent, whatever the lookup returns on a miss is
                    ' used as both policy and liquidation.
                    vPoliza = KUTICHIY(score2, posfin, currentPageText, "1201 - ", vbLf)
                    vLIQ = vPoliza

                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, extension, vRamo, xCia)
                    Exit For
                End If

            Next page
            pdfReader.Close()
        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Same single-page flow, but the policy number after "1201-" ends at the first space rather
    ''' than at the line feed.
    ''' </summary>
    Public Sub RIMAC_RESPONSABILIDADCIVIL_POLIZA(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim pdfReader As PdfReader = New PdfReader(vFilename)
        Dim numberOfPages As Int32 = pdfReader.NumberOfPages
        Dim currentPageText As String
        Dim LineaExtraidaText As String = ""
        Dim extension As String
        Dim prima1 As Integer = 0

        extension = System.IO.Path.GetExtension(vFilename)
        extension = extension.Replace(".", "").ToUpper()
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim informationDictionary As Dictionary(Of String, String) = New Dictionary(Of String, String)()
        informationDictionary = pdfReader.Info
        Try
            InicializaVariables()

            For page = 1 To numberOfPages
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                currentPageText = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, page, strategy)
                vRamo = constvRamo
                If page = 1 Then
                    Dim score2 As Integer = 0
                    vPoliza = KUTICHIY(score2, posfin, currentPageText, "1201-", " ")
                    vLIQ = vPoliza

                    ' Sends the caller's document type with the policy number duplicated as the
                    ' liquidation, and stops after page 1.
                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, extension, vRamo, xCia)
                    Exit For
                End If
            Next page
            pdfReader.Close()
        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try
    End Sub
End Module
