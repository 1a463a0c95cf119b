Imports iTextSharp.text.pdf
Imports iTextSharp.text.pdf.parser

Partial Module CiaRamoTipo
    ''' <summary>
    ''' This parses credit-note pages of an EPS exclusion document and records one entry per "NOTA
    ''' DE CREDITO" page under ramo "EPS".
    ''' </summary>
    Public Sub RIMAC_EPS_EPS_EXCLUSION_JasperReports622(vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As New PdfReader(vFilename)
        Dim num_pag As Integer = reader.NumberOfPages
        Dim textoTotal, ArchivoPDF, vExt As String
        vExt = System.IO.Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper
        ' This is "SI" when the file has more than one page and "NO" otherwise.
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")
        Dim dic As New Dictionary(Of String, String)
        dic = reader.Info
        ArchivoPDF = System.IO.Path.GetFileName(vFilename)
        Try
            ' Variables are cleared once per file, not per page as in the parsers further down. A
            ' later matching page overwrites each field it reads.
            Call InicializaVariables()
            For i = 1 To num_pag
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                textoTotal = PdfTextExtractor.GetTextFromPage(reader, i, strategy)
                vRamo = "EPS"
                ' Only pages containing "NOTA DE CREDITO" are recorded. Other pages are read and
                ' ignored.
                If textoTotal.IndexOf("NOTA DE CREDITO") > -1 Then
                    Dim kk As Integer = 0
                    vPoliza = KUTICHIY(kk, posfin, textoTotal, "POLIZA : 6101-", " ")
                    kk = 0
                    vLIQ = KUTICHIY(kk, posfin, textoTotal, "DOCUMENTO : LA ", " ")
                    ' The currency is decided by whether "S/" appears anywhere on the page. Every
                    ' other page is recorded as "DOL".
                    vMoneda = IIf(textoTotal.IndexOf("S/") > -1, "SOL", "DOL")
                    kk = 0
                    vCliente = KUTICHIY(kk, posfin, textoTotal, "NOMBRE / RAZÓN : ", vbLf)
                    vFecIni = KUTICHIY(posini, posfin, textoTotal, "VIGENCIA : ", " ")
                    ' This relies on posini as left by the VIGENCIA lookup on the previous line.
                    ' That call must stay directly before this one.
                    vFecFin = textoTotal.Substring(posini + 14, 10).Trim
                    vPrima = fDevuelveLinea(textoTotal, "OP. INAFECTA ", 0, 1)
                    vPrima = vPrima.Replace("S/", "").Trim()
                    vPrimaTOTAL = fDevuelveLinea(textoTotal, "OP. INAFECTA ", 0, 5)
                    vPrimaTOTAL = vPrimaTOTAL.Replace("S/", "").Trim()
                    ' Dates that IsDate cannot parse under the current culture are replaced with
                    ' "01/01/1900", so LlenaMatriz_SP always receives a parseable date.
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    ' Each matching page produces one LlenaMatriz_SP record and one LlenaMatriz_IA
                    ' record, with the settlement number passed as both the document number and
                    ' the reference.
                    Call LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    Call LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExt, vRamo, xCia)
                End If
            Next
            ' Close is repeated in the Catch because there is no Finally block. Any extraction or
            ' substring error ends the loop, so remaining pages are skipped while records already
            ' added for earlier pages stay. The exception goes on to the caller.
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' This parses settlement pages of an EPS exclusion document and records one entry per
    ''' "LIQUIDACION NRO" page under ramo "EPS".
    ''' </summary>
    Public Sub RIMAC_EPS_EPS_EXCLUSION_JasperReportsLIQ(vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As New PdfReader(vFilename)
        Dim num_pag As Integer = reader.NumberOfPages
        Dim textoTotal, ArchivoPDF, vExt As String
        vExt = System.IO.Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")
        Dim dic As New Dictionary(Of String, String)
        dic = reader.Info
        ArchivoPDF = System.IO.Path.GetFileName(vFilename)
        Try
            Call InicializaVariables()
            For i = 1 To num_pag
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                textoTotal = PdfTextExtractor.GetTextFromPage(reader, i, strategy)
                vRamo = "EPS"
                ' Only pages containing "LIQUIDACION NRO" are recorded. Other pages are read and
                ' ignored.
                If textoTotal.IndexOf("LIQUIDACION NRO") > -1 Then
                    vPoliza = fDevuelveLinea(textoTotal, "CONTRATO", 0, 1)
                    Dim kk As Integer = 0
                    vLIQ = KUTICHIY(kk, posfin, textoTotal, "LIQUIDACION NRO : ", " ")
                    vMoneda = IIf(textoTotal.IndexOf("S/") > -1, "SOL", "DOL")
                    kk = 0
                    vCliente = KUTICHIY(kk, posfin, textoTotal, "CONTRATANTE : ", vbLf)
                    vFecIni = KUTICHIY(posini, posfin, textoTotal, "VIGENCIA : ", " ")
                    kk = 0
                    vFecFin = KUTICHIY(kk, posfin, textoTotal, " AL ", vbLf)
                    kk = 0
                    vPrima = KUTICHIY(kk, posfin, textoTotal, "DE SOLICITUD : ", vbLf)
                    vPrima = vPrima.Replace("S/", "").Trim()
                    kk = 0
                    vPrimaTOTAL = KUTICHIY(kk, posfin, textoTotal, "PRIMA TOTAL: S/ ", vbLf)
                    vPrimaTOTAL = vPrimaTOTAL.Replace("S/", "").Trim()
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    Call LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    Call LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExt, vRamo, xCia)
                End If
            Next
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' This parses settlement pages of an SCTR pension exclusion document, locating fields by fixed
    ''' offsets from their labels and lines after "Nº CONTRATO".
    ''' </summary>
    Public Sub RIMAC_EPS_SCTR_PENSION_EXCLUSION(vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As New PdfReader(vFilename)
        Dim num_pag As Integer = reader.NumberOfPages
        Dim textoTotal, ArchivoPDF, vExt As String
        vExt = System.IO.Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")
        Dim dic As New Dictionary(Of String, String)
        dic = reader.Info
        Try
            For i = 1 To num_pag
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                textoTotal = PdfTextExtractor.GetTextFromPage(reader, i, strategy)
                ' Variables are cleared per page, so nothing found on an earlier page carries into
                ' this page's record.
                Call InicializaVariables()
                vRamo = "PENSION"
                If textoTotal.IndexOf("LIQUIDACION NRO") > -1 Then
                    vMoneda = IIf(textoTotal.IndexOf("S/") > -1, "SOL", "DOL")
                    posini = textoTotal.IndexOf("Nº CONTRATO")
                    posini = fPaseEnter(textoTotal, posini, 3)
                    posfin = textoTotal.IndexOf(vbLf, posini)
                    ' Extracted text separates lines with vbLf, so every field taken "to end of
                    ' line" stops at the next vbLf.
                    vPoliza = textoTotal.Substring(posini, posfin - posini).Trim
                    posini = textoTotal.IndexOf("Nº CONTRATO")
                    posini = fPaseEnter(textoTotal, posini, 2)
                    posfin = textoTotal.IndexOf(vbLf, posini)
                    vCliente = textoTotal.Substring(posini, posfin - posini).Trim
                    ' "CONTRATO : " is 11 characters. The two dates are fixed 10-character fields
                    ' separated by one space, so +11 moves from the first date to the second.
                    posini = textoTotal.IndexOf("CONTRATO : ") + 11
                    vFecIni = textoTotal.Substring(posini, 10).Trim
                    posini += 11
                    vFecFin = textoTotal.Substring(posini, 10).Trim
                    ' "LIQUIDACION NRO :" is 17 characters, so +18 also skips the space after the
                    ' colon and the number starts right there.
                    posini = textoTotal.IndexOf("LIQUIDACION NRO :") + 18
                    posfin = textoTotal.IndexOf(" ", posini)
                    vLIQ = textoTotal.Substring(posini, posfin - posini).Trim
                    ' "( - )" is 5 characters, so +6 skips it and the space that follows. The
                    ' amount is the rest of that line.
                    posini = textoTotal.IndexOf("( - )") + 6
                    posfin = textoTotal.IndexOf(vbLf, posini)
                    vPrima = textoTotal.Substring(posini, posfin - posini).Trim
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    ' vPrimaTOTAL is never assigned in this parser, so LlenaMatriz_SP receives
                    ' whatever InicializaVariables left in it.
                    Call LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    Call LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExt, vRamo, xCia)
                End If
            Next
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' This parses the first settlement page of a positive SCTR health adjustment, locating fields
    ''' by counting lines after "CONTRATO : AL".
    ''' </summary>
    Public Sub RIMAC_EPS_SCTR_SALUD_AJUSTEPOS_PDFCreator(vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As New PdfReader(vFilename)
        Dim num_pag As Integer = reader.NumberOfPages
        Dim textoTotal, ArchivoPDF, vExt As String
        vExt = System.IO.Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")
        Dim dic As New Dictionary(Of String, String)
        dic = reader.Info
        Try
            For i = 1 To num_pag
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                textoTotal = PdfTextExtractor.GetTextFromPage(reader, i, strategy)
                Call InicializaVariables()
                vRamo = "SALUD"
                If textoTotal.IndexOf("LIQUIDACION NRO") > -1 Then
                    vMoneda = IIf(textoTotal.IndexOf("S/") > -1, "SOL", "DOL")
                    ' Policy, client and start date are each read a fixed number of lines below
                    ' "CONTRATO : AL". If the layout changes, the line counts shift with it.
                    posini = textoTotal.IndexOf("CONTRATO : AL")
                    posini = fPaseEnter(textoTotal, posini, 7)
                    posfin = textoTotal.IndexOf(vbLf, posini)
                    vPoliza = textoTotal.Substring(posini, posfin - posini).Trim
                    posini = textoTotal.IndexOf("CONTRATO : AL")
                    posini = fPaseEnter(textoTotal, posini, 6)
                    posfin = textoTotal.IndexOf(vbLf, posini)
                    vCliente = textoTotal.Substring(posini, posfin - posini).Trim

                    posini = textoTotal.IndexOf("CONTRATO : AL")
                    posini = fPaseEnter(textoTotal, posini, 4)
                    posfin = textoTotal.IndexOf(vbLf, posini)
                    vFecIni = textoTotal.Substring(posini, posfin - posini).Trim

                    ' The end date is taken as the first word of the line that follows the first
                    ' currency marker on the page: "S/", or "US$" on a page without "S/".
                    posini = textoTotal.IndexOf(IIf(vMoneda = "SOL", "S/", "US$"))
                    posini = textoTotal.IndexOf(vbLf, posini) + 1
                    posfin = textoTotal.IndexOf(" ", posini)
                    vFecFin = textoTotal.Substring(posini, posfin - posini).Trim
                    posini = PosicionCadena(0, textoTotal, "LIQUIDACION NRO : ")
                    posfin = textoTotal.IndexOf(" ", posini)
                    vLIQ = textoTotal.Substring(posini, posfin - posini).Trim

                    ' The amount is read a fixed number of lines below "TASA :".
                    posini = textoTotal.IndexOf("TASA :")
                    posini = fPaseEnter(textoTotal, posini, 2)
                    posfin = textoTotal.IndexOf(vbLf, posini)
                    vPrima = textoTotal.Substring(posini, posfin - posini).Trim
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    Call LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    Call LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExt, vRamo, xCia)
                    ' Only the first page carrying "LIQUIDACION NRO" is recorded. Later pages are
                    ' never read.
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
    ''' This parses a negative SCTR health adjustment using the same layout as the positive one.
    ''' </summary>
    Public Sub RIMAC_EPS_SCTR_SALUD_AJUSTENEG_PDFCreator(vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As New PdfReader(vFilename)
        Dim num_pag As Integer = reader.NumberOfPages
        Dim textoTotal, ArchivoPDF, vExt As String
        vExt = System.IO.Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")
        Dim dic As New Dictionary(Of String, String)
        dic = reader.Info
        Try
            For i = 1 To num_pag
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                textoTotal = PdfTextExtractor.GetTextFromPage(reader, i, strategy)
                Call InicializaVariables()
                vRamo = "SALUD"
                If textoTotal.IndexOf("LIQUIDACION NRO") > -1 Then
                    vMoneda = IIf(textoTotal.IndexOf("S/") > -1, "SOL", "DOL")
                    posini = textoTotal.IndexOf("CONTRATO : AL")
                    posini = fPaseEnter(textoTotal, posini, 7)
                    posfin = textoTotal.IndexOf(vbLf, posini)
                    vPoliza = textoTotal.Substring(posini, posfin - posini).Trim
                    posini = textoTotal.IndexOf("CONTRATO : AL")
                    posini = fPaseEnter(textoTotal, posini, 6)
                    posfin = textoTotal.IndexOf(vbLf, posini)
                    vCliente = textoTotal.Substring(posini, posfin - posini).Trim
                    posini = textoTotal.IndexOf("CONTRATO : AL")
                    posini = fPaseEnter(textoTotal, posini, 4)
                    posfin = textoTotal.IndexOf(vbLf, posini)
                    vFecIni = textoTotal.Substring(posini, posfin - posini).Trim
                    posini = textoTotal.IndexOf(IIf(vMoneda = "SOL", "S/", "US$"))
                    posini = textoTotal.IndexOf(vbLf, posini) + 1
                    posfin = textoTotal.IndexOf(" ", posini)
                    vFecFin = textoTotal.Substring(posini, posfin - posini).Trim
                    ' The settlement number runs from the end of the label to the next space.
                    posini = PosicionCadena(0, textoTotal, "LIQUIDACION NRO : ")
                    posfin = textoTotal.IndexOf(" ", posini)
                    vLIQ = textoTotal.Substring(posini, posfin - posini).Trim
                    posini = textoTotal.IndexOf("TASA :")
                    posini = fPaseEnter(textoTotal, posini, 2)
                    posfin = textoTotal.IndexOf(vbLf, posini)
                    vPrima = textoTotal.Substring(posini, posfin - posini).Trim
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    Call LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    Call LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExt, vRamo, xCia)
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
    ''' This parses the first settlement page of a positive SCTR pension adjustment, taking the
    ''' amount from the first "S/" ("US$" on a dollar page) to the end of its line.
    ''' </summary>
    Public Sub RIMAC__SCTR_PENSION_AJUSTEPOS_PDFCreator(vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As New PdfReader(vFilename)
        Dim num_pag As Integer = reader.NumberOfPages
        Dim textoTotal, ArchivoPDF, vExt As String
        vExt = System.IO.Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")
        Dim dic As New Dictionary(Of String, String)
        dic = reader.Info
        Try
            For i = 1 To num_pag
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                textoTotal = PdfTextExtractor.GetTextFromPage(reader, i, strategy)
                Call InicializaVariables()
                vRamo = "PENSION"
                If textoTotal.IndexOf("LIQUIDACION NRO") > -1 Then
                    vMoneda = IIf(textoTotal.IndexOf("S/") > -1, "SOL", "DOL")
                    posini = textoTotal.IndexOf("Nº CONTRATO")
                    posini = fPaseEnter(textoTotal, posini, 3)
                    posfin = textoTotal.IndexOf(vbLf, posini)
                    vPoliza = textoTotal.Substring(posini, posfin - posini).Trim
                    posini = textoTotal.IndexOf("Nº CONTRATO")
                    posini = fPaseEnter(textoTotal, posini, 2)
                    posfin = textoTotal.IndexOf(vbLf, posini)
                    vCliente = textoTotal.Substring(posini, posfin - posini).Trim
                    ' The two dates after "Nº CONTRATO : " are fixed 10-character fields separated
                    ' by one space, so +11 reaches the second date.
                    posini = PosicionCadena(0, textoTotal, "Nº CONTRATO : ")
                    vFecIni = textoTotal.Substring(posini, 10).Trim
                    posini += 11
                    vFecFin = textoTotal.Substring(posini, 10).Trim
                    posini = PosicionCadena(0, textoTotal, "LIQUIDACION NRO : ")
                    posfin = textoTotal.IndexOf(" ", posini)
                    vLIQ = textoTotal.Substring(posini, posfin - posini).Trim
                    posini = PosicionCadena(0, textoTotal, IIf(vMoneda = "SOL", "S/", "US$"))
                    posfin = textoTotal.IndexOf(vbLf, posini)
                    vPrima = textoTotal.Substring(posini, posfin - posini).Trim
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    Call LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    Call LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExt, vRamo, xCia)
                    ' Only the first page carrying "LIQUIDACION NRO" is recorded. Later pages are
                    ' never read.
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
    ''' This parses a negative SCTR pension adjustment using the same layout as the positive one,
    ''' and removes the "( - )" marker from the amount.
    ''' </summary>
    Public Sub RIMAC__SCTR_PENSION_AJUSTENEG_PDFCreator(vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As New PdfReader(vFilename)
        Dim num_pag As Integer = reader.NumberOfPages
        Dim textoTotal, ArchivoPDF, vExt As String
        vExt = System.IO.Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")
        Dim dic As New Dictionary(Of String, String)
        dic = reader.Info
        Try
            For i = 1 To num_pag
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                textoTotal = PdfTextExtractor.GetTextFromPage(reader, i, strategy)
                Call InicializaVariables()
                vRamo = "PENSION"
                If textoTotal.IndexOf("LIQUIDACION NRO") > -1 Then
                    vMoneda = IIf(textoTotal.IndexOf("S/") > -1, "SOL", "DOL")
                    posini = textoTotal.IndexOf("Nº CONTRATO")
                    posini = fPaseEnter(textoTotal, posini, 3)
                    posfin = textoTotal.IndexOf(vbLf, posini)
                    vPoliza = textoTotal.Substring(posini, posfin - posini).Trim
                    posini = textoTotal.IndexOf("Nº CONTRATO")
                    posini = fPaseEnter(textoTotal, posini, 2)
                    posfin = textoTotal.IndexOf(vbLf, posini)
                    vCliente = textoTotal.Substring(posini, posfin - posini).Trim
                    posini = PosicionCadena(0, textoTotal, "Nº CONTRATO : ")
                    vFecIni = textoTotal.Substring(posini, 10).Trim
                    posini += 11
                    vFecFin = textoTotal.Substring(posini, 10).Trim
                    posini = PosicionCadena(0, textoTotal, "LIQUIDACION NRO : ")
                    posfin = textoTotal.IndexOf(" ", posini)
                    vLIQ = textoTotal.Substring(posini, posfin - posini).Trim
                    posini = PosicionCadena(0, textoTotal, IIf(vMoneda = "SOL", "S/", "US$"))
                    posfin = textoTotal.IndexOf(vbLf, posini)
                    vPrima = textoTotal.Substring(posini, posfin - posini).Trim
                    ' The "( - )" marker is removed from the amount text, so only the figure is
                    ' passed on to LlenaMatriz_SP.
                    vPrima = vPrima.Replace("( - )", "")
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    Call LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    Call LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExt, vRamo, xCia)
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
    ''' This parses settlement pages of an EPS renewal and records one entry per "LIQUIDACION NRO"
    ''' page under ramo "EPS".
    ''' </summary>
    Public Sub RIMAC_EPS_EPS_RENOVACION_JASPER(vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As New PdfReader(vFilename)
        Dim num_pag As Integer = reader.NumberOfPages
        Dim textoTotal, ArchivoPDF, vExt As String
        vExt = System.IO.Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")
        Dim dic As New Dictionary(Of String, String)
        dic = reader.Info
        Try
            For i = 1 To num_pag
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                textoTotal = PdfTextExtractor.GetTextFromPage(reader, i, strategy)
                Call InicializaVariables()
                vRamo = "EPS"
                If textoTotal.IndexOf("LIQUIDACION NRO") > -1 Then
                    vMoneda = IIf(textoTotal.IndexOf("S/") > -1, "SOL", "DOL")
                    ' This label uses the degree sign "°", while the pension parsers match "º".
                    ' The character must match the document exactly or IndexOf returns -1.
                    posini = textoTotal.IndexOf("N° CONTRATO:")
                    posini = textoTotal.IndexOf(vbLf, posini) + 1
                    posfin = textoTotal.IndexOf(vbLf, posini)
                    vPoliza = textoTotal.Substring(posini, posfin - posini).Trim
                    posini = textoTotal.IndexOf("CONTRATANTE : ") + 16
                    posini = textoTotal.IndexOf(" ", posini) + 1
                    posfin = textoTotal.IndexOf(vbLf, posini)
                    vCliente = textoTotal.Substring(posini, posfin - posini).Trim
                    ' "VIGENCIA : " is 11 characters. The dates are read as fixed 10-character
                    ' dd/mm/yyyy fields, and +14 skips the first date plus " AL " to reach the
                    ' second.
                    posini = textoTotal.IndexOf("VIGENCIA : ") + 11
                    vFecIni = textoTotal.Substring(posini, 10).Trim
                    posini += 14
                    vFecFin = textoTotal.Substring(posini, 10).Trim
                    ' "LIQUIDACION NRO : " is 18 characters, so +18 lands on the number itself,
                    ' which runs up to the next space.
                    posini = textoTotal.IndexOf("LIQUIDACION NRO : ") + 18
                    posfin = textoTotal.IndexOf(" ", posini)
                    vLIQ = textoTotal.Substring(posini, posfin - posini).Trim
                    ' "INGRESO DE SOLICITUD : " is 23 characters, so the amount is everything
                    ' after the label up to the end of the line.
                    posini = textoTotal.IndexOf("INGRESO DE SOLICITUD : ") + 23
                    posfin = textoTotal.IndexOf(vbLf, posini)
                    vPrima = textoTotal.Substring(posini, posfin - posini).Trim
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    Call LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    Call LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExt, vRamo, xCia)
                End If
            Next
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub
End Module
