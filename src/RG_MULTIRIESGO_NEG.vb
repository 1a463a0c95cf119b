''' <summary>
''' Reads business multi-risk insurance PDFs with iTextSharp, page by page, and turns the text found
''' after fixed Spanish labels into one policy record for LlenaMatriz_SP and one entry for
''' LlenaMatriz_IA. Each of the three parsing routines calls InicializaVariables first, because all
''' extracted values live in module-level fields that every routine shares. Pages are scanned in
''' order. Label pages seen earlier fill fields, and the page that triggers the write sends the
''' accumulated values and ends the loop, so later pages are never read. A file with no trigger page
''' produces no record.
''' </summary>
Module RG_MULTIRIESGO_NEG

    ''' <summary>
    ''' Parsed values are kept as extracted text; dates and amounts are only checked with IsDate and
    ''' IsNumeric rather than converted.
    ''' </summary>
    Private vPoliza As String
    Private vFecIni As String
    Private vFecFin As String
    Private vPFecIni As Date
    Private vPFecFin As Date
    Private vPrima As String
    Private vPrimaTOTAL As String
    Private vPPrima As Double
    Private vLIQ As String
    Private VPLIQ As String
    Private vMoneda As String
    Private vCliente As String
    Private vRamo As String
    Private constvRamo As String = "MULTIRIESGO NEGOCIOS"
    Private vPFilename As String
    Private vPExtension As String
    Private vPTipoDoc As String
    Private vTieneEmision As String
    Private vVariasPaginas As String
    Private VCia As String
    Private posini As Integer
    Private posfin As Integer
    Private VFinanciado As String
    Private Vinicial As String
    Private Vncupon As String

    Private Vimporteprimeraletra As String
    Private Vfechavencimientoprimeraletra As String

    Private vFecFinXX As String = ""
    Private vCaracter As String = ""


    Private vSumaasegurada As String
    Private vInteres As String

    Private VObs As String

    ''' <summary>
    ''' Resets the shared fields so one file's values can't reach the next file's record. Any field
    ''' a document lacks keeps these defaults, such as the amount "0" or the date "01/01/1900", and
    ''' the writers receive them as they are.
    ''' </summary>
    Public Sub InicializaVariables()
        vPoliza = ""
        vCliente = ""
        vRamo = ""
        vMoneda = ""
        vTieneEmision = ""
        vLIQ = ""
        vPrima = ""
        vPrimaTOTAL = ""
        vSumaasegurada = "0"
        vInteres = ""

        vFecIni = ""
        vFecFin = ""

        ' posini and posfin are handed to KUTICHIY calls, so they restart at 1 for each file.
        posini = 1
        posfin = 1

        vFecFinXX = ""
        vCaracter = ""

        VObs = ""

        ' These financing defaults mean not financed, with zero initial payment, coupons and first
        ' installment. The POSITIVA routines pass these fields unchanged, while the PACIFICO
        ' routine passes the same values as literals.
        VFinanciado = "N"
        Vinicial = "0"
        Vncupon = "0"
        Vimporteprimeraletra = "0"
        Vfechavencimientoprimeraletra = "01/01/1900"

    End Sub

    ''' <summary>
    ''' Handles a PACIFICO renewal PDF. Label pages supply the receipt number, currency, policy,
    ''' term, client and premium, and the record is written on the first page containing "SECCION:
    ''' INCENDIO".
    ''' </summary>
    Public Sub PACIFICO_MULTI_NEG_RENOVACION(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)

        Dim readerpaci As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim numeropaginaspaci As Integer = readerpaci.NumberOfPages
        Dim currentPageTextpaci As String
        Dim MoraTXT As String = ""

        Dim readfirst As Boolean = True
        Dim readSCTR As Boolean = True

        ' The extension is upper-cased with the dot removed, e.g. "doc.pdf" gives "PDF", and is
        ' passed to LlenaMatriz_IA.
        Dim extensionArchivo As String = System.IO.Path.GetExtension(vFilename)

        extensionArchivo = extensionArchivo.Replace(".", "").ToUpper()

        ' "SI" for two or more pages, "NO" for a single page.
        vVariasPaginas = IIf(readerpaci.NumberOfPages > 1, "SI", "NO")
        Dim metaData As New Dictionary(Of String, String)
        metaData = readerpaci.Info

        Try

            InicializaVariables()

            vRamo = constvRamo

            For i = 1 To numeropaginaspaci

                Dim its As New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                currentPageTextpaci = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(readerpaci, i, its)

                ' No first-only flag guards this block, so each page with this heading overwrites
                ' vLIQ and vMoneda, and the last such page before the trigger wins. Currency is
                ' SOL only when "S/." appears anywhere on the page; otherwise it is DOL.
                If currentPageTextpaci.IndexOf("AVISO DE COBRANZA") > -1 Then

                    vLIQ = General.KUTICHIY(0, posfin, currentPageTextpaci, "AVISO DE COBRANZA N° ", Chr(10))
                    vMoneda = IIf(currentPageTextpaci.IndexOf("S/.") > -1, "SOL", "DOL")

                End If

                ' readfirst limits this block to the first matching page. Any date that IsDate
                ' rejects becomes "01/01/1900".
                If currentPageTextpaci.IndexOf("CONVENIO  DE  PAGO  DE  PRIMAS") > -1 And readfirst Then

                    vPoliza = General.KUTICHIY(0, posfin, currentPageTextpaci, "Póliza N° ", Chr(10))

                    vFecIni = General.KUTICHIY(posini, posfin, currentPageTextpaci, "vigencia del ", " ")
                    vFecFin = General.KUTICHIY(posini, posfin, currentPageTextpaci, "al ", " ")

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")

                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    readfirst = False

                End If

                ' readSCTR likewise keeps only the first page with this heading. Removing the
                ' "PRIMA COMERCIAL" label from the premium line leaves the amount text.
                If currentPageTextpaci.IndexOf("CAPITAL SOCIAL SUSCRITO Y PAGADO") > -1 And readSCTR Then

                    vCliente = fDevuelveLinea(currentPageTextpaci, "VIGENCIA", 0, 1)

                    vPrima = fDevuelveLinea(currentPageTextpaci, "CAPITAL SOCIAL SUSCRITO Y PAGADO", 0, 1)
                    vPrima = vPrima.Replace("PRIMA COMERCIAL", "").Trim
                    readSCTR = False

                End If

                ' This is the trigger page. The record takes whatever earlier pages and this page
                ' filled, and Exit For stops reading, so a heading that first appears after this
                ' page never reaches the record.
                If currentPageTextpaci.IndexOf("SECCION: INCENDIO") > -1 Then


                    VObs = fDevuelveLinea(currentPageTextpaci, "BAJO ESA CONDICIÓN", 0, 1)

                    vSumaasegurada = fDevuelveLinea(currentPageTextpaci, "VALORES DECLARADOS", 0, 1).Trim

                    ' The sum insured comes from the VALORES DECLARADOS line, then the EN AGREGADO
                    ' ANUAL line, then 0. For example, "1,250,000.00" passes IsNumeric and is
                    ' kept, while "VER ANEXO" falls through to the next source.
                    If Not IsNumeric(vSumaasegurada) Then
                        vSumaasegurada = fDevuelveLinea(currentPageTextpaci, "EN AGREGADO ANUAL", 0, 1).Trim

                    End If

                    ' IIf returns the Integer 0 here, which is stored in this String field as "0".
                    vSumaasegurada = IIf(IsNumeric(vSumaasegurada), vSumaasegurada, 0)

                    ' This call passes "NO" and literal financing values, where the POSITIVA calls
                    ' pass "SI" and the shared fields. vPrimaTOTAL is still the empty string set
                    ' by InicializaVariables.
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO",
                                       vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", vSumaasegurada.Trim, VObs, "0", "0")

                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extensionArchivo, vRamo, xCia)
                    Exit For

                End If

            Next

            readerpaci.Close()

        Catch ex As Exception
            ' The reader is closed on failure too. The exception is passed on, and a failing file
            ' just produces no record, or keeps one already written.
            readerpaci.Close()
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Handles a POSITIVA renewal endorsement. The endorsement page supplies the header data, and
    ''' the first page with the risk-characteristics heading adds the sum insured and description
    ''' and writes the record. When both headings are on one page, the header block runs first.
    ''' </summary>
    Public Sub POSITIVA_MULTI_NEG_RENOVACION_HPExstream(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)


        Dim Vtipo As String = ""

        Dim objReader As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim intNumPages As Integer = objReader.NumberOfPages
        Dim currentPage As String
        ' This local vCaracter hides the module field of the same name, so the lines read below
        ' leave the shared field untouched.
        Dim vCaracter As String = ""

        Dim extensionArchivo As String = System.IO.Path.GetExtension(vFilename)

        extensionArchivo = extensionArchivo.Replace(".", "").ToUpper()

        vVariasPaginas = IIf(objReader.NumberOfPages > 1, "SI", "NO")
        Dim metaData As New Dictionary(Of String, String)
        metaData = objReader.Info

        Try

            InicializaVariables()

            For i = 1 To intNumPages

                Dim its As New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                currentPage = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(objReader, i, its)

                ' Appending a line break and a token means text on the page's last line still has
                ' a Chr(10) after it, so searches ending at Chr(10) can close there.
                currentPage = currentPage & Chr(10) & "ILLARY"

                vRamo = constvRamo

                ''PRIMERA PAGINA 
                If currentPage.IndexOf("ENDOSO DE RENOVACIÓN") > -1 Then

                    vPoliza = General.KUTICHIY(0, posfin, currentPage, "Póliza N° ", Chr(10))
                    vFecIni = General.KUTICHIY(posini, posfin, currentPage, "Vigencia-Inicio: ", " ")
                    vFecFin = General.KUTICHIY(posini, posfin, currentPage, "Término: ", " ")

                    ' This currency test is the reverse of the PACIFICO one: DOL when "US$"
                    ' appears, otherwise SOL.
                    vMoneda = IIf(currentPage.IndexOf("US$") > -1, "DOL", "SOL")

                    vCliente = General.KUTICHIY(posini, posfin, currentPage, "Razón Social: ", Chr(10))
                    vCliente = vCliente.Replace("Nacionalidad: PERUANO", "").Trim

                    vLIQ = General.KUTICHIY(0, posfin, currentPage, "Proforma Nro.  ", " ")

                    ' An "ERR" result falls back to the number after the endorsement title. The
                    ' proforma label contains two spaces, and the extracted text must match them
                    ' exactly.
                    If vLIQ = "ERR" Then
                        vLIQ = General.KUTICHIY(0, posfin, currentPage, "ENDOSO DE RENOVACIÓN Nº ", Chr(10))
                    End If

                    vPrima = General.KUTICHIY(0, posfin, currentPage, "Prima Comercial US$ ", Chr(10))

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")


                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                End If

                ' The accented and unaccented spellings of the heading both trigger the write.
                If currentPage.IndexOf("Caracteristicas del Riesgo") > -1 Or currentPage.IndexOf("Características del Riesgo") > -1 Then

                    vSumaasegurada = General.KUTICHIY(0, posfin, currentPage, "Valor Declarado ", Chr(10))

                    ' IIf evaluates both arguments, so the Extraordinarios search always runs, but
                    ' its result is used only when the first search gave "ERR".
                    vSumaasegurada = IIf(vSumaasegurada = "ERR", General.KUTICHIY(0, posfin, currentPage, "Extraordinarios US$ ", Chr(10)), vSumaasegurada)

                    ' Up to two lines after the heading are appended to VObs, stopping at the
                    ' first line containing "US$". For example, the lines "LOCAL COMERCIAL" and
                    ' "Valor US$ 100" give " LOCAL COMERCIAL", with a leading space because VObs
                    ' starts empty.
                    For ii As Integer = 1 To 2

                        vCaracter = fDevuelveLinea(currentPage, IIf(currentPage.IndexOf("Características del Riesgo") > -1, "Características del Riesgo", "Caracteristicas del Riesgo"), 0, ii)

                        If vCaracter.IndexOf("US$") > -1 Then
                            Exit For
                        Else
                            VObs = VObs + " " + vCaracter
                        End If

                    Next

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra, vSumaasegurada, VObs, vInteres, "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extensionArchivo, vRamo, xCia)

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
    ''' Handles a POSITIVA modification endorsement, where one page carries everything: the first
    ''' page containing the title prefix fills all fields and writes the record at once. The prefix
    ''' "ENDOSO DE MODIFICACI" matches the title whatever the accent on its ending.
    ''' </summary>
    Public Sub POSITIVA_MULTI_NEG_INCLUSION_HPExstream(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)

        Dim Vtipo As String = ""

        Dim objReader As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim intNumPages As Integer = objReader.NumberOfPages
        Dim currentPage As String
        Dim Mora As String = ""

        Dim extensionArchivo As String = System.IO.Path.GetExtension(vFilename)

        extensionArchivo = extensionArchivo.Replace(".", "").ToUpper()

        vVariasPaginas = IIf(objReader.NumberOfPages > 1, "SI", "NO")
        Dim metaData As New Dictionary(Of String, String)
        metaData = objReader.Info

        Try

            InicializaVariables()

            For i = 1 To intNumPages

                Dim its As New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                currentPage = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(objReader, i, its)

                vRamo = constvRamo

                ''PRIMERA PAGINA 
                If currentPage.IndexOf("ENDOSO DE MODIFICACI") > -1 Then

                    vPoliza = General.KUTICHIY(0, posfin, currentPage, "Póliza N° ", Chr(10))
                    vFecIni = General.KUTICHIY(posini, posfin, currentPage, "Vigencia-Inicio: ", " ")
                    vFecFin = General.KUTICHIY(posini, posfin, currentPage, "Término: ", " ")

                    vMoneda = IIf(currentPage.IndexOf("US$") > -1, "DOL", "SOL")

                    vCliente = General.KUTICHIY(posini, posfin, currentPage, "Razón Social: ", Chr(10))
                    vCliente = vCliente.Replace("Nacionalidad: PERUANO", "").Trim

                    vLIQ = General.KUTICHIY(0, posfin, currentPage, "Proforma Nro.  ", " ")

                    ' The fallback label uses the accented "MODIFICACIÓN", so only text with that
                    ' spelling is found.
                    If vLIQ = "ERR" Then
                        vLIQ = General.KUTICHIY(0, posfin, currentPage, "ENDOSO DE MODIFICACIÓN Nº ", Chr(10))
                    End If

                    vPrima = General.KUTICHIY(0, posfin, currentPage, "Prima Comercial US$ ", Chr(10))


                    ' The sum insured comes only from the "Existencias US$ " label, while VObs and
                    ' vInteres keep their reset values.
                    vSumaasegurada = General.KUTICHIY(0, posfin, currentPage, "Existencias US$ ", Chr(10))

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")


                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra, vSumaasegurada, VObs, vInteres, "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extensionArchivo, vRamo, xCia)

                    Exit For

                End If

            Next

            objReader.Close()

        Catch ex As Exception
            objReader.Close()
            Throw
        End Try

    End Sub

End Module
