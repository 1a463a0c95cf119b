' Reads insurance documents for the home line (branch text "DOMICILIARIO") from PDF files and
' turns them into records. Each reader opens the file with iTextSharp, extracts plain text page by
' page, looks for a layout's anchor heading, and lifts fields out by label with KUTICHIY,
' fDevuelveLinea and fixed offsets. The values go into module-level fields shared by all readers,
' so every reader calls InicializaVariables before its page loop. A reader passes what it gathered
' to LlenaMatriz_SP and/or LlenaMatriz_IA (or LlenaLiquidaciones) once, when the page that
' completes its record appears, then stops reading pages. Any exception closes the reader and is
' rethrown to the caller.
Imports System.Text.RegularExpressions
Imports System.IO

''' <summary>
''' Module fields live for the whole run and are shared by every reader, so values from one file
''' persist into the next unless InicializaVariables clears them.
''' </summary>
Module RG_DOMICILIARIO
    ''' <summary>
    ''' Branch name written into vRamo on every page and passed to every record call.
    ''' </summary>
    Private constvRamo As String = "DOMICILIARIO"
    ''' <summary>
    ''' Policy fields filled page by page; a field captured on an earlier page is still present when
    ''' a later page triggers the record call.
    ''' </summary>
    Dim vPoliza, vFecIni, vFecFin As String
    Dim vPFecIni, vPFecFin As Date
    Dim vPrima, vPrimaTOTAL As String, vPPrima As Double
    Dim vSumaasegurada, vInteres As String, vLIQ, VPLIQ As String, vMoneda As String, vCliente As String
    Dim vRamo, vPFilename, vPExtension, vPTipoDoc As String, VObs As String
    Dim vTieneEmision As String, vVariasPaginas As String, VCia As String
    ''' <summary>
    ''' posfin is handed to each KUTICHIY call; posini is also used directly as a character index
    ''' into the page text by one reader.
    ''' </summary>
    Dim posini As Integer, posfin As Integer
    Dim VFinanciado As String, Vinicial As String, Vncupon As String, Vimporteprimeraletra As String, Vfechavencimientoprimeraletra As String
    Dim vFecFinXX As String = ""
    ''' <summary>
    ''' Resets the shared fields to their empty or default values. It must run before any page is
    ''' read, or a field the current file never sets would carry the previous file's value into its
    ''' record.
    ''' </summary>
    Sub InicializaVariables()
        vPoliza = ""
        vCliente = ""
        vRamo = ""
        vMoneda = ""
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
        VObs = ""

        ' These defaults are passed as they stand by any reader that never assigns them, so the
        ' record calls always receive "N", "0" and a fixed date for these arguments.
        VFinanciado = "N"
        Vinicial = "0"
        Vncupon = "0"
        Vimporteprimeraletra = "0"
        Vfechavencimientoprimeraletra = "01/01/1900"

    End Sub
    ''' <summary>
    ''' This reader expects a header page, a page with the installment table and a risk page.
    ''' Client, dates, currency, policy and premium come from the header; the settlement number
    ''' comes from the installment page. The record is written when the risk page is reached, using
    ''' whatever the current and earlier pages supplied.
    ''' </summary>
    Sub MAPFRE_DOMICILIARIO_RENOVACION(vFilename As String, vTipodoc As String, xCia As String)
        Dim CadenaBase64 As String = ""
        ' The reader is opened before the Try, so a file that cannot be opened throws before any
        ' shared field is reset.
        Dim reader As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim numPages As Integer = reader.NumberOfPages()
        Dim text As String
        Dim text2 As String = ""
        Dim Subtotal As Double = 0
        Dim vPExtension As String = IO.Path.GetExtension(vFilename)
        vPExtension = vPExtension.Replace(".", "").ToUpper
        ' "SI" for documents with more than one page, otherwise "NO".
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")
        Dim metadata As New System.Collections.Generic.Dictionary(Of String, String)
        metadata = reader.Info

        Try
            InicializaVariables()
            For page As Integer = 1 To numPages
                ' A new strategy is created for each page because the strategy builds up the text
                ' it receives, and a reused one would mix the text of earlier pages into later
                ' ones.
                Dim strategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                text = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(reader, page, strategy)
                vRamo = constvRamo

                ' Header page: each value is the text between its label and the given end marker,
                ' either a space or the end of the line.
                If text.IndexOf("DATOS DEL CONTRATANTE") > -1 Then
                    vCliente = KUTICHIY(0, posfin, text, "Nombre ", "DNI")

                    vFecIni = KUTICHIY(0, posfin, text, "VIGENCIA DESDE ", " ")
                    vFecFin = KUTICHIY(0, posfin, text, "VIGENCIA HASTA ", " ")

                    ' Any "US$" on the page marks the policy as dollars; otherwise soles are
                    ' assumed.
                    vMoneda = IIf(text.IndexOf("US$") > -1, "DOL", "SOL")

                    vPoliza = KUTICHIY(0, posfin, text, "PÓLIZA Nº ", vbLf)
                    vPrima = KUTICHIY(0, posfin, text, "Prima Comercial ", vbLf)

                    ' Only the dollar marker is stripped from the premium, so the value reaches
                    ' the record with any remaining text.
                    vPrima = vPrima.Replace("US$", "")
                End If

                If text.IndexOf("Nº CUOTA") > -1 Then
                    text2 = fDevuelveLinea(text, "RECIBO", 0, 1)
                    ' The settlement number is the first word of the line selected after "RECIBO".
                    ' A line with no space makes Substring throw, and the exception ends the file.
                    vLIQ = text2.Substring(0, text2.IndexOf(" "))
                End If

                If text.IndexOf("DATOS DEL RIESGO") > -1 Then
                    VObs = KUTICHIY(0, posfin, text, "Ubicación del riesgo: ", vbLf)
                    ' The risk address is stripped of accents, punctuation and the characters
                    ' listed in QuitarCaracteresEspeciales before it is stored.
                    VObs = QuitarCaracteresEspeciales(VObs)

                    text2 = KUTICHIY(0, posfin, text, "Edificios ", vbLf)
                    ' Building and contents amounts are added only when numeric. For example,
                    ' Edificios 150000 and Contenido 20000 give 170000, and a missing contents
                    ' line gives 150000.
                    If IsNumeric(text2) Then Subtotal += CDbl(text2)

                    text2 = KUTICHIY(0, posfin, text, "Contenido ", vbLf)
                    If IsNumeric(text2) Then Subtotal += CDbl(text2)

                    vSumaasegurada = Subtotal.ToString

                    ' The risk page completes the record. If the installment page has not been
                    ' seen yet, vLIQ is still empty here.
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI",
vFilename, vCliente, vTipodoc, vRamo, xCia, VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra,
                       vSumaasegurada, VObs, vInteres, "0")
                    ' The same settlement number is passed as both the key and the value, with
                    ' "LIQ" as the document type.
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vPExtension, vRamo, xCia)
                    ' Only the first risk page produces a record; later pages are not read.
                    Exit For
                End If
            Next
            reader.Close()
        Catch ex As Exception
            ' Any exception ends processing of the file and is rethrown. The reader is
            ' closed, and nothing after the failing step is recorded.
            reader.Close()
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' This reader takes policy data from a collection-notice page and writes the record on the
    ''' page that describes the insured property. Both sections may sit on the same page, because
    ''' the checks run one after the other on each page.
    ''' </summary>
    Sub PACIFICO_DOMICILIARIO_RENOVACION_HPExstream(vFilename As String, vTipodoc As String, xCia As String)

        Dim CadenaBase64 As String = ""

        Dim reader As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim numPages As Integer = reader.NumberOfPages()
        Dim text As String

        Dim vPExtension As String = IO.Path.GetExtension(vFilename)
        vPExtension = vPExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")
        Dim metadata As New System.Collections.Generic.Dictionary(Of String, String)
        metadata = reader.Info

        Try
            InicializaVariables()
            For page = 1 To numPages
                Dim strategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                text = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(reader, page, strategy)
                vRamo = constvRamo

                ' Collection-notice page: client, validity, currency, settlement number, policy
                ' and premium.
                If text.IndexOf("AVISO DE COBRANZA") > -1 Then
                    vCliente = KUTICHIY(0, posfin, text, "Cliente : ", vbLf)

                    ' The dates are read by position rather than by label. Ten characters from
                    ' posini give the start date. Skipping 14 characters, the 10-character date
                    ' plus a 4-character separator such as " al ", gives the end date. For
                    ' "dd/mm/yyyy al dd/mm/yyyy", the second read starts exactly at the second
                    ' date.
                    posini = PosicionCadena(0, text, "Vigencia : ")
                    vFecIni = text.Substring(posini, 10).Trim
                    posini += 14
                    vFecFin = text.Substring(posini, 10).Trim
                    ' The currency is decided by the word for dollars anywhere on the page, with
                    ' soles as the fallback.
                    vMoneda = IIf(text.IndexOf("Dólares") > -1, "DOL", "SOL")

                    vLIQ = KUTICHIY(0, posfin, text, "AVISO DE COBRANZA N° ", vbLf)
                    vPoliza = KUTICHIY(0, posfin, text, "Póliza : ", vbLf)
                    vPrima = KUTICHIY(0, posfin, text, "Prima Comercial ", vbLf)
                End If
                If text.IndexOf("Datos del Inmueble Asegurado") > -1 Then
                    VObs = KUTICHIY(0, posfin, text, "Dirección ", vbLf)
                    ' The insured sum is tried under several labels in turn: contents plus
                    ' building, building only, building sum, then a soles label. The text "ERR" is
                    ' treated as a failed lookup, and the next label is tried.
                    If text.IndexOf("(Contenido + Edificación) US$ ") > -1 Then
                        vSumaasegurada = KUTICHIY(0, posfin, text, "(Contenido + Edificación) US$ ", vbLf)
                    Else
                        vSumaasegurada = KUTICHIY(0, posfin, text, "Edificación US$ ", vbLf)
                    End If
                    If vSumaasegurada = "ERR" Then
                        vSumaasegurada = KUTICHIY(0, posfin, text, "Suma Asegurada Inmueble US$ ", vbLf)
                    End If
                    If vSumaasegurada = "ERR" Then
                        vSumaasegurada = KUTICHIY(0, posfin, text, "(Inmueble + Bienes) S/ ", vbLf)
                    End If
                    ' When every label fails, the sum becomes zero instead of the marker text.
                    If vSumaasegurada = "ERR" Then vSumaasegurada = 0

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI",
vFilename, vCliente, vTipodoc, vRamo, xCia, VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra,
                       vSumaasegurada, VObs, vInteres, "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vPExtension, vRamo, xCia)
                    Exit For
                End If
            Next
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' This reader handles a payment-agreement document and writes only the file-index entry.
    ''' Settlement number and policy number are the same value, and the caller's document type is
    ''' passed through.
    ''' </summary>
    Sub PACIFICO_DOMICILIARIO_CONVENIO_HPExstream(vFilename As String, vTipodoc As String, xCia As String)

        Dim reader As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim numPages As Integer = reader.NumberOfPages()
        Dim text As String

        Dim vPExtension As String = IO.Path.GetExtension(vFilename)
        vPExtension = vPExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")
        Dim metadata As New System.Collections.Generic.Dictionary(Of String, String)
        metadata = reader.Info

        Try
            InicializaVariables()
            For page = 1 To numPages
                Dim strategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                text = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(reader, page, strategy)
                vRamo = constvRamo

                If text.IndexOf("CONVENIO DE PAGO DE PRIMAS") > -1 Then
                    ' Agreements show the policy under one of two labels. The second label's value
                    ' ends at a comma instead of the line end.
                    If text.IndexOf("Póliza N° ") > -1 Then
                        vPoliza = KUTICHIY(0, posfin, text, "Póliza N° ", vbLf)
                    Else
                        vPoliza = KUTICHIY(0, posfin, text, "Hogar N° ", ",")
                    End If

                    ' With no separate settlement number, the policy number is used as the
                    ' settlement key.
                    vLIQ = vPoliza
                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vPExtension, vRamo, xCia)

                    Exit For
                End If
            Next
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' This reader looks for a renewal-endorsement page and writes the record there when it finds a
    ''' numeric insured sum. Otherwise it keeps the captured fields and writes on the first page
    ''' showing the insured-property data or particular conditions. That can be the same page, since
    ''' both checks run in order.
    ''' </summary>
    Sub POSITIVA_DOMICILIARIO_RENOVACION(vFilename As String, vTipodoc As String, xCia As String)

        Dim CadenaBase64 As String = ""
        Dim reader As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim numPages As Integer = reader.NumberOfPages()
        Dim text As String

        Dim vPExtension As String = IO.Path.GetExtension(vFilename)
        vPExtension = vPExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")
        Dim metadata As New System.Collections.Generic.Dictionary(Of String, String)
        metadata = reader.Info

        Try
            InicializaVariables()
            For page = 1 To numPages
                Dim strategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                text = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(reader, page, strategy)

                vRamo = constvRamo

                If text.IndexOf("ENDOSO DE RENOVACIÓN") > -1 Then
                    vCliente = KUTICHIY(0, posfin, text, "Razón Social: ", vbLf)

                    vFecIni = KUTICHIY(0, posfin, text, "Inicio: ", " ")
                    vFecFin = KUTICHIY(0, posfin, text, "Término: ", " ")
                    vMoneda = IIf(text.IndexOf("US$") > -1, "DOL", "SOL")
                    vLIQ = KUTICHIY(0, posfin, text, "DE RENOVACIÓN Nº ", vbLf)
                    vPoliza = KUTICHIY(0, posfin, text, "Póliza N° ", vbLf)
                    vPrima = KUTICHIY(0, posfin, text, "Prima Comercial ", vbLf)
                    ' Both dollar and soles markers are removed so the premium holds only the
                    ' amount text.
                    vPrima = vPrima.Replace("US$", "")
                    vPrima = vPrima.Replace("S/", "")

                    VObs = KUTICHIY(0, posfin, text, "Ubicación de riesgo:", vbLf)
                    ' The building sum is read only when the page carries the insured-sum heading.
                    ' Otherwise vSumaasegurada stays empty, IsNumeric fails, and this page writes
                    ' nothing.
                    If text.IndexOf("Suma Asegurada :") > -1 Then
                        vSumaasegurada = KUTICHIY(0, posfin, text, "Edificio ", vbLf)
                        vSumaasegurada = vSumaasegurada.Replace("US$", "")
                        vSumaasegurada = vSumaasegurada.Replace("S/", "")
                    End If
                    ' Writing only with a numeric sum lets a later property page supply the sum
                    ' while keeping the endorsement fields gathered here.
                    If IsNumeric(vSumaasegurada) Then

                        LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI",
vFilename, vCliente, vTipodoc, vRamo, xCia, VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra,
                       vSumaasegurada, VObs, vInteres, "0")
                        LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vPExtension, vRamo, xCia)

                        Exit For
                    End If
                End If

                ' Fallback page: the address and insured sum are reread here. The policy, dates
                ' and premium keep whatever the endorsement page set, or stay empty if it never
                ' appeared.
                If text.IndexOf("Datos del Inmueble Asegurado") > -1 Or text.IndexOf("CONDICIONES PARTICULARES") > -1 Then
                    VObs = KUTICHIY(0, posfin, text, "Dirección", vbLf)
                    If text.IndexOf("(Contenido + Edificación) US$ ") > -1 Then
                        vSumaasegurada = KUTICHIY(0, posfin, text, "(Contenido + Edificación) US$ ", vbLf)
                    Else
                        vSumaasegurada = KUTICHIY(0, posfin, text, "Edificación US$ ", vbLf)
                    End If
                    If vSumaasegurada = "ERR" Then
                        vSumaasegurada = KUTICHIY(0, posfin, text, "Suma Asegurada Inmueble US$ ", vbLf)
                    End If
                    If vSumaasegurada = "ERR" Then
                        ' Last label tried; its value is trimmed because this label has no
                        ' trailing space.
                        vSumaasegurada = KUTICHIY(0, posfin, text, "Suma Asegurada US$", vbLf).Trim
                    End If
                    If vSumaasegurada = "ERR" Then vSumaasegurada = 0

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI",
vFilename, vCliente, vTipodoc, vRamo, xCia, VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra,
                       vSumaasegurada, VObs, vInteres, "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vPExtension, vRamo, xCia)
                    Exit For
                End If
            Next
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' This reader handles two layouts, chosen on page 1 by which policy label is present. Later
    ''' pages are read with the layout's rules. Layout 1 may expand a payment schedule into one
    ''' settlement per coupon before writing the summary record; layout 2 writes a single record.
    ''' </summary>
    Sub RIMAC_DOMICILIARIO_RENOVACION_PDFium(vFilename As String, vTipodoc As String, xCia As String)

        Dim CadenaBase64 As String = ""
        Dim reader As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim numPages As Integer = reader.NumberOfPages()
        Dim text As String
        ' nivel keeps the layout chosen on page 1 ("1" or "2") for all later pages.
        Dim text1 As String = "", nivel As String = "1"
        Dim posinicial, numerocupones, indice As Integer

        Dim vPExtension As String = IO.Path.GetExtension(vFilename)
        vPExtension = vPExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")
        Dim metadata As New System.Collections.Generic.Dictionary(Of String, String)
        metadata = reader.Info

        Try
            InicializaVariables()
            For page = 1 To numPages
                Dim strategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                text = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(reader, page, strategy)
                vRamo = constvRamo

                If page = 1 Then
                    ' When the value after "1402-" cannot be found (the marker "ERR"), the page is
                    ' treated as layout 2. That layout uses "1402 - " with spaces and reads the
                    ' remaining header fields differently.
                    vPoliza = KUTICHIY(0, posfin, text, "1402-", " ")
                    If vPoliza = "ERR" Then
                        nivel = "2"
                        vPoliza = KUTICHIY(0, posfin, text, "1402 - ", vbLf)
                        vCliente = fDevuelveLinea(text, "Trámite", 0, 1)
                        text1 = fDevuelveLinea(text, "Moneda", 0, 1)

                        ' In layout 2 the dates come from the line selected after "Moneda": the
                        ' start date follows "del" with two spaces and the end date follows "al".
                        vFecIni = KUTICHIY(0, posfin, text1, "del  ", " ")
                        vFecFin = KUTICHIY(0, posfin, text1, "al ", " ")
                        vMoneda = IIf(text.IndexOf("US$") > -1, "DOL", "SOL")
                    Else
                        vCliente = fDevuelveLinea(text, "PRIMA COMERCIAL", 0, 1)
                        text1 = fDevuelveLinea(text, "DIRECCIÓN DE COBRANZA", 0, 1)
                        ' In layout 1 the selected line is split on single spaces. The first token
                        ' is the start date and the third is the end date, so "A x B" gives A and
                        ' B.
                        Dim temp As String() = System.Text.RegularExpressions.Regex.Split(text1, " ")
                        vFecIni = temp(0)
                        vFecFin = temp(2)
                        vMoneda = IIf(text.IndexOf("US$") > -1, "DOL", "SOL")

                        ' The layout 1 premium is the line selected after "I.G.V.". It is later
                        ' replaced if coupons are expanded.
                        vPrima = fDevuelveLinea(text, "I.G.V.", 0, 1).Trim
                    End If
                End If

                If nivel = "1" Then
                    ' The sum and address are captured only once, on the first page that mentions
                    ' an insured sum, because the check requires vSumaasegurada to be still empty.
                    If text.IndexOf("Suma Asegurada") > -1 And vSumaasegurada = "" Then
                        If text.IndexOf("LOCAL 001") > -1 Then
                            VObs = fDevuelveLinea(text, "LOCAL 001", 0, 1).Trim
                        Else
                            ' Without a "LOCAL 001" line, the address is taken from the third
                            ' selected line after the procedure-number label.
                            VObs = fDevuelveLinea(text, "Trámite N°", 0, 3).Trim
                        End If

                        vSumaasegurada = fDevuelveLinea(text, "DOMICILIARIO Sección", 0, 1).Trim
                    End If

                    ' The payment-agreement page ends the reading. If it shows "1 LQ ", that
                    ' single settlement number is used; otherwise the coupon table is parsed.
                    If text.IndexOf("Según Convenio de Pago") > -1 Then

                        If text.IndexOf("1 LQ ") > -1 Then
                            vLIQ = KUTICHIY(0, posfin, text, "1 LQ ", " ")
                        Else
                            'Obtener numero de cupones
                            For fila = 1 To 40
                                ' Finds the first line, within 40 offsets of the marker, whose
                                ' text is exactly "1"; its offset marks where the coupon numbers
                                ' start.
                                text1 = fDevuelveLinea(text, "automáticamente suspe", 0, fila)
                                If text1 = "1" Then
                                    indice = fila
                                    Exit For
                                End If
                            Next
                            ' Counts consecutive single-character lines from that offset, stopping
                            ' at the first longer line. Coupon numbers of two or more digits
                            ' therefore end the count.
                            numerocupones = 1
                            For posinicial = indice To 40
                                text1 = fDevuelveLinea(text, "automáticamente suspe", 0, posinicial)
                                If text1.Length > 1 Then Exit For
                                numerocupones += 1
                            Next

                            numerocupones -= 1 'Se le esta restando una linea, de la linea final
                            indice -= 1 'Eso es el primer cupón

                            For nn = 1 To numerocupones
                                Vncupon = nn.ToString
                                ' The table is read as blocks of numerocupones lines: numbers,
                                ' then an unused block, then settlement numbers, premiums and due
                                ' dates. Example: "1","2","3" at offsets 5 to 7 give indice 4 and
                                ' three coupons. Coupon 1 then takes its settlement number from
                                ' offset 11, its premium from 14 and its due date from 17.
                                vLIQ = fDevuelveLinea(text, "automáticamente suspe", 0, indice + numerocupones * 2 + nn)
                                vPrima = fDevuelveLinea(text, "automáticamente suspe", 0, indice + numerocupones * 3 + nn)
                                Vfechavencimientoprimeraletra = fDevuelveLinea(text, "automáticamente suspe", 0, indice + numerocupones * 4 + nn)

                                ' One settlement is recorded per coupon, with that coupon's
                                ' number, premium and due date, and with fixed values for the
                                ' other arguments.
                                LlenaLiquidaciones(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO",
vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", Vncupon, "0", Vfechavencimientoprimeraletra, vSumaasegurada.Trim, VObs, "0", "0")
                            Next
                        End If

                        ' The summary record receives the last coupon's settlement number and
                        ' premium when coupons were expanded. The premium is also passed as the
                        ' final argument.
                        LlenaMatriz_SP_de_Liquidacion(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO",
vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", vSumaasegurada.Trim, VObs, "0", vPrima)
                        LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vPExtension, vRamo, xCia)

                        Exit For
                    End If
                Else
                    If nivel = "2" Then
                        If text.IndexOf("Suma Asegurada") > -1 And vSumaasegurada = "" Then
                            If text.IndexOf("LOCAL 001") > -1 Then
                                VObs = fDevuelveLinea(text, "LOCAL 001", 0, 1).Trim
                            Else
                                VObs = fDevuelveLinea(text, "Trámite N°", 0, 3).Trim
                            End If

                            vSumaasegurada = fDevuelveLinea(text, "DOMICILIARIO Sección", 0, 1).Trim
                        End If

                        If text.IndexOf("Según Convenio de Pago") > -1 Then
                            If text.IndexOf("1 LQ ") > -1 Then
                                vLIQ = KUTICHIY(0, posfin, text, "1 LQ ", " ")
                            Else
                                ' Without "1 LQ ", the settlement number is the first line within
                                ' 40 offsets of the marker that is numeric and longer than eight
                                ' characters after trimming.
                                For n = 1 To 40
                                    text1 = fDevuelveLinea(text, "automáticamente suspe", 0, n)

                                    If (text1.Trim.Length > 8) And IsNumeric(text1) Then
                                        vLIQ = text1
                                        Exit For
                                    End If
                                Next

                            End If
                            ' The premium label is matched with its run of spaces exactly as
                            ' written, so any change in spacing makes the lookup fail.
                            vPrima = KUTICHIY(0, posfin, text, "Comercial             ", vbLf)
                            LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI",
vFilename, vCliente, vTipodoc, vRamo, xCia, VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra,
                       vSumaasegurada, VObs, vInteres, "0")
                            LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vPExtension, vRamo, xCia)

                            Exit For
                        End If

                    End If

                End If

            Next
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' This reader handles a payment agreement and writes only the file-index entry. The settlement
    ''' number comes from the "Total: " line and the policy from after the "Nro. 1402-" label.
    ''' </summary>
    Sub RIMAC_DOMICILIARIO_CONVENIO_NINGUNO(vFilename As String, vTipodoc As String, xCia As String)

        Dim reader As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim numPages As Integer = reader.NumberOfPages()
        Dim text As String, Prima As String = ""

        Dim vPExtension As String = IO.Path.GetExtension(vFilename)
        vPExtension = vPExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")
        Dim metadata As New System.Collections.Generic.Dictionary(Of String, String)
        metadata = reader.Info

        Try
            InicializaVariables()
            For page = 1 To numPages
                Dim strategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                text = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(reader, page, strategy)
                vRamo = constvRamo

                If text.IndexOf("Convenio de Pago de Primas") > -1 Then
                    Prima = fDevuelveLinea(text, "Total: ", 0, 1)
                    ' The settlement number is everything before the first space of the line
                    ' selected after "Total: ". A line with no space gives IndexOf -1, and Left
                    ' then throws.
                    vLIQ = Left(Prima, Prima.IndexOf(" ")).Trim
                    vPoliza = KUTICHIY(0, posfin, text, "Nro. 1402-", vbLf)
                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vPExtension, vRamo, xCia)
                    Exit For
                End If
            Next
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' This reader handles an endorsement's payment agreement: the policy is the second word of a
    ''' selected line, and the settlement number follows "N° ". Only the file-index entry is
    ''' written.
    ''' </summary>
    Sub RIMAC_DOMICILIARIO_ENDOSO_NINGUNO(vFilename As String, vTipodoc As String, xCia As String)

        Dim reader As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim numPages As Integer = reader.NumberOfPages()
        Dim text As String, Prima As String = ""

        Dim vPExtension As String = IO.Path.GetExtension(vFilename)
        vPExtension = vPExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")
        Dim metadata As New System.Collections.Generic.Dictionary(Of String, String)
        metadata = reader.Info

        Try
            InicializaVariables()
            For page = 1 To numPages
                Dim strategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                text = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(reader, page, strategy)
                vRamo = constvRamo

                If text.IndexOf("Convenio de Pago de Primas") > -1 Then
                    Prima = fDevuelveLinea(text, "casasegura)", 0, 1)
                    Dim temp As String() = System.Text.RegularExpressions.Regex.Split(Prima, " ")

                    ' The line selected after "casasegura)" is split on single spaces, and the
                    ' second token is taken as the policy. A line with one token makes this index
                    ' throw.
                    vPoliza = temp(1)
                    vLIQ = KUTICHIY(0, posfin, text, "N° ", vbLf)

                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vPExtension, vRamo, xCia)
                    Exit For
                End If
            Next
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' Shared field, cleared by InicializaVariables.
    ''' </summary>
    Dim vCaracter As String = ""
    ''' <summary>
    ''' Removes every occurrence of each character in chars from the text, one character at a time;
    ''' removed characters are not replaced. With the default set, "Av. Perú 12-B" becomes "Av. Per
    ''' 12B": the accented vowel and the hyphen are removed, while the period and spaces stay.
    ''' </summary>
    Public Function QuitarCaracteresEspeciales(cadena As String, Optional chars As String = "º<>{}[]^+,;-/*?¿!$%&/¨Ññ='áéíóúÁÉÍÓÚ¡|@Ã›" & """") As String
        ' On Error Resume Next makes a failing step continue with the next statement, so the
        ' function returns the text as processed so far.
        On Error Resume Next
        Dim i As Integer
        Dim s As String = cadena
        ' Len and Mid are 1-based, so the loop visits each character of chars exactly once.
        For i = 1 To Len(chars)
            ' Reemplazar por "" (vacío) el caracter a eliminar
            s = Replace(s, Mid(chars, i, 1), "")
        Next
        Return s
    End Function
End Module
