' Reads insurer PDF files page by page with iTextSharp, finds fixed labels in each page's
' extracted text, and cuts out the policy number, period dates, settlement number, client and
' premium by counting line feeds from those labels. Each routine opens a PdfReader on the file,
' sets the shared flag vVariasPaginas and loops over the pages. For each matching page it fills
' module-level fields (vPoliza, vFecIni, vLIQ, posini, posfin and others) that InicializaVariables
' resets, then hands them to LlenaMatriz_SP and/or LlenaMatriz_IA. The cursor and result fields
' are shared module state, and many lookups start where the previous step left posini, so the
' order of steps within a page matters. The reader is closed on both the normal path and the error
' path.
Imports CapaNegocio
Imports System.IO
Imports iTextSharp.text.pdf
Imports iTextSharp.text.pdf.parser

Partial Module CiaRamoTipo
#Region "RIMAC"

    ''' <summary>
    ''' Handles the RIMAC pension renewal layout. Each page containing "RENOVACION - LIQUIDACION"
    ''' yields one LlenaMatriz_SP entry, and after all pages one LlenaMatriz_IA entry groups every
    ''' settlement number found. Two sub-layouts are told apart by whether the page also contains
    ''' "LIQUIDACION DE PRIMA N°".
    ''' </summary>
    Public Sub RIMAC_SCTR_PENSION_RENOVACION_JASPER_VARIOS(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim pdfReader As New PdfReader(vFilename)
        Dim totpages As Integer
        totpages = pdfReader.NumberOfPages

        Dim strText As String
        Dim i As Integer = 0
        ' Declared once for the whole file and only ever set to False below. After one page finds
        ' a space after its settlement number, later pages also take the next-line branch at the
        ' client lookup.
        Dim cont_Nacum As Boolean = True
        Dim vLIQs As String = ""
        Dim xLiquidacion As String = ""
        Dim xLiquidacion_IA As String = ""
        ' Extension without the dot, upper-cased; for example "report.pdf" gives "PDF". It is
        ' passed to LlenaMatriz_IA.
        Dim vExt As String = System.IO.Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper

        ' Shared flag set to "SI" when the file has more than one page, otherwise "NO".
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim aMetadata As Dictionary(Of String, String) = New Dictionary(Of String, String)
        aMetadata = pdfReader.Info
        Try

            For n As Integer = 1 To totpages
                Dim its As ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                strText = PdfTextExtractor.GetTextFromPage(pdfReader, n, its)
                ' Shared fields are reset on every page so nothing from an earlier page leaks into
                ' this page's entry. vRamo is then fixed to PENSION.
                Call InicializaVariables()
                vRamo = "PENSION"
                If strText.IndexOf("RENOVACION - LIQUIDACION") > -1 Then
                    vMoneda = "SOL"
                    ' The policy number is the rest of the line after the first "N°"; adding 2
                    ' skips the two label characters.
                    posini = strText.IndexOf("N°") + 2
                    posfin = strText.IndexOf(vbLf, posini)
                    vPoliza = strText.Substring(posini, posfin - posini).Trim
                    If strText.IndexOf("LIQUIDACION DE PRIMA N°") > -1 Then
                        posini = strText.IndexOf("Vencimiento")
                        posini = strText.IndexOf(vbLf, posini) + 1

                        ' Dates are expected as 10-character dd/mm/yyyy text at the start of the
                        ' line after "Vencimiento". If that text is not a date, the pair is read
                        ' at the position fPaseEnter gives from "TRABAJADORES DEL CONTRATANTE"
                        ' with 3. Adding 14 skips the first date's 10 characters plus 4 separating
                        ' characters to reach the end date.
                        If IsDate(strText.Substring(posini, 10).Trim) Then
                            vFecIni = strText.Substring(posini, 10).Trim
                            posini += 14
                            vFecFin = strText.Substring(posini, 10).Trim
                        Else
                            posini = strText.IndexOf("TRABAJADORES DEL CONTRATANTE")

                            posini = Procedimientos.fPaseEnter(strText, posini, 3)
                            vFecIni = strText.Substring(posini, 10).Trim
                            posini += 14
                            vFecFin = strText.Substring(posini, 10).Trim
                        End If

                        ' Adding 23, the length of "LIQUIDACION DE PRIMA N°" (11+1+2+1+5+1+2),
                        ' lands posini just after the label.
                        posini = strText.IndexOf("LIQUIDACION DE PRIMA N°") + 23
                        posfin = strText.IndexOf(vbLf, posini)
                        ' The settlement number ends at the first space before the line feed. If a
                        ' space is found, posfin moves there and cont_Nacum turns False; otherwise
                        ' posfin stays at the line feed.
                        For i = posini To posfin
                            If strText.Substring(i, 1) = " " Then
                                posfin = i
                                cont_Nacum = False
                                Exit For
                            End If
                        Next i
                        vLIQ = strText.Substring(posini, posfin - posini).Trim

                        ' Either way the client is the line after the settlement number. With no
                        ' space, posfin already sits on the line feed, so posfin + 1 starts the
                        ' next line; with a space, the next line feed after posini is searched
                        ' instead.
                        If cont_Nacum Then
                            posini = posfin + 1
                        Else
                            posini = strText.IndexOf(vbLf, posini) + 1
                        End If

                        posfin = strText.IndexOf(vbLf, posini)
                        vCliente = strText.Substring(posini, posfin - posini).Trim
                    Else
                        posini = strText.IndexOf("Moneda")
                        ' The first "/" after "Moneda" lies inside the start date, and the day has
                        ' two digits, so stepping back 2 reaches the date's first character. For
                        ' example, a slash at index 50 puts the date at 48..57.
                        posini = strText.IndexOf("/", posini) - 2

                        vFecIni = strText.Substring(posini, 10).Trim
                        posini += 14
                        vFecFin = strText.Substring(posini, 10).Trim
                        posini = strText.IndexOf("Usuario :")
                        ' vLIQ is the first line after "Usuario :", call it L1. The two further
                        ' line-feed hops below land on L3, which is taken as the client.
                        posini = strText.IndexOf(vbLf, posini) + 1
                        posfin = strText.IndexOf(vbLf, posini)
                        vLIQ = strText.Substring(posini, posfin - posini).Trim



                        posini = strText.IndexOf(vbLf, posini) + 1
                        posini = strText.IndexOf(vbLf, posini) + 1
                        posfin = strText.IndexOf(vbLf, posini)
                        vCliente = strText.Substring(posini, posfin - posini).Trim
                    End If

                    ' vRamo was set to PENSION for this page, so only the PENSION case runs here.
                    Select Case vRamo
                        Case "PENSION"
                            If strText.IndexOf("LIQUIDACION DE PRIMA N°") > -1 Then
                                ' The premium is two lines below the "Prima Comercial Total" line;
                                ' each IndexOf(vbLf) + 1 moves to the start of the next line.
                                posini = strText.IndexOf("Prima Comercial Total")
                                posini = strText.IndexOf(vbLf, posini) + 1
                                posini = strText.IndexOf(vbLf, posini) + 1
                                posfin = strText.IndexOf(vbLf, posini)
                                vPrima = strText.Substring(posini, posfin - posini).Trim
                            Else
                                ' Tries fDevuelveLinea with 4 from "Usuario :" and, when that
                                ' value is not numeric, falls back to 6.
                                vPrima = fDevuelveLinea(strText, "Usuario :", 0, 4)
                                If Not IsNumeric(vPrima) Then
                                    vPrima = fDevuelveLinea(strText, "Usuario :", 0, 6)
                                End If
                            End If
                        Case "SALUD"

                            ' Same line-feed walk as the PENSION layout, but three lines down.
                            posini = strText.IndexOf("Prima Comercial Total")
                            posini = strText.IndexOf(vbLf, posini) + 1
                            posini = strText.IndexOf(vbLf, posini) + 1
                            posini = strText.IndexOf(vbLf, posini) + 1
                            posfin = strText.IndexOf(vbLf, posini)
                            vPrima = strText.Substring(posini, posfin - posini).Trim
                    End Select
                    ' Text that does not parse as a date is replaced by the 1900 value, so both
                    ' date arguments always carry date-shaped text.
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    ' Settlement numbers accumulate with a trailing slash; pages yielding A and B
                    ' give "A/B/".
                    vLIQs &= vLIQ & "/"

                    ' Holds the policy of the last matching page. It stays empty when no page
                    ' matched, which suppresses the summary entry below.
                    xLiquidacion_IA = vPoliza
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                End If
            Next

            ' The reader is released before the summary entry is written. If any page throws, the
            ' catch closes the reader and passes the error on, so later pages are skipped, while entries
            ' already added by LlenaMatriz_SP remain.
            pdfReader.Close()

            If xLiquidacion_IA <> "" Then
                ' Drops the trailing slash ("A/B/" becomes "A/B") and takes the first number, "A",
                ' as the summary's main settlement. A single page gives "A" for both.
                vLIQs = vLIQs.Substring(0, vLIQs.Length - 1)
                If vLIQs.IndexOf("/") > -1 Then
                    posini = vLIQs.IndexOf("/")
                    vLIQ = vLIQs.Substring(0, posini)
                Else
                    vLIQ = vLIQs
                End If
                ' One summary entry per file, keyed by the last page's policy, carrying the first
                ' settlement and the full slash-joined list.
                LlenaMatriz_IA(xLiquidacion_IA, vLIQ, "LIQ", vLIQs, vFilename, vExt, vRamo, xCia)
            End If

        Catch ex As Exception
            ' Closes the reader and rethrows the original exception to the caller.
            pdfReader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Same flow and layouts as the JASPER routine. It differs only in how the premium is found
    ''' when the page lacks "LIQUIDACION DE PRIMA N°".
    ''' </summary>
    Public Sub RIMAC_SCTR_PENSION_RENOVACION_PDFIUM(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim pdfReader As New PdfReader(vFilename)
        Dim totpages As Integer
        totpages = pdfReader.NumberOfPages

        Dim strText As String
        Dim i As Integer = 0
        ' As in the JASPER routine, this is set once per file and never reset to True inside the
        ' page loop.
        Dim cont_Nacum As Boolean = True
        Dim vLIQs As String = ""
        Dim xLiquidacion_IA As String = ""
        Dim vExt As String = System.IO.Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper

        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim aMetadata As Dictionary(Of String, String) = New Dictionary(Of String, String)
        aMetadata = pdfReader.Info
        Try

            For n As Integer = 1 To totpages
                Dim its As ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                strText = PdfTextExtractor.GetTextFromPage(pdfReader, n, its)
                Call InicializaVariables()
                vRamo = "PENSION"
                If strText.IndexOf("RENOVACION - LIQUIDACION") > -1 Then
                    vMoneda = "SOL"
                    posini = strText.IndexOf("N°") + 2
                    posfin = strText.IndexOf(vbLf, posini)
                    vPoliza = strText.Substring(posini, posfin - posini).Trim
                    If strText.IndexOf("LIQUIDACION DE PRIMA N°") > -1 Then
                        posini = strText.IndexOf("Vencimiento")
                        posini = strText.IndexOf(vbLf, posini) + 1

                        If IsDate(strText.Substring(posini, 10).Trim) Then
                            vFecIni = strText.Substring(posini, 10).Trim
                            posini += 14
                            vFecFin = strText.Substring(posini, 10).Trim
                        Else
                            posini = strText.IndexOf("TRABAJADORES DEL CONTRATANTE")

                            posini = Procedimientos.fPaseEnter(strText, posini, 3)
                            vFecIni = strText.Substring(posini, 10).Trim
                            posini += 14
                            vFecFin = strText.Substring(posini, 10).Trim
                        End If

                        ' Adding 23 skips the 23-character label "LIQUIDACION DE PRIMA N°".
                        posini = strText.IndexOf("LIQUIDACION DE PRIMA N°") + 23
                        posfin = strText.IndexOf(vbLf, posini)
                        For i = posini To posfin
                            If strText.Substring(i, 1) = " " Then
                                posfin = i
                                cont_Nacum = False
                                Exit For
                            End If
                        Next i
                        vLIQ = strText.Substring(posini, posfin - posini).Trim

                        ' Both branches start the client lookup on the line after the settlement
                        ' number.
                        If cont_Nacum Then
                            posini = posfin + 1
                        Else
                            posini = strText.IndexOf(vbLf, posini) + 1
                        End If

                        posfin = strText.IndexOf(vbLf, posini)
                        vCliente = strText.Substring(posini, posfin - posini).Trim
                    Else
                        posini = strText.IndexOf("Moneda")
                        ' Steps back over the two-digit day before the first slash to reach the
                        ' start of the start date.
                        posini = strText.IndexOf("/", posini) - 2

                        vFecIni = strText.Substring(posini, 10).Trim
                        posini += 14
                        vFecFin = strText.Substring(posini, 10).Trim
                        posini = strText.IndexOf("Usuario :")
                        posini = strText.IndexOf(vbLf, posini) + 1
                        posfin = strText.IndexOf(vbLf, posini)
                        vLIQ = strText.Substring(posini, posfin - posini).Trim



                        posini = strText.IndexOf(vbLf, posini) + 1
                        posini = strText.IndexOf(vbLf, posini) + 1
                        posfin = strText.IndexOf(vbLf, posini)
                        vCliente = strText.Substring(posini, posfin - posini).Trim
                    End If

                    Select Case vRamo
                        Case "PENSION"
                            If strText.IndexOf("LIQUIDACION DE PRIMA N°") > -1 Then
                                posini = strText.IndexOf("Prima Comercial Total")
                                posini = strText.IndexOf(vbLf, posini) + 1
                                posini = strText.IndexOf(vbLf, posini) + 1
                                posfin = strText.IndexOf(vbLf, posini)
                                vPrima = strText.Substring(posini, posfin - posini).Trim
                            Else
                                ' The premium is the fourth line after the "Usuario :" line,
                                ' reached by four line-feed hops, with no numeric check or
                                ' fallback.
                                posini = strText.IndexOf("Usuario :")
                                posini = strText.IndexOf(vbLf, posini) + 1
                                posini = strText.IndexOf(vbLf, posini) + 1
                                posini = strText.IndexOf(vbLf, posini) + 1
                                posini = strText.IndexOf(vbLf, posini) + 1
                                posfin = strText.IndexOf(vbLf, posini)
                                vPrima = strText.Substring(posini, posfin - posini).Trim
                            End If
                        Case "SALUD"

                            posini = strText.IndexOf("Prima Comercial Total")
                            posini = strText.IndexOf(vbLf, posini) + 1
                            posini = strText.IndexOf(vbLf, posini) + 1
                            posini = strText.IndexOf(vbLf, posini) + 1
                            posfin = strText.IndexOf(vbLf, posini)
                            vPrima = strText.Substring(posini, posfin - posini).Trim
                    End Select
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    vLIQs &= vLIQ & "/"

                    xLiquidacion_IA = vPoliza
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                End If
            Next

            pdfReader.Close()

            If xLiquidacion_IA <> "" Then
                ' Strips the trailing slash and keeps the first settlement number as the summary's
                ' main value.
                vLIQs = vLIQs.Substring(0, vLIQs.Length - 1)
                If vLIQs.IndexOf("/") > -1 Then
                    posini = vLIQs.IndexOf("/")
                    vLIQ = vLIQs.Substring(0, posini)
                Else
                    vLIQ = vLIQs
                End If
                LlenaMatriz_IA(xLiquidacion_IA, vLIQ, "LIQ", vLIQs, vFilename, vExt, vRamo, xCia)
            End If

        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Handles the layout marked by "LIQUIDACION NRO :". Unlike the two routines above, it writes
    ''' both an SP entry and an IA entry for every matching page.
    ''' </summary>
    Public Sub RIMAC_SCTR_PENSION_RENOVACION_PDFCreator(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim pdfReader As New PdfReader(vFilename)
        Dim totpages As Integer
        totpages = pdfReader.NumberOfPages

        Dim strText As String
        Dim vLIQs As String = ""
        Dim vLIQPeriodo As String = ""

        Dim vExt As String = System.IO.Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper

        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim aMetadata As Dictionary(Of String, String) = New Dictionary(Of String, String)
        aMetadata = pdfReader.Info
        Try
            ' Reset once for the whole file rather than per page. Fields this loop never assigns,
            ' such as vPrimaTOTAL, keep whatever InicializaVariables gave them for every entry.
            Call InicializaVariables()
            vRamo = "PENSION"

            For n As Integer = 1 To totpages
                Dim its As ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                strText = PdfTextExtractor.GetTextFromPage(pdfReader, n, its)


                If strText.IndexOf("LIQUIDACION NRO :") > -1 Then
                    vMoneda = "SOL"
                    ' Policy and client both come from fDevuelveLinea relative to "CONTRATO :",
                    ' with 3 and 2 respectively.
                    vPoliza = fDevuelveLinea(strText, "CONTRATO :", 0, 3)
                    vCliente = fDevuelveLinea(strText, "CONTRATO :", 0, 2)


                    Dim ipos As Integer = 0
                    vLIQ = KUTICHIY(ipos, posfin, strText, "LIQUIDACION NRO : ", " ")
                    ' ipos is set back to 0 so the period lookup is given a start of zero again,
                    ' whatever the first call left in it.
                    ipos = 0
                    vLIQPeriodo = KUTICHIY(ipos, posfin, strText, "Nº CONTRATO : ", "AL")

                    ' The period text is read as the start date in characters 0 to 9 and the end
                    ' date in 11 to 20, one character apart. Text shorter than 21 characters makes
                    ' Substring throw, and the catch rethrows it.
                    vFecIni = vLIQPeriodo.Substring(0, 10).Trim
                    vFecFin = vLIQPeriodo.Substring(11, 10).Trim

                    vPrima = fDevuelveLinea(strText, "I.G.V.", 0, 1)
                    ' Removes the currency prefix; for example "S/ 1,250.00" becomes "1,250.00".
                    vPrima = vPrima.Replace("S/", "").Trim

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    ' vLIQs keeps growing across pages and is passed with its trailing slash, so
                    ' the second matching page sends "A/B/".
                    vLIQs &= vLIQ & "/"

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQs, vFilename, vExt, vRamo, xCia)

                End If
            Next

            pdfReader.Close()

        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Same as the PDFCreator routine, except the policy is taken with 2 from "CONTRATO :" and the
    ''' client with 1 from "debidamente firmada".
    ''' </summary>
    Public Sub RIMAC_SCTR_PENSION_RENOVACION_PDFCreator25(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim pdfReader As New PdfReader(vFilename)
        Dim totpages As Integer
        totpages = pdfReader.NumberOfPages

        Dim strText As String
        Dim vLIQs As String = ""
        Dim vLIQPeriodo As String = ""

        Dim vExt As String = System.IO.Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim aMetadata As Dictionary(Of String, String) = New Dictionary(Of String, String)
        aMetadata = pdfReader.Info
        Try
            Call InicializaVariables()
            vRamo = "PENSION"

            For n As Integer = 1 To totpages
                Dim its As ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                strText = PdfTextExtractor.GetTextFromPage(pdfReader, n, its)


                If strText.IndexOf("LIQUIDACION NRO :") > -1 Then
                    vMoneda = "SOL"
                    vPoliza = fDevuelveLinea(strText, "CONTRATO :", 0, 2)
                    vCliente = fDevuelveLinea(strText, "debidamente firmada", 0, 1)

                    Dim ipos As Integer = 0
                    vLIQ = KUTICHIY(ipos, posfin, strText, "LIQUIDACION NRO : ", " ")
                    ipos = 0
                    vLIQPeriodo = KUTICHIY(ipos, posfin, strText, "Nº CONTRATO : ", "AL")

                    vFecIni = vLIQPeriodo.Substring(0, 10).Trim
                    vFecFin = vLIQPeriodo.Substring(11, 10).Trim


                    vPrima = fDevuelveLinea(strText, "I.G.V.", 0, 1)
                    vPrima = vPrima.Replace("S/", "").Trim


                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    vLIQs &= vLIQ & "/"

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQs, vFilename, vExt, vRamo, xCia)

                End If
            Next

            pdfReader.Close()

        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try
    End Sub

#End Region

#Region "MAPFRE"
    ''' <summary>
    ''' Reads only the first page of a MAPFRE EPS statement. If that page contains "ESTADO DE
    ''' CUENTA", it writes one LlenaMatriz_IA entry; no SP entry is produced.
    ''' </summary>
    Public Sub MAPFRE_EPS_EPS_ESTADO_CUENTA(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)

        Dim pdfReader As New PdfReader(vFilename)
        Dim totpages As Integer

        totpages = pdfReader.NumberOfPages
        Dim strText As String
        Dim vExt As String = System.IO.Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper

        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")

        Dim aMetadata As Dictionary(Of String, String) = New Dictionary(Of String, String)
        aMetadata = pdfReader.Info
        Try

            For n As Integer = 1 To totpages
                ' Reaching page 2 closes the reader and leaves the Sub, so the Close after the
                ' loop runs only when the file has at most one page.
                If n > 1 Then

                    pdfReader.Close()
                    Exit Sub

                End If
                Dim its As ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                strText = PdfTextExtractor.GetTextFromPage(pdfReader, n, its)
                Call InicializaVariables()
                vRamo = "EPS"


                If strText.IndexOf("ESTADO DE CUENTA") > -1 Then

                    ' Adding 14 skips "SALUD REGULAR" (13 characters) and the following space; the
                    ' policy then runs up to the next space.
                    posini = strText.IndexOf("SALUD REGULAR") + 14
                    posfin = strText.IndexOf(" ", posini)
                    vPoliza = strText.Substring(posini, posfin - posini).Trim
                    ' The settlement value is built from the file's creation time, formatted as
                    ' month abbreviation and year in the current culture and upper-cased. Any
                    ' periods the culture puts in the abbreviation are removed.
                    vLIQ = Format(File.GetCreationTime(vFilename), "MMM yyyy").ToUpper
                    vLIQ = vLIQ.Replace(".", "")
                    ' vTipodoc goes where the other routines pass "LIQ", and the same month-year
                    ' text fills both settlement arguments.
                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExt, vRamo, xCia)
                End If
            Next

            pdfReader.Close()

        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try


    End Sub

#End Region

#Region "MODELO"

    ''' <summary>
    ''' Matches pages containing "CONSTANCIA DE ASEGURAMIENTO" but reads no values from the text.
    ''' Each entry therefore carries the fields as InicializaVariables left them, with the dates
    ''' replaced by the 1900 value unless they are already valid dates.
    ''' </summary>
    Public Sub MODELO(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim pdfReader As New PdfReader(vFilename)
        Dim totpages As Integer
        totpages = pdfReader.NumberOfPages

        Dim strText As String
        Dim vExt As String = System.IO.Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper

        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim aMetadata As Dictionary(Of String, String) = New Dictionary(Of String, String)
        aMetadata = pdfReader.Info
        Try

            For n As Integer = 1 To totpages
                Dim its As ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                strText = PdfTextExtractor.GetTextFromPage(pdfReader, n, its)
                Call InicializaVariables()
                vRamo = "PENSION"
                If strText.IndexOf("CONSTANCIA DE ASEGURAMIENTO") > -1 Then
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExt, vRamo, xCia)
                End If
            Next

            pdfReader.Close()

        Catch ex As Exception
            ' Unlike the other routines, the exception is not rethrown: the reader is closed and
            ' the error stops here.
            pdfReader.Close()
        End Try


    End Sub

#End Region

End Module
