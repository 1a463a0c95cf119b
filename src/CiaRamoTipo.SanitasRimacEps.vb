' Reads health-plan (EPS) billing PDFs page by page with iTextSharp and turns each page that
' carries a known heading into rows passed to LlenaMatriz_SP and LlenaMatriz_IA. Each public Sub
' follows the same path: open the file, set vVariasPaginas from the page count, extract each
' page's text, call InicializaVariables, set vRamo, then find fields by label text and line-feed
' offsets. The fields live in variables these Subs do not declare (posini, posfin, vPoliza, vLIQ,
' vPrima, vPrimaTOTAL and others), so a page's values must be read after InicializaVariables and
' before that page's LlenaMatriz calls. Pages without the expected heading add nothing, and any
' failure closes the reader and rethrows.
Partial Module CiaRamoTipo

#Region "SANITAS EPS"

    ''' <summary>
    ''' Handles pages that are either electronic invoices or sales receipts. The reader is created
    ''' before the Try, so a bad path or damaged file throws straight to the caller.
    ''' </summary>
    Public Sub SANITAS_EPS_RENOVACION_JasperReports_615(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim vDataPDF As String
        Dim pdfReader As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim Parte() As String
        Dim vPrimaLinea As String = ""

        Dim vNumPag As Integer = pdfReader.NumberOfPages
        Dim vextension As String = System.IO.Path.GetExtension(vFilename)
        vextension = vextension.Replace(".", "").ToUpper

        ' Set once per file: "SI" when the PDF has more than one page.
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim infoPdf As New Dictionary(Of String, String)
        infoPdf = pdfReader.Info
        Try

MuestraDatos:
            For vPP As Integer = 1 To vNumPag
                ' A new strategy is needed for each page because SimpleTextExtractionStrategy
                ' accumulates text, so a reused one would carry earlier pages into this page's
                ' text.
                Dim vSC As iTextSharp.text.pdf.parser.ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                vDataPDF = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, vPP, vSC)
                ' vRamo is set after this call, so every page gets "EPS" whatever
                ' InicializaVariables leaves in it.
                InicializaVariables()
                vRamo = "EPS"
                ' The two heading tests are separate Ifs, not ElseIf, so a page holding both
                ' headings adds two sets of rows.
                If vDataPDF.IndexOf("FACTURA ELECTRÓNICA") > -1 Then
                    ' NOMBRE 
                    vMoneda = IIf(vDataPDF.IndexOf("Moneda: SOLES") > -1, "SOL", "DOL")

                    ' The customer is the whole line after the line holding "Fecha de Emisión:".
                    ' IndexOf(vbLf) + 1 moves to the next line's start, and posfin stops at that
                    ' line's line feed. If the label is missing, IndexOf gives -1 and the next
                    ' IndexOf call throws.
                    posini = vDataPDF.IndexOf("Fecha de Emisión:")
                    posini = vDataPDF.IndexOf(vbLf, posini) + 1
                    posfin = vDataPDF.IndexOf(vbLf, posini)
                    vCliente = vDataPDF.Substring(posini, posfin - posini).Trim

                    posini = vDataPDF.IndexOf("Contrato:")
                    posini = vDataPDF.IndexOf(vbLf, posini) + 1
                    ' Both dates sit on the line after "Contrato:". The first 10 characters are
                    ' the start date, and +12 skips those 10 plus two separator characters.
                    ' Example: a line starting at offset 100 gives the start date from 100 to 109
                    ' and the end date from 112 to 121.
                    vFecIni = vDataPDF.Substring(posini, 10).Trim
                    posini = posini + 12
                    vFecFin = vDataPDF.Substring(posini, 10).Trim

                    posini = vDataPDF.IndexOf("Información Adicional:")
                    posini = vDataPDF.IndexOf(vbLf, posini) + 1
                    posfin = vDataPDF.IndexOf(vbLf, posini)
                    vPoliza = vDataPDF.Substring(posini, posfin - posini).Trim

                    posini = vDataPDF.IndexOf("FACTURA ELECTRÓNICA")
                    ' +5 is 1 for the line feed plus 4 skipped characters, so vLIQ is the line
                    ' after the heading without its first four characters.
                    posini = vDataPDF.IndexOf(vbLf, posini) + 5
                    posfin = vDataPDF.IndexOf(vbLf, posini)
                    vLIQ = vDataPDF.Substring(posini, posfin - posini).Trim

                    vPrimaLinea = fDevuelveLinea(vDataPDF, "IGV", 0, 1)
                    ' Regex.Split on a single space keeps empty entries for repeated spaces.
                    ' Parte(3) is the fourth piece of the line that fDevuelveLinea returns, and a
                    ' line with fewer pieces throws IndexOutOfRangeException.
                    Parte = System.Text.RegularExpressions.Regex.Split(vPrimaLinea, " ")
                    vPrima = Parte(3)
                    ' When that piece is not numeric, the value fDevuelveLinea returns for
                    ' "Importe Total" is used instead, without a further check.
                    If Not IsNumeric(vPrima) Then
                        vPrima = fDevuelveLinea(vDataPDF, "Importe Total", 0, 3)
                    End If

                    ' A date that IsDate rejects is replaced by the fixed string "01/01/1900".
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    ' vPrimaTOTAL is not assigned in this Sub, so it passes whatever the shared
                    ' variable holds after InicializaVariables. The literals after xCia are the
                    ' same in every LlenaMatriz_SP call in this module.
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    ' The index row gets vLIQ as both its second and fourth argument and the fixed
                    ' type "LIQ" rather than vTipodoc.
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vextension, vRamo, xCia)


                End If


                ' Receipts use the invoice offsets for name, dates and contract. They differ in
                ' the source of vLIQ and in having no "Importe Total" fallback.
                If vDataPDF.IndexOf("BOLETA DE VENTA") > -1 Then
                    ' NOMBRE 
                    vMoneda = IIf(vDataPDF.IndexOf("Moneda: SOLES") > -1, "SOL", "DOL")

                    posini = vDataPDF.IndexOf("Fecha de Emisión:")
                    posini = vDataPDF.IndexOf(vbLf, posini) + 1
                    posfin = vDataPDF.IndexOf(vbLf, posini)
                    vCliente = vDataPDF.Substring(posini, posfin - posini).Trim

                    posini = vDataPDF.IndexOf("Contrato:")
                    posini = vDataPDF.IndexOf(vbLf, posini) + 1
                    vFecIni = vDataPDF.Substring(posini, 10).Trim
                    posini = posini + 12
                    vFecFin = vDataPDF.Substring(posini, 10).Trim

                    posini = vDataPDF.IndexOf("Información Adicional:")
                    posini = vDataPDF.IndexOf(vbLf, posini) + 1
                    posfin = vDataPDF.IndexOf(vbLf, posini)
                    vPoliza = vDataPDF.Substring(posini, posfin - posini).Trim

                    ' vLIQ is the whole line after "Vigencia:".
                    posini = vDataPDF.IndexOf("Vigencia:")
                    posini = vDataPDF.IndexOf(vbLf, posini) + 1
                    posfin = vDataPDF.IndexOf(vbLf, posini)
                    vLIQ = vDataPDF.Substring(posini, posfin - posini).Trim

                    vPrimaLinea = fDevuelveLinea(vDataPDF, "IGV", 0, 1)
                    Parte = System.Text.RegularExpressions.Regex.Split(vPrimaLinea, " ")
                    ' Nothing checks this value, so a non-numeric fourth piece reaches
                    ' LlenaMatriz_SP unchanged.
                    vPrima = Parte(3)

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vextension, vRamo, xCia)

                End If


            Next


            ' This covers the normal path; the Catch closes the reader on the failing path before
            ' rethrowing.
            pdfReader.Close()


        Catch ex As Exception
            ' Any exception on any page lands here. This includes a missing label, a short line or
            ' a too-short split. The remaining pages are skipped, the error is passed on to the caller,
            ' but rows already passed to LlenaMatriz_SP and LlenaMatriz_IA for earlier pages stay.
            pdfReader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Handles only invoice pages of a layout where each value follows its label on the same line.
    ''' Positions come from PosicionCadena and KUTICHIY instead of line hops.
    ''' </summary>
    Public Sub SANITAS_EPS_RENOVACION_MIGRADOC(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim vDataPDF As String
        Dim pdfReader As New iTextSharp.text.pdf.PdfReader(vFilename)


        Dim vNumPag As Integer = pdfReader.NumberOfPages
        Dim vextension As String = System.IO.Path.GetExtension(vFilename)
        vextension = vextension.Replace(".", "").ToUpper

        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim infoPdf As New Dictionary(Of String, String)
        infoPdf = pdfReader.Info
        Try

MuestraDatos:
            For vPP As Integer = 1 To vNumPag
                Dim vSC As iTextSharp.text.pdf.parser.ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                vDataPDF = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, vPP, vSC)
                InicializaVariables()
                vRamo = "EPS"
                If vDataPDF.IndexOf("FACTURA ELECTRÓNICA") > -1 Then
                    ' NOMBRE 
                    vMoneda = IIf(vDataPDF.IndexOf("Moneda: SOLES") > -1, "SOL", "DOL")
                    ' The position PosicionCadena returns for "Señor(es):" is used as the start of
                    ' the name, which runs to the next line feed.
                    posini = PosicionCadena(0, vDataPDF, "Señor(es):")
                    posfin = vDataPDF.IndexOf(vbLf, posini)
                    vCliente = vDataPDF.Substring(posini, posfin - posini).Trim

                    posini = PosicionCadena(0, vDataPDF, "Vigencia: ")
                    ' The start date is 10 characters from the position returned for "Vigencia: ".
                    ' +13 skips that date and three separator characters to the end date.
                    vFecIni = vDataPDF.Substring(posini, 10).Trim
                    posini = posini + 13
                    vFecFin = vDataPDF.Substring(posini, 10).Trim

                    posini = PosicionCadena(0, vDataPDF, "Contrato: ")
                    posfin = vDataPDF.IndexOf(vbLf, posini)
                    vPoliza = vDataPDF.Substring(posini, posfin - posini).Trim

                    ' KUTICHIY gets posfin, the end of the contract line, with the "EPS- 00"
                    ' marker and a line feed. Its result becomes vLIQ as is.
                    vLIQ = KUTICHIY(0, posfin, vDataPDF, "EPS- 00", vbLf)
                    posini = vDataPDF.IndexOf("IGV PRECIO VENTA")
                    ' The position of "IGV PRECIO VENTA" is the start for the "UND " search. The
                    ' amount runs from the returned position to the next space.
                    posini = PosicionCadena(posini, vDataPDF, "UND ")
                    posfin = vDataPDF.IndexOf(" ", posini)
                    vPrima = vDataPDF.Substring(posini, posfin - posini).Trim

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vextension, vRamo, xCia)


                End If


            Next


            pdfReader.Close()


        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Only indexes "DETALLE DE COMPROBANTE" pages. It calls LlenaMatriz_IA with the caller's
    ''' vTipodoc and writes no LlenaMatriz_SP row. Here vLIQ holds a month label.
    ''' </summary>
    Public Sub SANITAS_EPS_COMPROBANTE(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim vDataPDF As String
        Dim pdfReader As New iTextSharp.text.pdf.PdfReader(vFilename)


        Dim vNumPag As Integer = pdfReader.NumberOfPages
        Dim vextension As String = System.IO.Path.GetExtension(vFilename)
        vextension = vextension.Replace(".", "").ToUpper

        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim infoPdf As New Dictionary(Of String, String)
        infoPdf = pdfReader.Info
        Dim vNomFile As String = System.IO.Path.GetFileName(vFilename)
        Dim lCompro As New CapaNegocio.Poliza
        Dim vRes As String = ""
        Try
MuestraDatos:
            For vPP As Integer = 1 To vNumPag
                Dim vSC As iTextSharp.text.pdf.parser.ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                vDataPDF = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, vPP, vSC)
                InicializaVariables()
                vRamo = "EPS"
                If vDataPDF.IndexOf("DETALLE DE COMPROBANTE") > -1 Then
                    ' NOMBRE 

                    vPoliza = KUTICHIY(0, posfin, vDataPDF, "Contrato : ", vbLf)

                    ' "Fecha :" is 7 characters, so +8 starts one character past the label, and
                    ' the date runs to the next space. If the label is missing, posini becomes 7
                    ' and unrelated text is read.
                    posini = vDataPDF.IndexOf("Fecha :") + 8
                    posfin = vDataPDF.IndexOf(" ", posini)
                    vLIQ = vDataPDF.Substring(posini, posfin - posini).Trim

                    ' A valid date becomes an upper-case "MMM yyyy" label in the current culture.
                    ' Otherwise the file's creation time supplies the month, so every matching
                    ' page gets a label.
                    If IsDate(vLIQ) Then
                        vLIQ = Format(CDate(vLIQ), "MMM yyyy").ToUpper
                    Else
                        vLIQ = Format(IO.File.GetCreationTime(vFilename), "MMM yyyy").ToUpper
                    End If
                    ' Removes any period the culture's abbreviated month name carries, so both
                    ' branches give labels of the same shape.
                    vLIQ = vLIQ.Replace(".", "")


                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vextension, vRamo, xCia)


                End If

            Next


            pdfReader.Close()

        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Reads "LIQUIDACION NRO" pages where several values sit on lines counted from a label or from
    ''' the top of the page.
    ''' </summary>
    Public Sub RIMAC_EPS_EPS_RENOVACION(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim vDataPDF As String
        Dim pdfReader As New iTextSharp.text.pdf.PdfReader(vFilename)

        Dim vNumPag As Integer = pdfReader.NumberOfPages
        Dim vextension As String = System.IO.Path.GetExtension(vFilename)
        vextension = vextension.Replace(".", "").ToUpper

        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim infoPdf As New Dictionary(Of String, String)
        infoPdf = pdfReader.Info
        Try

MuestraDatos:
            For vPP As Integer = 1 To vNumPag
                Dim vSC As iTextSharp.text.pdf.parser.ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                vDataPDF = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, vPP, vSC)
                InicializaVariables()
                vRamo = "EPS"
                If vDataPDF.IndexOf("LIQUIDACION NRO") > -1 Then
                    ' NOMBRE 
                    vMoneda = IIf(vDataPDF.IndexOf("S/") > -1, "SOL", "DOL")
                    vPoliza = fDevuelveLinea(vDataPDF, "Nº CONTRATO :", 0, 4)
                    ' Keeps only the first word: "ABC 123" becomes "ABC", and a value with no
                    ' space is kept whole.
                    vPoliza = IIf(vPoliza.IndexOf(" ") > -1, Left(vPoliza, vPoliza.IndexOf(" ")), vPoliza)

                    posini = vDataPDF.IndexOf(vbLf, posini) + 1
                    posfin = vDataPDF.IndexOf(vbLf, posini)
                    vCliente = vDataPDF.Substring(posini, posfin - posini).Trim

                    ' "VIGENCIA : " is 11 characters, so +11 lands on the start date. The next +11
                    ' skips the 10-character date and one separator.
                    posini = vDataPDF.IndexOf("VIGENCIA : ") + 11
                    vFecIni = vDataPDF.Substring(posini, 10).Trim
                    posini = posini + 11
                    vFecFin = vDataPDF.Substring(posini, 10).Trim


                    ' vLIQ is the first word of the page's third line. Searching from 1, the first
                    ' line feed ends line one and the second ends line two, and posfin stops at
                    ' line three's first space. If that line has no space, posfin is -1 and
                    ' Substring throws.
                    posini = 1
                    posini = vDataPDF.IndexOf(vbLf, posini) + 1
                    posini = vDataPDF.IndexOf(vbLf, posini) + 1
                    posfin = vDataPDF.IndexOf(" ", posini)
                    vLIQ = vDataPDF.Substring(posini, posfin - posini).Trim

                    ' The premium is the whole third line after the line holding "INGRESO DE
                    ' SOLICITUD :".
                    posini = vDataPDF.IndexOf("INGRESO DE SOLICITUD :")
                    posini = vDataPDF.IndexOf(vbLf, posini) + 1
                    posini = vDataPDF.IndexOf(vbLf, posini) + 1
                    posini = vDataPDF.IndexOf(vbLf, posini) + 1
                    posfin = vDataPDF.IndexOf(vbLf, posini)
                    vPrima = vDataPDF.Substring(posini, posfin - posini).Trim

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vextension, vRamo, xCia)


                End If

            Next


            pdfReader.Close()


        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' vTipodoc is ByRef. Each matching page sets it to "EXCLUSION" when "( - )" appears and to
    ''' "INCLUSION" otherwise, so the caller sees the value from the last matching page.
    ''' </summary>
    Public Sub RIMAC_EPS_EPS_INCLUSION(ByVal vFilename As String, ByRef vTipodoc As String, ByVal xCia As String)
        Dim vDataPDF As String
        Dim pdfReader As New iTextSharp.text.pdf.PdfReader(vFilename)

        Dim vNumPag As Integer = pdfReader.NumberOfPages
        Dim vextension As String = System.IO.Path.GetExtension(vFilename)
        vextension = vextension.Replace(".", "").ToUpper

        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim infoPdf As New Dictionary(Of String, String)
        infoPdf = pdfReader.Info
        Try

MuestraDatos:
            For vPP As Integer = 1 To vNumPag
                Dim vSC As iTextSharp.text.pdf.parser.ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                vDataPDF = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, vPP, vSC)
                'EXCLUSION DE COBERTURAS
                'LIQUIDACION NRO
                InicializaVariables()
                vRamo = "EPS"
                If vDataPDF.IndexOf("LIQUIDACION NRO") > -1 Then
                    ' NOMBRE 
                    vMoneda = IIf(vDataPDF.IndexOf("S/") > -1, "SOL", "DOL")
                    vTipodoc = IIf(vDataPDF.IndexOf("( - )") > -1, "EXCLUSION", "INCLUSION")
                    posini = vDataPDF.IndexOf("Nº CONTRATO")
                    ' The result of fPaseEnter, given the label position and a count, is used as
                    ' the start of a line that runs to the next line feed. Count 4 yields the
                    ' contract and count 5 the customer.
                    posini = fPaseEnter(vDataPDF, posini, 4)
                    posfin = vDataPDF.IndexOf(vbLf, posini)
                    vPoliza = vDataPDF.Substring(posini, posfin - posini).Trim
                    posini = vDataPDF.IndexOf("Nº CONTRATO")
                    posini = fPaseEnter(vDataPDF, posini, 5)
                    posfin = vDataPDF.IndexOf(vbLf, posini)
                    vCliente = vDataPDF.Substring(posini, posfin - posini).Trim
                    'DESDE AL
                    'VIGENCIA : 23/06/2021 A 14/07/2021
                    'VIGENCIA : 23/05/2021 A 31/05/2021
                    posini = vDataPDF.IndexOf("VIGENCIA : ") + 11
                    vFecIni = vDataPDF.Substring(posini, 10).Trim
                    ' Following the layout in the comments above, +13 skips the 10-character start
                    ' date and the " A " between the dates.
                    posini = posini + 13
                    vFecFin = vDataPDF.Substring(posini, 10).Trim

                    posini = vDataPDF.IndexOf("Pag.")
                    posini = vDataPDF.IndexOf(vbLf, posini) + 1
                    posfin = vDataPDF.IndexOf(" ", posini)
                    vLIQ = vDataPDF.Substring(posini, posfin - posini).Trim
                    posini = vDataPDF.IndexOf("INGRESO DE SOLICITUD")
                    ' The premium is the line reached with count 3 from "INGRESO DE SOLICITUD".
                    posini = fPaseEnter(vDataPDF, posini, 3)
                    posfin = vDataPDF.IndexOf(vbLf, posini)
                    vPrima = vDataPDF.Substring(posini, posfin - posini).Trim

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vextension, vRamo, xCia)

                End If

            Next


            pdfReader.Close()


        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Uses the same page test and ByRef vTipodoc rule as RIMAC_EPS_EPS_INCLUSION, for a layout
    ''' where values follow their labels on the same line at fixed label lengths.
    ''' </summary>
    Public Sub RIMAC_EPS_EPS_INCLUSION_JASPER(ByVal vFilename As String, ByRef vTipodoc As String, ByVal xCia As String)
        Dim vDataPDF As String
        Dim pdfReader As New iTextSharp.text.pdf.PdfReader(vFilename)

        Dim vNumPag As Integer = pdfReader.NumberOfPages
        Dim vextension As String = System.IO.Path.GetExtension(vFilename)
        vextension = vextension.Replace(".", "").ToUpper

        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim infoPdf As New Dictionary(Of String, String)
        infoPdf = pdfReader.Info
        Try

MuestraDatos:
            For vPP As Integer = 1 To vNumPag
                Dim vSC As iTextSharp.text.pdf.parser.ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                vDataPDF = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, vPP, vSC)
                'EXCLUSION DE COBERTURAS
                'LIQUIDACION NRO
                InicializaVariables()
                vRamo = "EPS"
                If vDataPDF.IndexOf("LIQUIDACION NRO") > -1 Then
                    ' NOMBRE 
                    vMoneda = IIf(vDataPDF.IndexOf("S/") > -1, "SOL", "DOL")
                    vTipodoc = IIf(vDataPDF.IndexOf("( - )") > -1, "EXCLUSION", "INCLUSION")
                    posini = vDataPDF.IndexOf("CONTRATO:")
                    posini = vDataPDF.IndexOf(vbLf, posini) + 1
                    posfin = vDataPDF.IndexOf(vbLf, posini)
                    vPoliza = vDataPDF.Substring(posini, posfin - posini).Trim

                    ' "CONTRATANTE : " is 14 characters. The jump to the next space drops the
                    ' first word after the label, and the name is the rest of that line, trimmed.
                    posini = vDataPDF.IndexOf("CONTRATANTE : ") + 14
                    posini = vDataPDF.IndexOf(" ", posini)
                    posfin = vDataPDF.IndexOf(vbLf, posini)
                    vCliente = vDataPDF.Substring(posini, posfin - posini).Trim
                    'DESDE AL
                    'VIGENCIA : 23/06/2021 A 14/07/2021
                    'VIGENCIA : 23/05/2021 A 31/05/2021
                    posini = vDataPDF.IndexOf("VIGENCIA : ") + 11
                    vFecIni = vDataPDF.Substring(posini, 10).Trim
                    ' +14 skips the 10-character start date and four separator characters.
                    posini = posini + 14
                    vFecFin = vDataPDF.Substring(posini, 10).Trim

                    ' "LIQUIDACION NRO : " is 18 characters, so vLIQ runs from just after it to
                    ' the next space.
                    posini = vDataPDF.IndexOf("LIQUIDACION NRO : ") + 18
                    posfin = vDataPDF.IndexOf(" ", posini)
                    vLIQ = vDataPDF.Substring(posini, posfin - posini).Trim

                    ' "INGRESO DE SOLICITUD : " is 23 characters; the premium is the rest of that
                    ' line.
                    posini = vDataPDF.IndexOf("INGRESO DE SOLICITUD : ") + 23
                    posfin = vDataPDF.IndexOf(vbLf, posini)
                    vPrima = vDataPDF.Substring(posini, posfin - posini).Trim

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vextension, vRamo, xCia)

                End If

            Next


            pdfReader.Close()


        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Reads settlement pages under vRamo "SALUD" and is the only Sub here that sets vPrimaTOTAL.
    ''' vTipodoc is ByVal, so the caller's value goes unchanged into LlenaMatriz_SP.
    ''' </summary>
    Public Sub RIMAC_EPS_SCTR_SALUD_EXCLUSION(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim vDataPDF As String
        Dim pdfReader As New iTextSharp.text.pdf.PdfReader(vFilename)

        Dim vNumPag As Integer = pdfReader.NumberOfPages
        Dim vextension As String = System.IO.Path.GetExtension(vFilename)
        vextension = vextension.Replace(".", "").ToUpper

        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim infoPdf As New Dictionary(Of String, String)
        infoPdf = pdfReader.Info
        Try

MuestraDatos:
            For vPP As Integer = 1 To vNumPag
                Dim vSC As iTextSharp.text.pdf.parser.ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                vDataPDF = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, vPP, vSC)
                'EXCLUSION DE COBERTURAS
                'LIQUIDACION NRO
                InicializaVariables()
                vRamo = "SALUD"
                If vDataPDF.IndexOf("LIQUIDACION NRO") > -1 Then
                    ' NOMBRE 
                    vMoneda = IIf(vDataPDF.IndexOf("S/") > -1, "SOL", "DOL")

                    posini = vDataPDF.IndexOf("Nº CONTRATO :")
                    ' Counts 7, 6 and 4 from the same label yield contract, customer and start
                    ' date, so the read order differs from the page order.
                    posini = fPaseEnter(vDataPDF, posini, 7)
                    posfin = vDataPDF.IndexOf(vbLf, posini)
                    vPoliza = vDataPDF.Substring(posini, posfin - posini).Trim

                    posini = vDataPDF.IndexOf("Nº CONTRATO :")
                    posini = fPaseEnter(vDataPDF, posini, 6)
                    posfin = vDataPDF.IndexOf(vbLf, posini)
                    vCliente = vDataPDF.Substring(posini, posfin - posini).Trim
                    'DESDE AL
                    'VIGENCIA : 23/06/2021 A 14/07/2021
                    'VIGENCIA : 23/05/2021 A 31/05/2021

                    posini = vDataPDF.IndexOf("Nº CONTRATO :")
                    posini = fPaseEnter(vDataPDF, posini, 4)
                    posfin = vDataPDF.IndexOf(vbLf, posini)
                    vFecIni = vDataPDF.Substring(posini, 10).Trim

                    posini = vDataPDF.IndexOf("S/")
                    posini = vDataPDF.IndexOf(vbLf, posini) + 1
                    ' The end date is the first 10 characters of the line after the first "S/",
                    ' the same marker that set vMoneda.
                    vFecFin = vDataPDF.Substring(posini, 10).Trim

                    ' "LIQUIDACION NRO :" is 17 characters, so +18 also skips the space after it.
                    posini = vDataPDF.IndexOf("LIQUIDACION NRO :") + 18
                    posfin = vDataPDF.IndexOf(" ", posini)
                    vLIQ = vDataPDF.Substring(posini, posfin - posini).Trim

                    ' The premium is the second line after the one holding "TASA :".
                    posini = vDataPDF.IndexOf("TASA :")
                    posini = vDataPDF.IndexOf(vbLf, posini) + 1
                    posini = vDataPDF.IndexOf(vbLf, posini) + 1
                    posfin = vDataPDF.IndexOf(vbLf, posini)
                    vPrima = vDataPDF.Substring(posini, posfin - posini).Trim


                    ' The total runs from the position PosicionCadena returns for "( - ) " to the
                    ' next space.
                    posini = PosicionCadena(0, vDataPDF, "( - ) ")
                    posfin = vDataPDF.IndexOf(" ", posini)
                    vPrimaTOTAL = vDataPDF.Substring(posini, posfin - posini).Trim

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vextension, vRamo, xCia)

                End If

            Next


            pdfReader.Close()


        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try

    End Sub

#End Region


End Module
