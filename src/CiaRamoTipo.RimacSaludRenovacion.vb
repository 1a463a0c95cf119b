' Reads insurer liquidation PDFs page by page with iTextSharp and pulls policy, client,
' liquidation number, coverage dates, currency and premium out of each page's plain text by
' finding fixed labels and counting line breaks from them. Each public Sub handles one document
' layout, and all of them follow the same steps: reset the shared module variables with
' InicializaVariables, fill fields such as vPoliza, vLIQ, vFecIni and posini for a matching page,
' then pass them to LlenaMatriz_SP and LlenaMatriz_IA. These shared variables are overwritten for
' every matching page, so a field is only valid until the next page is parsed. Any exception
' closes the reader and is rethrown unchanged to the caller.
Partial Module CiaRamoTipo

    ''' <summary>
    ''' Handles renewal and emission liquidations. It records one LlenaMatriz_SP row per matching
    ''' page, then one LlenaMatriz_IA call for the whole file that carries every liquidation number
    ''' found.
    ''' </summary>
    Public Sub RIMAC_SCTR_SALUD_RENOVACION_JASPER(vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim numPages = reader.NumberOfPages
        Dim NUMPAG As Integer
        Dim strText As String
        Dim ik As Integer = 0
        Dim ik2 As Boolean = True
        Dim cadena As String = ""
        Dim fPol As String = ""
        Dim NUM_TIENE As Integer = 0
        ' For a file named doc.pdf, GetExtension gives ".pdf", and removing the dot and
        ' upper-casing gives "PDF", which is the form LlenaMatriz_IA receives.
        Dim EXTENSION As String = IO.Path.GetExtension(vFilename)
        EXTENSION = EXTENSION.Replace(".", "").ToUpper

        ' The multi-page flag is set from the page count alone, before any page is checked for a
        ' match.
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")

        Dim metadata As New Dictionary(Of String, String)
        metadata = reader.Info

        Try

            ' PdfReader page numbers start at 1, so the loop runs from 1 to NumberOfPages
            ' inclusive; a new extraction strategy is built for each page so that no text carries
            ' over between pages.
            For NUMPAG = 1 To numPages
                Dim strategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                strText = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(reader, NUMPAG, strategy)
                ' Shared fields are reset on every page before vRamo is set, so one page's values
                ' cannot leak into the next page's row.
                InicializaVariables()
                vRamo = "SALUD"

                ' Pages that carry neither heading are skipped completely: no row is written and
                ' nothing is added to cadena.
                If strText.IndexOf("RENOVACION - LIQUIDACION") > -1 Or strText.IndexOf("EMISION - LIQUIDACION DE PRIMA") > -1 Then

                    ' The number of "SEDE" occurrences decides, further down, which way the
                    ' premium is read.
                    NUM_TIENE = fContarPalabras(strText, "SEDE")

                    vMoneda = "SOL"
                    ' Adding 2 skips the two characters of "N°", so the policy number is the rest
                    ' of that line. If "N°" is missing, IndexOf gives -1, the start becomes 1, and
                    ' the text read is meaningless.
                    posini = strText.IndexOf("N°") + 2
                    posfin = strText.IndexOf(vbLf, posini)
                    vPoliza = strText.Substring(posini, posfin - posini).Trim

                    ' The newer layout is recognised by the full "LIQUIDACION DE PRIMA N°" label;
                    ' if it is absent, the older layout built around "Moneda" and "Usuario :" is
                    ' used instead.
                    If strText.IndexOf("LIQUIDACION DE PRIMA N°") > -1 Then
                        'RENOVACION - EMISION - LIQUIDACION DE PRIMA
                        posini = strText.IndexOf("Vencimiento")
                        posini = strText.IndexOf(vbLf, posini) + 1

                        ' The dates normally start the line after "Vencimiento"; if those 10
                        ' characters do not parse as a date, the dates are read from the following
                        ' line.
                        If Not IsDate(strText.Substring(posini, 10).Trim) Then
                            posini = strText.IndexOf(vbLf, posini) + 1
                        End If

                        vFecIni = strText.Substring(posini, 10).Trim
                        ' Adding 14 skips the 10-character start date plus a 4-character
                        ' separator, so the end date is read from the next 10 characters.
                        posini = posini + 14
                        vFecFin = strText.Substring(posini, 10).Trim

                        ' "LIQUIDACION DE PRIMA N°" is 23 characters long, so posini lands just
                        ' after the label.
                        posini = strText.IndexOf("LIQUIDACION DE PRIMA N°") + 23
                        posfin = strText.IndexOf(vbLf, posini)

                        ' Looks for the first space before the end of the line. When one is found,
                        ' the liquidation number ends there and the rest of the line holds the
                        ' reason; the client name is then on the next line.
                        For ik = posini + 1 To posfin
                            If strText.Substring(ik, 1) = " " Then
                                posfin = ik
                                ik2 = False
                                Exit For
                            End If
                        Next

                        vLIQ = strText.Substring(posini, posfin - posini).Trim
                        ' In both branches posini moves to the start of the line after the
                        ' liquidation number, and the client name is read from that line.
                        If ik2 Then
                            'Es sin motivo
                            posini = posfin + 1
                        Else
                            'Con Motivo

                            posini = strText.IndexOf(vbLf, posini) + 1

                        End If

                        posfin = strText.IndexOf(vbLf, posini)
                        vCliente = strText.Substring(posini, posfin - posini).Trim


                    Else
                        'este BLOQUE es al parecer el MAS VIEJO
                        'ORIGINAL

                        posini = strText.IndexOf("Moneda")
                        ' The first slash after "Moneda" follows the two-digit day, so stepping
                        ' back 2 gives the start of the start date.
                        posini = strText.IndexOf("/", posini) - 2
                        vFecIni = strText.Substring(posini, 10).Trim
                        posini = posini + 14
                        vFecFin = strText.Substring(posini, 10).Trim

                        ' In the older layout, the line right after "Usuario :" holds the
                        ' liquidation number and the client is two lines further down.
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
                        Case Is = "PENSION"
                            If strText.IndexOf("LIQUIDACION DE PRIMA N°") > -1 Then
                                posini = strText.IndexOf("Prima Comercial Total")
                                posini = strText.IndexOf(vbLf, posini) + 1
                                posini = strText.IndexOf(vbLf, posini) + 1
                                posfin = strText.IndexOf(vbLf, posini)
                                vPrima = strText.Substring(posini, posfin - posini).Trim
                            Else
                                posini = strText.IndexOf("Usuario :")
                                posini = strText.IndexOf(vbLf, posini) + 1
                                posini = strText.IndexOf(vbLf, posini) + 1
                                posini = strText.IndexOf(vbLf, posini) + 1
                                posini = strText.IndexOf(vbLf, posini) + 1
                                posfin = strText.IndexOf(vbLf, posini)
                                vPrima = strText.Substring(posini, posfin - posini).Trim
                            End If

                        Case Is = "SALUD"
                            ' With exactly one "SEDE", the premium is taken from the line found by
                            ' fDevuelveLinea relative to "Prima Comercial Total". Pages with zero
                            ' or several sedes use the label search below.
                            If NUM_TIENE = 1 Then
                                vPrima = fDevuelveLinea(strText, "Prima Comercial Total", 0, 3)
                            Else
                                'SINO LOS RECIBOS ME CONFUNDEN
                                If strText.IndexOf("Prima Comercial") = -1 Then
                                    ' When the page has no "Prima Comercial" label, the text of
                                    ' the whole file is extracted again and strText is replaced
                                    ' with it for the rest of this iteration, so that the premium
                                    ' can be found.
                                    strText = ExtraeTXT_PDF(vFilename, "")
                                    vPrima = fDevuelveLinea(strText, "Prima Comercial Total", 0, 3)
                                Else
                                    ' Adding 16 skips the 15 characters of "Prima Comercial" plus
                                    ' the character after it.
                                    posini = strText.IndexOf("Prima Comercial") + 16
                                    ' If more than 15 characters follow the label, KUTICHIY reads
                                    ' the value and fDevuelveLinea is used when that value is not
                                    ' numeric; shorter tails are taken whole as the premium.
                                    If strText.Length - posini > 15 Then
                                        vPrima = KUTICHIY(0, posfin, strText, "Prima Comercial ", vbLf)
                                        If Not IsNumeric(vPrima) Then
                                            vPrima = fDevuelveLinea(strText, "Prima Comercial Total", 0, 3)
                                        End If
                                    Else
                                        vPrima = strText.Substring(posini, strText.Length - posini).Trim
                                    End If
                                End If

                            End If

                    End Select

                    ' Any date text that does not parse is replaced by a fixed fallback date, so
                    ' LlenaMatriz_SP always receives a parseable date.
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    ' Liquidation numbers build up with a trailing slash. For example, pages with
                    ' 123 and 456 give "123/456/".
                    cadena = cadena & vLIQ & "/"
                    fPol = vPoliza

                    'facturas POLIZA

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                End If
            Next
            ' Closing here on success mirrors the Catch block, so the reader is released on both
            ' paths.
            reader.Close()
            ' fPol is set only when some page matched. This also guards the Substring below, which
            ' would fail on an empty cadena.
            If fPol <> "" Then
                ' Removing the trailing slash turns "123/456/" into "123/456", and the first
                ' liquidation is then "123". With a single page, cadena has no slash and is used
                ' as it is.
                cadena = cadena.Substring(0, cadena.Length - 1)
                If cadena.IndexOf("/") > -1 Then
                    posini = cadena.IndexOf("/")
                    vLIQ = cadena.Substring(0, posini)
                Else
                    vLIQ = cadena
                End If

                ' vRamo here is the value left from the last matching page.
                LlenaMatriz_IA(fPol, vLIQ, "LIQ", cadena, vFilename, EXTENSION, vRamo, xCia)
            End If

        Catch ex As Exception
            ' Throw with no argument rethrows the original exception with its stack trace, after
            ' the file handle has been released.
            reader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as the Jasper variant, but it reacts only to the renewal heading and uses fixed
    ''' line counts for the dates and the premium.
    ''' </summary>
    Public Sub RIMAC_SCTR_SALUD_RENOVACION_PDFIUM(vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim numPages = reader.NumberOfPages
        Dim NUMPAG As Integer
        Dim strText As String
        Dim ik As Integer = 0
        Dim ik2 As Boolean = True
        Dim cadena As String = ""
        Dim fPol As String = ""
        Dim EXTENSION As String = IO.Path.GetExtension(vFilename)
        EXTENSION = EXTENSION.Replace(".", "").ToUpper

        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")

        Dim metadata As New Dictionary(Of String, String)
        metadata = reader.Info

        Try

            For NUMPAG = 1 To numPages
                Dim strategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                strText = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(reader, NUMPAG, strategy)
                InicializaVariables()
                vRamo = "SALUD"

                If strText.IndexOf("RENOVACION - LIQUIDACION") > -1 Then

                    vMoneda = "SOL"
                    posini = strText.IndexOf("N°") + 2
                    posfin = strText.IndexOf(vbLf, posini)
                    vPoliza = strText.Substring(posini, posfin - posini).Trim

                    If strText.IndexOf("LIQUIDACION DE PRIMA N°") > -1 Then
                        'RENOVACION - EMISION - LIQUIDACION DE PRIMA
                        posini = strText.IndexOf("Vencimiento")
                        posini = strText.IndexOf(vbLf, posini) + 1
                        ' When the line after "Vencimiento" is not a date, the dates are looked
                        ' for via fPaseEnter, three line breaks on from "TRABAJADORES DEL
                        ' CONTRATANTE".
                        If IsDate(strText.Substring(posini, 10).Trim) Then
                            vFecIni = strText.Substring(posini, 10).Trim
                            posini = posini + 14
                            vFecFin = strText.Substring(posini, 10).Trim
                        Else
                            posini = strText.IndexOf("TRABAJADORES DEL CONTRATANTE")
                            posini = fPaseEnter(strText, posini, 3)
                            vFecIni = strText.Substring(posini, 10).Trim
                            posini = posini + 14
                            vFecFin = strText.Substring(posini, 10).Trim
                        End If

                        posini = strText.IndexOf("LIQUIDACION DE PRIMA N°") + 23
                        posfin = strText.IndexOf(vbLf, posini)

                        For ik = posini + 1 To posfin
                            If strText.Substring(ik, 1) = " " Then
                                posfin = ik
                                ik2 = False
                                Exit For
                            End If
                        Next

                        vLIQ = strText.Substring(posini, posfin - posini).Trim
                        If ik2 Then
                            'Es sin motivo
                            posini = posfin + 1
                        Else
                            'Con Motivo

                            posini = strText.IndexOf(vbLf, posini) + 1

                        End If


                        posfin = strText.IndexOf(vbLf, posini)
                        vCliente = strText.Substring(posini, posfin - posini).Trim

                    Else
                        'ORIGINAL
                        'este BLOQUE es al parecer el MAS VIEJO

                        posini = strText.IndexOf("Moneda")
                        posini = strText.IndexOf("/", posini) - 2
                        vFecIni = strText.Substring(posini, 10).Trim
                        posini = posini + 14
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
                        Case Is = "PENSION"
                            If strText.IndexOf("LIQUIDACION DE PRIMA N°") > -1 Then
                                posini = strText.IndexOf("Prima Comercial Total")
                                posini = strText.IndexOf(vbLf, posini) + 1
                                posini = strText.IndexOf(vbLf, posini) + 1
                                posfin = strText.IndexOf(vbLf, posini)
                                vPrima = strText.Substring(posini, posfin - posini).Trim
                            Else
                                posini = strText.IndexOf("Usuario :")
                                posini = strText.IndexOf(vbLf, posini) + 1
                                posini = strText.IndexOf(vbLf, posini) + 1
                                posini = strText.IndexOf(vbLf, posini) + 1
                                posini = strText.IndexOf(vbLf, posini) + 1
                                posfin = strText.IndexOf(vbLf, posini)
                                vPrima = strText.Substring(posini, posfin - posini).Trim
                            End If


                        Case Is = "SALUD"
                            ' Three line-break hops from the label line put posini at the start of
                            ' the third line below "Prima Comercial Total", and that whole line is
                            ' taken as the premium.
                            posini = strText.IndexOf("Prima Comercial Total")
                            posini = strText.IndexOf(vbLf, posini) + 1
                            posini = strText.IndexOf(vbLf, posini) + 1
                            posini = strText.IndexOf(vbLf, posini) + 1
                            'SINO LOS RECIBOS ME CONFUNDEN
                            posfin = strText.IndexOf(vbLf, posini)
                            vPrima = strText.Substring(posini, posfin - posini).Trim

                    End Select

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    ' cadena builds up across pages exactly as in the Jasper variant, and is
                    ' trimmed after the loop.
                    cadena = cadena & vLIQ & "/"
                    fPol = vPoliza

                    'facturas POLIZA

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                End If
            Next
            reader.Close()
            If fPol <> "" Then
                cadena = cadena.Substring(0, cadena.Length - 1)
                If cadena.IndexOf("/") > -1 Then
                    posini = cadena.IndexOf("/")
                    vLIQ = cadena.Substring(0, posini)
                Else
                    vLIQ = cadena
                End If

                LlenaMatriz_IA(fPol, vLIQ, "LIQ", cadena, vFilename, EXTENSION, vRamo, xCia)
            End If

        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' InicializaVariables runs only once, before the loop, so shared fields keep their values
    ''' across pages. Each matching page writes its own LlenaMatriz_SP and LlenaMatriz_IA entries.
    ''' </summary>
    Public Sub RIMAC_SCTR_SALUD_RENOVACION_PDFCreator(vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim numPages = reader.NumberOfPages
        Dim NUMPAG As Integer
        Dim strText As String
        Dim cadena As String = ""
        Dim cadena2 As String = ""
        Dim EXTENSION As String = IO.Path.GetExtension(vFilename)
        EXTENSION = EXTENSION.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")

        Dim metadata As New Dictionary(Of String, String)
        metadata = reader.Info
        Try
            InicializaVariables()
            vRamo = "SALUD"

            For NUMPAG = 1 To numPages
                Dim strategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                strText = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(reader, NUMPAG, strategy)

                If strText.IndexOf("LIQUIDACION NRO :") > -1 Then
                    vMoneda = "SOL"
                    ' The policy, client and start date all come from fixed line offsets relative
                    ' to "CONTRATO :", so the fields must keep that order in the text for the
                    ' values to be correct.
                    vPoliza = fDevuelveLinea(strText, "CONTRATO :", 0, 7)
                    vCliente = fDevuelveLinea(strText, "CONTRATO :", 0, 6)

                    vLIQ = KUTICHIY(0, posfin, strText, "LIQUIDACION NRO : ", " ")
                    vFecIni = fDevuelveLinea(strText, "CONTRATO :", 0, 4)
                    cadena2 = fDevuelveLinea(strText, "TASA :", 0, 5)
                    ' Only the first 10 characters of that line are taken as the end date;
                    ' Substring throws if the line is shorter than 10, and the Catch rethrows the
                    ' exception.
                    vFecFin = cadena2.Substring(0, 10).Trim

                    vPrima = fDevuelveLinea(strText, "TASA :", 0, 2)

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    cadena = cadena & vLIQ & "/"

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")

                    ' Each call receives the running cadena, including its trailing slash. The
                    ' second matching page, for example, passes something like "111/222/".
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", cadena, vFilename, EXTENSION, vRamo, xCia)
                End If
            Next
            reader.Close()


        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Layout with the "LIQUIDACION DE PRIMA" heading. The liquidation number is cut from the line
    ''' after the "RIESGO N° " label, and the other fields are found by line offsets from "SCTR
    ''' SALUD".
    ''' </summary>
    Public Sub RIMAC_SCTR_SALUD_RENOVACION_PDFCreator2_4(vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim numPages = reader.NumberOfPages
        Dim NUMPAG As Integer
        Dim strText As String
        Dim cadena As String = ""
        Dim Rango As String = ""
        Dim EXTENSION As String = IO.Path.GetExtension(vFilename)
        EXTENSION = EXTENSION.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")

        Dim metadata As New Dictionary(Of String, String)
        metadata = reader.Info
        Try
            InicializaVariables()
            vRamo = "SALUD"

            For NUMPAG = 1 To numPages
                Dim strategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                strText = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(reader, NUMPAG, strategy)

                If strText.IndexOf("LIQUIDACION DE PRIMA") > -1 Then
                    vMoneda = "SOL"
                    vPoliza = KUTICHIY(0, posfin, strText, "RIESGO N° ", vbLf)
                    vCliente = fDevuelveLinea(strText, "SCTR SALUD", 0, 1)

                    Rango = fDevuelveLinea(strText, "RIESGO N° ", 0, 1)

                    ' The liquidation number is the first nine characters of that line; a shorter
                    ' line gives the whole line.
                    vLIQ = Left(Rango, 9)

                    vFecIni = fDevuelveLinea(strText, "SCTR SALUD", 0, 7)
                    Rango = fDevuelveLinea(strText, "SCTR SALUD", 0, 8)
                    vFecFin = Rango.Substring(0, 10).Trim

                    vPrima = fDevuelveLinea(strText, "Forma de Pago", 0, 2)
                    ' The premium line also contains the " Prima Comercial" label, and that label
                    ' is removed to keep only the amount.
                    vPrima = vPrima.Replace(" Prima Comercial", "")

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")

                    ' cadena is never filled in this method, so LlenaMatriz_IA always receives an
                    ' empty string here.
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", cadena, vFilename, EXTENSION, vRamo, xCia)
                End If
            Next
            reader.Close()


        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Adjustment layout. Only the first page that contains "LIQUIDACION NRO" is parsed, because of
    ''' the Exit For further down.
    ''' </summary>
    Public Sub RIMAC__SCTR_SALUD_AJUSTEPOS_PDFCreator(vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim numPages = reader.NumberOfPages
        Dim NUMPAG As Integer
        Dim strText As String
        Dim cadena As String = ""
        Dim EXTENSION As String = IO.Path.GetExtension(vFilename)
        EXTENSION = EXTENSION.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")

        Dim metadata As New Dictionary(Of String, String)
        metadata = reader.Info
        Try
            For NUMPAG = 1 To numPages
                Dim strategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                strText = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(reader, NUMPAG, strategy)
                InicializaVariables()
                vRamo = "SALUD"

                If strText.IndexOf("LIQUIDACION NRO") > -1 Then
                    ' If "S/" appears anywhere on the page, the currency is soles; otherwise it
                    ' defaults to dollars.
                    vMoneda = IIf(strText.IndexOf("S/") > -1, "SOL", "DOL")
                    ' This label is written with the "º" character, unlike the "°" used elsewhere,
                    ' so it only matches text that uses that exact character.
                    vPoliza = fDevuelveLinea(strText, "Nº CONTRATO", 0, 7)
                    vCliente = fDevuelveLinea(strText, "Nº CONTRATO", 0, 6)
                    vFecIni = fDevuelveLinea(strText, "Nº CONTRATO", 0, 4)
                    cadena = fDevuelveLinea(strText, "TASA :", 0, 5)
                    vFecFin = cadena.Substring(0, 10).Trim

                    vLIQ = KUTICHIY(0, posfin, strText, "LIQUIDACION NRO : ", " ")
                    vPrima = fDevuelveLinea(strText, "TASA :", 0, 2)

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    ' The liquidation number itself is passed as the list argument, since only one
                    ' is recorded.
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, EXTENSION, vRamo, xCia)
                    ' Leaving after the first match means that later pages never produce a second
                    ' row.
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
    ''' Inclusion layout. Each page that matches writes one row, and the line below "Moneda" decides
    ''' whether it is a SALUD or a PENSION record, which then changes how the premium is read.
    ''' </summary>
    Public Sub RIMAC_SALUD_PENSION_INCLUSION(vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim numPages = reader.NumberOfPages
        Dim NUMPAG As Integer
        Dim strText As String
        Dim cadena As String = ""
        Dim EXTENSION As String = IO.Path.GetExtension(vFilename)
        EXTENSION = EXTENSION.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")

        Dim metadata As New Dictionary(Of String, String)
        metadata = reader.Info
        Try

            For NUMPAG = 1 To numPages
                Dim strategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                strText = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(reader, NUMPAG, strategy)
                InicializaVariables()

                If strText.IndexOf("LIQUIDACION DE PRIMA") > -1 Then
                    vMoneda = "SOL"
                    posini = strText.IndexOf("Moneda")
                    posini = strText.IndexOf(vbLf, posini) + 1

                    posfin = strText.IndexOf(vbLf, posini)
                    ' Only the exact text "SALUD" gives SALUD; any other value, including an empty
                    ' line, becomes PENSION.
                    vRamo = IIf(strText.Substring(posini, posfin - posini).Trim = "SALUD", "SALUD", "PENSION")
                    ' Adding 9 skips the 9 characters of "RIESGO N°".
                    posini = strText.IndexOf("RIESGO N°") + 9
                    posfin = strText.IndexOf(vbLf, posini)
                    vPoliza = strText.Substring(posini, posfin - posini).Trim

                    posini = strText.IndexOf("LIQUIDACION DE PRIMA")
                    posini = fPaseEnter(strText, posini, 1)
                    posfin = strText.IndexOf(vbLf, posini)
                    vCliente = strText.Substring(posini, posfin - posini).Trim
                    ' When "Vigencia *" is present, the dates start two line breaks after
                    ' "Vencimiento"; otherwise they start five line breaks after "Moneda".
                    If strText.IndexOf("Vigencia *") > -1 Then
                        posini = strText.IndexOf("Vencimiento")
                        posini = fPaseEnter(strText, posini, 2)
                        vFecIni = strText.Substring(posini, 10).Trim
                    Else
                        posini = strText.IndexOf("Moneda")
                        posini = fPaseEnter(strText, posini, 5)
                        vFecIni = strText.Substring(posini, 10).Trim
                    End If

                    posini = posini + 14
                    vFecFin = strText.Substring(posini, 10).Trim

                    ' As a fallback, the line after "Vencimiento" is split on " al ". If that
                    ' separator is missing, SEPARAR has a single element, and SEPARAR(1) throws
                    ' into the Catch.
                    If Not IsDate(vFecIni) Then
                        cadena = fDevuelveLinea(strText, "Vencimiento", 0, 1)
                        Dim SEPARAR() As String
                        SEPARAR = System.Text.RegularExpressions.Regex.Split(cadena, " al ")
                        vFecIni = SEPARAR(0)
                        vFecFin = SEPARAR(1)
                    End If


                    ' Adding 8 skips "PRIMA N°", which also matches inside "LIQUIDACION DE PRIMA
                    ' N°".
                    posini = strText.IndexOf("PRIMA N°") + 8
                    posfin = strText.IndexOf(vbLf, posini)
                    vLIQ = strText.Substring(posini, posfin - posini).Trim
                    posini = strText.IndexOf("Prima Comercial Total")

                    ' The premium is three lines below "Prima Comercial Total" for SALUD and two
                    ' lines below it for PENSION.
                    If vRamo = "SALUD" Then
                        posini = fPaseEnter(strText, posini, 3)
                    Else
                        posini = fPaseEnter(strText, posini, 2)
                    End If
                    posfin = strText.IndexOf(vbLf, posini)
                    vPrima = strText.Substring(posini, posfin - posini).Trim

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    ' The flag passed in the eighth argument is "SI" only for PENSION records, and
                    ' "NO" for SALUD.
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, IIf(vRamo = "PENSION", "SI", "NO"), vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, EXTENSION, vRamo, xCia)
                End If
            Next
            reader.Close()


        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub

End Module
