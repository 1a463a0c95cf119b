' Reads renewal and inclusion settlement PDFs for the "PENSION" line and turns each matching page
' into one row, through LlenaMatriz_SP and LlenaMatriz_IA. Every routine opens a PdfReader,
' extracts each page's text with iTextSharp, and locates fields by exact label searches, line-feed
' counting and fixed-width slices. The routines share module-level state rather than locals:
' vVariasPaginas, posini, posfin and the v* field variables. InicializaVariables resets those
' fields, and the callers must run it before a page is parsed. Each variant fits a different text
' layout of the same document, so their labels and offsets are not interchangeable.
Imports iTextSharp.text.pdf
Imports iTextSharp.text.pdf.parser
Imports System.IO
Partial Module CiaRamoTipo

    ''' <summary>
    ''' Resets the fields on every page, so nothing carries over between pages. Only pages whose
    ''' text contains the double-spaced settlement label produce rows.
    ''' </summary>
    Public Sub PACIFICO_SCTR_PENSION_RENOVACION(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim reader As New PdfReader(vFilename)
        Dim page As Integer = reader.NumberOfPages
        Dim currentText As String
        Dim currentText2 As String = ""
        Dim fileExtension As String = Path.GetExtension(vFilename)
        Dim vNomArchivo As String

        fileExtension = fileExtension.Replace(".", "").ToUpper

        ' Stored in shared module state. The branches below parse the client and premium
        ' differently for one-page and multi-page files.
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")
        Dim datapdf As New Dictionary(Of String, String)
        datapdf = reader.Info
        Try
            ' Pages are 1-based in iTextSharp. A fresh strategy per page keeps text from one page
            ' out of the next.
            For pagenum As Integer = 1 To page
                Dim strategy = New SimpleTextExtractionStrategy
                currentText = PdfTextExtractor.GetTextFromPage(reader, pagenum, strategy)

                InicializaVariables()
                vRamo = "PENSION"


                ' The match is exact, including the double spaces produced by this layout's text
                ' extraction. The PScript5 variant searches the single-spaced form instead.
                If currentText.IndexOf("LIQUIDACION  DE  PRIMA") > -1 Then
                    ' "Nº" uses the ordinal sign and is two characters long, so +3 also skips the
                    ' following space. For "Nº 12345 ", the number runs from there to the next
                    ' space, giving "12345".
                    posini = currentText.IndexOf("Nº") + 3
                    posfin = currentText.IndexOf(" ", posini)
                    vLIQ = currentText.Substring(posini, posfin - posini).Trim

                    ' If nothing followed the sign, the number is taken from the text
                    ' fDevuelveLinea returns just after the label, cut at its first space.
                    If vLIQ.Trim.Length = 0 Then
                        vLIQ = fDevuelveLinea(currentText, "LIQUIDACION  DE  PRIMA", 0, 1).Trim
                        If vLIQ.IndexOf(" ") > -1 Then vLIQ = Left(vLIQ, vLIQ.IndexOf(" "))
                    End If


                    ' The first "/" on the page is taken as the day/month separator of the start
                    ' date. Two characters back is the start of "dd/mm/yyyy", which is 10
                    ' characters long. If the page has no "/", posini becomes -3 and Substring
                    ' throws, which reaches the Catch.
                    posini = currentText.IndexOf("/") - 2
                    vFecIni = currentText.Substring(posini, 10).Trim()
                    ' Skipping past the start date, the next "/" locates the end date with the
                    ' same 10-character slice.
                    posini = posini + 10
                    posini = currentText.IndexOf("/", posini) - 2
                    vFecFin = currentText.Substring(posini, 10).Trim()

                    ' The policy is read from the settlement block only when it is still empty. If
                    ' the text returned starts with "Por", a later offset from the same label is
                    ' used, and the policy is the part before the first space.
                    If vPoliza.Trim.Length = 0 Then
                        posini = currentText.IndexOf("LIQUIDACION  DE  PRIMA") + 10
                        currentText2 = fDevuelveLinea(currentText, "LIQUIDACION  DE  PRIMA", posini, 2).Trim

                        If Left(currentText2, 3) = "Por" Then currentText2 = fDevuelveLinea(currentText, "LIQUIDACION  DE  PRIMA", posini, 4).Trim
                        posfin = currentText2.IndexOf(" ", 0)
                        vPoliza = currentText2.Substring(0, posfin).Trim
                    End If

                    ' These are successive fallbacks, each tried only while the policy is still
                    ' not numeric. First comes an alternative label with a deeper offset, then a
                    ' search for "POLIZA N° ".
                    If Not IsNumeric(vPoliza) Then
                        currentText2 = fDevuelveLinea(currentText, "LIQUIDACION  DE", 0, 6).Trim
                        vPoliza = currentText2.Split(" "c)(0)
                    End If

                    If Not IsNumeric(vPoliza) Then
                        currentText2 = fDevuelveLinea(currentText, "pago de la prima", 0, 1).Trim

                        vPoliza = KUTICHIY(0, posfin, currentText, "POLIZA N° ", " ")
                    End If


                    ' Any occurrence of "SOLES" on the page marks the currency as soles. Otherwise
                    ' it is taken as dollars.
                    vMoneda = IIf(currentText.IndexOf("SOLES") > -1, "SOL", "DOL")
                    ' Unparseable dates are replaced by a fixed placeholder date, so the row
                    ' always gets a valid date string.
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    If vVariasPaginas = "NO" Then
                        ' For a single page, the client sits three line feeds after the first ":
                        ' :". Only the first half of that line is kept: for a 20-character line,
                        ' the client is its first 10 characters. If that half reads "Dirección",
                        ' the line after "Asegurado " is used instead.
                        If currentText.IndexOf(": :") > -1 Then
                            posini = currentText.IndexOf(": :")
                            posini = currentText.IndexOf(vbLf, posini) + 1
                            posini = currentText.IndexOf(vbLf, posini) + 1
                            posini = currentText.IndexOf(vbLf, posini) + 1
                            posfin = currentText.IndexOf(vbLf, posini)
                            posfin = (posfin - posini) / 2
                            vCliente = currentText.Substring(posini, posfin).Trim
                            vCliente = IIf(vCliente = "Dirección", fDevuelveLinea(currentText, "Asegurado ", 0, 1).Trim, vCliente)
                        Else
                            ' This passes the posini left over from the date parsing as the start
                            ' offset.
                            vCliente = fDevuelveLinea(currentText, "Contratante", posini, 3).Trim
                        End If
                    Else
                        ' In multi-page files the value after "Usuario :" (9 characters plus a
                        ' space) replaces the settlement number read above. The client is on the
                        ' second line below it.
                        posini = currentText.IndexOf("Usuario :") + 10
                        posfin = currentText.IndexOf(vbLf, posini)
                        vLIQ = currentText.Substring(posini, posfin - posini).Trim
                        posini = currentText.IndexOf(vbLf, posini) + 1
                        posini = currentText.IndexOf(vbLf, posini) + 1
                        posfin = currentText.IndexOf(vbLf, posini)
                        vCliente = currentText.Substring(posini, posfin - posini).Trim
                    End If

                    ' Each IndexOf(vbLf)+1 moves to the start of the next line. After four steps
                    ' posini is at the fourth line below the "SIN INTERMEDIACION" line, and that
                    ' whole line is the premium.
                    If vVariasPaginas = "NO" Then
                        posini = currentText.IndexOf("SIN INTERMEDIACION")
                        posini = currentText.IndexOf(vbLf, posini) + 1
                        posini = currentText.IndexOf(vbLf, posini) + 1
                        posini = currentText.IndexOf(vbLf, posini) + 1
                        posini = currentText.IndexOf(vbLf, posini) + 1
                        posfin = currentText.IndexOf(vbLf, posini)
                        vPrima = currentText.Substring(posini, posfin - posini).Trim
                    End If

                    ' This also covers multi-page files, where the block above is skipped and
                    ' vPrima keeps its reset value.
                    If Not IsNumeric(vPrima) Then
                        posini = currentText.IndexOf("Queda  anotado ") + 10
                        vPrima = fDevuelveLinea(currentText, "Queda  anotado ", posini, 2).Trim
                    End If

                    ' vPrimaTOTAL is not set in this routine and is passed on from the shared
                    ' state. The literal arguments are fixed defaults for this document type.
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, fileExtension, vRamo, xCia)
                End If


            Next

            ' The reader is closed on both paths. The bare Throw rethrows the original exception
            ' with its stack trace intact.
            reader.Close()

        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the other variants, InicializaVariables runs once before the loop, so any shared
    ''' field not assigned on a later page keeps the value from an earlier one. This layout has no
    ''' fallbacks: every label must be present, or Substring throws.
    ''' </summary>
    Public Sub PACIFICO_SCTR_PENSION_RENOVACION_PDFCreator(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim reader As New PdfReader(vFilename)
        Dim page As Integer = reader.NumberOfPages
        Dim currentText As String
        Dim fileExtension As String = Path.GetExtension(vFilename)
        Dim vNomArchivo As String

        fileExtension = fileExtension.Replace(".", "").ToUpper

        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")
        Dim datapdf As New Dictionary(Of String, String)
        datapdf = reader.Info
        Try
            InicializaVariables()
            For pagenum As Integer = 1 To page
                Dim strategy = New SimpleTextExtractionStrategy
                currentText = PdfTextExtractor.GetTextFromPage(reader, pagenum, strategy)

                vRamo = "PENSION"


                If currentText.IndexOf("LIQUIDACION  DE  PRIMA") > -1 Then
                    posini = currentText.IndexOf("Nº") + 3
                    posfin = currentText.IndexOf(" ", posini)
                    vLIQ = currentText.Substring(posini, posfin - posini).Trim


                    posini = currentText.IndexOf("/") - 2
                    vFecIni = currentText.Substring(posini, 10).Trim()
                    posini = posini + 10
                    posini = currentText.IndexOf("/", posini) - 2
                    vFecFin = currentText.Substring(posini, 10).Trim()

                    ' "N°" here uses the degree sign, a different character from the "Nº" searched
                    ' above. The policy follows the second occurrence, and +3 skips the sign and
                    ' one space.
                    posini = currentText.IndexOf("N°") + 2
                    posini = currentText.IndexOf("N°", posini) + 3
                    posfin = currentText.IndexOf(" ", posini)
                    vPoliza = currentText.Substring(posini, posfin - posini).Trim

                    vMoneda = IIf(currentText.IndexOf("SOLES") > -1, "SOL", "DOL")
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")


                    ' The +1 makes the second search start past the first ": :". The client then
                    ' begins 4 characters after the second occurrence and is cut to the first half
                    ' of the rest of that line.
                    posini = currentText.IndexOf(": :") + 1
                    posini = currentText.IndexOf(": :", posini) + 4
                    posfin = currentText.IndexOf(vbLf, posini)
                    posfin = (posfin - posini) / 2
                    vCliente = currentText.Substring(posini, posfin).Trim

                    ' This is the same fourth-line-below rule as in the first variant, applied
                    ' without the one-page check.
                    posini = currentText.IndexOf("SIN INTERMEDIACION")
                    posini = currentText.IndexOf(vbLf, posini) + 1
                    posini = currentText.IndexOf(vbLf, posini) + 1
                    posini = currentText.IndexOf(vbLf, posini) + 1
                    posini = currentText.IndexOf(vbLf, posini) + 1
                    posfin = currentText.IndexOf(vbLf, posini)
                    vPrima = currentText.Substring(posini, posfin - posini).Trim


                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, fileExtension, vRamo, xCia)
                End If


            Next

            reader.Close()

        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Handles settlement pages that may or may not contain "POLIZA". The check picks between
    ''' positional parsing and label-based lookups.
    ''' </summary>
    Public Sub PACIFICO_SCTR_PENSION_RENOVACION_NINGUNO(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim reader As New PdfReader(vFilename)
        Dim page As Integer = reader.NumberOfPages
        Dim currentText As String
        Dim currentText2 As String = ""
        Dim fileExtension As String = Path.GetExtension(vFilename)
        Dim vNomArchivo As String

        fileExtension = fileExtension.Replace(".", "").ToUpper

        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")
        Dim datapdf As New Dictionary(Of String, String)
        datapdf = reader.Info
        Try
            For pagenum As Integer = 1 To page
                Dim strategy = New SimpleTextExtractionStrategy
                currentText = PdfTextExtractor.GetTextFromPage(reader, pagenum, strategy)

                InicializaVariables()
                vRamo = "PENSION"


                ' Dates, currency and the settlement number are read the same way for both
                ' layouts, before the branch.
                If currentText.IndexOf("LIQUIDACION  DE  PRIMA") > -1 Then

                    posini = currentText.IndexOf("/") - 2
                    vFecIni = currentText.Substring(posini, 10).Trim()
                    posini = posini + 10
                    posini = currentText.IndexOf("/", posini) - 2
                    vFecFin = currentText.Substring(posini, 10).Trim()

                    vMoneda = IIf(currentText.IndexOf("SOLES") > -1, "SOL", "DOL")

                    posini = currentText.IndexOf("Nº") + 3
                    posfin = currentText.IndexOf(" ", posini)
                    vLIQ = currentText.Substring(posini, posfin - posini).Trim

                    ' Pages without "POLIZA" are parsed by position, like the PDFCreator layout,
                    ' including the one-page and multi-page split.
                    If currentText.IndexOf("POLIZA") = -1 Then

                        posini = currentText.IndexOf("N°") + 2
                        posini = currentText.IndexOf("N°", posini) + 3
                        posfin = currentText.IndexOf(" ", posini)
                        vPoliza = currentText.Substring(posini, posfin - posini).Trim

                        If vVariasPaginas = "NO" Then
                            posini = currentText.IndexOf(": :") + 1
                            posini = currentText.IndexOf(": :", posini) + 4
                            posfin = currentText.IndexOf(vbLf, posini)
                            posfin = (posfin - posini) / 2
                            vCliente = currentText.Substring(posini, posfin).Trim
                        Else
                            posini = currentText.IndexOf("Usuario :") + 10
                            posfin = currentText.IndexOf(vbLf, posini)
                            ' As in the first variant, for multi-page files the "Usuario :" value
                            ' overwrites the settlement number read before the branch.
                            vLIQ = currentText.Substring(posini, posfin - posini).Trim
                            posini = currentText.IndexOf(vbLf, posini) + 1
                            posini = currentText.IndexOf(vbLf, posini) + 1
                            posfin = currentText.IndexOf(vbLf, posini)
                            vCliente = currentText.Substring(posini, posfin - posini).Trim
                        End If

                        If vVariasPaginas = "NO" Then
                            posini = currentText.IndexOf("SIN INTERMEDIACION")
                            posini = currentText.IndexOf(vbLf, posini) + 1
                            posini = currentText.IndexOf(vbLf, posini) + 1
                            posini = currentText.IndexOf(vbLf, posini) + 1
                            posini = currentText.IndexOf(vbLf, posini) + 1
                            posfin = currentText.IndexOf(vbLf, posini)
                            vPrima = currentText.Substring(posini, posfin - posini).Trim
                        End If

                    Else
                        ' This runs only when the "Nº" slice came back empty. posfin still holds
                        ' the end position from that slice and is passed along unchanged.
                        If vLIQ.Length = 0 Then
                            vLIQ = KUTICHIY(0, posfin, currentText, "  Nº ", vbLf)
                        End If

                        ' The returned line must contain a space, because the policy is the text
                        ' before the first one. A line without a space makes Left receive -1 and
                        ' throw.
                        currentText2 = fDevuelveLinea(currentText, "LIQUIDACION  DE", currentText.IndexOf("LIQUIDACION  DE") + 2, 1).Trim
                        vPoliza = Left(currentText2, currentText2.IndexOf(" "))

                        ' Falls back to the value after the degree-sign "N° ", searched from just
                        ' past its first occurrence.
                        If Not IsNumeric(vPoliza) Then
                            vPoliza = KUTICHIY(currentText.IndexOf("N°") + 2, posfin, currentText, "N° ", " ")
                        End If

                        vCliente = fDevuelveLinea(currentText, "Contratante", 0, 1)


                        ' fDevuelveLinea reports failure as "ERR". In that case the premium is
                        ' taken at a fixed offset from the "(PENSIONES" label instead.
                        vPrima = fDevuelveLinea(currentText, "Queda  anotado", currentText.IndexOf("Queda  anotado") + 2, 2).Trim
                        If vPrima = "ERR" Then vPrima = fDevuelveLinea(currentText, "(PENSIONES", 0, 5)

                    End If

                    ' The date placeholder is applied after both branches, so it covers either
                    ' layout.
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, fileExtension, vRamo, xCia)
                End If


            Next

            reader.Close()

        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Parses the layout whose extracted text uses single spaces. Every field comes from a label
    ''' lookup rather than a position, and the row is sent with "NO" where the other variants pass
    ''' "SI".
    ''' </summary>
    Public Sub PACIFICO_SCTR_PENSION_RENOVACION_PScript5(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim reader As New PdfReader(vFilename)
        Dim page As Integer = reader.NumberOfPages
        Dim currentText As String
        Dim currentText2 As String = ""
        Dim fileExtension As String = Path.GetExtension(vFilename)
        Dim vNomArchivo As String

        fileExtension = fileExtension.Replace(".", "").ToUpper

        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")
        Dim datapdf As New Dictionary(Of String, String)
        datapdf = reader.Info
        Try
            For pagenum As Integer = 1 To page
                Dim strategy = New SimpleTextExtractionStrategy
                currentText = PdfTextExtractor.GetTextFromPage(reader, pagenum, strategy)

                InicializaVariables()
                vRamo = "PENSION"


                If currentText.IndexOf("LIQUIDACION DE PRIMA") > -1 Then

                    vCliente = fDevuelveLinea(currentText, "Asegurado Asegurado", 0, 2)
                    ' The end date is read first. The start-date search then begins 10 characters
                    ' into the "Vigencia : al " label, and 2000 is passed where the other calls
                    ' pass posfin.
                    vFecFin = KUTICHIY(0, posfin, currentText, "Vigencia : al ", " ")
                    posini = currentText.IndexOf("Vigencia : al ") + 10
                    vFecIni = KUTICHIY(posini, 2000, currentText, "Vigencia : ", " ")
                    ' In this layout the currency is decided by the "S/" symbol rather than the
                    ' word "SOLES".
                    vMoneda = IIf(currentText.IndexOf("S/") > -1, "SOL", "DOL")

                    ' posfin is not set in this routine. Its value comes from whatever last wrote
                    ' the shared variable.
                    vLIQ = KUTICHIY(0, posfin, currentText, "PRIMA Nº ", " ")
                    vPoliza = KUTICHIY(0, posfin, currentText, "POLIZA N° ", " ")
                    vPrima = fDevuelveLinea(currentText, "SIN INTERMEDIACION", 0, 4)

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, fileExtension, vRamo, xCia)
                End If


            Next

            reader.Close()

        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Handles two layouts on a page-by-page basis: adjustment documents, and everything else.
    ''' Because the Else branch has no marker check, every page without the adjustment label still
    ''' produces a row.
    ''' </summary>
    Public Sub PACIFICO_SCTR_PENSION_INCLUSION(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim reader As New PdfReader(vFilename)
        Dim page As Integer = reader.NumberOfPages
        Dim currentText As String
        Dim currentText2 As String = ""
        Dim fileExtension As String = Path.GetExtension(vFilename)
        Dim vNomArchivo As String

        fileExtension = fileExtension.Replace(".", "").ToUpper

        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")
        Dim datapdf As New Dictionary(Of String, String)
        datapdf = reader.Info
        Try
            For pagenum As Integer = 1 To page
                Dim strategy = New SimpleTextExtractionStrategy
                currentText = PdfTextExtractor.GetTextFromPage(reader, pagenum, strategy)

                InicializaVariables()
                vRamo = "PENSION"

                If currentText.IndexOf("DOCUMENTO DE AJUSTE DE PRIMAS") > -1 Then

                    ' The number runs from the label to the end of the line. An "ERR" result
                    ' switches to the text fDevuelveLinea returns after "LIQUIDACION".
                    vLIQ = KUTICHIY(0, posfin, currentText, "DE PRIMA Nº: ", vbLf)
                    If vLIQ = "ERR" Then vLIQ = fDevuelveLinea(currentText, "LIQUIDACION", 0, 1).Trim

                    ' The dates use the same first-"/" rule as the renewal variants: two
                    ' characters back, 10 characters long.
                    posini = currentText.IndexOf("/") - 2
                    vFecIni = currentText.Substring(posini, 10).Trim()
                    posini = posini + 10
                    posini = currentText.IndexOf("/", posini) - 2
                    vFecFin = currentText.Substring(posini, 10).Trim()

                    ' IIf evaluates both arguments, so the second KUTICHIY lookup runs even when
                    ' the first one succeeded. Only its result is discarded.
                    vPoliza = KUTICHIY(0, posfin, currentText, "POLIZA :", vbLf)
                    vPoliza = IIf(vPoliza <> "ERR", vPoliza, KUTICHIY(0, posfin, currentText, "POLIZA N°: ", vbLf))

                    ' If both labels fail, the policy is the first word of the text returned for
                    ' offset 5 from the adjustment label.
                    If vPoliza = "ERR" Then
                        currentText2 = fDevuelveLinea(currentText, "DOCUMENTO DE AJUSTE", 0, 5).Trim
                        vPoliza = Left(currentText2, currentText2.IndexOf(" ")).Trim
                    End If

                    vMoneda = IIf(currentText.IndexOf("SOLES") > -1, "SOL", "DOL")

                    ' The client is the line that fPaseEnter lands on, counted from "Contratante".
                    ' The slice ends at that line's feed.
                    posini = currentText.IndexOf("Contratante")
                    posini = fPaseEnter(currentText, posini, 3)
                    posfin = currentText.IndexOf(vbLf, posini)
                    vCliente = currentText.Substring(posini, posfin - posini).Trim

                    ' Each +1 makes the next search start past the previous match. The premium is
                    ' therefore located from the second "TOTAL  A COBRAR :" occurrence, and a
                    ' single occurrence is not enough.
                    posini = currentText.IndexOf("TOTAL  A COBRAR :") + 1
                    posini = currentText.IndexOf("TOTAL  A COBRAR :", posini) + 1
                    posini = fPaseEnter(currentText, posini, 4)
                    posfin = currentText.IndexOf(vbLf, posini)
                    vPrima = currentText.Substring(posini, posfin - posini).Trim


                    ' A non-numeric result falls back to the line after "Queda  anotado". Unlike
                    ' most lookups here, it is not trimmed.
                    If Not IsNumeric(vPrima) Then
                        vPrima = fDevuelveLinea(currentText, "Queda  anotado", currentText.IndexOf("Queda  anotado") + 2, 2)
                    End If

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, fileExtension, vRamo, xCia)

                Else
                    ' This branch runs for every non-adjustment page, so it needs the long
                    ' settlement label with its exact internal spacing. Otherwise it falls back to
                    ' the first word of a line near "POLIZA".
                    vLIQ = KUTICHIY(0, posfin, currentText, "LIQUIDACION  DE  PRIMA      Nº ", " ")
                    If vLIQ = "ERR" Then
                        vLIQ = fDevuelveLinea(currentText, "POLIZA", 0, 2).Trim
                        If vLIQ.IndexOf(" ") > -1 Then vLIQ = Left(vLIQ, vLIQ.IndexOf(" "))
                    End If


                    ' The +2 moves the search past the start of the first "Vigencia  : ", and
                    ' PosicionCadena supplies the start position. The end date starts 14
                    ' characters later, 10 for the start date plus a 4-character separator. For
                    ' "01/01/2024 al 31/12/2024", the slices are at 0 and 14.
                    posini = currentText.IndexOf("Vigencia  : ") + 2
                    posini = PosicionCadena(posini, currentText, "Vigencia  : ")
                    vFecIni = currentText.Substring(posini, 10).Trim()
                    posini = posini + 14
                    vFecFin = currentText.Substring(posini, 10).Trim()

                    vPoliza = fDevuelveValorDoble(currentText, "POLIZA N°", 1)
                    vMoneda = IIf(currentText.IndexOf("S/") > -1, "SOL", "DOL")

                    ' The client is taken from a later line below "Asegurado Asegurado", keeping
                    ' only the first half of that line, the same halving used in the renewal
                    ' variants.
                    posini = currentText.IndexOf("Asegurado Asegurado")
                    posini = fPaseEnter(currentText, posini, 2)
                    posfin = currentText.IndexOf(vbLf, posini)
                    posfin = (posfin - posini) / 2
                    vCliente = currentText.Substring(posini, posfin).Trim

                    ' Unlike the adjustment branch, these dates are sent without the placeholder
                    ' substitution, so an unparseable slice is passed through as is.
                    vPrima = fDevuelveLinea(currentText, "PRIMA COMERCIAL", 0, 1).Trim

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, fileExtension, vRamo, xCia)
                End If
            Next

            ' The reader is closed whether parsing succeeds or throws. The original exception is
            ' rethrown unchanged.
            reader.Close()

        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub


End Module
