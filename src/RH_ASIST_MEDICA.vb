' Pulls policy, client, date, currency, premium and receipt data out of medical-assistance
' insurance PDFs and hands it to shared recording routines. Each public Sub takes a file path, a
' document type and a company code, and handles one document layout. Most of them open the file
' with iTextSharp, extract each page's text with SimpleTextExtractionStrategy, and look for fixed
' labels to decide which page holds the data. Values are kept in module-level fields that
' InicializaVariables resets first, then passed to LlenaMatriz_SP, LlenaMatriz_SP_de_Liquidacion
' or LlenaLiquidaciones for premium rows, and to LlenaMatriz_IA for the document index entry. The
' fields and the offsets posini and posfin are shared state, so one parse must finish before the
' next begins. Most Subs close the reader on both paths and rethrow any error.
Imports iTextSharp.text.pdf
Imports iTextSharp.text.pdf.parser

Imports System.IO
Imports System.Linq
Imports System.Reflection
Imports System.Text.RegularExpressions

''' <summary>
''' Every parser keeps its extracted values in these module-level fields rather than in locals. Each
''' Sub therefore depends on InicializaVariables running first. Two documents parsed at the same
''' time would overwrite each other's values.
''' </summary>
Module RH_ASIST_MEDICA

    ''' <summary>
    ''' Policy number and coverage dates stay as the extracted text. Most parsers replace a date
    ''' that IsDate rejects with 01/01/1900 before recording, but several record the dates
    ''' unchecked.
    ''' </summary>
    Dim vPoliza, vFecIni, vFecFin As String
    Dim vPFecIni, vPFecFin As Date
    ''' <summary>
    ''' Premium amounts as text. vPrimaTOTAL is assigned only by some of the exclusion parsers.
    ''' Everywhere else it reaches the recording routines as the empty string set by
    ''' InicializaVariables.
    ''' </summary>
    Dim vPrima, vPrimaTOTAL As String
    Dim vPPrima As Double
    ''' <summary>
    ''' vLIQ is the receipt or settlement number that also keys each index entry made through
    ''' LlenaMatriz_IA. Parsers set vMoneda only to 'SOL' or 'DOL', and it stays empty in parsers
    ''' that only index a document. vCliente is not among the fields InicializaVariables clears, so
    ''' a parser that never assigns it passes on whatever the previous parse left there.
    ''' </summary>
    Dim vSumaasegurada, vLIQ, VPLIQ, vMoneda, vCliente, vRamo, vPFilename, vPExtension, vPTipoDoc, vTieneEmision, vVariasPaginas, VCia As String
    ''' <summary>
    ''' Branch label copied into vRamo. InicializaVariables empties vRamo, so each parser must
    ''' assign this value after the reset, or the index entry is recorded with an empty branch.
    ''' </summary>
    Dim constvRamo As String = "ASISTENCIA MEDICA"
    Dim vFecFinXX As String = ""
    Dim vCaracter As String = ""
    ''' <summary>
    ''' Observation text passed through to the recording routines. The only assignment to it in this
    ''' module is the reset to an empty string.
    ''' </summary>
    Dim VObs As String
    ''' <summary>
    ''' Shared character offsets into the current page text. posfin is handed to every KUTICHIY
    ''' call, and several parsers copy it into posini to start a later search. A value left behind
    ''' by one search, or by a previous document, can therefore change where the next search begins.
    ''' </summary>
    Dim posini, posfin As Integer
    ''' <summary>
    ''' Instalment data passed with every premium row: VFinanciado is 'S' or 'N', Vinicial is the
    ''' initial amount, Vncupon is the coupon count or number, and the other two are the first
    ''' instalment's amount and due date. Their reset values are what gets recorded for a document
    ''' without a payment schedule.
    ''' </summary>
    Dim VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra As String

    ''' <summary>
    ''' Resets the per-document fields before a parse. The '0' in Vimporteprimeraletra also acts as
    ''' a sentinel: the schedule loops copy only the first row while it is still '0'. Without this
    ''' reset, a new document would keep the previous document's first instalment.
    ''' </summary>
    Sub InicializaVariables()
        vPoliza = ""
        vRamo = ""
        vMoneda = ""
        vTieneEmision = ""
        vLIQ = ""
        vPrima = ""
        vPrimaTOTAL = ""
        vSumaasegurada = ""
        vFecIni = ""
        vFecFin = ""
        ' Offsets start at 1, not 0. Parsers that pass posini to KUTICHIY before setting it
        ' themselves search from this value.
        posini = 1
        posfin = 1
        vFecFinXX = ""
        vCaracter = ""
        VObs = ""
        ' These defaults describe a single payment that is not financed. Parsers that find a
        ' payment schedule overwrite them.
        VFinanciado = "N"
        Vinicial = "0"
        Vncupon = "0"
        Vimporteprimeraletra = "0"
        ' 01/01/1900 is the placeholder date used throughout this module when no valid date is
        ' found.
        Vfechavencimientoprimeraletra = "01/01/1900"
    End Sub

    ' ///////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    ' ///////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    ' ///////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    ' ///////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    ' S E G U R O S    D E    S A L U D 

    '++++++++   <<<<<<<<  <<<<<<<<   MAPFRE >>>>>>>      >>>>>>>>   >>>>>>>>>
    Sub MAPFRE_ASIS_MEDICA_RENOVACION(vFilename As String, vTipodoc As String, xCia As String)
        ' The reader is opened outside the Try, so a missing or unreadable file throws to the
        ' caller.
        Dim objReader As New PdfReader(vFilename)
        ' The page count bounds the scan. The loop normally ends earlier, on the first page where
        ' the detail block is found and recorded.
        Dim i As Integer = objReader.NumberOfPages
        Dim currentText As String
        ' Turns true on the page that carries the payer block ('Señor (es):'). Only then are the
        ' collected values recorded, so header values read on page 1 carry forward to that page.
        Dim Vsw_Detalle As Boolean = False

        ' Holds the totals row that closes the receipt list. The receipt walk below compares each
        ' row against it to know where to stop.
        Dim vprima_total_con_iva As String = ""
        Dim vPrim_total_con_iva_y_Numero_cupon As String = ""
        ' Rows are split on single spaces, so column indexes count every space-separated token. A
        ' doubled space yields an empty token and shifts every later index by one.
        Dim vArray() As String
        ' Counts the receipt rows found before the totals row. The count becomes Vncupon.
        Dim vNumeroCupon As Integer = 0

        ' Set once, from page 1, and kept for all later pages: 'CARTA' when the renewal-letter
        ' title is present, otherwise 'SEGURO DE SALUD'.
        Dim vTipoArch As String = ""
        Dim extn As String
        ' Upper-case extension without the dot, for LlenaMatriz_IA. For example, 'c:\in\doc.pdf'
        ' gives '.pdf', then 'pdf', then 'PDF'.
        extn = Path.GetExtension(vFilename)
        extn = extn.Replace(".", "").ToUpper

        vVariasPaginas = IIf(objReader.NumberOfPages > 1, "SI", "NO")   '-- para la columna de el Archivo de EXCEL
        Dim InfoList As New Dictionary(Of String, String)
        InfoList = objReader.Info

        Try

            Call InicializaVariables()  '-- Aqui inicializamos las variables
            ' Assigned after the reset, because InicializaVariables empties vRamo.
            vRamo = constvRamo
            For PageNumber As Integer = 1 To i
                ' A new strategy for each page, so the extracted text holds only that page and not
                ' the text of earlier pages.
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                currentText = PdfTextExtractor.GetTextFromPage(objReader, PageNumber, strategy)

                If PageNumber = 1 Then
                    ' Only page 1 decides the layout. The title is matched exactly as written,
                    ' including its accented letter.
                    If currentText.IndexOf("CARTA DE RENOVACIÓN DE CONTRATO") > -1 Then
                        vTipoArch = "CARTA"
                    Else
                        vTipoArch = "SEGURO DE SALUD"
                    End If
                End If

                Select Case vTipoArch

                    Case "SEGURO DE SALUD"

                        If PageNumber = 1 Then
                            ' Page-1 header for the policy layout. Each call searches from offset
                            ' 0 with a label and an end delimiter: a line feed for the policy, the
                            ' name and the premium, and a space for the two dates.
                            vPoliza = KUTICHIY(0, posfin, currentText, "PÓLIZA Nº ", vbLf)
                            vCliente = KUTICHIY(0, posfin, currentText, "Nombre ", vbLf)
                            vFecIni = KUTICHIY(0, posfin, currentText, "VIGENCIA DESDE ", " ")
                            vFecFin = KUTICHIY(0, posfin, currentText, "VIGENCIA HASTA ", " ")
                            ' Any 'S/' anywhere on the page makes the currency 'SOL'. A page
                            ' without that marker is recorded as 'DOL'.
                            vMoneda = IIf(currentText.IndexOf("S/") > -1, "SOL", "DOL")
                            ' The premium is looked up with the 'I.G.V. ' label, not with a
                            ' premium label.
                            vPrima = KUTICHIY(0, posfin, currentText, "I.G.V. ", vbLf)

                        End If

                        ' The payer block marks the detail page. In a one-page document this can
                        ' be page 1, right after the header lookups above.
                        If currentText.IndexOf("Señor (es):") > -1 Then
                            Vsw_Detalle = True
                            ' A detail page in this layout is always recorded as financed.
                            VFinanciado = "S"

                            ' Finds the totals header. Two steps of fPaseEnter then reach the
                            ' totals row, whose text runs up to the next line feed.
                            posini = PosicionCadena(0, currentText, "I.G.V TOTAL")

                            posini = fPaseEnter(currentText, posini, 2)
                            ' If no line feed follows posini, IndexOf returns -1 and Substring
                            ' throws. The Catch closes the reader and passes that error on.
                            posfin = currentText.IndexOf(vbLf, posini)
                            vprima_total_con_iva = currentText.Substring(posini, posfin - posini).Trim
                            ' The first receipt row is taken one step of fPaseEnter past the
                            ' 'RECIBO' header.
                            posini = PosicionCadena(0, currentText, "RECIBO")
                            posini = fPaseEnter(currentText, posini, 1)
                            posfin = currentText.IndexOf(vbLf, posini)
                            vPrim_total_con_iva_y_Numero_cupon = currentText.Substring(posini, posfin - posini).Trim
                            ' Walks the receipt rows until a row equals the totals row. Each row
                            ' passed counts as one coupon: three receipt rows before the totals
                            ' row leave vNumeroCupon at 3. If no row ever matches, the walk runs
                            ' until the line-feed search fails and Substring throws.
                            While vprima_total_con_iva <> vPrim_total_con_iva_y_Numero_cupon
                                vNumeroCupon = vNumeroCupon + 1
                                ' Only the first receipt row is split, guarded by the '0'
                                ' sentinel. Token 0 becomes vLIQ, token 2 the first amount and
                                ' token 4 the first due date. For example, a row 'A B C D E' gives
                                ' vLIQ 'A', amount 'C' and date 'E'. A row with fewer than five
                                ' tokens throws on the index.
                                If Vimporteprimeraletra = "0" Then
                                    vArray = Regex.Split(vPrim_total_con_iva_y_Numero_cupon, " ")
                                    vLIQ = vArray(0)
                                    Vimporteprimeraletra = vArray(2)
                                    Vfechavencimientoprimeraletra = vArray(4)
                                End If

                                ' Advances one line for the next comparison, reusing posini so the
                                ' walk moves forward through the page.
                                posini = fPaseEnter(currentText, posini, 1)
                                posfin = currentText.IndexOf(vbLf, posini)
                                vPrim_total_con_iva_y_Numero_cupon = currentText.Substring(posini, posfin - posini).Trim

                            End While
                            ' The initial amount is the first receipt's amount, and the coupon
                            ' count is stored as text.
                            Vinicial = Vimporteprimeraletra
                            Vncupon = CStr(vNumeroCupon).Trim

                        End If

                    ' Renewal-letter layout. Page 1 gives the policy, the dates and the currency
                    ' but no premium, and the client comes from the payer block on the detail
                    ' page.
                    Case "CARTA"
                        If PageNumber = 1 Then
                            vPoliza = KUTICHIY(0, posfin, currentText, "PÓLIZA Nº ", vbLf)
                            vFecIni = KUTICHIY(0, posfin, currentText, "VIGENCIA DESDE ", " ")
                            vFecFin = KUTICHIY(0, posfin, currentText, "VIGENCIA HASTA ", " ")
                            vMoneda = IIf(currentText.IndexOf("S/") > -1, "SOL", "DOL")
                        End If

                        If currentText.IndexOf("Señor (es):") > -1 Then
                            Vsw_Detalle = True
                            ' The client is the line fDevuelveLinea returns for index 1 after the
                            ' payer label.
                            vCliente = fDevuelveLinea(currentText, "Señor (es):", 0, 1)

                            For vV = 1 To 15
                                vPrim_total_con_iva_y_Numero_cupon = fDevuelveLinea(currentText, "RECIBO", 0, vV)
                                vArray = Regex.Split(vPrim_total_con_iva_y_Numero_cupon, " ")

                                If vArray.Count = 1 Then
                                    Exit For
                                Else
                                    ' Same column layout as the policy branch: token 0 is the
                                    ' receipt, token 2 the amount and token 4 the due date. A row
                                    ' of two to four tokens throws on the index.
                                    Vfechavencimientoprimeraletra = vArray(4)
                                    Vncupon = vV.ToString
                                    vLIQ = vArray(0)
                                    vPrima = vArray(2)
                                    ' Each row is recorded with the dates still as extracted. The
                                    ' 01/01/1900 substitution runs only after this loop, when
                                    ' Vsw_Detalle is checked.
                                    Call LlenaLiquidaciones(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", Vncupon, "0", Vfechavencimientoprimeraletra, vSumaasegurada.Trim, VObs, "0", "0")

                                End If
                            Next
                        End If


                End Select

                ' Recording happens once, on the first page where the detail was found, and then
                ' the page loop ends. Dates that IsDate rejects are replaced first.
                If Vsw_Detalle Then
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    Vfechavencimientoprimeraletra = IIf(IsDate(Vfechavencimientoprimeraletra), Vfechavencimientoprimeraletra, "01/01/1900")

                    Select Case vTipoArch

                        Case "SEGURO DE SALUD"
                            ' Policy layout: a single premium row that carries the instalment
                            ' fields gathered from the receipt walk.
                            Call LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra,
                                           "0", "", "0", "0")
                        Case "CARTA"
                            ' Letter layout: a summary row with literal non-financed instalment
                            ' values. Its last argument repeats vPrima, which by now holds the
                            ' amount of the last receipt row recorded, or stays empty if no row
                            ' was found.
                            Call LlenaMatriz_SP_de_Liquidacion(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia,
                                           "N", "0", "0", "0", "01/01/1900", vSumaasegurada.Trim, VObs, "0", vPrima)
                    End Select

                    ' The index entry always uses type 'LIQ', whatever vTipodoc says, and is keyed
                    ' by the policy and vLIQ. For a letter, vLIQ is the last receipt row's number.
                    Call LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extn, vRamo, xCia)

                    Exit For
                End If

            Next
            ' The reader is closed here on success and in the Catch on failure. There is no
            ' Finally block, so both closes are needed.
            objReader.Close()

        Catch ex As Exception
            objReader.Close()
            ' Rethrowing without an argument keeps the original stack trace for the caller.
            Throw
        End Try

    End Sub


    ''' <summary>
    ''' Follows the renewal parser above it step for step, with the same page markers, labels and
    ''' column positions. A layout change made in one of the two is not picked up by the other.
    ''' </summary>
    Sub MAPFRE_ASIS_MEDICA_RENOVACION_OpenText(vFilename As String, vTipodoc As String, xCia As String)
        Dim objReader As New PdfReader(vFilename)
        Dim i As Integer = objReader.NumberOfPages
        Dim currentText As String
        Dim Vsw_Detalle As Boolean = False

        Dim vprima_total_con_iva As String = ""
        Dim vPrim_total_con_iva_y_Numero_cupon As String = ""
        Dim vArray() As String
        Dim vNumeroCupon As Integer = 0

        Dim vTipoArch As String = ""
        Dim extn As String
        extn = Path.GetExtension(vFilename)
        extn = extn.Replace(".", "").ToUpper

        vVariasPaginas = IIf(objReader.NumberOfPages > 1, "SI", "NO")   '-- para la columna de el Archivo de EXCEL
        Dim InfoList As New Dictionary(Of String, String)
        InfoList = objReader.Info

        Try

            Call InicializaVariables()  '-- Aqui inicializamos las variables
            vRamo = constvRamo
            For PageNumber As Integer = 1 To i
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                currentText = PdfTextExtractor.GetTextFromPage(objReader, PageNumber, strategy)

                If PageNumber = 1 Then
                    If currentText.IndexOf("CARTA DE RENOVACIÓN DE CONTRATO") > -1 Then
                        vTipoArch = "CARTA"
                    Else
                        vTipoArch = "SEGURO DE SALUD"
                    End If
                End If

                ' Branching on the layout chosen from page 1 works the same as above: the policy
                ' layout runs the receipt walk, and the letter layout records each receipt row
                ' directly.
                Select Case vTipoArch

                    Case "SEGURO DE SALUD"

                        If PageNumber = 1 Then
                            vPoliza = KUTICHIY(0, posfin, currentText, "PÓLIZA Nº ", vbLf)
                            vCliente = KUTICHIY(0, posfin, currentText, "Nombre ", vbLf)
                            vFecIni = KUTICHIY(0, posfin, currentText, "VIGENCIA DESDE ", " ")
                            vFecFin = KUTICHIY(0, posfin, currentText, "VIGENCIA HASTA ", " ")
                            vMoneda = IIf(currentText.IndexOf("S/") > -1, "SOL", "DOL")
                            vPrima = KUTICHIY(0, posfin, currentText, "I.G.V. ", vbLf)

                        End If

                        If currentText.IndexOf("Señor (es):") > -1 Then
                            Vsw_Detalle = True
                            VFinanciado = "S"

                            posini = PosicionCadena(0, currentText, "I.G.V TOTAL")

                            posini = fPaseEnter(currentText, posini, 2)
                            posfin = currentText.IndexOf(vbLf, posini)
                            vprima_total_con_iva = currentText.Substring(posini, posfin - posini).Trim
                            posini = PosicionCadena(0, currentText, "RECIBO")
                            posini = fPaseEnter(currentText, posini, 1)
                            posfin = currentText.IndexOf(vbLf, posini)
                            vPrim_total_con_iva_y_Numero_cupon = currentText.Substring(posini, posfin - posini).Trim
                            ' The receipt walk stops only on a row equal to the totals row, and
                            ' counts every row before it as a coupon.
                            While vprima_total_con_iva <> vPrim_total_con_iva_y_Numero_cupon
                                vNumeroCupon = vNumeroCupon + 1
                                If Vimporteprimeraletra = "0" Then
                                    vArray = Regex.Split(vPrim_total_con_iva_y_Numero_cupon, " ")
                                    vLIQ = vArray(0)
                                    Vimporteprimeraletra = vArray(2)
                                    Vfechavencimientoprimeraletra = vArray(4)
                                End If

                                posini = fPaseEnter(currentText, posini, 1)
                                posfin = currentText.IndexOf(vbLf, posini)
                                vPrim_total_con_iva_y_Numero_cupon = currentText.Substring(posini, posfin - posini).Trim

                            End While
                            Vinicial = Vimporteprimeraletra
                            Vncupon = CStr(vNumeroCupon).Trim

                        End If

                    Case "CARTA"
                        If PageNumber = 1 Then
                            vPoliza = KUTICHIY(0, posfin, currentText, "PÓLIZA Nº ", vbLf)
                            vFecIni = KUTICHIY(0, posfin, currentText, "VIGENCIA DESDE ", " ")
                            vFecFin = KUTICHIY(0, posfin, currentText, "VIGENCIA HASTA ", " ")
                            vMoneda = IIf(currentText.IndexOf("S/") > -1, "SOL", "DOL")
                        End If

                        If currentText.IndexOf("Señor (es):") > -1 Then
                            Vsw_Detalle = True
                            vCliente = fDevuelveLinea(currentText, "Señor (es):", 0, 1)

                            For vV = 1 To 15
                                vPrim_total_con_iva_y_Numero_cupon = fDevuelveLinea(currentText, "RECIBO", 0, vV)
                                vArray = Regex.Split(vPrim_total_con_iva_y_Numero_cupon, " ")

                                ' A single-token row ends the letter's receipt list, and the cap
                                ' is 15 rows.
                                If vArray.Count = 1 Then
                                    Exit For
                                Else
                                    Vfechavencimientoprimeraletra = vArray(4)
                                    Vncupon = vV.ToString
                                    vLIQ = vArray(0)
                                    vPrima = vArray(2)
                                    Call LlenaLiquidaciones(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", Vncupon, "0", Vfechavencimientoprimeraletra, vSumaasegurada.Trim, VObs, "0", "0")

                                End If
                            Next
                        End If


                End Select

                ' Records once on the first detail page, with the same date substitution and 'LIQ'
                ' index entry as the parser above.
                If Vsw_Detalle Then
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    Vfechavencimientoprimeraletra = IIf(IsDate(Vfechavencimientoprimeraletra), Vfechavencimientoprimeraletra, "01/01/1900")

                    Select Case vTipoArch

                        Case "SEGURO DE SALUD"
                            Call LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra,
                                           "0", "", "0", "0")
                        Case "CARTA"
                            Call LlenaMatriz_SP_de_Liquidacion(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia,
                                           "N", "0", "0", "0", "01/01/1900", vSumaasegurada.Trim, VObs, "0", vPrima)
                    End Select

                    Call LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extn, vRamo, xCia)

                    Exit For
                End If

            Next
            objReader.Close()

        Catch ex As Exception
            objReader.Close()
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Handles exclusion documents with the same page detection, labels, receipt walk and recording
    ''' calls as the two renewal parsers above, including the check for the renewal-letter title on
    ''' page 1.
    ''' </summary>
    Sub MAPFRE_ASIS_MEDICA_EXCLUSION_OpenText(vFilename As String, vTipodoc As String, xCia As String)
        Dim objReader As New PdfReader(vFilename)
        Dim i As Integer = objReader.NumberOfPages
        Dim currentText As String
        Dim Vsw_Detalle As Boolean = False

        Dim vprima_total_con_iva As String = ""
        Dim vPrim_total_con_iva_y_Numero_cupon As String = ""
        Dim vArray() As String
        Dim vNumeroCupon As Integer = 0

        Dim vTipoArch As String = ""
        Dim extn As String
        extn = Path.GetExtension(vFilename)
        extn = extn.Replace(".", "").ToUpper

        vVariasPaginas = IIf(objReader.NumberOfPages > 1, "SI", "NO")   '-- para la columna de el Archivo de EXCEL
        Dim InfoList As New Dictionary(Of String, String)
        InfoList = objReader.Info

        Try

            Call InicializaVariables()  '-- Aqui inicializamos las variables
            vRamo = constvRamo
            For PageNumber As Integer = 1 To i
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                currentText = PdfTextExtractor.GetTextFromPage(objReader, PageNumber, strategy)

                ' The layout is decided from page 1 alone and is reused for every later page.
                If PageNumber = 1 Then
                    If currentText.IndexOf("CARTA DE RENOVACIÓN DE CONTRATO") > -1 Then
                        vTipoArch = "CARTA"
                    Else
                        vTipoArch = "SEGURO DE SALUD"
                    End If
                End If

                Select Case vTipoArch

                    Case "SEGURO DE SALUD"

                        If PageNumber = 1 Then
                            vPoliza = KUTICHIY(0, posfin, currentText, "PÓLIZA Nº ", vbLf)
                            vCliente = KUTICHIY(0, posfin, currentText, "Nombre ", vbLf)
                            vFecIni = KUTICHIY(0, posfin, currentText, "VIGENCIA DESDE ", " ")
                            vFecFin = KUTICHIY(0, posfin, currentText, "VIGENCIA HASTA ", " ")
                            vMoneda = IIf(currentText.IndexOf("S/") > -1, "SOL", "DOL")
                            vPrima = KUTICHIY(0, posfin, currentText, "I.G.V. ", vbLf)

                        End If

                        If currentText.IndexOf("Señor (es):") > -1 Then
                            Vsw_Detalle = True
                            VFinanciado = "S"

                            posini = PosicionCadena(0, currentText, "I.G.V TOTAL")

                            posini = fPaseEnter(currentText, posini, 2)
                            posfin = currentText.IndexOf(vbLf, posini)
                            vprima_total_con_iva = currentText.Substring(posini, posfin - posini).Trim
                            posini = PosicionCadena(0, currentText, "RECIBO")
                            posini = fPaseEnter(currentText, posini, 1)
                            posfin = currentText.IndexOf(vbLf, posini)
                            vPrim_total_con_iva_y_Numero_cupon = currentText.Substring(posini, posfin - posini).Trim
                            ' Counts receipt rows until the totals row, copying the first row's
                            ' columns 0, 2 and 4 while the sentinel is still '0'.
                            While vprima_total_con_iva <> vPrim_total_con_iva_y_Numero_cupon
                                vNumeroCupon = vNumeroCupon + 1
                                If Vimporteprimeraletra = "0" Then
                                    vArray = Regex.Split(vPrim_total_con_iva_y_Numero_cupon, " ")
                                    vLIQ = vArray(0)
                                    Vimporteprimeraletra = vArray(2)
                                    Vfechavencimientoprimeraletra = vArray(4)
                                End If

                                posini = fPaseEnter(currentText, posini, 1)
                                posfin = currentText.IndexOf(vbLf, posini)
                                vPrim_total_con_iva_y_Numero_cupon = currentText.Substring(posini, posfin - posini).Trim

                            End While
                            Vinicial = Vimporteprimeraletra
                            Vncupon = CStr(vNumeroCupon).Trim

                        End If

                    Case "CARTA"
                        If PageNumber = 1 Then
                            vPoliza = KUTICHIY(0, posfin, currentText, "PÓLIZA Nº ", vbLf)
                            vFecIni = KUTICHIY(0, posfin, currentText, "VIGENCIA DESDE ", " ")
                            vFecFin = KUTICHIY(0, posfin, currentText, "VIGENCIA HASTA ", " ")
                            vMoneda = IIf(currentText.IndexOf("S/") > -1, "SOL", "DOL")
                        End If

                        If currentText.IndexOf("Señor (es):") > -1 Then
                            Vsw_Detalle = True
                            vCliente = fDevuelveLinea(currentText, "Señor (es):", 0, 1)

                            For vV = 1 To 15
                                vPrim_total_con_iva_y_Numero_cupon = fDevuelveLinea(currentText, "RECIBO", 0, vV)
                                vArray = Regex.Split(vPrim_total_con_iva_y_Numero_cupon, " ")

                                ' A single-token line under 'RECIBO' ends the list, and up to 15
                                ' rows are recorded one by one.
                                If vArray.Count = 1 Then
                                    Exit For
                                Else
                                    Vfechavencimientoprimeraletra = vArray(4)
                                    Vncupon = vV.ToString
                                    vLIQ = vArray(0)
                                    vPrima = vArray(2)
                                    Call LlenaLiquidaciones(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", Vncupon, "0", Vfechavencimientoprimeraletra, vSumaasegurada.Trim, VObs, "0", "0")

                                End If
                            Next
                        End If


                End Select

                ' Records on the first page where the payer block appeared, then stops scanning.
                If Vsw_Detalle Then
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    Vfechavencimientoprimeraletra = IIf(IsDate(Vfechavencimientoprimeraletra), Vfechavencimientoprimeraletra, "01/01/1900")

                    Select Case vTipoArch

                        Case "SEGURO DE SALUD"
                            Call LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra,
                                           "0", "", "0", "0")
                        Case "CARTA"
                            Call LlenaMatriz_SP_de_Liquidacion(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia,
                                           "N", "0", "0", "0", "01/01/1900", vSumaasegurada.Trim, VObs, "0", vPrima)
                    End Select

                    Call LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extn, vRamo, xCia)

                    Exit For
                End If

            Next
            objReader.Close()

        Catch ex As Exception
            objReader.Close()
            Throw
        End Try


    End Sub

    ''' <summary>
    ''' Indexes a conditions document only. The first page containing 'CONDICIONES PARTICULARES'
    ''' supplies the policy, which also serves as vLIQ, and the entry is recorded under vTipodoc
    ''' rather than 'LIQ'. A document without that heading records nothing.
    ''' </summary>
    Sub MAPFRE_ASIS_MEDICA_CONDICION(vFilename As String, vTipodoc As String, xCia As String)
        Dim objReader As New PdfReader(vFilename)
        Dim i As Integer = objReader.NumberOfPages
        Dim currentText As String

        Dim extn As String
        extn = Path.GetExtension(vFilename)
        extn = extn.Replace(".", "").ToUpper

        vVariasPaginas = IIf(objReader.NumberOfPages > 1, "SI", "NO")   '-- para la columna de el Archivo de EXCEL
        Dim InfoList As New Dictionary(Of String, String)
        InfoList = objReader.Info

        Try

            Call InicializaVariables()

            For PageNumber As Integer = 1 To i
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                currentText = PdfTextExtractor.GetTextFromPage(objReader, PageNumber, strategy)
                ' Assigned on every page, but the value never changes. The recording call just
                ' needs it set after the reset.
                vRamo = constvRamo

                If currentText.IndexOf("CONDICIONES PARTICULARES") > -1 Then
                    ' The label begins after the accented letter of the word, so only 'LIZA Nº '
                    ' has to appear in the extracted text.
                    vPoliza = KUTICHIY(0, posfin, currentText, "LIZA Nº ", vbLf)
                    vLIQ = vPoliza

                    ' Policy and vLIQ are the same value here, so the index entry is keyed by the
                    ' policy number twice.
                    Call LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, extn, vRamo, xCia)
                    Exit For
                End If
            Next
            ' Reached whether or not the heading was found. A document without it closes cleanly
            ' with nothing recorded.
            objReader.Close()

        Catch ex As Exception
            objReader.Close()
            Throw
        End Try


    End Sub

    '+++++++   <<<<<<<>>>>>>    PACIFICO        <<<<<<>>>>>

    Sub PACIFICO_ASIS_MEDICA_RENOVACION(vFilename As String, vTipodoc As String, xCia As String)
        ' Reads a renewal that carries a payment agreement. The client comes from page 1. The page
        ' mentioning 'convenio de pago de primas' gives the policy, the dates and either a single
        ' cash payment or a coupon schedule. Each payment becomes its own premium row, followed by
        ' one 'LIQ' index entry.
        Dim objReader As New PdfReader(vFilename)
        Dim i As Integer = objReader.NumberOfPages
        Dim currentText As String
        Dim Vsw_Detalle As Boolean = False
        Dim xPrima As String = ""
        Dim vArray() As String
        Dim vDetalle As String = ""
        ' Starts at 1 because the first schedule line is read before the counting loop runs.
        Dim vCantidad_Cupones As Integer = 1
        Dim extn As String
        extn = Path.GetExtension(vFilename)
        extn = extn.Replace(".", "").ToUpper

        vVariasPaginas = IIf(objReader.NumberOfPages > 1, "SI", "NO")   '-- para la columna de el Archivo de EXCEL
        Dim InfoList As New Dictionary(Of String, String)
        InfoList = objReader.Info

        Try

            Call InicializaVariables()
            vRamo = constvRamo
            For PageNumber As Integer = 1 To i
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                currentText = PdfTextExtractor.GetTextFromPage(objReader, PageNumber, strategy)

                If PageNumber = 1 Then
                    ' The client is the line fDevuelveLinea returns for index 1 after 'Señor(a)'
                    ' on page 1.
                    vCliente = fDevuelveLinea(currentText, "Señor(a)", 0, 1)

                End If

                If currentText.IndexOf("convenio de pago de primas") > -1 Then

                    ' A synthetic 'EMPIEZA' line is placed in front of the page text. Asking
                    ' fDevuelveLinea for line n after that label then addresses the page's lines
                    ' counted from its very top.
                    currentText = "EMPIEZA" & vbLf & currentText
                    vPoliza = KUTICHIY(0, posfin, currentText, "Póliza N° ", vbLf)
                    ' The end date is searched from posini, which is set to posfin right after the
                    ' start-date lookup. The 'al ' label is therefore looked for from that point
                    ' rather than from the top of the page.
                    vFecIni = KUTICHIY(0, posfin, currentText, "vigencia del ", " ")
                    posini = posfin
                    vFecFin = KUTICHIY(posini, posfin, currentText, "al ", " ")
                    vMoneda = IIf(currentText.IndexOf("S/") > -1, "SOL", "DOL")

                    ' Either cash-payment phrase means a single payment. Its data sits on the
                    ' page's first line as four space-separated tokens.
                    If currentText.IndexOf("Contado Sin Cupon") > -1 Or currentText.IndexOf("Al Contado Cuota") > -1 Then
                        VFinanciado = "N"
                        xPrima = fDevuelveLinea(currentText, "EMPIEZA", 0, 1)

                        ' Token 0 is the due date, token 1 goes through fDevuelveNroCupon for the
                        ' coupon number, token 2 is vLIQ and token 3 is the premium. For example,
                        ' 'A B C D' gives date 'A', vLIQ 'C' and premium 'D'. A line with fewer
                        ' than four tokens throws.
                        vArray = Regex.Split(xPrima, " ")
                        Vfechavencimientoprimeraletra = vArray(0)
                        Vncupon = fDevuelveNroCupon(vArray(1))
                        vLIQ = vArray(2)
                        vPrima = vArray(3)
                        Call LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra, "0", "", "0", "0")

                    Else
                        ' Financed layout. Each column of the schedule is printed as its own block
                        ' of lines rather than as one row per coupon.
                        VFinanciado = "S"
                        xPrima = fDevuelveLinea(currentText, "EMPIEZA", 0, 1)


                        While Len(xPrima) = 10
                            vCantidad_Cupones = vCantidad_Cupones + 1
                            xPrima = fDevuelveLinea(currentText, "EMPIEZA", 0, vCantidad_Cupones)
                        End While
                        vCantidad_Cupones = vCantidad_Cupones - 1

                        For vV = 1 To vCantidad_Cupones
                            Vfechavencimientoprimeraletra = fDevuelveLinea(currentText, "EMPIEZA", 0, vV)
                            xPrima = fDevuelveLinea(currentText, "EMPIEZA", 0, vV + vCantidad_Cupones)
                            Vncupon = fDevuelveNroCupon(xPrima)
                            vLIQ = fDevuelveLinea(currentText, "EMPIEZA", 0, vV + (vCantidad_Cupones * 2))
                            vPrima = fDevuelveLinea(currentText, "EMPIEZA", 0, vV + (vCantidad_Cupones * 3))

                            ' One premium row per coupon. The index entry written after the loop
                            ' uses vLIQ from the last coupon.
                            Call LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra, "0", "", "0", "0")

                        Next

                    End If
                    ' Set after either branch. The index check below still requires a non-empty
                    ' premium and policy.
                    Vsw_Detalle = True
                End If

                ' The index entry is written only when both a premium and a policy were found.
                ' Otherwise scanning continues, and a later page can satisfy the check because
                ' Vsw_Detalle stays true.
                If Vsw_Detalle And vPrima <> "" And vPoliza <> "" Then
                    Call LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extn, vRamo, xCia)

                    Exit For
                End If

            Next
            objReader.Close()

        Catch ex As Exception
            objReader.Close()
            Throw
        End Try


    End Sub

    ''' <summary>
    ''' Reads a collection notice. The first page containing 'AVISO DE COBRANZA N°' gives the
    ''' receipt number, the premium, the client, the policy and the dates. One premium row with the
    ''' reset instalment values and one 'LIQ' index entry are recorded, and scanning stops.
    ''' </summary>
    Sub PACIFICO_ASIS_MEDICA_INCLUSION(vFilename As String, vTipodoc As String, xCia As String)
        Dim objReader As New PdfReader(vFilename)
        Dim i As Integer = objReader.NumberOfPages
        Dim currentText As String
        Dim Vsw_Detalle As Boolean = False
        Dim vForm1 As String = ""
        Dim vForm2 As String = ""
        Dim vArray() As String

        Dim extn As String
        extn = Path.GetExtension(vFilename)
        extn = extn.Replace(".", "").ToUpper

        vVariasPaginas = IIf(objReader.NumberOfPages > 1, "SI", "NO")   '-- para la columna de el Archivo de EXCEL
        Dim InfoList As New Dictionary(Of String, String)
        InfoList = objReader.Info

        Try

            Call InicializaVariables()
            vRamo = constvRamo
            For PageNumber As Integer = 1 To i
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                currentText = PdfTextExtractor.GetTextFromPage(objReader, PageNumber, strategy)


                If currentText.IndexOf("AVISO DE COBRANZA N°") > -1 Then
                    ' vLIQ is cleared by InicializaVariables and the loop exits on the first
                    ' match, so this lookup always runs once.
                    If vLIQ.Length = 0 Then
                        vLIQ = KUTICHIY(0, posfin, currentText, "AVISO DE COBRANZA N° ", vbLf)
                    End If
                    ' The premium is the line after 'I.G.V.' with the 'S/.' prefix removed and
                    ' trimmed. For example, 'S/. 240.50' becomes '240.50'.
                    vPrima = fDevuelveLinea(currentText, "I.G.V.", 0, 1)
                    vPrima = vPrima.Replace("S/.", "").Trim
                    Vsw_Detalle = True
                    ' The client is the second line after 'Localidad  :', with two spaces before
                    ' the colon exactly as in the label.
                    vCliente = fDevuelveLinea(currentText, "Localidad  :", 0, 2)
                    vMoneda = IIf(currentText.IndexOf("S/") > -1, "SOL", "DOL")

                    ' The policy is the first word of the eighth line after the notice heading. A
                    ' line without a space makes IndexOf return -1, and Substring then throws.
                    vForm1 = fDevuelveLinea(currentText, "AVISO DE COBRANZA", 0, 8)
                    vPoliza = vForm1.Substring(0, vForm1.IndexOf(" ")).Trim

                    vForm1 = fDevuelveLinea(currentText, "SEGUN RELACION", 0, 1)
                    ' When the line after 'SEGUN RELACION' begins with a date, tokens 1 and 3 are
                    ' the start and end. Otherwise the next line is used with tokens 0 and 2. For
                    ' example, 'A B C D' in the first case gives start 'B' and end 'D'.
                    If IsDate(Left(vForm1, 10)) Then
                        vArray = Regex.Split(vForm1, " ")
                        vFecIni = vArray(1)
                        vFecFin = vArray(3)
                    Else
                        vForm1 = fDevuelveLinea(currentText, "SEGUN RELACION", 0, 2)
                        vArray = Regex.Split(vForm1, " ")
                        vFecIni = vArray(0)
                        vFecFin = vArray(2)
                    End If

                    ' Instalment arguments come from the module fields, which still hold their
                    ' reset values because this parser never changes them.
                    Call LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra, "0", "", "0", "0")
                    Call LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extn, vRamo, xCia)

                    Exit For
                End If

            Next
            objReader.Close()

        Catch ex As Exception
            objReader.Close()
            Throw
        End Try


    End Sub

    ''' <summary>
    ''' Reads a payment-agreement page whose heading has doubled spaces. The receipt, premium,
    ''' client, policy and a single date are taken from that page, then one row and one 'LIQ' index
    ''' entry are recorded and scanning stops.
    ''' </summary>
    Sub PACIFICO_ASIS_MEDICA_INCLUSION_ORACLE(vFilename As String, vTipodoc As String, xCia As String)
        Dim objReader As New PdfReader(vFilename)
        Dim i As Integer = objReader.NumberOfPages
        Dim currentText As String
        Dim Vsw_Detalle As Boolean = False
        Dim xPrima As String = ""
        Dim vForm1 As String = ""

        Dim extn As String
        extn = Path.GetExtension(vFilename)
        extn = extn.Replace(".", "").ToUpper

        vVariasPaginas = IIf(objReader.NumberOfPages > 1, "SI", "NO")   '-- para la columna de el Archivo de EXCEL
        Dim InfoList As New Dictionary(Of String, String)
        InfoList = objReader.Info

        Try

            Call InicializaVariables()
            vRamo = constvRamo
            For PageNumber As Integer = 1 To i
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                currentText = PdfTextExtractor.GetTextFromPage(objReader, PageNumber, strategy)


                If currentText.IndexOf("CONVENIO  DE  PAGO  DE  PRIMAS") > -1 Then
                    ' The receipt number is the text after 'MNAC ' up to the line end.
                    vLIQ = KUTICHIY(0, posfin, currentText, "MNAC ", vbLf)


                    ' The premium is read from the line after 'Cliente :', with a search offset
                    ' two characters past the label position. If 'Cliente : ' is absent, IndexOf
                    ' gives -1 and the offset becomes 1.
                    vPrima = fDevuelveLinea(currentText, "Cliente :", currentText.IndexOf("Cliente : ") + 2, 1).Trim
                    vCliente = KUTICHIY(currentText.IndexOf("Cliente : ") + 2, posfin, currentText, "Cliente : ", vbLf)

                    vMoneda = IIf(currentText.IndexOf("S/") > -1, "SOL", "DOL")

                    ' The policy is the third line after 'siguiente manera'.
                    vPoliza = fDevuelveLinea(currentText, "siguiente manera", 0, 3)
                    ' Only one date is read, from the same line as the premium, so start and end
                    ' are recorded as the same value and are not checked with IsDate.
                    vFecIni = fDevuelveLinea(currentText, "Cliente :", 0, 1).Trim
                    vFecFin = vFecIni

                    ' Instalment fields keep their reset values, so the row is recorded as not
                    ' financed.
                    Call LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra, "0", "", "0", "0")
                    Call LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extn, vRamo, xCia)

                    Exit For
                End If

            Next
            objReader.Close()

        Catch ex As Exception
            objReader.Close()
            Throw
        End Try


    End Sub

    ''' <summary>
    ''' Reads an exclusion endorsement. Page 1 is used directly when its policy and client lookups
    ''' both succeed. Otherwise the first page carrying the 'CAPITAL SOCIAL SUSCRITO Y PAGADO'
    ''' notice is used. Both paths extract the same fields, record one row and stop.
    ''' </summary>
    Sub PACIFICO_ASIS_MEDICA_EXCLUSION(vFilename As String, vTipodoc As String, xCia As String)
        Dim objReader As New PdfReader(vFilename)
        Dim i As Integer = objReader.NumberOfPages
        Dim currentText As String
        Dim xPrima As String = ""

        Dim extn As String
        extn = Path.GetExtension(vFilename)
        extn = extn.Replace(".", "").ToUpper

        vVariasPaginas = IIf(objReader.NumberOfPages > 1, "SI", "NO")   '-- para la columna de el Archivo de EXCEL
        Dim InfoList As New Dictionary(Of String, String)
        InfoList = objReader.Info

        Try

            Call InicializaVariables()
            vRamo = constvRamo
            For PageNumber As Integer = 1 To i
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                currentText = PdfTextExtractor.GetTextFromPage(objReader, PageNumber, strategy)


                ' The client is the sixth line after 'DISTRITO'.
                If PageNumber = 1 Then
                    vPoliza = KUTICHIY(0, posfin, currentText, "Póliza No. ", vbLf)
                    vCliente = fDevuelveLinea(currentText, "DISTRITO", 0, 6)

                    ' 'ERR' is treated as a failed lookup. If either value failed, page 1 falls
                    ' through to the notice check below on that same page.
                    If vPoliza <> "ERR" And vCliente <> "ERR" Then

                        vLIQ = KUTICHIY(0, posfin, currentText, "ENDOSO No.", vbLf).Trim
                        vFecIni = KUTICHIY(0, posfin, currentText, "VIGENCIA : ", " ")
                        vFecFin = KUTICHIY(0, posfin, currentText, "A LAS ", vbLf)
                        ' Currency here depends on the phrase 'I.G.V. SOLES', not on 'S/'.
                        vMoneda = IIf(currentText.IndexOf("I.G.V. SOLES") > -1, "SOL", "DOL")
                        vPrima = KUTICHIY(0, posfin, currentText, "PRIMA COMERCIAL -", vbLf)
                        ' The total is the third line after 'PRIMA COMERCIAL +' with every '-'
                        ' removed. For example, '-1,250.00' is stored as '1,250.00'.
                        vPrimaTOTAL = fDevuelveLinea(currentText, "PRIMA COMERCIAL +", 0, 3)
                        vPrimaTOTAL = vPrimaTOTAL.Replace("-", "")

                        ' Instalment values are passed as literals, so a non-financed row is
                        ' recorded whatever the module fields hold.
                        Call LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                        Call LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extn, vRamo, xCia)

                        Exit For
                    End If

                End If


                ' Fallback path, taken on any page with the notice. It repeats the page-1
                ' extraction, including the same labels and the '-' removal from the total.
                If currentText.IndexOf("CAPITAL SOCIAL SUSCRITO Y PAGADO") > -1 Then
                    vPoliza = KUTICHIY(0, posfin, currentText, "Póliza No. ", vbLf)
                    vCliente = fDevuelveLinea(currentText, "DISTRITO", 0, 6)

                    vLIQ = KUTICHIY(0, posfin, currentText, "ENDOSO No.", vbLf).Trim
                    vFecIni = KUTICHIY(0, posfin, currentText, "VIGENCIA : ", " ")
                    vFecFin = KUTICHIY(0, posfin, currentText, "A LAS ", vbLf)
                    vMoneda = IIf(currentText.IndexOf("I.G.V. SOLES") > -1, "SOL", "DOL")
                    vPrima = KUTICHIY(0, posfin, currentText, "PRIMA COMERCIAL -", vbLf)
                    vPrimaTOTAL = fDevuelveLinea(currentText, "PRIMA COMERCIAL +", 0, 3)
                    vPrimaTOTAL = vPrimaTOTAL.Replace("-", "")

                    Call LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    Call LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extn, vRamo, xCia)

                    Exit For

                End If


            Next
            objReader.Close()

        Catch ex As Exception
            objReader.Close()
            Throw
        End Try


    End Sub

    ''' <summary>
    ''' Indexes a policy document under vTipodoc. The first page containing 'A continuación te
    ''' contamos' supplies the policy, the text after 'Póliza N°: ' up to '-', and vLIQ, the text
    ''' after '-' up to the line end.
    ''' </summary>
    Sub PACIFICO_ASIS_MEDICA_POLIZA(vFilename As String, vTipodoc As String, xCia As String)
        Dim objReader As New PdfReader(vFilename)
        Dim i As Integer = objReader.NumberOfPages
        Dim currentText As String

        Dim extn As String
        extn = Path.GetExtension(vFilename)
        extn = extn.Replace(".", "").ToUpper

        vVariasPaginas = IIf(objReader.NumberOfPages > 1, "SI", "NO")   '-- para la columna de el Archivo de EXCEL
        Dim InfoList As New Dictionary(Of String, String)
        InfoList = objReader.Info

        Try

            Call InicializaVariables()
            For PageNumber As Integer = 1 To i
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                currentText = PdfTextExtractor.GetTextFromPage(objReader, PageNumber, strategy)
                vRamo = constvRamo
                If currentText.IndexOf("A continuación te contamos") > -1 Then
                    ' Both searches pass posini as the start, which is 1 after InicializaVariables
                    ' unless something has changed it since.
                    vPoliza = KUTICHIY(posini, posfin, currentText, "Póliza N°: ", "-")
                    vLIQ = KUTICHIY(posini, posfin, currentText, "-", vbLf)

                    ' The entry is recorded with vTipodoc as its type, not 'LIQ', because no
                    ' premium row is written for this document.
                    Call LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, extn, vRamo, xCia)
                    Exit For
                End If
            Next
            objReader.Close()

        Catch ex As Exception
            objReader.Close()
            Throw
        End Try


    End Sub

    ''' <summary>
    ''' Indexes an endorsement from the first page containing 'CAPITAL SOCIAL SUSCRITO'. The text
    ''' after 'No. ' serves as both the policy and vLIQ.
    ''' </summary>
    Sub PACIFICO_ASIS_MEDICA_ENDOSO(vFilename As String, vTipodoc As String, xCia As String)
        Dim objReader As New PdfReader(vFilename)
        Dim i As Integer = objReader.NumberOfPages
        Dim currentText As String

        Dim extn As String
        extn = Path.GetExtension(vFilename)
        extn = extn.Replace(".", "").ToUpper

        vVariasPaginas = IIf(objReader.NumberOfPages > 1, "SI", "NO")   '-- para la columna de el Archivo de EXCEL
        Dim InfoList As New Dictionary(Of String, String)
        InfoList = objReader.Info

        Try

            Call InicializaVariables()
            For PageNumber As Integer = 1 To i
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                currentText = PdfTextExtractor.GetTextFromPage(objReader, PageNumber, strategy)
                vRamo = constvRamo
                ' Contains works the same as the IndexOf checks used elsewhere, as an exact
                ' substring test.
                If currentText.Contains("CAPITAL SOCIAL SUSCRITO") Then
                    vPoliza = KUTICHIY(0, posfin, currentText, "No. ", vbLf)

                    ' No separate receipt number is read, so the policy doubles as vLIQ for the
                    ' index key.
                    vLIQ = vPoliza
                    Call LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, extn, vRamo, xCia)
                    Exit For
                End If
            Next
            objReader.Close()

        Catch ex As Exception
            objReader.Close()
            Throw
        End Try


    End Sub

    ''' <summary>
    ''' Indexes from page 1 only. The loop body runs once and exits without any marker check, so
    ''' later pages are never read.
    ''' </summary>
    Sub PACIFICO_ASIS_MEDICA_FOLA_ENDOSO(vFilename As String, vTipodoc As String, xCia As String)
        Dim objReader As New PdfReader(vFilename)
        Dim i As Integer = objReader.NumberOfPages
        Dim currentText As String

        Dim extn As String
        extn = Path.GetExtension(vFilename)
        extn = extn.Replace(".", "").ToUpper

        vVariasPaginas = IIf(objReader.NumberOfPages > 1, "SI", "NO")   '-- para la columna de el Archivo de EXCEL
        Dim InfoList As New Dictionary(Of String, String)
        InfoList = objReader.Info

        Try

            Call InicializaVariables()
            For PageNumber As Integer = 1 To i
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                currentText = PdfTextExtractor.GetTextFromPage(objReader, PageNumber, strategy)
                vRamo = constvRamo

                ' The policy is the text after 'FOLA-' and vLIQ the text after 'ENDOSO Nro. ',
                ' both up to the line end.
                vPoliza = KUTICHIY(0, posfin, currentText, "FOLA-", vbLf)
                vLIQ = KUTICHIY(0, posfin, currentText, "ENDOSO Nro. ", vbLf)

                ' Recorded under vTipodoc, and the loop ends after page 1.
                Call LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, extn, vRamo, xCia)
                Exit For

            Next
            objReader.Close()

        Catch ex As Exception
            objReader.Close()
            Throw
        End Try


    End Sub

    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++ FOLA

    Sub PACIFICO_ASIS_MEDICA_FOLA_INCLUSION(vFilename As String, vTipodoc As String, xCia As String)
        ' Reads an inclusion across pages. The client comes from page 1, and the receipt, currency
        ' and premium from any page with a collection notice. The payment-agreement page then
        ' gives the policy and dates, records one row and one 'LIQ' entry, and ends the scan.
        ' Values from the notice page reach that later page through the module fields.
        Dim objReader As New PdfReader(vFilename)
        Dim i As Integer = objReader.NumberOfPages
        Dim currentText As String
        Dim vForm1 As String = ""

        Dim extn As String
        extn = Path.GetExtension(vFilename)
        extn = extn.Replace(".", "").ToUpper

        vVariasPaginas = IIf(objReader.NumberOfPages > 1, "SI", "NO")   '-- para la columna de el Archivo de EXCEL
        Dim InfoList As New Dictionary(Of String, String)
        InfoList = objReader.Info

        Try

            Call InicializaVariables()
            vRamo = constvRamo
            For PageNumber As Integer = 1 To i
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                currentText = PdfTextExtractor.GetTextFromPage(objReader, PageNumber, strategy)
                ' The client is read from page 1 only, as the line after 'Señor(a)'.
                If PageNumber = 1 Then
                    vCliente = fDevuelveLinea(currentText, "Señor(a)", 0, 1)

                End If

                ' Each notice page overwrites the receipt, currency and premium, so the last
                ' notice before the agreement page wins.
                If currentText.IndexOf("AVISO DE COBRANZA") > -1 Then
                    vLIQ = KUTICHIY(0, posfin, currentText, "AVISO DE COBRANZA N° ", vbLf)
                    ' Currency is tested with 'S/.' including the dot.
                    vMoneda = IIf(currentText.IndexOf("S/.") > -1, "SOL", "DOL")
                    ' The premium is taken through fDevuelvePalabraATRAS around ' S/.', bounded by
                    ' a line feed, then trimmed.
                    vPrima = fDevuelvePalabraATRAS(currentText, 0, " S/.", vbLf).Trim


                End If

                ' The heading has doubled spaces between words and must match them exactly.
                If currentText.IndexOf("CONVENIO  DE  PAGO  DE  PRIMAS") > -1 Then
                    vPoliza = KUTICHIY(0, posfin, currentText, "Póliza N° ", vbLf)
                    ' Both dates are searched from posini rather than from 0. The end date uses
                    ' the bare 'al ' label from that same start.
                    vFecIni = KUTICHIY(posini, posfin, currentText, "vigencia del ", " ")
                    vFecFin = KUTICHIY(posini, posfin, currentText, "al ", " ")

                    ' Dates that IsDate rejects are replaced before the row is recorded.
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    ' The row is recorded as not financed, with literal instalment values.
                    Call LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    Call LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extn, vRamo, xCia)

                    Exit For

                End If


            Next
            objReader.Close()

        Catch ex As Exception
            objReader.Close()
            Throw
        End Try


    End Sub

    ''' <summary>
    ''' Reads a refund or exclusion from the first page where fExistWord finds 'POLIZA DE ASISTENCIA
    ''' MEDICA'. Each field has a fallback label for a second layout, and one row plus one 'LIQ'
    ''' entry is recorded before scanning stops.
    ''' </summary>
    Sub PACIFICO_ASIS_MEDICA_FOLA_EXCLUSION(vFilename As String, vTipodoc As String, xCia As String)
        Dim objReader As New PdfReader(vFilename)
        Dim i As Integer = objReader.NumberOfPages
        Dim currentText As String
        Dim vForm1 As String = ""

        Dim extn As String
        extn = Path.GetExtension(vFilename)
        extn = extn.Replace(".", "").ToUpper

        vVariasPaginas = IIf(objReader.NumberOfPages > 1, "SI", "NO")   '-- para la columna de el Archivo de EXCEL
        Dim InfoList As New Dictionary(Of String, String)
        InfoList = objReader.Info

        Try

            Call InicializaVariables()
            vRamo = constvRamo
            For PageNumber As Integer = 1 To i
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                currentText = PdfTextExtractor.GetTextFromPage(objReader, PageNumber, strategy)
                If fExistWord(currentText, "POLIZA DE ASISTENCIA MEDICA") Then

                    vPoliza = KUTICHIY(0, posfin, currentText, "FOLA-", vbLf)
                    ' The client is the fifth line after 'Teléfono'. If that lookup returns 'ERR',
                    ' the second line after 'ENDOSO' is used instead.
                    vCliente = fDevuelveLinea(currentText, "Teléfono", 0, 5)
                    If vCliente = "ERR" Then
                        vCliente = fDevuelveLinea(currentText, "ENDOSO", 0, 2)
                    End If
                    ' vLIQ falls back to the text after 'LP   ' (three spaces) when the
                    ' endorsement label is missing.
                    vLIQ = KUTICHIY(0, posfin, currentText, "ENDOSO Nro. ", vbLf)
                    If vLIQ = "ERR" Then
                        vLIQ = KUTICHIY(0, posfin, currentText, "LP   ", vbLf)
                    End If

                    ' The start label 'DEL  ' has two spaces, and the end date is searched from
                    ' posini.
                    vFecIni = KUTICHIY(0, posfin, currentText, "DEL  ", " ")
                    vFecFin = KUTICHIY(posini, posfin, currentText, "HASTA EL ", " ")
                    vMoneda = IIf(currentText.IndexOf("SOLES") > -1, "SOL", "DOL")


                    ' The premium line loses every '-' and the phrase 'SE DEVUELVE' but is not
                    ' trimmed. For example, 'SE DEVUELVE -85.40' becomes ' 85.40'.
                    vForm1 = fDevuelveLinea(currentText, "TODOS SUS EFECTOS", 0, 1)
                    vForm1 = vForm1.Replace("-", "")
                    vForm1 = vForm1.Replace("SE DEVUELVE", "")

                    vPrima = vForm1

                    ' The total is the fourth line after 'FIRMA DE', with every '-' removed.
                    vForm1 = fDevuelveLinea(currentText, "FIRMA DE", 0, 4)
                    vForm1 = vForm1.Replace("-", "")
                    vPrimaTOTAL = vForm1


                    ' A total that IsNumeric rejects signals the second layout. The total is then
                    ' read from the third line after 'Emisor :' and the premium from the line
                    ' after 'SEGUN RELACION', which replaces the premium found above.
                    If Not IsNumeric(vPrimaTOTAL) Then
                        vForm1 = fDevuelveLinea(currentText, "Emisor :", 0, 3)
                        vForm1 = vForm1.Replace("-", "")
                        vPrimaTOTAL = vForm1

                        vForm1 = fDevuelveLinea(currentText, "SEGUN RELACION", 0, 1)
                        vForm1 = vForm1.Replace("-", "")
                        vPrima = vForm1

                    End If

                    ' Dates that IsDate rejects become 01/01/1900 only after both layouts have
                    ' been tried.
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")


                    ' Recorded with literal non-financed instalment values.
                    Call LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    Call LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extn, vRamo, xCia)

                    Exit For

                End If

            Next
            objReader.Close()

        Catch ex As Exception
            objReader.Close()
            Throw
        End Try


    End Sub

    '++++++++++++++++++++++++++++++++++++++++++++++++ RIMAC   +++++++++++++++++++++++++++++++++++
    Sub RIMAC_ASIS_MEDICA_EXCLUSION_JASPER(vFilename As String, vTipodoc As String, xCia As String)
        ' Records one row and one 'LIQ' entry for every page containing 'LIQUIDACION NRO'. There
        ' is no early exit, so a document with that label on several pages produces several rows,
        ' each built from that page's lookups.
        Dim objReader As New PdfReader(vFilename)
        Dim i As Integer = objReader.NumberOfPages
        Dim currentText As String
        Dim vForm1 As String = ""

        Dim extn As String
        extn = Path.GetExtension(vFilename)
        extn = extn.Replace(".", "").ToUpper

        vVariasPaginas = IIf(objReader.NumberOfPages > 1, "SI", "NO")   '-- para la columna de el Archivo de EXCEL
        Dim InfoList As New Dictionary(Of String, String)
        InfoList = objReader.Info

        Try

            Call InicializaVariables()
            vRamo = constvRamo
            For PageNumber As Integer = 1 To i
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                currentText = PdfTextExtractor.GetTextFromPage(objReader, PageNumber, strategy)
                ' Only pages with this label are read. Pages without it are skipped entirely.
                If currentText.IndexOf("LIQUIDACION NRO") > -1 Then
                    vMoneda = IIf(currentText.IndexOf("S/") > -1, "SOL", "DOL")
                    ' The policy is the line after 'CONTRATO:'.
                    vPoliza = fDevuelveLinea(currentText, "CONTRATO:", 0, 1)
                    vCliente = KUTICHIY(0, posfin, currentText, "CONTRATANTE : ", vbLf)

                    vLIQ = KUTICHIY(0, posfin, currentText, "LIQUIDACION NRO : ", " ")

                    ' Dates come from the line after 'ASEGURADO'. The start is searched inside
                    ' that line, and the end is its last 10 characters; a shorter line gives the
                    ' whole line, which IsDate then judges.
                    vForm1 = fDevuelveLinea(currentText, "ASEGURADO", 0, 1)
                    vFecIni = KUTICHIY(0, posfin, vForm1, "VIGENCIA : ", " ")
                    vFecFin = Right(vForm1, 10)


                    vForm1 = fDevuelveLinea(currentText, "I.G.V.", 0, 1)
                    ' The premium is read after 'SOLICITUD : ' and the total after 'PRIMA TOTAL:
                    ' S/ ', each up to the line end.
                    vPrima = KUTICHIY(0, posfin, currentText, "SOLICITUD : ", vbLf)
                    vPrimaTOTAL = KUTICHIY(0, posfin, currentText, "PRIMA TOTAL: S/ ", vbLf)

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")


                    ' Recorded with literal non-financed instalment values and dates already
                    ' checked.
                    Call LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    Call LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extn, vRamo, xCia)

                End If

            Next
            objReader.Close()

        Catch ex As Exception
            objReader.Close()
            Throw
        End Try


    End Sub

    Sub RIMAC_ASIS_MEDICA_EXCLUSION_PDF24(vFilename As String, vTipodoc As String, xCia As String)
        ' Records one row and one 'LIQ' entry for every page containing 'AVISO COBRANZA'. It has
        ' no early exit, so each such page adds a row.
        Dim objReader As New PdfReader(vFilename)
        Dim i As Integer = objReader.NumberOfPages
        Dim currentText As String
        Dim vForm1 As String = ""

        Dim extn As String
        extn = Path.GetExtension(vFilename)
        extn = extn.Replace(".", "").ToUpper

        vVariasPaginas = IIf(objReader.NumberOfPages > 1, "SI", "NO")   '-- para la columna de el Archivo de EXCEL
        Dim InfoList As New Dictionary(Of String, String)
        InfoList = objReader.Info

        Try

            Call InicializaVariables()
            vRamo = constvRamo
            For PageNumber As Integer = 1 To i
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                currentText = PdfTextExtractor.GetTextFromPage(objReader, PageNumber, strategy)
                ' Pages without this heading are skipped.
                If currentText.IndexOf("AVISO COBRANZA") > -1 Then
                    vMoneda = IIf(currentText.IndexOf("S/") > -1, "SOL", "DOL")
                    ' The policy prefix depends on which label matched. Text after 'O : 00000'
                    ' gets '11-'. If that lookup returns 'ERR', the text after 'CONTRATO : ' gets
                    ' '12-'. For example, a found value 'X9' becomes '11-X9'.
                    vPoliza = KUTICHIY(0, posfin, currentText, "O : 00000", vbLf)
                    If vPoliza = "ERR" Then
                        vPoliza = "12-" & KUTICHIY(0, posfin, currentText, "CONTRATO : ", vbLf)
                    Else
                        vPoliza = "11-" & vPoliza
                    End If

                    ' The client is the line after 'debidamente firmada'.
                    vCliente = fDevuelveLinea(currentText, "debidamente firmada", 0, 1)
                    vLIQ = fDevuelvePalabraATRAS(currentText, 0, " LIQUIDACION", vbLf).Trim

                    ' Start and end are the first and last 10 characters of the line after 'AVISO
                    ' COBRANZA'. A line shorter than 10 characters gives the whole line for both,
                    ' which IsDate then decides.
                    vForm1 = fDevuelveLinea(currentText, "AVISO COBRANZA", 0, 1)
                    vFecIni = Left(vForm1, 10)
                    vFecFin = Right(vForm1, 10)

                    ' vLIQ and the premium are both taken through fDevuelvePalabraATRAS with their
                    ' labels and a line-feed bound. The total is the text between '- ) ' and
                    ' 'PRIMA TOTAL'.
                    vPrima = fDevuelvePalabraATRAS(currentText, 0, "PRIMA COMERCIAL", vbLf).Trim
                    vPrimaTOTAL = KUTICHIY(0, posfin, currentText, "- ) ", "PRIMA TOTAL").Trim

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")


                    ' Recorded with literal non-financed instalment values.
                    Call LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    Call LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extn, vRamo, xCia)

                End If

            Next
            objReader.Close()

        Catch ex As Exception
            objReader.Close()
            Throw
        End Try


    End Sub
    '++++++++++++++    P O S I T I V A ++++++++++++++++++++++++++++++++++
    Sub POSITIVA_ASIS_MEDICA_RENOVACION(vFilename As String, vTipodoc As String, xCia As String)
        ' Reads a financed renewal from the first page containing 'CONVENIO DE PAGO'. The header
        ' values come by label, and the instalment data from the first schedule row. Recording
        ' happens on that same page, and then scanning stops.
        Dim objReader As New PdfReader(vFilename)
        Dim vI As Integer = objReader.NumberOfPages
        Dim currentText As String
        Dim Vsw_Detalle As Boolean = False
        Dim xPrima As String = ""
        Dim vDetalle As String = ""
        Dim vArray() As String
        Dim Vcontador As Integer = 0
        Dim extn As String
        extn = Path.GetExtension(vFilename)
        extn = extn.Replace(".", "").ToUpper

        vVariasPaginas = IIf(objReader.NumberOfPages > 1, "SI", "NO")   '-- para la columna de el Archivo de EXCEL
        Dim InfoList As New Dictionary(Of String, String)
        InfoList = objReader.Info

        Try

            Call InicializaVariables()
            vRamo = constvRamo
            For PageNumber As Integer = 1 To vI
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                currentText = PdfTextExtractor.GetTextFromPage(objReader, PageNumber, strategy)

                ' Finding the agreement page marks the document as financed.
                If currentText.IndexOf("CONVENIO DE PAGO") > -1 Then
                    VFinanciado = "S"
                    vPoliza = KUTICHIY(0, posfin, currentText, "Póliza N°: ", " ")
                    vCliente = KUTICHIY(0, posfin, currentText, "Razón Social: ", vbLf)
                    vFecIni = KUTICHIY(0, posfin, currentText, "Inicio: ", " ")
                    vFecFin = KUTICHIY(0, posfin, currentText, "Término: ", " ")

                    vMoneda = IIf(currentText.IndexOf("S/") > -1, "SOL", "DOL")

                    vPrima = KUTICHIY(0, posfin, currentText, "Comercial+IGV: ", vbLf)
                    ' The coupon count is taken as printed after 'N° Pagos: ', not counted from
                    ' the schedule rows.
                    Vncupon = KUTICHIY(0, posfin, currentText, "N° Pagos: ", vbLf)

                    Vsw_Detalle = True
                    ' The first schedule row is reached through two steps of fPaseEnter past
                    ' 'Cronograma de Pagos' and ends at the next line feed; without one, Substring
                    ' throws.
                    posini = PosicionCadena(0, currentText, "Cronograma de Pagos")
                    posini = fPaseEnter(currentText, posini, 2)
                    posfin = currentText.IndexOf(vbLf, posini)
                    vDetalle = currentText.Substring(posini, posfin - posini).Trim
                    ' The column order differs from the other schedules: token 0 is vLIQ, token 2
                    ' the due date and token 3 the amount. For example, 'A B C D' gives vLIQ 'A',
                    ' date 'C' and amount 'D'.
                    vArray = Regex.Split(vDetalle, " ")

                    vLIQ = vArray(0)
                    Vimporteprimeraletra = vArray(3)
                    Vfechavencimientoprimeraletra = vArray(2)
                    ' The initial amount equals the first instalment's amount.
                    Vinicial = Vimporteprimeraletra


                End If

                ' Vsw_Detalle is set on the same page just above, so recording happens in the same
                ' pass, with dates replaced when IsDate rejects them.
                If Vsw_Detalle Then
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    Vfechavencimientoprimeraletra = IIf(IsDate(Vfechavencimientoprimeraletra), Vfechavencimientoprimeraletra, "01/01/1900")

                    Call LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra, "0", "", "0", "0")
                    Call LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extn, vRamo, xCia)

                    Exit For
                End If

            Next
            objReader.Close()

        Catch ex As Exception
            objReader.Close()
            Throw
        End Try


    End Sub

    '++++++++++++ R I M A C +++++++++++++++++++++++++++++++++++++++++++++++++
    Sub RIMAC_ASIS_MEDICA_RENOVACION(vFilename As String, vTipodoc As String, xCia As String)
        ' Collects a renewal across pages. The header comes from the '** RENOVACION **' page, the
        ' premium from the 'Consolidado de Primas' page, and the instalments from the
        ' payment-schedule page, where recording happens. The header and premium pages must come
        ' no later than the schedule page, or their values are still empty when recorded.
        Dim objReader As New PdfReader(vFilename)
        Dim i As Integer = objReader.NumberOfPages
        Dim currentText As String
        Dim xPrima As String = ""
        Dim vDetalle As String = ""
        Dim vArray() As String
        Dim Vcontador As Integer = 0

        Dim extn As String
        extn = Path.GetExtension(vFilename)
        extn = extn.Replace(".", "").ToUpper

        vVariasPaginas = IIf(objReader.NumberOfPages > 1, "SI", "NO")   '-- para la columna de el Archivo de EXCEL
        Dim InfoList As New Dictionary(Of String, String)
        InfoList = objReader.Info

        Try

            Call InicializaVariables()
            vRamo = constvRamo
            For PageNumber As Integer = 1 To i
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                currentText = PdfTextExtractor.GetTextFromPage(objReader, PageNumber, strategy)

                ' The marker has spaces inside the asterisks and must match exactly.
                If currentText.IndexOf("** RENOVACION **") > -1 Then
                    VFinanciado = "S"
                    vPoliza = KUTICHIY(0, posfin, currentText, "Nro ", vbLf)
                    vCliente = KUTICHIY(0, posfin, currentText, "Contratante : ", vbLf)
                    vFecIni = KUTICHIY(0, posfin, currentText, "Vigencia del ", " ")
                    ' Copies posfin into posini so the end-date search starts from that offset.
                    posini = posfin
                    vFecFin = KUTICHIY(posini, posfin, currentText, "al ", " ")

                    ' Currency here depends on 'Nuevos Soles', not on 'S/'.
                    vMoneda = IIf(currentText.IndexOf("Nuevos Soles") > -1, "SOL", "DOL")

                End If

                ' The premium search starts at the 'Facturación :' position, not at 0, so it looks
                ' for the label only from that point on.
                If currentText.IndexOf("Consolidado de Primas") > -1 Then
                    posini = PosicionCadena(0, currentText, "Facturación :")
                    vPrima = KUTICHIY(posini, posfin, currentText, "Prima Comercial + IGV S/. ", vbLf)

                End If

                ' Recording happens only on this page.
                If currentText.IndexOf("CRONOGRAMA, LUGAR Y FORMA DE PAGO DE LA PRIMA") > -1 Then

                    posini = PosicionCadena(0, currentText, "Vencimiento")
                    posini = fPaseEnter(currentText, posini, 2)
                    posfin = currentText.IndexOf(vbLf, posini)
                    vDetalle = currentText.Substring(posini, posfin - posini).Trim
                    ' xPrima is a String, so assigning 1 stores '1', which lets the numeric test
                    ' pass on the first round.
                    xPrima = 1
                    ' Counts the first row, then each following line that IsNumeric accepts as a
                    ' whole. For a first row followed by lines '2', '3' and a text line, Vcontador
                    ' ends at 3.
                    While IsNumeric(xPrima)
                        Vcontador = Vcontador + 1
                        ' Only the first row is split, while the sentinel is '0'. Token 2 is the
                        ' amount, token 5 the due date and token 6 vLIQ. For example, 'A B C D E F
                        ' G' gives amount 'C', date 'F' and vLIQ 'G'.
                        If Vimporteprimeraletra = "0" Then
                            vArray = Regex.Split(vDetalle, " ")
                            vLIQ = vArray(6)
                            Vimporteprimeraletra = vArray(2)
                            Vfechavencimientoprimeraletra = vArray(5)
                        End If
                        posini = fPaseEnter(currentText, posini, 1)
                        posfin = currentText.IndexOf(vbLf, posini)
                        ' When no line feed follows, the line runs to the end of the text, so the
                        ' page's last line can still be read.
                        posfin = IIf(posfin = -1, currentText.Length, posfin)
                        xPrima = currentText.Substring(posini, posfin - posini).Trim
                    End While
                    ' The initial amount is the first row's amount, and the coupon count is stored
                    ' as text.
                    Vinicial = Vimporteprimeraletra
                    Vncupon = CStr(Vcontador).Trim
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    Vfechavencimientoprimeraletra = IIf(IsDate(Vfechavencimientoprimeraletra), Vfechavencimientoprimeraletra, "01/01/1900")

                    ' One financed row carrying the schedule summary, then the 'LIQ' index entry
                    ' keyed by the first row's receipt number.
                    Call LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra, "0", "", "0", "0")
                    Call LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extn, vRamo, xCia)

                    Exit For
                End If

            Next
            objReader.Close()

        Catch ex As Exception
            objReader.Close()
            Throw
        End Try


    End Sub
    '+++++++++++++++++++++++++++++++++++++++++++++ RIMAC - RENOVACION - PDF24+++++++++++++++++++++++++++++++++++++++++++++++++
    Sub RIMAC_ASIS_MEDICA_RENOVACION_EXSTREAM(vFilename As String, vTipodoc As String, xCia As String)
        ' Reads a renewal, a settlement or a new policy. The header comes from a page with any of
        ' four markers. On the payment-schedule page, each schedule row is recorded through
        ' LlenaLiquidaciones, followed by one summary row and one 'LIQ' entry, and scanning stops.
        Dim objReader As New PdfReader(vFilename)
        Dim i As Integer = objReader.NumberOfPages
        Dim currentText, xPrima, vDetalle As String
        xPrima = ""
        vDetalle = ""
        Dim vArray() As String
        Dim vIntI, vNroFilas, vCountCupones As Integer
        vNroFilas = 0
        vCountCupones = 0

        Dim extn As String
        extn = Path.GetExtension(vFilename)
        extn = extn.Replace(".", "").ToUpper

        vVariasPaginas = IIf(objReader.NumberOfPages > 1, "SI", "NO")   '-- para la columna de el Archivo de EXCEL
        Dim InfoList As New Dictionary(Of String, String)
        InfoList = objReader.Info

        Try
            Call InicializaVariables()
            vRamo = constvRamo
            For PageNumber As Integer = 1 To i
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                currentText = PdfTextExtractor.GetTextFromPage(objReader, PageNumber, strategy)

                ' Any one of four markers selects the header page. The spaced renewal marker is
                ' checked through fExistWord instead of IndexOf.
                If currentText.IndexOf("**RENOVACION**") > -1 Or currentText.IndexOf("**LIQUIDACION**") > -1 Or currentText.IndexOf("**POLIZA NUEVA**") > -1 Or fExistWord(currentText, "** RENOVACION **") Then
                    vPoliza = KUTICHIY(0, posfin, currentText, "Nro ", vbLf)
                    ' The client is the line after 'Contratante', with every ': ' removed.
                    vCliente = fDevuelveLinea(currentText, "Contratante", 0, 1)
                    vCliente = vCliente.Replace(": ", "")
                    vFecIni = KUTICHIY(0, posfin, currentText, "Vigencia del ", " ")
                    posini = posfin
                    vFecFin = KUTICHIY(posini, posfin, currentText, "al ", " ")
                    vMoneda = IIf(currentText.IndexOf("Nuevos Soles") > -1, "SOL", "DOL")
                End If

                ' Recording happens on this page, and the loop then ends.
                If currentText.IndexOf("CRONOGRAMA, LUGAR Y FORMA DE PAGO DE LA PRIMA") > -1 Then
                    ' Counts the schedule rows under 'Documento'. Row n is line n after the label,
                    ' and counting stops at the first line whose first token is not numeric, or
                    ' after 20 lines. With three numeric rows and a text fourth line, vIntI stops
                    ' at 4 and vNroFilas becomes 3.
                    vIntI = 1
                    Do
                        vDetalle = fDevuelveLinea(currentText, "Documento", 0, vIntI)
                        vArray = Regex.Split(vDetalle, " ")
                        If Not IsNumeric(vArray(0)) Then
                            Exit Do
                        Else
                            vIntI = vIntI + 1
                        End If
                    Loop While vIntI <= 20
                    vNroFilas = vIntI - 1
                    If Not IsNumeric(vNroFilas) Then
                        vNroFilas = 30
                    End If
                    ' Each row is split into tokens: token 2 is the amount, token 5 the due date
                    ' and token 6 vLIQ. A row with fewer than seven tokens throws on the index.
                    For vIntI = 1 To vNroFilas
                        vDetalle = fDevuelveLinea(currentText, "Documento", 0, vIntI)
                        vArray = Regex.Split(vDetalle, " ")
                        Vfechavencimientoprimeraletra = vArray(5)
                        Vncupon = vIntI.ToString
                        vLIQ = vArray(6)
                        vPrima = vArray(2)
                        ' Each row is recorded with its line number as the coupon number and
                        ' literal non-financed values, with dates as extracted.
                        Call LlenaLiquidaciones(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", Vncupon, "0", Vfechavencimientoprimeraletra, vSumaasegurada.Trim, VObs, "0", "0")
                    Next vIntI
                    ' The summary row carries the amount and receipt of the last row, and the
                    ' dates are recorded without an IsDate check.
                    Call LlenaMatriz_SP_de_Liquidacion(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia,
                                        "N", "0", "0", "0", "01/01/1900", vSumaasegurada.Trim, VObs, "0", vPrima)
                    ' The index entry is keyed by the last row's receipt number.
                    Call LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extn, vRamo, xCia)

                    Exit For
                End If
                If currentText.IndexOf("CRONOGRAMA, LUGAR Y FORMA DE PAGO DE LA PRIMA") > -1 Then
                    vDetalle = fDevuelveLinea(currentText, "Vencimiento", 0, 2)
                    xPrima = 1
                    While IsNumeric(xPrima)
                        vCountCupones = vCountCupones + 1
                        If Vimporteprimeraletra = "0" Then
                            vArray = Regex.Split(vDetalle, " ")
                            vLIQ = vArray(6)
                            Vimporteprimeraletra = vArray(2)
                            Vfechavencimientoprimeraletra = vArray(5)
                        End If
                        posini = fPaseEnter(currentText, posini, 1)
                        posfin = currentText.IndexOf(vbLf, posini)
                        posfin = IIf(posfin = -1, currentText.Length, posfin)
                        xPrima = currentText.Substring(posini, posfin - posini).Trim
                    End While
                    Vinicial = Vimporteprimeraletra
                    Vncupon = CStr(vCountCupones).Trim
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    Vfechavencimientoprimeraletra = IIf(IsDate(Vfechavencimientoprimeraletra), Vfechavencimientoprimeraletra, "01/01/1900")
                    If vPoliza = "02-43913" Then
                        vPoliza = "0000043913 "
                    End If
                    Call LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra, "0", "", "0", "0")
                    Call LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extn, vRamo, xCia)
                    Exit For
                End If
            Next
            objReader.Close()
        Catch ex As Exception
            objReader.Close()
            Throw
        End Try
    End Sub
    '+++++++++++++++++++++++++++++++++++++++++++++ RIMAC - JASPER+++++++++++++++++++++++++++++++++++++++++++++++++
    Sub RIMAC_ASIS_MEDICA_RENOVACION_EXSTREAM_VALVOVIO(vFilename As String, vTipodoc As String, xCia As String)
        ' Reads a renewal or settlement. Header values are taken once, from the first marker page
        ' read while vPoliza is still empty. The premium and receipt come from the
        ' 'CONSIDERACIONES IMPORTANTES' page, where one row and one 'LIQ' entry are recorded and
        ' scanning stops.
        Dim objReader As New PdfReader(vFilename)
        Dim i As Integer = objReader.NumberOfPages
        Dim currentText, xPrima, vMoneda_moneda As String
        xPrima = ""
        vMoneda_moneda = ""
        Dim vArray() As String
        Dim vIntI As Integer
        vIntI = 0

        Dim extn As String
        extn = Path.GetExtension(vFilename)
        extn = extn.Replace(".", "").ToUpper

        vVariasPaginas = IIf(objReader.NumberOfPages > 1, "SI", "NO")   '-- para la columna de el Archivo de EXCEL


        Try
            Call InicializaVariables()
            vRamo = constvRamo
            For PageNumber As Integer = 1 To i
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                currentText = PdfTextExtractor.GetTextFromPage(objReader, PageNumber, strategy)

                ' The empty-policy check keeps the first header page. Later pages with the same
                ' marker do not overwrite the values.
                If (currentText.IndexOf("**RENOVACION**") > -1 Or currentText.IndexOf("**LIQUIDACION**") > -1) And vPoliza.Length = 0 Then
                    vPoliza = KUTICHIY(0, posfin, currentText, "Nro ", vbLf)
                    vCliente = KUTICHIY(0, posfin, currentText, "Contratante : ", vbLf)
                    ' If the label with a colon returns 'ERR', the client is taken as the line
                    ' after 'Contratante'.
                    vCliente = IIf(vCliente = "ERR", fDevuelveLinea(currentText, "Contratante", 0, 1), vCliente)
                    vFecIni = KUTICHIY(0, posfin, currentText, "Vigencia de la póliza: Del  ", " ")
                    ' The end date is the last 10 characters of the line after 'Moneda :'.
                    vMoneda_moneda = fDevuelveLinea(currentText, "Moneda :", 0, 1)
                    vFecFin = Right(vMoneda_moneda, 10)
                    vMoneda = IIf(currentText.IndexOf("Nuevos Soles") > -1, "SOL", "DOL")
                    ' Without the long validity label, both dates come from the rest of the
                    ' 'Vigencia del ' line: its first 10 characters give the start, and the text
                    ' after 'al ' within it gives the end.
                    If vFecIni = "ERR" Then
                        vMoneda_moneda = KUTICHIY(0, posfin, currentText, "Vigencia del ", vbLf)
                        vFecIni = Left(vMoneda_moneda, 10)
                        vFecFin = KUTICHIY(0, posfin, vMoneda_moneda, "al ", " ")
                    End If
                End If

                ' Recording happens on this page even if no header page was seen before it.
                If currentText.IndexOf("CONSIDERACIONES IMPORTANTES") > -1 Then
                    vPrima = KUTICHIY(0, posfin, currentText, "Total ", vbLf)
                    ' vLIQ is token 2 of the line after 'Importe'. A line with fewer than three
                    ' tokens throws.
                    vMoneda_moneda = fDevuelveLinea(currentText, "Importe", 0, 1)
                    vArray = Regex.Split(vMoneda_moneda, " ")
                    vLIQ = vArray(2)

                    ' Dates are recorded without the IsDate substitution, and the instalment
                    ' fields keep their reset values.
                    Call LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra, "0", "", "0", "0")
                    Call LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extn, vRamo, xCia)

                    Exit For

                End If

            Next
            objReader.Close()

        Catch ex As Exception
            objReader.Close()
            Throw
        End Try


    End Sub
    Sub RIMAC_ASIS_MEDICA_RENOVACION_JASPER(vFilename As String, vTipodoc As String, xCia As String)
        ' Handles three page-1 layouts and one premium page. A page 1 with 'N° CONTRATO' is
        ' recorded at once from that page alone. Otherwise a heading checked on page 1, or a
        ' second heading checked on any page, supplies the header. The first page with
        ' 'Consolidado de Primas' then gives the premium and receipt and records the row.
        Dim objReader As New PdfReader(vFilename)
        Dim i As Integer = objReader.NumberOfPages
        Dim currentText As String
        Dim xPrima As String = ""

        Dim extn As String
        extn = Path.GetExtension(vFilename)
        extn = extn.Replace(".", "").ToUpper

        vVariasPaginas = IIf(objReader.NumberOfPages > 1, "SI", "NO")   '-- para la columna de el Archivo de EXCEL
        Dim InfoList As New Dictionary(Of String, String)
        InfoList = objReader.Info

        Try

            Call InicializaVariables()
            vRamo = constvRamo
            For PageNumber As Integer = 1 To i
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                currentText = PdfTextExtractor.GetTextFromPage(objReader, PageNumber, strategy)
                ' This layout carries all values on page 1, so recording and exit happen right
                ' away.
                If PageNumber = 1 And currentText.IndexOf("N° CONTRATO") > -1 Then
                    vPoliza = fDevuelveLinea(currentText, "N° CONTRATO", 0, 1)
                    vLIQ = KUTICHIY(0, posfin, currentText, "LIQUIDACION NRO : ", " ")
                    vCliente = KUTICHIY(0, posfin, currentText, "CONTRATANTE : ", vbLf)
                    vFecIni = KUTICHIY(0, posfin, currentText, "VIGENCIA : ", " ")
                    ' The end date is searched from posini with ' AL ' and runs to the line end.
                    vFecFin = KUTICHIY(posini, posfin, currentText, " AL ", vbLf)
                    vMoneda = IIf(currentText.IndexOf("S/") > -1, "SOL", "DOL")
                    vPrima = KUTICHIY(0, posfin, currentText, "PRIMA TOTAL: S/ ", vbLf)

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    ' Recorded with literal non-financed instalment values.
                    Call LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    Call LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extn, vRamo, xCia)

                    Exit For

                End If

                ' Header layout that is recognised on page 1 only.
                If PageNumber = 1 And currentText.IndexOf("Ami Formacion Laboral") > -1 Then
                    vPoliza = KUTICHIY(0, posfin, currentText, "Nro ", vbLf)
                    vCliente = fDevuelveLinea(currentText, "Contratante", 0, 1)
                    ' Dates are searched inside the line after 'Código Corredor', not in the whole
                    ' page.
                    xPrima = fDevuelveLinea(currentText, "Código Corredor", 0, 1)
                    vFecIni = KUTICHIY(0, posfin, xPrima, "Vigencia del ", " ")
                    vFecFin = KUTICHIY(posini, posfin, xPrima, " al ", " ")
                    vMoneda = IIf(currentText.IndexOf("Nuevos Soles") > -1, "SOL", "DOL")

                End If

                ' This heading is checked on every page, so a later page with it replaces the
                ' header values.
                If currentText.IndexOf("Póliza Ami Full Salud Nro") > -1 Then
                    vPoliza = KUTICHIY(0, posfin, currentText, "Ami Full Salud Nro ", vbLf)
                    vCliente = fDevuelveLinea(currentText, "Contratante", 0, 1)
                    xPrima = fDevuelveLinea(currentText, "Código Corredor", 0, 1)
                    vFecIni = KUTICHIY(0, posfin, xPrima, "Vigencia del ", " ")
                    vFecFin = KUTICHIY(posini, posfin, xPrima, " al ", " ")
                    vMoneda = IIf(currentText.IndexOf("Nuevos Soles") > -1, "SOL", "DOL")

                End If

                ' The premium page records the row using whichever header values were read before
                ' it.
                If currentText.IndexOf("Consolidado de Primas") > -1 Then
                    vPrima = KUTICHIY(0, posfin, currentText, "Prima Comercial + IGV S/. ", vbLf)
                    ' vLIQ is token 6 of the second line after 'Vencimiento'. A line with fewer
                    ' than seven tokens throws.
                    xPrima = fDevuelveLinea(currentText, "Vencimiento", 0, 2)

                    Dim varray() As String = Regex.Split(xPrima, " ")
                    vLIQ = varray(6)
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    Call LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    Call LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extn, vRamo, xCia)

                    Exit For

                End If

            Next
            objReader.Close()

        Catch ex As Exception
            objReader.Close()
            Throw
        End Try


    End Sub

    '--- rimac - inclusion exctream
    Sub RIMAC_ASIS_MEDICA_INCLUSION_EXSTREAM(vFilename As String, vTipodoc As String, xCia As String)
        ' Works like the multi-page renewal parser above but starts from an '**ENDOSO**' page. The
        ' header, the premium from 'Consolidado de Primas' and the schedule are read from their
        ' pages, and recording happens on the payment-schedule page before scanning stops.
        Dim objReader As New PdfReader(vFilename)
        Dim i As Integer = objReader.NumberOfPages
        Dim currentText, xPrima, vDetalle As String
        xPrima = ""
        vDetalle = ""
        Dim vArray() As String
        Dim Vcontador As Integer = 0

        Dim extn As String
        extn = Path.GetExtension(vFilename)
        extn = extn.Replace(".", "").ToUpper

        vVariasPaginas = IIf(objReader.NumberOfPages > 1, "SI", "NO")   '-- para la columna de el Archivo de EXCEL
        Dim InfoList As New Dictionary(Of String, String)
        InfoList = objReader.Info

        Try

            Call InicializaVariables()
            vRamo = constvRamo
            For PageNumber As Integer = 1 To i
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                currentText = PdfTextExtractor.GetTextFromPage(objReader, PageNumber, strategy)

                ' Finding the marker page sets the document as financed.
                If currentText.IndexOf("**ENDOSO**") > -1 Then
                    VFinanciado = "S"
                    vPoliza = KUTICHIY(0, posfin, currentText, "Nro ", vbLf)
                    ' The client is the line after 'Contratante', with every ': ' removed.
                    vCliente = fDevuelveLinea(currentText, "Contratante", 0, 1)
                    vCliente = vCliente.Replace(": ", "")

                    vFecIni = KUTICHIY(0, posfin, currentText, "Vigencia del ", " ")
                    posini = posfin
                    vFecFin = KUTICHIY(posini, posfin, currentText, "al ", " ")

                    vMoneda = IIf(currentText.IndexOf("Nuevos Soles") > -1, "SOL", "DOL")

                End If

                ' The premium search starts at the 'Facturación :' position.
                If currentText.IndexOf("Consolidado de Primas") > -1 Then
                    posini = PosicionCadena(0, currentText, "Facturación :")
                    vPrima = KUTICHIY(posini, posfin, currentText, "Prima Comercial + IGV S/. ", vbLf)

                End If

                ' The first schedule row is two steps of fPaseEnter past 'Vencimiento'.
                If currentText.IndexOf("CRONOGRAMA, LUGAR Y FORMA DE PAGO DE LA PRIMA") > -1 Then

                    posini = PosicionCadena(0, currentText, "Vencimiento")
                    posini = fPaseEnter(currentText, posini, 2)
                    posfin = currentText.IndexOf(vbLf, posini)
                    vDetalle = currentText.Substring(posini, posfin - posini).Trim
                    xPrima = 1
                    ' Counts the first row plus each following line that IsNumeric accepts whole,
                    ' and copies tokens 2, 5 and 6 of the first row only.
                    While IsNumeric(xPrima)
                        Vcontador = Vcontador + 1
                        If Vimporteprimeraletra = "0" Then
                            vArray = Regex.Split(vDetalle, " ")
                            vLIQ = vArray(6)
                            Vimporteprimeraletra = vArray(2)
                            Vfechavencimientoprimeraletra = vArray(5)
                        End If
                        posini = fPaseEnter(currentText, posini, 1)
                        posfin = currentText.IndexOf(vbLf, posini)
                        posfin = IIf(posfin = -1, currentText.Length, posfin)
                        xPrima = currentText.Substring(posini, posfin - posini).Trim
                    End While
                    Vinicial = Vimporteprimeraletra
                    Vncupon = CStr(Vcontador).Trim

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    Vfechavencimientoprimeraletra = IIf(IsDate(Vfechavencimientoprimeraletra), Vfechavencimientoprimeraletra, "01/01/1900")

                    ' One financed row and one 'LIQ' entry, with dates that IsDate rejects
                    ' replaced.
                    Call LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra, "0", "", "0", "0")
                    Call LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extn, vRamo, xCia)

                    Exit For
                End If

            Next
            objReader.Close()

        Catch ex As Exception
            objReader.Close()
            Throw
        End Try


    End Sub

    Sub RIMAC_ASIS_MEDICA_INCLUSION_JASPER(vFilename As String, vTipodoc As String, xCia As String)
        ' Records from the first page containing 'LIQUIDACION NRO'. Dates are not passed through
        ' IsDate, and the instalment fields are the module's reset values.
        Dim objReader As New PdfReader(vFilename)
        Dim i As Integer = objReader.NumberOfPages
        Dim currentText As String
        Dim xPrima As String = ""
        Dim vDetalle As String = ""
        Dim Vcontador As Integer = 0

        Dim extn As String
        extn = Path.GetExtension(vFilename)
        extn = extn.Replace(".", "").ToUpper

        vVariasPaginas = IIf(objReader.NumberOfPages > 1, "SI", "NO")   '-- para la columna de el Archivo de EXCEL
        Dim InfoList As New Dictionary(Of String, String)
        InfoList = objReader.Info

        Try

            Call InicializaVariables()
            vRamo = constvRamo
            For PageNumber As Integer = 1 To i
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                currentText = PdfTextExtractor.GetTextFromPage(objReader, PageNumber, strategy)
                ' Pages without the label are skipped until one has it.
                If currentText.IndexOf("LIQUIDACION NRO") > -1 Then
                    ' The policy is the line after 'CONTRATO:'.
                    vPoliza = fDevuelveLinea(currentText, "CONTRATO:", 0, 1)
                    vLIQ = KUTICHIY(0, posfin, currentText, "LIQUIDACION NRO : ", " ")
                    vCliente = KUTICHIY(0, posfin, currentText, "CONTRATANTE : ", vbLf)
                    vFecIni = KUTICHIY(0, posfin, currentText, "VIGENCIA : ", " ")
                    ' The end date is searched from the offset left by the start-date lookup,
                    ' using 'AL ' up to the line end.
                    posini = posfin
                    vFecFin = KUTICHIY(posini, posfin, currentText, "AL ", vbLf)
                    vMoneda = IIf(currentText.IndexOf("S/") > -1, "SOL", "DOL")
                    vPrima = KUTICHIY(0, posfin, currentText, "PRIMA TOTAL: S/ ", vbLf)
                    ' Recording uses the module instalment fields, which this parser never
                    ' changes.
                    Call LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra, "0", "", "0", "0")
                    Call LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extn, vRamo, xCia)

                    Exit For

                End If


            Next
            objReader.Close()

        Catch ex As Exception
            objReader.Close()
            Throw
        End Try


    End Sub

    Sub RIMAC_ASIS_MEDICA_INFORME_HISTORICO(vFilename As String, vTipodoc As String, xCia As String)
        ' Indexes a historical affiliate report under vTipodoc. Page 1 gives vLIQ after the report
        ' title, and the first page listing 'PLAN DESCRIPCIÓN COTIZACIÓN' gives the policy, the
        ' text after 'Nuevos Soles '.
        Dim objReader As New PdfReader(vFilename)
        Dim i As Integer = objReader.NumberOfPages
        Dim currentText As String

        Dim extn As String
        extn = Path.GetExtension(vFilename)
        extn = extn.Replace(".", "").ToUpper

        vVariasPaginas = IIf(objReader.NumberOfPages > 1, "SI", "NO")   '-- para la columna de el Archivo de EXCEL
        Dim InfoList As New Dictionary(Of String, String)
        InfoList = objReader.Info

        Dim ArchivoOriginal As String = Path.GetFileName(vFilename)

        Try

            Call InicializaVariables()
            vRamo = constvRamo
            For PageNumber As Integer = 1 To i
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                currentText = PdfTextExtractor.GetTextFromPage(objReader, PageNumber, strategy)
                ' vLIQ is read only on page 1, before the policy page is found.
                If PageNumber = 1 Then
                    vLIQ = KUTICHIY(0, posfin, currentText, "INFORME HISTORICO DE CONTROL DE AFILIADOS ", vbLf)
                End If
                ' If page 1 itself lists the plan table, the entry is recorded right away.
                If currentText.IndexOf("PLAN DESCRIPCIÓN COTIZACIÓN") > -1 Then

                    vPoliza = KUTICHIY(0, posfin, currentText, "Nuevos Soles ", vbLf)

                    ' The policy and vLIQ come from different pages but are recorded together
                    ' here.
                    Call LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, extn, vRamo, xCia)
                    Exit For

                End If

            Next
            objReader.Close()

        Catch ex As Exception
            objReader.Close()
            Throw
        End Try


    End Sub

    Sub RIMAC_ASIS_MEDICA_ENDOSO(vFilename As String, vTipodoc As String, xCia As String)
        ' Indexes an endorsement from page 1 only, under vTipodoc.
        Dim objReader As New PdfReader(vFilename)
        Dim i As Integer = objReader.NumberOfPages
        Dim currentText As String

        Dim extn As String
        extn = Path.GetExtension(vFilename)
        extn = extn.Replace(".", "").ToUpper

        vVariasPaginas = IIf(objReader.NumberOfPages > 1, "SI", "NO")   '-- para la columna de el Archivo de EXCEL
        Dim InfoList As New Dictionary(Of String, String)
        InfoList = objReader.Info

        Dim ArchivoOriginal As String = Path.GetFileName(vFilename)


        Try

            Call InicializaVariables()
            vRamo = constvRamo
            For PageNumber As Integer = 1 To i
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                currentText = PdfTextExtractor.GetTextFromPage(objReader, PageNumber, strategy)
                ' The loop body acts on page 1 and then exits.
                If PageNumber = 1 Then
                    ' The text after 'Nro 01-' gets '00000' in front and serves as both the policy
                    ' and vLIQ. For example, '4567' becomes '000004567', and a failed lookup gives
                    ' '00000ERR'.
                    vLIQ = KUTICHIY(0, posfin, currentText, "Nro 01-", vbLf)
                    vLIQ = "00000" & vLIQ
                    vPoliza = vLIQ
                    Call LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, extn, vRamo, xCia)
                    Exit For

                End If


            Next
            objReader.Close()

        Catch ex As Exception
            objReader.Close()
            Throw
        End Try


    End Sub
    ''' <summary>
    ''' No PDF is opened. The policy comes from the file name through NumeroPoliza_de_Archivo, and
    ''' any error is passed on without recording.
    ''' </summary>
    Sub RIMAC_ASIS_MEDICA_INFORME_HISTORICO_PDFCreator(vFilename As String, vTipodoc As String, xCia As String)


        Dim extn As String
        extn = Path.GetExtension(vFilename)
        extn = extn.Replace(".", "").ToUpper


        Dim ArchivoOriginal As String = Path.GetFileName(vFilename)


        Try

            ' No PDF is read here, but vRamo still has to be set after the reset.
            Call InicializaVariables()
            vRamo = constvRamo
            vPoliza = NumeroPoliza_de_Archivo(vFilename, "")
            vLIQ = vPoliza
            ' Policy and vLIQ are the same file-derived value, recorded under vTipodoc.
            Call LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, extn, vRamo, xCia)


        Catch ex As Exception
            Throw

        End Try


    End Sub

    Sub RIMAC_ASIS_MEDICA_FOLA_RENOVACION(vFilename As String, vTipodoc As String, xCia As String)
        ' Reads a renewal whose header is on page 1 and whose premium and receipt are on page 2,
        ' where one row and one 'LIQ' entry are recorded. A one-page document records nothing.
        Dim objReader As New PdfReader(vFilename)
        Dim i As Integer = objReader.NumberOfPages
        Dim currentText As String

        Dim extn As String
        extn = Path.GetExtension(vFilename)
        extn = extn.Replace(".", "").ToUpper

        vVariasPaginas = IIf(objReader.NumberOfPages > 1, "SI", "NO")   '-- para la columna de el Archivo de EXCEL
        Dim InfoList As New Dictionary(Of String, String)
        InfoList = objReader.Info

        Try

            Call InicializaVariables()
            vRamo = constvRamo
            For PageNumber As Integer = 1 To i
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                currentText = PdfTextExtractor.GetTextFromPage(objReader, PageNumber, strategy)
                ' Header values are read from page 1 only.
                If PageNumber = 1 Then

                    vPoliza = KUTICHIY(0, posfin, currentText, "Nro ", vbLf)

                    ' Replace acts on every '02-' in the value. For example, '02-777' becomes
                    ' '00000777'.
                    vPoliza = vPoliza.Replace("02-", "00000")

                    ' If the label with a colon returns 'ERR', the client is taken as the line
                    ' after 'Contratante'.
                    vCliente = KUTICHIY(0, posfin, currentText, "Contratante : ", vbLf)
                    If vCliente = "ERR" Then
                        vCliente = fDevuelveLinea(currentText, "Contratante", 0, 1)
                    End If
                    vFecIni = KUTICHIY(0, posfin, currentText, "Vigencia del ", " ")
                    posini = posfin
                    vFecFin = KUTICHIY(posini, posfin, currentText, "al ", " ")
                    vMoneda = IIf(currentText.IndexOf("Nuevos Soles") > -1, "SOL", "DOL")

                End If

                ' Page 2 is used by position, not by a marker, so a document with a different page
                ' order reads the wrong page.
                If PageNumber = 2 Then
                    posini = PosicionCadena(0, currentText, "Facturación :")
                    vPrima = KUTICHIY(posini, posfin, currentText, "Prima Comercial + IGV S/. ", vbLf)

                    posini = PosicionCadena(0, currentText, "Vencimiento")
                    posini = fPaseEnter(currentText, posini, 2)
                    posfin = currentText.IndexOf(vbLf, posini)
                    ' vLIQ is token 6 of the row two steps of fPaseEnter past 'Vencimiento'. A
                    ' missing line feed or a row with fewer than seven tokens throws.
                    Dim varray() As String = Regex.Split(currentText.Substring(posini, posfin - posini).Trim, " ")
                    vLIQ = varray(6)
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    ' Recorded with literal non-financed instalment values.
                    Call LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    Call LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extn, vRamo, xCia)

                    Exit For


                End If


            Next
            objReader.Close()

        Catch ex As Exception
            objReader.Close()
            Throw
        End Try


    End Sub

    Sub RIMAC_ASIS_MEDICA_FOLA_RENOVACION_PDFCreator(vFilename As String, vTipodoc As String, xCia As String)
        ' Reads everything from page 1 and records one row and one 'LIQ' entry. The loop exits
        ' after that first page with no marker check.
        Dim objReader As New PdfReader(vFilename)
        Dim i As Integer = objReader.NumberOfPages
        Dim currentText As String
        Dim vForm1 As String = ""

        Dim extn As String
        extn = Path.GetExtension(vFilename)
        extn = extn.Replace(".", "").ToUpper

        vVariasPaginas = IIf(objReader.NumberOfPages > 1, "SI", "NO")   '-- para la columna de el Archivo de EXCEL
        Dim InfoList As New Dictionary(Of String, String)
        InfoList = objReader.Info

        Try

            Call InicializaVariables()
            vRamo = constvRamo
            For PageNumber As Integer = 1 To i
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                currentText = PdfTextExtractor.GetTextFromPage(objReader, PageNumber, strategy)

                ' vLIQ is the first token of the line after 'Pag. 1'.
                Dim varray() As String = Regex.Split(fDevuelveLinea(currentText, "Pag. 1", 0, 1), " ")
                vLIQ = varray(0)

                ' The policy is the text after 'Nº CONTRATO : ' up to the line end, with no prefix
                ' added.
                vPoliza = KUTICHIY(0, posfin, currentText, "Nº CONTRATO : ", vbLf)


                vCliente = fDevuelveLinea(currentText, "debidamente firmada", 0, 1)

                ' Start and end are the first and last 10 characters of the line after 'AVISO
                ' COBRANZA'.
                vForm1 = fDevuelveLinea(currentText, "AVISO COBRANZA", 0, 1)
                vFecIni = Left(vForm1, 10)
                vFecFin = Right(vForm1, 10)

                vMoneda = IIf(currentText.IndexOf("S/") > -1, "SOL", "DOL")

                ' The premium is the line after the company heading with 'S/' and 'PRIMA TOTAL :'
                ' removed and trimmed. For example, 'PRIMA TOTAL : S/ 300.00' becomes '300.00'.
                vForm1 = fDevuelveLinea(currentText, "RIMAC SEGUROS", 0, 1)
                vForm1 = vForm1.Replace("S/", "")
                vForm1 = vForm1.Replace("PRIMA TOTAL :", "")
                vPrima = vForm1.Trim


                vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                ' Dates are checked with IsDate first, and the row is recorded as not financed.
                Call LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                Call LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extn, vRamo, xCia)

                Exit For

            Next
            objReader.Close()

        Catch ex As Exception
            objReader.Close()
            Throw
        End Try


    End Sub

    Sub RIMAC_ASIS_MEDICA_FOLA_INCLUSION(vFilename As String, vTipodoc As String, xCia As String)
        ' Reads the header on page 1 and the premium and receipt on page 2, recording one row and
        ' one 'LIQ' entry there. When page 1 names a particular organisation, it instead hands the
        ' file to the parser defined right after this one. Errors are swallowed: the Catch closes
        ' the reader and returns without rethrowing.
        Dim objReader As New PdfReader(vFilename)
        Dim i As Integer = objReader.NumberOfPages
        Dim currentText As String

        Dim extn As String
        extn = Path.GetExtension(vFilename)
        extn = extn.Replace(".", "").ToUpper

        vVariasPaginas = IIf(objReader.NumberOfPages > 1, "SI", "NO")   '-- para la columna de el Archivo de EXCEL
        Dim InfoList As New Dictionary(Of String, String)
        InfoList = objReader.Info

        Try

            Call InicializaVariables()
            vRamo = constvRamo
            For PageNumber As Integer = 1 To i
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                currentText = PdfTextExtractor.GetTextFromPage(objReader, PageNumber, strategy)
                If PageNumber = 1 Then
                    ' Exit Try jumps to the statements after End Try, which close the reader and
                    ' call the next parser. Every other path leaves the Sub before reaching them.
                    If currentText.IndexOf("UNIVERSIDAD VALVOVIO") > -1 Then
                        Exit Try
                    End If
                    vPoliza = KUTICHIY(0, posfin, currentText, "Nro ", vbLf)
                    ' vCliente here is the text after 'RUC : ' up to a space.
                    vCliente = KUTICHIY(0, posfin, currentText, "RUC : ", " ")
                    vFecIni = KUTICHIY(0, posfin, currentText, "Vigencia del ", " ")
                    posini = posfin
                    vFecFin = KUTICHIY(posini, posfin, currentText, "al ", " ")
                    vMoneda = IIf(currentText.IndexOf("Nuevos Soles") > -1, "SOL", "DOL")

                End If

                ' Page 2 is used by position. The loop has no exit after it, but no later page is
                ' acted on.
                If PageNumber = 2 Then
                    posini = PosicionCadena(0, currentText, "Facturación :")
                    ' The premium label here is 'Prima Comercial ' without the IGV suffix.
                    vPrima = KUTICHIY(posini, posfin, currentText, "Prima Comercial ", vbLf)

                    posini = PosicionCadena(0, currentText, "Vencimiento")
                    posini = fPaseEnter(currentText, posini, 2)
                    posfin = currentText.IndexOf(vbLf, posini)

                    ' vLIQ is token 6 of the row two steps of fPaseEnter past 'Vencimiento'.
                    Dim varray() As String = Regex.Split(currentText.Substring(posini, posfin - posini).Trim, " ")
                    vLIQ = varray(6)
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    ' Recorded with literal non-financed instalment values.
                    Call LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    Call LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extn, vRamo, xCia)

                End If


            Next
            ' The normal path closes the reader and returns, so the handoff below is skipped.
            objReader.Close()
            Exit Sub

        Catch ex As Exception
            objReader.Close()
            Exit Sub
        End Try
        ' Reached only through Exit Try. The reader is closed before the next parser opens the
        ' same file.
        objReader.Close()
        RIMAC_ASIS_MEDICA_FOLA_INCLUSION_JASPER(vFilename, vTipodoc, xCia)

    End Sub

    Sub RIMAC_ASIS_MEDICA_FOLA_INCLUSION_JASPER(vFilename As String, vTipodoc As String, xCia As String)
        ' Records one row and one 'LIQ' entry from page 1. The loop has no early exit, but only
        ' page 1 is acted on.
        Dim objReader As New PdfReader(vFilename)
        Dim i As Integer = objReader.NumberOfPages
        Dim currentText As String

        Dim extn As String
        extn = Path.GetExtension(vFilename)
        extn = extn.Replace(".", "").ToUpper

        vVariasPaginas = IIf(objReader.NumberOfPages > 1, "SI", "NO")   '-- para la columna de el Archivo de EXCEL
        Dim InfoList As New Dictionary(Of String, String)
        InfoList = objReader.Info

        Try

            Call InicializaVariables()
            vRamo = constvRamo
            For PageNumber As Integer = 1 To i
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                currentText = PdfTextExtractor.GetTextFromPage(objReader, PageNumber, strategy)
                ' All values are read from page 1.
                If PageNumber = 1 Then
                    vLIQ = KUTICHIY(0, posfin, currentText, "LIQUIDACION NRO : ", " ")
                    vPoliza = fDevuelveLinea(currentText, "N° CONTRATO:", 0, 1)
                    ' Replace turns every '00000' into '02-'. For example, '0000012345' becomes
                    ' '02-12345'.
                    vPoliza = vPoliza.Replace("00000", "02-")
                    vCliente = KUTICHIY(0, posfin, currentText, "CONTRATANTE : ", vbLf)
                    vFecIni = KUTICHIY(0, posfin, currentText, "VIGENCIA : ", " ")
                    ' Copies posfin into posini so the end-date search starts there.
                    posini = posfin
                    vFecFin = KUTICHIY(posini, posfin, currentText, "AL ", vbLf)
                    vMoneda = IIf(currentText.IndexOf("S/") > -1, "SOL", "DOL")
                    ' The premium search also starts from posini, still set from before the
                    ' end-date lookup.
                    vPrima = KUTICHIY(posini, posfin, currentText, "LIQUIDACION DE PRIMA TOTAL: S/ ", vbLf)

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    ' Dates are checked with IsDate before recording.
                    Call LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    Call LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extn, vRamo, xCia)

                End If


            Next
            objReader.Close()

        Catch ex As Exception
            objReader.Close()
            Throw
        End Try


    End Sub

    Sub RIMAC_ASIS_MEDICA_FOLA_EXCLUSION(vFilename As String, vTipodoc As String, xCia As String)
        ' Records one row and one 'LIQ' entry for every page containing 'LIQUIDACION NRO'. There
        ' is no early exit, so each matching page adds a row.
        Dim objReader As New PdfReader(vFilename)
        Dim i As Integer = objReader.NumberOfPages
        Dim currentText As String
        Dim vForm1 As String = ""

        Dim extn As String
        extn = Path.GetExtension(vFilename)
        extn = extn.Replace(".", "").ToUpper

        vVariasPaginas = IIf(objReader.NumberOfPages > 1, "SI", "NO")   '-- para la columna de el Archivo de EXCEL
        Dim InfoList As New Dictionary(Of String, String)
        InfoList = objReader.Info

        Try

            Call InicializaVariables()
            vRamo = constvRamo
            For PageNumber As Integer = 1 To i
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                currentText = PdfTextExtractor.GetTextFromPage(objReader, PageNumber, strategy)
                ' Pages without the label are skipped.
                If currentText.IndexOf("LIQUIDACION NRO") > -1 Then
                    vMoneda = IIf(currentText.IndexOf("S/") > -1, "SOL", "DOL")

                    vPoliza = KUTICHIY(0, posfin, currentText, "Nº CONTRATO : ", vbLf)
                    ' The contract number passes through SinCEROS and gets '02-' in front.
                    vPoliza = "02-" & SinCEROS(vPoliza)

                    vCliente = fDevuelveLinea(currentText, "debidamente firmada", 0, 1)

                    ' The start is characters 0 to 9 and the end characters 11 to 20 of the line
                    ' after 'AVISO COBRANZA'. A line shorter than 21 characters makes Substring
                    ' throw.
                    vForm1 = fDevuelveLinea(currentText, "AVISO COBRANZA", 0, 1)
                    vFecIni = vForm1.Substring(0, 10).Trim
                    vFecFin = vForm1.Substring(11, 10).Trim

                    ' vLIQ is the first word of the line after 'Pag. 1'. A line without a space
                    ' makes Substring throw.
                    vForm1 = fDevuelveLinea(currentText, "Pag. 1", 0, 1)
                    vLIQ = vForm1.Substring(0, vForm1.IndexOf(" ")).Trim

                    ' The premium is the first word of the line after 'I.G.V.'.
                    vForm1 = fDevuelveLinea(currentText, "I.G.V.", 0, 1)

                    vPrima = vForm1.Substring(0, vForm1.IndexOf(" ")).Trim
                    ' The total is the text after '( - ) ' up to the next space.
                    vPrimaTOTAL = KUTICHIY(0, posfin, currentText, "( - ) ", " ")

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    ' Dates are checked with IsDate, and the row is recorded as not financed.
                    Call LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    Call LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extn, vRamo, xCia)

                End If

            Next
            objReader.Close()

        Catch ex As Exception
            objReader.Close()
            Throw
        End Try


    End Sub

    ''' <summary>
    ''' No PDF is opened. The policy comes from the file name and is indexed under vTipodoc, and any
    ''' error is passed on.
    ''' </summary>
    Sub RIMAC_ASIS_MEDICA_PLANBENEFICIOS(vFilename As String, vTipodoc As String, xCia As String)

        Dim extn As String
        extn = Path.GetExtension(vFilename)
        extn = extn.Replace(".", "").ToUpper


        Dim ArchivoOriginal As String = Path.GetFileName(vFilename)

        Try

            Call InicializaVariables()
            vRamo = constvRamo
            ' No page text is read. The policy depends only on the file path given.
            vPoliza = NumeroPoliza_de_Archivo(vFilename, "")
            vLIQ = vPoliza
            Call LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, extn, vRamo, xCia)

        Catch ex As Exception
            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Same as RIMAC_ASIS_MEDICA_PLANBENEFICIOS: the policy comes from the file name, nothing is
    ''' read from the PDF, and errors are passed on.
    ''' </summary>
    Sub RIMAC_ASIS_MEDICA_CONDICIONADO(vFilename As String, vTipodoc As String, xCia As String)

        Dim extn As String
        extn = Path.GetExtension(vFilename)
        extn = extn.Replace(".", "").ToUpper


        Dim ArchivoOriginal As String = Path.GetFileName(vFilename)

        Try

            Call InicializaVariables()
            vRamo = constvRamo
            ' The policy comes from the file path, and vLIQ repeats it for the index key.
            vPoliza = NumeroPoliza_de_Archivo(vFilename, "")
            vLIQ = vPoliza
            Call LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, extn, vRamo, xCia)

        Catch ex As Exception
            Throw

        End Try

    End Sub

    Sub RIMAC_ASIS_MEDICA_CONDICIONES_ENDOSO(vFilename As String, vTipodoc As String, xCia As String)
        ' Indexes from page 1 only, under vTipodoc. The loop exits after its first pass.
        Dim objReader As New PdfReader(vFilename)
        Dim i As Integer = objReader.NumberOfPages
        Dim currentText As String

        Dim extn As String
        extn = Path.GetExtension(vFilename)
        extn = extn.Replace(".", "").ToUpper

        vVariasPaginas = IIf(objReader.NumberOfPages > 1, "SI", "NO")   '-- para la columna de el Archivo de EXCEL
        Dim InfoList As New Dictionary(Of String, String)
        InfoList = objReader.Info

        Try

            Call InicializaVariables()
            For PageNumber As Integer = 1 To i
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                currentText = PdfTextExtractor.GetTextFromPage(objReader, PageNumber, strategy)
                vRamo = constvRamo
                ' '12-' is placed in front of the text after '4012 - '. The result is both the
                ' policy and vLIQ, so a failed lookup records '12-ERR'.
                vPoliza = "12-" & KUTICHIY(0, posfin, currentText, "4012 - ", vbLf)
                vLIQ = vPoliza

                Call LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, extn, vRamo, xCia)
                Exit For

            Next
            objReader.Close()

        Catch ex As Exception
            objReader.Close()
            Throw
        End Try


    End Sub


End Module
