''' <summary>
''' Reads renewal PDFs of contractor all-risk policies, with one procedure for each issuer's page
''' layout, and passes the extracted values to LlenaMatriz_SP and LlenaMatriz_IA. Each procedure
''' opens the file with iTextSharp and resets the module-level fields through InicializaVariables.
''' It then walks the pages in order, testing each page's text for fixed marker strings and filling
''' fields from the pages that match. A closing marker triggers the two record calls and ends the
''' loop, so a file without that marker produces no record. Fields are shared by every procedure
''' here, so a value found on an earlier page survives until that marker.
''' </summary>
Module RG_CAR
    Dim vPoliza, vFecIni, vFecFin As String
    Dim vPFecIni, vPFecFin As Date
    Dim vPrima, vPrimaTOTAL As String
    Dim vPPrima As Double
    Dim vLIQ, VPLIQ As String
    Dim vMoneda, vCliente, vRamo As String
    Dim vPFilename, vPExtension, vPTipoDoc, vTieneEmision, vVariasPaginas As String
    Dim VCia As String
    Dim posini, posfin As Integer
    Dim VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra As String
    Dim vSumaasegurada, vInteres, VObs As String
    Private constvRamo As String = "TODO RIESGO (CAR)"

    Private vFecFinXX As String = ""
    Private vCaracter As String = ""
    ''' <summary>
    ''' Resets the per-document fields. Text fields become "", the sum insured becomes "0" and
    ''' posini and posfin become 1. The financing fields take "N", "0" and the sentinel date
    ''' "01/01/1900". vRamo is cleared too, which is why each parser assigns constvRamo only after
    ''' calling this.
    ''' </summary>
    Public Sub InicializaVariables()
        vPoliza = "" : vRamo = "" : vMoneda = "" : vTieneEmision = "" : vCliente = ""
        vLIQ = "" : vPrima = "" : vPrimaTOTAL = "" : vSumaasegurada = "0" : vInteres = ""
        vFecIni = "" : vFecFin = ""
        posini = 1 : posfin = 1 : vFecFinXX = "" : vCaracter = "" : VObs = ""
        VFinanciado = "N" : Vinicial = "0" : Vncupon = "0" : Vimporteprimeraletra = "0"
        Vfechavencimientoprimeraletra = "01/01/1900"
    End Sub

    Public Sub CHUBB_CAR_RENOVACION(vFilename As String, vTipodoc As String, xCia As String)
        ' The reader is created before the Try, so a missing or unreadable file raises to the
        ' caller. Later failures end in the Catch, which closes the reader and raises them again.
        Dim pdfReader As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim uPag As Integer = pdfReader.NumberOfPages
        Dim lineaBC As String
        Dim cadenarecibo As String = ""
        Dim vCambia = True

        Dim vExtension As String = IO.Path.GetExtension(vFilename)
        ' For example, "C:\docs\poliza.pdf" gives ".pdf" and then "PDF"; a name without an
        ' extension stays "".
        vExtension = vExtension.Replace(".", "").ToUpper
        ' "SI" when the document has more than one page, otherwise "NO".
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim oInfo As New Dictionary(Of String, String)
        oInfo = pdfReader.Info
        Try
            InicializaVariables()
            vRamo = constvRamo

            For I = 1 To uPag
                ' A new SimpleTextExtractionStrategy is built for every page because the strategy
                ' accumulates the text it receives; reusing one would make lineaBC hold every
                ' earlier page as well.
                Dim Strategia As iTextSharp.text.pdf.parser.ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy
                lineaBC = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, I, Strategia)

                ' Marker tests use IndexOf, which is case-sensitive, so a page spelling the marker
                ' in other capitals is skipped.
                If lineaBC.IndexOf("TODO RIESGO CONTRATISTA") > -1 Then
                    ' The offset lands inside the 23-character marker. For example, if the marker
                    ' starts at index 120, posini is 130.
                    posini = lineaBC.IndexOf("TODO RIESGO CONTRATISTA") + 10
                    vPoliza = KUTICHIY(posini, posfin, lineaBC, "TODO RIESGO CONTRATISTA ", " ")

                    vCliente = fDevuelveLinea(lineaBC, "SOLES  S/ ", 0, 1)
                    ' The currency is decided by whether "S/" appears anywhere on the page. Any
                    ' page lacking it is taken as dollars, even if the amounts sit on another
                    ' page.
                    vMoneda = IIf(lineaBC.IndexOf("S/") > -1, "SOL", "DOL")

                    posini = lineaBC.IndexOf("TODO RIESGO CONTRATISTA") + 10
                    cadenarecibo = fDevuelveLinea(lineaBC, "TODO RIESGO CONTRATISTA", posini, 5)
                    ' The line is split by fixed positions: characters 0–9 are the start date,
                    ' character 10 is the separator, and characters 11–20 are the end date. A line
                    ' shorter than 21 characters makes Substring throw, which ends in the Catch.
                    vFecIni = cadenarecibo.Substring(0, 10).Trim
                    vFecFin = cadenarecibo.Substring(11, 10).Trim
                    ' Text that IsDate rejects is replaced by the sentinel "01/01/1900", so
                    ' downstream code always receives something date-shaped.
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    vPrima = fDevuelveLinea(lineaBC, "ASEGURADO:", 0, 3)
                    ' Drops the currency symbol so only the amount text remains, e.g. "S/
                    ' 1,250.00" becomes "1,250.00".
                    vPrima = vPrima.Replace("S/", "").Trim
                    vSumaasegurada = KUTICHIY(0, posfin, lineaBC, "SOLES  S/ ", Chr(10))


                End If

                ' The marker stops before the number sign, so it matches whatever character
                ' follows the N.
                If lineaBC.IndexOf("Convenio de Pago N") > -1 Then
                    vLIQ = fDevuelveLinea(lineaBC, "Convenio de Pago N", 0, 1)
                    vLIQ = SinCEROS(vLIQ)

                End If

                ' This marker ends the scan: the record is written with whatever the earlier
                ' blocks collected on this page or previous pages, and later pages are never read.
                If lineaBC.IndexOf("Ubicación de la Obra") > -1 Then
                    VObs = fDevuelveLinea(lineaBC, "Ubicación de la Obra", 0, 1)

                    ' The literal arguments repeat the reset values of the financing fields ("N",
                    ' "0", "0", "0", "01/01/1900"), which no parser in this module assigns.
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, _
                 vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", vSumaasegurada, VObs, "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExtension, vRamo, xCia)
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
    ''' Parses a layout keyed by "CAPITAL  SOCIAL" (two spaces), "NRO. CUOTA" and, as the closing
    ''' marker, "UBICACION  DEL  RIESGO". Blocks run on every matching page, so the last match
    ''' before the closing page wins.
    ''' </summary>
    Public Sub MAPFRE_CAR_RENOVACION(vFilename As String, vTipodoc As String, xCia As String)
        Dim pdfReader As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim uPag As Integer = pdfReader.NumberOfPages
        Dim lineaBC, cadenarecibo As String
        cadenarecibo = ""
        Dim vCambia = True

        Dim vExtension As String = IO.Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim oInfo As New Dictionary(Of String, String)
        oInfo = pdfReader.Info
        Try
            InicializaVariables()
            vRamo = constvRamo

            For I = 1 To uPag
                Dim Strategia As iTextSharp.text.pdf.parser.ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy
                lineaBC = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, I, Strategia)
                If lineaBC.IndexOf("CAPITAL  SOCIAL") > -1 Then
                    vPoliza = fDevuelveLinea(lineaBC, "Direccion:", 0, 1)

                    vCliente = fDevuelveLinea(lineaBC, "DATOS DEL CONTRATANTE ", 0, 3)
                    vMoneda = IIf(lineaBC.IndexOf("S/") > -1, "SOL", "DOL")

                    ' Policy and dates are both read from the "Direccion:" marker, with 1 and 2 as
                    ' the last argument, so both depend on the same fixed layout below that label.
                    cadenarecibo = fDevuelveLinea(lineaBC, "Direccion:", 0, 2)
                    ' The start date is the first ten characters of that line, and the end date is
                    ' the text following "Hrs. ".
                    vFecIni = cadenarecibo.Substring(0, 10).Trim
                    vFecFin = KUTICHIY(0, posfin, cadenarecibo, "Hrs. ", " ")
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    vPrima = KUTICHIY(0, posfin, lineaBC, "Prima Comercial ", Chr(10))

                End If

                If lineaBC.IndexOf("NRO. CUOTA") > -1 Then
                    cadenarecibo = fDevuelveLinea(lineaBC, "NRO. CUOTA", 0, 7)
                    ' vLIQ is the text before the first space. If the line has no space, IndexOf
                    ' gives -1, so Substring(0, -1) throws and the Catch closes the reader.
                    vLIQ = cadenarecibo.Substring(0, cadenarecibo.IndexOf(" ")).Trim
                End If
                If lineaBC.IndexOf("UBICACION  DEL  RIESGO") > -1 Then
                    ' Sum insured and observation come from the same "EQUIPOS :" marker, with 2
                    ' and 1 as the last argument.
                    vSumaasegurada = fDevuelveLinea(lineaBC, "EQUIPOS :", 0, 2)
                    VObs = fDevuelveLinea(lineaBC, "EQUIPOS :", 0, 1)
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, _
                   vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", _
                   "01/01/1900", vSumaasegurada, VObs, "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExtension, vRamo, xCia)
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
    ''' Collects values from several pages. The "AVISO DE COBRANZA" page gives vLIQ and currency,
    ''' and the first "CONVENIO  DE  PAGO  DE  PRIMAS" page gives policy and dates. The first
    ''' "CAPITAL SOCIAL SUSCRITO Y PAGADO" page gives client and premium, and the section page
    ''' records the result.
    ''' </summary>
    Public Sub PACIFICO_CAR_RENOVACION(vFilename As String, vTipodoc As String, xCia As String)
        Dim pdfReader As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim uPag As Integer = pdfReader.NumberOfPages
        Dim lineaBC, cadenarecibo As String
        cadenarecibo = ""
        Dim vCambia = True
        Dim vcambia1 = True
        Dim vExtension As String = IO.Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim oInfo As New Dictionary(Of String, String)
        oInfo = pdfReader.Info
        Try
            InicializaVariables()
            vRamo = constvRamo

            For I = 1 To uPag
                Dim Strategia As iTextSharp.text.pdf.parser.ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy
                lineaBC = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, I, Strategia)

                If lineaBC.IndexOf("AVISO DE COBRANZA") > -1 Then
                    vLIQ = KUTICHIY(0, posfin, lineaBC, "AVISO DE COBRANZA N° ", Chr(10))
                    ' Here the test is "S/." with a period, so a page showing only "S/" counts as
                    ' "DOL". If no notice page comes before the section page, vMoneda stays ""
                    ' from the reset.
                    vMoneda = IIf(lineaBC.IndexOf("S/.") > -1, "SOL", "DOL")

                End If

                ' vCambia limits this block to the first matching page; later repeats of the
                ' payment-agreement text cannot overwrite policy or dates.
                If lineaBC.IndexOf("CONVENIO  DE  PAGO  DE  PRIMAS") > -1 And vCambia = True Then
                    vPoliza = KUTICHIY(0, posfin, lineaBC, "Póliza N° ", Chr(10))
                    vFecIni = KUTICHIY(posini, posfin, lineaBC, "vigencia del ", " ")
                    vFecFin = KUTICHIY(posini, posfin, lineaBC, "al ", " ")
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    vCambia = False

                End If
                ' vcambia1 likewise keeps the client and premium from the first page that carries
                ' this text.
                If lineaBC.IndexOf("CAPITAL SOCIAL SUSCRITO Y PAGADO") > -1 And vcambia1 Then
                    vCliente = fDevuelveLinea(lineaBC, "VIGENCIA", 0, 1)
                    vPrima = fDevuelveLinea(lineaBC, "CAPITAL SOCIAL SUSCRITO Y PAGADO", 0, 1)
                    ' Strips the label so only the amount remains.
                    vPrima = vPrima.Replace("PRIMA COMERCIAL", "").Trim
                    vcambia1 = False
                End If
                ' The closing marker: observation and sum insured are read here, then the record
                ' is written and the loop stops.
                If lineaBC.IndexOf("SECCION: TODO RIESGO CONTRATISTA (CAR)") > -1 Then
                    VObs = fDevuelveLinea(lineaBC, "ASEGURADO :", 0, 2)
                    vSumaasegurada = fDevuelvePalabraATRAS(lineaBC, 0, ".00", Chr(10)).Trim
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, _
                                vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", _
                                "01/01/1900", vSumaasegurada.Trim, VObs, "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExtension, vRamo, xCia)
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
    ''' Every field comes from the single page containing "PÓLIZA DE SEGURO DE CAR", which also
    ''' writes the record. Other pages are passed over, and a file without that text produces no
    ''' record.
    ''' </summary>
    Public Sub POSITIVA_CAR_RENOVACION(vFilename As String, vTipodoc As String, xCia As String)
        Dim pdfReader As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim uPag As Integer = pdfReader.NumberOfPages
        Dim lineaBC, cadenarecibo As String
        cadenarecibo = ""
        Dim vCambia = True

        Dim vExtension As String = IO.Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim oInfo As New Dictionary(Of String, String)
        oInfo = pdfReader.Info
        Try
            InicializaVariables()
            vRamo = constvRamo

            For I = 1 To uPag
                Dim Strategia As iTextSharp.text.pdf.parser.ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy
                lineaBC = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, I, Strategia)

                If lineaBC.IndexOf("PÓLIZA DE SEGURO DE CAR") > -1 Then

                    vPoliza = KUTICHIY(0, posfin, lineaBC, "Póliza N° ", Chr(10))
                    vCliente = KUTICHIY(0, posfin, lineaBC, "Social: ", Chr(10))
                    vMoneda = IIf(lineaBC.IndexOf("S/") > -1, "SOL", "DOL")

                    vFecIni = KUTICHIY(0, posfin, lineaBC, "Inicio: ", " ")
                    vFecFin = KUTICHIY(0, posfin, lineaBC, "Término: ", " ")
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    VObs = fDevuelveLinea(lineaBC, "Ubicación de Riesgo", 0, 1)
                    ' Removes the "Dirección: " label that the extracted line carries.
                    VObs = VObs.Replace("Dirección: ", "")

                    vSumaasegurada = KUTICHIY(0, posfin, lineaBC, "Asegurada : S/", ".00")
                    vPrima = KUTICHIY(0, posfin, lineaBC, "Comercial S/ ", Chr(10))
                    vLIQ = KUTICHIY(0, posfin, lineaBC, "Proforma Nro.  ", " ")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, _
                                 vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", _
                                 "01/01/1900", vSumaasegurada, VObs, "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExtension, vRamo, xCia)
                    Exit For


                End If


            Next

            pdfReader.Close()
        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try

    End Sub

    Public Sub RIMAC_CAR_RENOVACION(vFilename As String, vTipodoc As String, xCia As String)
        Dim pdfReader As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim uPag As Integer = pdfReader.NumberOfPages
        Dim lineaBC, cadenarecibo As String
        cadenarecibo = ""
        Dim vCambia = True

        Dim vExtension As String = IO.Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim oInfo As New Dictionary(Of String, String)
        oInfo = pdfReader.Info
        Try
            InicializaVariables()
            vRamo = constvRamo

            For I = 1 To uPag
                Dim Strategia As iTextSharp.text.pdf.parser.ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy
                lineaBC = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, I, Strategia)

                If lineaBC.IndexOf("POLIZA TODO RIESGO CONTRATISTA DE OBRAS (CAR)") > -1 Then

                    ' The policy number is read after the fixed prefix "3311 - ".
                    vPoliza = KUTICHIY(0, posfin, lineaBC, "3311 - ", Chr(10))
                    vCliente = fDevuelveLinea(lineaBC, "Asegurado", 0, 1)
                    vMoneda = IIf(lineaBC.IndexOf("S/") > -1, "SOL", "DOL")

                    ' A space is appended so the end date, which is last on the line, is still
                    ' followed by the space passed as the terminator below.
                    cadenarecibo = fDevuelveLinea(lineaBC, "Periodo de la obra", 0, 1) & " "
                    vFecIni = KUTICHIY(0, posfin, cadenarecibo, "Del ", " ")
                    vFecFin = KUTICHIY(0, posfin, cadenarecibo, "al ", " ")
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")


                    VObs = fDevuelveLinea(lineaBC, "Ubicación del riesgo", 0, 1)
                    vSumaasegurada = fDevuelveLinea(lineaBC, "Valor de la obra", 0, 1)
                    vSumaasegurada = vSumaasegurada.Replace("S/ ", "")
                End If
                If lineaBC.IndexOf("Consolidado de Primas") > -1 Then
                    vPrima = fDevuelveLinea(lineaBC, "TCEA", 0, 1)
                    vPrima = vPrima.Replace("Prima Comercial", "").Trim
                    ' Tries offsets 1 to 40 after "automáticamente sus" and keeps the first result
                    ' longer than seven characters once trimmed. For example, "1234567" is skipped
                    ' and "12345678" is taken. The value is stored untrimmed.
                    Dim I1 As Integer = 1
                    While (1 = 1)

                        cadenarecibo = fDevuelveLinea(lineaBC, "automáticamente sus", 0, I1)
                        If cadenarecibo.Trim.Length > 7 Then
                            vLIQ = cadenarecibo
                            Exit While
                        End If
                        I1 = I1 + 1
                        ' After 40 tries without a match, vLIQ keeps its reset value "".
                        If I1 > 40 Then Exit While
                    End While

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, _
                                 vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", _
                                 "01/01/1900", vSumaasegurada, VObs, "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExtension, vRamo, xCia)
                    Exit For

                End If

            Next

            pdfReader.Close()
        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try

    End Sub


End Module
