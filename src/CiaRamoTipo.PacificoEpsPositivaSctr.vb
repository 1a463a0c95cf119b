' Turns the text of insurer PDFs (credit notes, renewal and inclusion proformas, policies and
' certificates) into policy records. Each routine opens the file with iTextSharp and pulls each
' page's text with a fresh SimpleTextExtractionStrategy. It uses marker phrases to decide whether
' a page matches, and cuts fields out by finding a label with IndexOf and slicing with Substring
' or helper lookups. The results pass through shared fields such as vPoliza, vLIQ, posini and
' posfin, which InicializaVariables resets. LlenaMatriz_SP and LlenaMatriz_IA then take the
' values. Routines that open a PdfReader close it after the page loop and again in the Catch
' before rethrowing.
Imports System.IO
Imports System.Data.SqlClient
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports CapaNegocio
Imports iTextSharp.text.pdf.parser


Partial Module CiaRamoTipo
    ''' <summary>
    ''' Emits one record pair for each page that carries the electronic credit-note heading, reading
    ''' fields at fixed positions relative to labels on that page.
    ''' </summary>
    Public Sub PACIFICO_EPS_EPS_EXCLUSION(vFilename As String, vTipodoc As String, xCia As String)

        ' READER
        Dim pdfReader As iTextSharp.text.pdf.PdfReader
        ' The reader is created before the Try, so a file that cannot be opened throws straight to
        ' the caller with nothing to close.
        pdfReader = New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim iNumPages As Integer = pdfReader.NumberOfPages
        Dim vContenidoPDF As String

        Dim oPoliza As New CapaNegocio.Poliza
        Dim vVariosRR As String = ""
        Dim vTMP As String = System.IO.Path.GetExtension(vFilename)
        ' Keeps the bare upper-case extension for LlenaMatriz_IA, for example "C:\x\nota.pdf"
        ' gives ".pdf", then "pdf", then "PDF".
        vTMP = vTMP.Replace(".", "").ToUpper

        ' Records "SI" when the PDF has more than one page and "NO" otherwise, before any page is
        ' parsed.
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")

        Dim dictInfo As New Dictionary(Of String, String)
        dictInfo = pdfReader.Info

        Try
            For page As Integer = 1 To iNumPages

                ' A new strategy is made per page because a SimpleTextExtractionStrategy
                ' accumulates text, and reusing one would prepend earlier pages to this page's
                ' content.
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                vContenidoPDF = PdfTextExtractor.GetTextFromPage(pdfReader, page, strategy)
                ' Fields are reset per page, so each matching page yields an independent record
                ' and a non-matching page leaves nothing behind.
                InicializaVariables()
                vRamo = "EPS"

                If vContenidoPDF.IndexOf("NOTA DE CRÉDITO ELECTRÓNICA") > -1 Then

                    ' Currency is SOL if "S/" appears anywhere on the page. Otherwise it is DOL,
                    ' unless the "Moneda: SOL" line forces SOL.
                    vMoneda = IIf(vContenidoPDF.IndexOf("S/") > -1, "SOL", "DOL")
                    If vContenidoPDF.IndexOf("Moneda: SOL") > -1 Then vMoneda = "SOL"

                    ' The label "Cliente: " is 9 characters, so the slice starts right after it.
                    ' If the label is absent, IndexOf gives -1 and posini becomes 8, so the read
                    ' starts near the top of the page.
                    posini = vContenidoPDF.IndexOf("Cliente: ") + 9
                    posfin = vContenidoPDF.IndexOf(vbLf, posini)
                    vCliente = vContenidoPDF.Substring(posini, posfin - posini).Trim

                    ' The line after the dashed rule holds the liquidation number as its first
                    ' space-delimited token, and the rest of that line as a total.
                    posini = vContenidoPDF.IndexOf("-----------")
                    posini = vContenidoPDF.IndexOf(vbLf, posini) + 1
                    posfin = vContenidoPDF.IndexOf(" ", posini)
                    vLIQ = vContenidoPDF.Substring(posini, posfin - posini).Trim

                    posini = posfin
                    posfin = vContenidoPDF.IndexOf(vbLf, posini)
                    vPrimaTOTAL = vContenidoPDF.Substring(posini, posfin - posini).Trim

                    ' The premium is the whole line that follows the "N° Relación:" label.
                    posini = vContenidoPDF.IndexOf("N° Relación:")
                    posini = vContenidoPDF.IndexOf(vbLf, posini) + 1
                    posfin = vContenidoPDF.IndexOf(vbLf, posini)
                    vPrima = vContenidoPDF.Substring(posini, posfin - posini).Trim

                    posini = vContenidoPDF.IndexOf("100 SOLES")
                    ' The total read here replaces the value taken from the dashed-rule line. It
                    ' is located by passing the "100 SOLES" match position and a count of 3 to
                    ' fPaseEnter.
                    posini = fPaseEnter(vContenidoPDF, posini, 3)
                    posfin = vContenidoPDF.IndexOf(vbLf, posini)
                    vPrimaTOTAL = vContenidoPDF.Substring(posini, posfin - posini).Trim

                    posini = vContenidoPDF.IndexOf("SCTR")
                    posini = fPaseEnter(vContenidoPDF, posini, 3)
                    ' The start date is taken as the first 10 characters, the length of a
                    ' dd/MM/yyyy value such as "01/09/2017".
                    vFecIni = vContenidoPDF.Substring(posini, 10).Trim

                    ' Skips the 10-character start date plus three separator characters. In
                    ' "01/09/2017 - 30/09/2017" the end date begins at offset 13.
                    posini = posini + 13
                    posfin = vContenidoPDF.IndexOf(vbLf, posini)
                    vFecFin = vContenidoPDF.Substring(posini, 10).Trim

                    ' The policy number is found from the same "SCTR" match, but with a count of 2
                    ' instead of 3, and runs to the end of that line.
                    posini = vContenidoPDF.IndexOf("SCTR")
                    posini = fPaseEnter(vContenidoPDF, posini, 2)
                    posfin = vContenidoPDF.IndexOf(vbLf, posini)
                    vPoliza = vContenidoPDF.Substring(posini, posfin - posini).Trim

                    ' Any text that IsDate rejects is replaced by the 01/01/1900 placeholder, so
                    ' downstream code always receives a parseable date.
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    ' The sixth flag stays "NO" for this product, and the trailing arguments are
                    ' fixed defaults. LlenaMatriz_IA gets the liquidation as both key and value
                    ' under the "LIQ" type.
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vTMP, vRamo, xCia)

                End If

            Next page

            ' The reader is closed on both paths. The bare Throw keeps the original exception and
            ' stack for the caller.
            pdfReader.Close()

        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try

    End Sub


    ''' <summary>
    ''' A variant of the credit-note parser that finds every field with fDevuelveLinea, by label and
    ''' offset, instead of slicing by position.
    ''' </summary>
    Public Sub PACIFICO_EPS_EPS_EXCLUSION_PDFCreator(vFilename As String, vTipodoc As String, xCia As String)

        ' READER
        Dim pdfReader As iTextSharp.text.pdf.PdfReader
        pdfReader = New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim iNumPages As Integer = pdfReader.NumberOfPages
        Dim vContenidoPDF As String

        Dim oPoliza As New CapaNegocio.Poliza
        Dim vVariosRR As String = ""
        Dim vVigencia As String = ""
        Dim vTMP As String = System.IO.Path.GetExtension(vFilename)
        vTMP = vTMP.Replace(".", "").ToUpper

        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")

        Dim dictInfo As New Dictionary(Of String, String)
        dictInfo = pdfReader.Info

        Try
            For page As Integer = 1 To iNumPages

                ' As in the other loops, the strategy is recreated per page so the extracted text
                ' does not accumulate across pages.
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                vContenidoPDF = PdfTextExtractor.GetTextFromPage(pdfReader, page, strategy)
                InicializaVariables()
                vRamo = "EPS"

                ' Matching only the "ELECTR" prefix accepts the heading however its accented
                ' ending is extracted.
                If vContenidoPDF.IndexOf("NOTA DE CRÉDITO ELECTR") > -1 Then

                    ' Here SOL is chosen by the "100 SOLES" phrase rather than "S/", with the same
                    ' "Moneda: SOL" override.
                    vMoneda = IIf(vContenidoPDF.IndexOf("100 SOLES") > -1, "SOL", "DOL")
                    If vContenidoPDF.IndexOf("Moneda: SOL") > -1 Then vMoneda = "SOL"

                    vCliente = fDevuelveLinea(vContenidoPDF, "Cliente:", 0, 4)
                    ' If the value read with offset 4 parses as a date, the client name is read
                    ' with offset 5 instead.
                    If IsDate(vCliente) Then
                        vCliente = fDevuelveLinea(vContenidoPDF, "Cliente:", 0, 5)
                    End If

                    vLIQ = fDevuelveLinea(vContenidoPDF, "Giro A/COB", 0, 1).Trim
                    vPoliza = fDevuelveLinea(vContenidoPDF, "NOTA DE CRÉDITO", 0, 3).Trim
                    ' Keeps only the first space-delimited token. A line without a space makes
                    ' Substring(0, -1) throw, and the Catch closes the reader and rethrows.
                    vPoliza = vPoliza.Substring(0, vPoliza.IndexOf(" ")).Trim
                    vVigencia = fDevuelveLinea(vContenidoPDF, "Póliza:", 0, 1).Trim
                    ' Strings.Left tolerates a string shorter than 10 characters. Substring(13,
                    ' 10) needs at least 23, for example "01/09/2017 - 30/09/2017".
                    vFecIni = Strings.Left(vVigencia, 10)
                    vFecFin = vVigencia.Substring(13, 10).Trim
                    ' Total and premium come from different offsets after the same "V. Venta"
                    ' label. Unlike the other parsers, these dates are not checked with IsDate.
                    vPrimaTOTAL = fDevuelveLinea(vContenidoPDF, "V. Venta", 0, 1).Trim
                    vPrima = fDevuelveLinea(vContenidoPDF, "V. Venta", 0, 5).Trim

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vTMP, vRamo, xCia)

                End If

            Next page

            pdfReader.Close()

        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' A credit-note parser for a third layout, also located with fDevuelveLinea.
    ''' </summary>
    Public Sub PACIFICO_EPS_EPS_EXCLUSION_CRYSTAL(vFilename As String, vTipodoc As String, xCia As String)


        ' READER
        Dim pdfReader As iTextSharp.text.pdf.PdfReader
        pdfReader = New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim iNumPages As Integer = pdfReader.NumberOfPages
        Dim vContenidoPDF As String


        Dim vLinea As String = ""
        Dim oPoliza As New CapaNegocio.Poliza
        Dim vVariosRR As String = ""
        Dim vTMP As String = System.IO.Path.GetExtension(vFilename)
        vTMP = vTMP.Replace(".", "").ToUpper

        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")

        Dim dictInfo As New Dictionary(Of String, String)
        dictInfo = pdfReader.Info

        Try
            ' Fields are reset once before the loop rather than per page. A second matching page
            ' overwrites every field it emits, but anything it leaves unset carries over.
            InicializaVariables()
            vRamo = "EPS"


            For page As Integer = 1 To iNumPages

                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                vContenidoPDF = PdfTextExtractor.GetTextFromPage(pdfReader, page, strategy)

                If vContenidoPDF.IndexOf("NOTA DE CRÉDITO ELECTRÓNICA") > -1 Then

                    ' Currency is fixed to SOL for this layout, whatever the page text says.
                    vMoneda = "SOL"
                    vCliente = fDevuelveLinea(vContenidoPDF, "NOTA DE CRÉDITO", 0, 2)
                    vLinea = fDevuelveLinea(vContenidoPDF, "A/COB", 0, 1)
                    ' The liquidation is the first token on the line after "A/COB". A line with no
                    ' space makes Substring throw.
                    vLIQ = vLinea.Substring(0, vLinea.IndexOf(" ")).Trim
                    vPrimaTOTAL = fDevuelveLinea(vContenidoPDF, "Importe Total", 0, 9).Trim
                    vPrima = fDevuelveLinea(vContenidoPDF, "Importe Total", 0, 5).Trim
                    vLinea = fDevuelveLinea(vContenidoPDF, "Vigencia:", 0, 2)
                    vFecIni = vLinea.Substring(0, 10).Trim
                    ' The end date starts 12 characters in, after the 10-character start date and
                    ' a two-character separator.
                    vFecFin = vLinea.Substring(12, 10).Trim
                    vPoliza = fDevuelveLinea(vContenidoPDF, "Vigencia:", 0, 1).Trim

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vTMP, vRamo, xCia)

                End If

            Next page

            pdfReader.Close()

        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' Scans for two kinds of proforma page, SCTR health and pension, and records each kind at most
    ''' once per file.
    ''' </summary>
    Public Sub POSITIVA_SCTR_PENSION_RENOVACION(vFilename As String, vTipodoc As String, xCia As String)


        ' READER
        Dim pdfReader As iTextSharp.text.pdf.PdfReader
        pdfReader = New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim iNumPages As Integer = pdfReader.NumberOfPages
        Dim vContenidoPDF As String

        ' These flags turn off each branch after its first record, so repeated marker pages do not
        ' produce duplicate rows.
        Dim OKVariables_SALUD As Boolean = True
        Dim OKVariables_PENSIÓN As Boolean = True

        Dim vTMP As String = System.IO.Path.GetExtension(vFilename)
        vTMP = vTMP.Replace(".", "").ToUpper

        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")

        Dim dictInfo As New Dictionary(Of String, String)
        dictInfo = pdfReader.Info

        Try
            For page As Integer = 1 To iNumPages

                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                vContenidoPDF = PdfTextExtractor.GetTextFromPage(pdfReader, page, strategy)

                Dim vFuente As Integer

                ' All three markers must be present and the health flag still set. Because And is
                ' not short-circuiting, every IndexOf runs even when the flag is False.
                If OKVariables_SALUD And vContenidoPDF.IndexOf("PROFORMA DE PAGO") > -1 And vContenidoPDF.IndexOf("DATOS DEL RECIBO") > -1 And vContenidoPDF.IndexOf("SCTR Salud") > -1 Then


                    InicializaVariables()
                    vRamo = "SALUD"

                    ' Contrato Nro : 20008563
                    vFuente = 0
                    ' vFuente is set back to 0 before each KUTICHIY call, so every label lookup is
                    ' given a start of zero rather than the last match.
                    vPoliza = KUTICHIY(vFuente, posfin, vContenidoPDF, "Contrato Nro : ", " ")

                    vFuente = 0
                    vCliente = KUTICHIY(vFuente, posfin, vContenidoPDF, "Contratante : ", vbLf)

                    ' S/ 531.00
                    vMoneda = IIf(vContenidoPDF.IndexOf("S/") > -1, "SOL", "DOL")

                    ' Número de Proforma : 375486
                    vFuente = 0
                    vLIQ = KUTICHIY(vFuente, posfin, vContenidoPDF, "Número de Proforma : ", " ")

                    'Desde : 01/09/2017
                    vFuente = 0
                    vFecIni = KUTICHIY(vFuente, posfin, vContenidoPDF, "Desde : ", " ")

                    ' Hasta : 30/09/2017
                    vFuente = 0
                    vFecFin = KUTICHIY(vFuente, posfin, vContenidoPDF, "Hasta : ", vbLf)

                    'SALUD S/ 531.00
                    vFuente = 0
                    vPrima = KUTICHIY(vFuente, posfin, vContenidoPDF, "SALUD S/ ", vbLf)

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    ' The sixth argument is "SI" only when vRamo is PENSION, so it evaluates to
                    ' "NO" inside this health branch.
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, IIf(vRamo = "PENSION", "SI", "NO"), vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vTMP, vRamo, xCia)
                    ' Fields are cleared after the health record, so a pension block on the same
                    ' page starts empty.
                    InicializaVariables()
                    OKVariables_SALUD = False

                End If

                ' PENSION RENOVACION**********************************************************************
                If OKVariables_PENSIÓN And fExistWord(vContenidoPDF, "Proforma de Cobertura") And fExistWord(vContenidoPDF, "DATOS DEL RECIBO") And (fExistWord(vContenidoPDF, "SCTR PENSION") Or fExistWord(vContenidoPDF, "SEGURO COMPLEMENT.TRAB. RIESGO")) Then


                    InicializaVariables()
                    vRamo = "PENSION"

                    ' Contrato Nro : 20008563
                    vFuente = 0
                    ' For pension, the policy comes from "Póliza Nro : " instead of the contract
                    ' number used for health.
                    vPoliza = KUTICHIY(vFuente, posfin, vContenidoPDF, "Póliza Nro : ", " ")

                    vFuente = 0
                    vCliente = KUTICHIY(vFuente, posfin, vContenidoPDF, "Contratante : ", vbLf)

                    ' S/ 531.00
                    vMoneda = IIf(vContenidoPDF.IndexOf("S/") > -1, "SOL", "DOL")

                    ' Número de Proforma : 375486
                    vFuente = 0
                    vLIQ = KUTICHIY(vFuente, posfin, vContenidoPDF, "Número de Proforma : ", " ")

                    'Desde : 01/09/2017
                    vFuente = 0
                    vFecIni = KUTICHIY(vFuente, posfin, vContenidoPDF, "Desde : ", " ")

                    ' Hasta : 30/09/2017
                    vFuente = 0
                    vFecFin = KUTICHIY(vFuente, posfin, vContenidoPDF, "Hasta : ", vbLf)

                    'SALUD S/ 531.00
                    vFuente = 0
                    ' The premium is the value after "+ IGV S/ " up to the line end.
                    vPrima = KUTICHIY(vFuente, posfin, vContenidoPDF, "+ IGV S/ ", vbLf)

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, IIf(vRamo = "PENSION", "SI", "NO"), vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vTMP, vRamo, xCia)
                    OKVariables_PENSIÓN = False


                End If

            Next page

            pdfReader.Close()

        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' Works across pages: an endorsement page fills the fields and clears vLIQ, and a later page
    ''' that shows "Número de Proforma" supplies vLIQ and emits the record.
    ''' </summary>
    Public Sub POSITIVA_SCTR_PENSION_INCLUSION(vFilename As String, vTipodoc As String, xCia As String)

        ' READER
        Dim pdfReader As iTextSharp.text.pdf.PdfReader
        pdfReader = New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim iNumPages As Integer = pdfReader.NumberOfPages
        Dim vContenidoPDF As String

        Dim vTMP As String = System.IO.Path.GetExtension(vFilename)
        vTMP = vTMP.Replace(".", "").ToUpper

        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")

        Dim dictInfo As New Dictionary(Of String, String)
        dictInfo = pdfReader.Info

        Try
            ' Fields are reset only here and after each emitted record. Values gathered from an
            ' endorsement page must survive into the next page.
            InicializaVariables()

            For page As Integer = 1 To iNumPages

                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                vContenidoPDF = PdfTextExtractor.GetTextFromPage(pdfReader, page, strategy)

                ' This check runs before the endorsement block on each page. A proforma number is
                ' therefore only looked for on pages after an endorsement, never on the same page.
                If vLIQ = "" And vPoliza <> "" Then
                    'Número de Proforma : 384956
                    posini = vContenidoPDF.IndexOf("Número de Proforma")
                    If posini > -1 Then
                        ' "Número de Proforma" is 18 characters, and adding 21 also skips " : ".
                        ' For "Número de Proforma : 384956" the slice starts at "384956" and ends
                        ' at the next space.
                        posini = posini + 21
                        posfin = vContenidoPDF.IndexOf(" ", posini)
                        vLIQ = vContenidoPDF.Substring(posini, posfin - posini).Trim


                        LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, IIf(vRamo = "PENSION", "SI", "NO"), vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")

                        LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vTMP, vRamo, xCia)
                        ' Clearing after the emit, including vLIQ, means a single endorsement
                        ' produces one record.
                        InicializaVariables()
                    End If

                End If


                If vContenidoPDF.IndexOf("Por medio del presente endoso y de acuerdo a lo solicitado") > -1 Then
                    ' vRamo is only assigned while empty, so PENSION takes precedence when both
                    ' markers appear, and a value already held is kept.
                    vRamo = IIf(vContenidoPDF.IndexOf("SCTR PENSION") > -1 And vRamo = "", "PENSION", vRamo)
                    vRamo = IIf(vContenidoPDF.IndexOf("SCTR SALUD") > -1 And vRamo = "", "SALUD", vRamo)

                    ' Vigencia desde : 01/09/2017  Hasta : 30/09/2017
                    Dim vFuente As Integer = 0


                    ' The "Hasta : " lookup also starts from zero, so it finds the first "Hasta :
                    ' " on the page.
                    vFecIni = KUTICHIY(vFuente, posfin, vContenidoPDF, "Vigencia desde : ", " ")

                    vFuente = 0
                    vFecFin = KUTICHIY(vFuente, posfin, vContenidoPDF, "Hasta : ", vbLf)

                    If vRamo = "PENSION" Then
                        ' "Póliza :" is 8 characters, so the policy is the rest of that line.
                        posini = vContenidoPDF.IndexOf("Póliza :") + 8
                        posfin = vContenidoPDF.IndexOf(vbLf, posini)
                        vPoliza = vContenidoPDF.Substring(posini, posfin - posini).Trim

                    Else 'SALUD
                        ' "Contrato :" is 10 characters, and adding 11 also skips one following
                        ' character.
                        posini = vContenidoPDF.IndexOf("Contrato :") + 11
                        posfin = vContenidoPDF.IndexOf(vbLf, posini)
                        vPoliza = vContenidoPDF.Substring(posini, posfin - posini).Trim

                    End If

                    vMoneda = IIf(vContenidoPDF.IndexOf("S/") > -1, "SOL", "DOL")


                    ' The client name is the whole line after the line containing "Fecha :".
                    posini = vContenidoPDF.IndexOf("Fecha :")
                    posini = vContenidoPDF.IndexOf(vbLf, posini) + 1

                    posfin = vContenidoPDF.IndexOf(vbLf, posini)

                    vCliente = vContenidoPDF.Substring(posini, posfin - posini).Trim

                    If vRamo = "PENSION" Then
                        ' "IGV : S/" is 8 characters, so the pension premium is the rest of that
                        ' line.
                        posini = vContenidoPDF.IndexOf("IGV : S/") + 8
                        posfin = vContenidoPDF.IndexOf(vbLf, posini)
                        vPrima = vContenidoPDF.Substring(posini, posfin - posini).Trim
                    Else 'SALUD
                        ' "Prima Neta :" is 12 characters, and adding 15 skips three further
                        ' characters before the health premium.
                        posini = vContenidoPDF.IndexOf("Prima Neta :") + 15
                        posfin = vContenidoPDF.IndexOf(vbLf, posini)
                        vPrima = vContenidoPDF.Substring(posini, posfin - posini).Trim
                    End If

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    ' Clearing vLIQ while vPoliza is filled arms the check at the top of the loop
                    ' for the following pages.
                    vLIQ = ""

                End If

            Next page

            pdfReader.Close()

        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Records the first page that carries "PROFORMA DE PAGO" as an SCTR health record and ignores
    ''' any later pages.
    ''' </summary>
    Public Sub POSITIVA_SCTR_SALUD_INCLUSION(vFilename As String, vTipodoc As String, xCia As String)

        ' READER
        Dim pdfReader As iTextSharp.text.pdf.PdfReader
        pdfReader = New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim iNumPages As Integer = pdfReader.NumberOfPages
        Dim vContenidoPDF As String

        Dim vTMP As String = System.IO.Path.GetExtension(vFilename)
        vTMP = vTMP.Replace(".", "").ToUpper

        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")

        Dim dictInfo As New Dictionary(Of String, String)
        dictInfo = pdfReader.Info

        Try
            InicializaVariables()

            For page As Integer = 1 To iNumPages

                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                vContenidoPDF = PdfTextExtractor.GetTextFromPage(pdfReader, page, strategy)


                If vContenidoPDF.IndexOf("PROFORMA DE PAGO") > -1 Then
                    vRamo = "SALUD"

                    Dim vFuente As Integer = 0
                    ' Número de Proforma : 376925                 
                    vLIQ = KUTICHIY(vFuente, posfin, vContenidoPDF, "Número de Proforma : ", " ")

                    ' Contrato Nro : 20008563                     
                    vFuente = 0
                    vPoliza = KUTICHIY(vFuente, posfin, vContenidoPDF, "Contrato Nro : ", " ")

                    ' Vigencia Desde : 22/09/2017 Hasta : 30/09/2017
                    vFuente = 0
                    vFecIni = KUTICHIY(vFuente, posfin, vContenidoPDF, "Vigencia Desde : ", " ")
                    ' Unlike the other lookups, the "Hasta : " search is given the position held
                    ' in posfin after the start-date lookup, instead of zero.
                    posini = posfin
                    vFecFin = KUTICHIY(posini, posfin, vContenidoPDF, "Hasta : ", vbLf)

                    ' S/ 100,908.80
                    vMoneda = IIf(vContenidoPDF.IndexOf("S/") > -1, "SOL", "DOL")

                    vFuente = 0
                    vCliente = KUTICHIY(vFuente, posfin, vContenidoPDF, "Contratante : ", vbLf)

                    ' Prima Neta : 97546.40
                    ' SCTR SALUD
                    vFuente = 0
                    ' The premium is the amount after "SCTR SALUD S/ " on the same line.
                    vPrima = KUTICHIY(vFuente, posfin, vContenidoPDF, "SCTR SALUD S/ ", vbLf)

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")

                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vTMP, vRamo, xCia)
                    ' Leaving the loop here means at most one record per file, even if later pages
                    ' repeat the heading.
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
    ''' Records only the policy and a month-year label. Any failure is passed on, and no row is
    ''' produced.
    ''' </summary>
    Public Sub POSITIVA_SCTR_PENSION_POLIZA(vFilename As String, vTipodoc As String, xCia As String)


        Dim vTextoPagina As String = ""
        Dim vContenidoPDF As String

        ' Text extraction happens before the Try. The Try only rethrows, so both paths pass the
        ' exception on unchanged.
        vContenidoPDF = ExtraeTXT_PDF(vFilename, vTextoPagina)

        Try
            InicializaVariables()

            ' "Póliza N°:" is 10 characters, so the policy is the rest of that line.
            posini = vContenidoPDF.IndexOf("Póliza N°:") + 10
            posfin = vContenidoPDF.IndexOf(vbLf, posini)
            vPoliza = vContenidoPDF.Substring(posini, posfin - posini).Trim

            ' Vigencia Desde : 22/09/2017 Hasta : 30/09/2017
            posini = vContenidoPDF.IndexOf("Desde:") + 7
            ' "Desde:" is 6 characters, and adding 7 skips one more. The 10-character date read
            ' here is immediately replaced by the month label.
            vLIQ = vContenidoPDF.Substring(posini, 10).Trim
            ' CDate parses using the current culture, and the month name is shortened to three
            ' upper-case letters. Under a day-first English culture, "22/09/2017" gives "SEP".
            vLIQ = CDate(vContenidoPDF.Substring(posini, 10).Trim).ToString("MMMM").ToUpper.Substring(0, 3)
            ' Characters 6 to 9 of a dd/MM/yyyy date are the year, so the label becomes, for
            ' example, "SEP 2017".
            vLIQ = vLIQ & " " & vContenidoPDF.Substring(posini + 6, 4).Trim
            vRamo = "PENSION"
            ' Only LlenaMatriz_IA is called, with the caller's document type instead of "LIQ" and
            ' a fixed "PDF" extension.
            LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, "PDF", vRamo, xCia)

        Catch ex As Exception
            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Reads the first page of a certificate only, producing the policy number and a month-year
    ''' label.
    ''' </summary>
    Public Sub POSITIVA_SCTR_PENSION_CONSTANCIA(vFilename As String, vTipodoc As String, xCia As String)


        Dim pdfReader As PdfReader
        pdfReader = New PdfReader(vFilename)
        Dim iNumPages As Integer = pdfReader.NumberOfPages
        Dim vContenidoPDF As String

        Dim vTMP As String = System.IO.Path.GetExtension(vFilename)
        vTMP = vTMP.Replace(".", "").ToUpper

        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")

        Dim dictInfo As New Dictionary(Of String, String)
        dictInfo = pdfReader.Info

        Try
            For page As Integer = 1 To iNumPages

                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                vContenidoPDF = PdfTextExtractor.GetTextFromPage(pdfReader, page, strategy)

                ' The reset and branch assignment run before the page check, so they also run once
                ' for page 2 before the loop exits.
                InicializaVariables()
                vRamo = "PENSION"

                ' Only page 1 is examined. The loop stops as soon as it reaches page 2.
                If page > 1 Then
                    Exit For
                End If

                If vContenidoPDF.IndexOf("CONSTANCIA") > -1 Then
                    vRamo = "PENSION"

                    ' Póliza N° : 20009745 Contrato N° : ( 10491303 )
                    If vRamo = "PENSION" Then
                        ' "Póliza" is 6 characters; the offset of 7 also skips the following
                        ' character. The policy is the value after the colon, before any contract label.
                        posini = vContenidoPDF.IndexOf("Póliza") + 7
                    Else 'SALUD
                        posini = vContenidoPDF.IndexOf("Contrato") + 9
                    End If

                    ' The raw slice runs from just after "Póliza" to the line end and still
                    ' contains the label's remainder.
                    posfin = vContenidoPDF.IndexOf(vbLf, posini)
                    vPoliza = vContenidoPDF.Substring(posini, posfin - posini).Trim
                    ' Keeps the text after the first colon and drops any contract label. "N° :
                    ' 20009745 Contrato N° : ( 10491303 )" becomes "20009745".
                    If vPoliza.IndexOf(":") > -1 Then vPoliza = vPoliza.Substring(vPoliza.IndexOf(":") + 1).Trim
                    If vPoliza.IndexOf("Contrato") > -1 Then vPoliza = vPoliza.Substring(0, vPoliza.IndexOf("Contrato")).Trim


                    ' Vigencia Desde : 22/09/2017 Hasta : 30/09/2017
                    posini = vContenidoPDF.IndexOf("VIGENCIA:") + 10
                    vLIQ = vContenidoPDF.Substring(posini, 10).Trim
                    ' Builds the same culture-dependent three-letter month and year label as the
                    ' policy parser, for example "SEP 2017".
                    vLIQ = CDate(vContenidoPDF.Substring(posini, 10).Trim).ToString("MMMM").ToUpper.Substring(0, 3)
                    vLIQ = vLIQ & " " & vContenidoPDF.Substring(posini + 6, 4).Trim

                    ' LlenaMatriz_IA receives the caller's document type and the file's own
                    ' extension, and no LlenaMatriz_SP row is produced.
                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vTMP, vRamo, xCia)

                End If


            Next page

            pdfReader.Close()

        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try

    End Sub

End Module
