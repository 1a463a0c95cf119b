' Reads Vida Ley insurance PDFs with iTextSharp, with one public method per document layout, and
' hands the extracted fields to Procedimientos. Each method opens the file with a PdfReader,
' extracts each page's plain text in order and looks for a marker phrase. On the first page that
' has the marker, it cuts policy, proforma number, dates, currency, client or premium out of the
' text, records rows with LlenaMatriz_SP and/or LlenaMatriz_IA, then leaves the loop. The fields,
' the vVariasPaginas flag and the posini/posfin cursors are not locals, so they are shared with
' the helper calls and carry over between methods. InicializaVariables resets them, and where each
' method calls it decides whether values read on earlier pages survive.
Partial Module RH_VIDALEY

    ''' <summary>
    ''' Takes dates and client from page 1 and the remaining fields from the first page containing
    ''' PROFORMA DE COBERTURA, then adds one SP row and one IA row.
    ''' </summary>
    Public Sub POSITIVA__VIDALEY_INCLUSION_MS2013(vFilename As String, vTipodoc As String, xCia As String)
        Dim con As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim numPages As Integer = con.NumberOfPages
        Dim Pathfilename As String
        ' The extension without its dot, upper-cased, is what LlenaMatriz_IA receives; for example
        ' "C:\in\doc.pdf" gives ".pdf" and then "PDF".
        Pathfilename = System.IO.Path.GetExtension(vFilename)
        Pathfilename = Pathfilename.Replace(".", "").ToUpper()
        ' The multi-page flag is kept as the text "SI" or "NO", not a Boolean; any file of two or
        ' more pages sets "SI".
        vVariasPaginas = IIf(con.NumberOfPages > 1, "SI", "NO")
        Dim dict As New Dictionary(Of String, String)
        dict = con.Info
        Try
            ' Called once before the loop so that values read from page 1 are still set when the
            ' marker is found on a later page; moving it inside the loop would wipe the dates and
            ' the client.
            InicializaVariables()
            For i = 1 To numPages
                ' A fresh strategy is built per page because the simple strategy accumulates text
                ' as it is fed; reusing one would mix the text of several pages.
                Dim st As iTextSharp.text.pdf.parser.ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                Dim s As String = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(con, i, st)
                If i = 1 Then
                    vFecIni = KUTICHIY(0, posfin, s, "Vigencia Desde : ", " ")
                    vFecFin = KUTICHIY(0, posfin, s, "Hasta : ", vbLf)
                    vCliente = KUTICHIY(0, posfin, s, "Contratante : ", vbLf)
                    ' An "ERR" result from KUTICHIY sends the client lookup to fDevuelveLinea with
                    ' the label written without its trailing space.
                    If vCliente = "ERR" Then
                        vCliente = fDevuelveLinea(s, "Contratante :", 0, 2)
                    End If
                End If
                If s.IndexOf("PROFORMA DE COBERTURA") > -1 Then
                    vRamo = "VIDA LEY"
                    vLIQ = KUTICHIY(0, posfin, s, "NÚMERO DE PROFORMA : ", " ")
                    vPoliza = KUTICHIY(0, posfin, s, "Póliza N°: ", vbLf)
                    vMoneda = IIf(s.IndexOf("S/") > -1, "SOL", "DOL")
                    ' Used only when the client is still blank. The name runs from the position
                    ' fPaseEnter gives after "VIDA LEY D.L." up to the next line feed. If no line
                    ' feed follows, posfin is -1 and Substring throws, so the Catch closes the
                    ' reader and rethrows.
                    If vCliente.Trim.Length = 0 Then
                        posini = s.IndexOf("VIDA LEY D.L.")
                        posini = fPaseEnter(s, posini, 2)
                        posfin = s.IndexOf(vbLf, posini)
                        vCliente = s.Substring(posini, posfin - posini).Trim
                    End If
                    ' The premium is the line reached from "Importes", with the S/ prefix stripped
                    ' so only the amount remains; for example "S/ 1,250.00" becomes "1,250.00".
                    posini = s.IndexOf("Importes")
                    posini = fPaseEnter(s, posini, 1)
                    posfin = s.IndexOf(vbLf, posini)
                    vPrima = s.Substring(posini, posfin - posini).Trim
                    vPrima = vPrima.Replace("S/", "").Trim
                    ' Any date text that IsDate rejects becomes 01/01/1900, so the row can still
                    ' be stored with a parseable date.
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    ' vPrimaTOTAL is not assigned in this method, so it carries whatever value the
                    ' shared variable already holds.
                    Procedimientos.LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    Procedimientos.LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, Pathfilename, vRamo, xCia)
                    ' Only the first page with the marker is recorded; pages after it are never
                    ' extracted.
                    Exit For
                End If
            Next
            ' The reader is closed here on the normal path and in the Catch before the bare Throw,
            ' which rethrows with the original stack trace.
            con.Close()
        Catch ex As Exception
            con.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' InicializaVariables runs for every page, so all fields come from the single page that holds
    ''' PROFORMA DE COBERTURA.
    ''' </summary>
    Public Sub POSITIVA__VIDALEY_EXCLUSION_HP_Exstream(vFilename As String, vTipodoc As String, xCia As String)
        Dim con As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim numPages As Integer = con.NumberOfPages
        Dim Pathfilename As String = System.IO.Path.GetExtension(vFilename)
        Pathfilename = Pathfilename.Replace(".", "").ToUpper()
        vVariasPaginas = IIf(con.NumberOfPages > 1, "SI", "NO")
        Dim dict As New Dictionary(Of String, String)
        dict = con.Info
        Try
            For i = 1 To numPages
                Dim st As iTextSharp.text.pdf.parser.ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                Dim s As String = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(con, i, st)
                InicializaVariables()
                vRamo = "VIDA LEY"
                If s.IndexOf("PROFORMA DE COBERTURA") > -1 Then
                    vLIQ = KUTICHIY(0, posfin, s, "NÚMERO DE PROFORMA : ", " ")
                    vPoliza = KUTICHIY(0, posfin, s, "Póliza Nro. : ", " ")
                    vFecIni = KUTICHIY(0, posini, s, "Vigencia Desde : ", " ")
                    ' The end date depends on posini as left after the KUTICHIY call for the start
                    ' date: it is the 10 characters starting 9 past it. For example, posini 200
                    ' reads s.Substring(209, 10), so reordering or changing that call shifts the
                    ' slice.
                    posini += 9
                    vFecFin = s.Substring(posini, 10).Trim
                    ' This is SOL when "S/" appears anywhere on the page and DOL otherwise; the
                    ' test looks at the whole page, not at one field.
                    vMoneda = IIf(s.IndexOf("S/") > -1, "SOL", "DOL")
                    vCliente = KUTICHIY(0, posfin, s, "Contratante : ", vbLf)
                    vPrima = KUTICHIY(0, posfin, s, "Vida Ley S/ -", vbLf)
                    vPrimaTOTAL = KUTICHIY(0, posfin, s, "Prima Total S/ -", vbLf)
                    'obligatorio
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    Procedimientos.LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    Procedimientos.LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, Pathfilename, vRamo, xCia)
                    Exit For
                End If
            Next
            con.Close()
        Catch ex As Exception
            con.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reads fields by stepping from fixed labels to later lines with fPaseEnter and fDevuelveLinea
    ''' instead of label-value pairs, resetting the shared fields on every page.
    ''' </summary>
    Public Sub POSITIVA__VIDALEY_EXCLUSION_WORD2010(vFilename As String, vTipodoc As String, xCia As String)
        Dim con As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim numPages As Integer = con.NumberOfPages
        Dim Pathfilename As String = System.IO.Path.GetExtension(vFilename)
        Pathfilename = Pathfilename.Replace(".", "").ToUpper()
        vVariasPaginas = IIf(con.NumberOfPages > 1, "SI", "NO")
        Dim dict As New Dictionary(Of String, String)
        dict = con.Info
        Try
            For i = 1 To numPages
                Dim st As iTextSharp.text.pdf.parser.ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                Dim s As String = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(con, i, st)
                InicializaVariables()
                vRamo = "VIDA LEY"
                If s.IndexOf("PROFORMA DE COBERTURA") > -1 Then
                    vLIQ = KUTICHIY(0, posfin, s, "NÚMERO DE PROFORMA : ", " ")
                    vPoliza = KUTICHIY(0, posfin, s, "Póliza N°: ", vbLf)
                    ' The start date is taken after "Certificado:" using fPaseEnter with 3. If
                    ' that text is not a date, fDevuelveLinea on "Dirección" with 9 is tried, and
                    ' the later IsDate check still falls back to 01/01/1900.
                    posini = s.IndexOf("Certificado:")
                    posini = fPaseEnter(s, posini, 3)
                    posfin = s.IndexOf(vbLf, posini)
                    vFecIni = s.Substring(posini, posfin - posini).Trim
                    If Not IsDate(vFecIni) Then vFecIni = fDevuelveLinea(s, "Dirección", 0, 9)
                    posini = s.IndexOf("VIDA LEY D.L.")
                    posini = fPaseEnter(s, posini, 1)
                    posfin = s.IndexOf(vbLf, posini)
                    vFecFin = s.Substring(posini, posfin - posini).Trim
                    ' All colons are removed from the end-date line, so label punctuation captured
                    ' with it does not make IsDate reject the value.
                    vFecFin = vFecFin.Replace(":", "")
                    vMoneda = IIf(s.IndexOf("S/") > -1, "SOL", "DOL")
                    vCliente = fDevuelveLinea(s, "VIDA LEY D.L", 0, 2)
                    vPrima = fDevuelveLinea(s, "Importes", 0, 1)
                    ' Both "S/" and "-" are removed, so a line such as "S/ -350.00" ends as
                    ' "350.00"; the sign is dropped, not kept.
                    vPrima = vPrima.Replace("S/", "")
                    vPrima = vPrima.Replace("-", "").Trim()
                    vPrimaTOTAL = KUTICHIY(0, posfin, s, "Prima Total S/ -", vbLf)
                    vFecIni = IIf(IsDate(vFecIni), vFecIni.Trim, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin.Trim, "01/01/1900")
                    Procedimientos.LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    Procedimientos.LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, Pathfilename, vRamo, xCia)
                    Exit For
                End If
            Next
            con.Close()
        Catch ex As Exception
            con.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Accepts coverage proformas and refund proformas, matching DEVOLUCIÓN both with and without
    ''' the accent.
    ''' </summary>
    Public Sub POSITIVA__VIDALEY_EXCLUSION_WORD2013(vFilename As String, vTipodoc As String, xCia As String)
        Dim con As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim numPages As Integer = con.NumberOfPages
        Dim Pathfilename As String = System.IO.Path.GetExtension(vFilename)
        Pathfilename = Pathfilename.Replace(".", "").ToUpper()
        vVariasPaginas = IIf(con.NumberOfPages > 1, "SI", "NO")
        Dim dict As New Dictionary(Of String, String)
        dict = con.Info
        Try
            InicializaVariables()
            For i = 1 To numPages
                Dim st As iTextSharp.text.pdf.parser.ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                Dim s As String = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(con, i, st)
                vRamo = constvRamo
                ' Page 1 supplies the dates and the client. They survive to the matching page
                ' because InicializaVariables ran only once, before the loop.
                If i = 1 Then
                    vFecIni = KUTICHIY(0, posfin, s, "Vigencia Desde : ", " ")
                    vFecFin = KUTICHIY(0, posfin, s, "Hasta : ", vbLf)
                    vCliente = KUTICHIY(0, posfin, s, "Contratante : ", vbLf)
                End If
                If s.IndexOf("PROFORMA DE COBERTURA") > -1 _
                            Or s.IndexOf("PROFORMA DE DEVOLUCIÓN") > -1 _
                            Or s.IndexOf("PROFORMA DE DEVOLUCION") > -1 Then
                    vLIQ = KUTICHIY(0, posfin, s, "NÚMERO DE PROFORMA : ", " ")
                    vPoliza = KUTICHIY(0, posfin, s, "Póliza N°: ", vbLf)
                    vMoneda = IIf(s.IndexOf("S/") > -1, "SOL", "DOL")
                    ' A blank client falls back to fDevuelveLinea on "Endosatario".
                    If vCliente.Trim.Length = 0 Then vCliente = fDevuelveLinea(s, "Endosatario", 0, 1)
                    vPrima = fDevuelveLinea(s, "Importes", 0, 1)
                    ' Dashes and the S/ prefix are stripped, each followed by Trim, leaving the
                    ' bare amount.
                    vPrima = vPrima.Replace("-", "").Trim()
                    vPrima = vPrima.Replace("S/", "").Trim()
                    vPrimaTOTAL = KUTICHIY(0, posfin, s, "Prima Total S/ -", vbLf)
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    Procedimientos.LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    Procedimientos.LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, Pathfilename, vRamo, xCia)
                    Exit For
                End If
            Next
            con.Close()
        Catch ex As Exception
            con.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Like the other exclusion readers, resets the shared fields on each page and reads everything
    ''' from the page with PROFORMA DE COBERTURA.
    ''' </summary>
    Public Sub POSITIVA__VIDALEY_EXCLUSION_WORD2016(vFilename As String, vTipodoc As String, xCia As String)
        Dim con As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim vLineaOut As String = ""
        Dim numPages As Integer = con.NumberOfPages
        Dim Pathfilename As String = System.IO.Path.GetExtension(vFilename)
        Pathfilename = Pathfilename.Replace(".", "").ToUpper()
        vVariasPaginas = IIf(con.NumberOfPages > 1, "SI", "NO")
        Dim dict As New Dictionary(Of String, String)
        dict = con.Info
        Try
            For i = 1 To numPages
                Dim st As iTextSharp.text.pdf.parser.ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                Dim s As String = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(con, i, st)
                InicializaVariables()

                vRamo = "VIDA LEY"
                If s.IndexOf("PROFORMA DE COBERTURA") > -1 Then
                    vLIQ = KUTICHIY(0, posfin, s, "NÚMERO DE PROFORMA : ", " ")
                    ' The policy label varies. "Nº CONTRATO : ", with the ordinal sign, is
                    ' preferred; otherwise the shorter "N°: ", with the degree sign, is searched.
                    If s.IndexOf("Nº CONTRATO : ") > -1 Then
                        vPoliza = KUTICHIY(0, posfin, s, "Nº CONTRATO : ", vbLf)
                    Else
                        vPoliza = KUTICHIY(0, posfin, s, "N°: ", vbLf)
                    End If
                    ' This value is only a first try; the IsDate check further down replaces it
                    ' with 01/01/1900 if it is not a date.
                    vFecIni = fDevuelveLinea(s, "Dirección", 0, 9)
                    posini = s.IndexOf("VIDA LEY D.L.")
                    posini = fPaseEnter(s, posini, 1)
                    posfin = s.IndexOf(vbLf, posini)

                    vFecFin = s.Substring(posini, posfin - posini).Trim
                    vFecFin = vFecFin.Replace(":", "")
                    vMoneda = IIf(s.IndexOf("S/") > -1, "SOL", "DOL")
                    ' The client is read two steps after "Teléfonos". When that text is only ":",
                    ' the name is taken instead with fDevuelveLinea on "LEY D.L".
                    posini = s.IndexOf("Teléfonos")
                    posini = fPaseEnter(s, posini, 2)
                    posfin = s.IndexOf(vbLf, posini)
                    vCliente = s.Substring(posini, posfin - posini).Trim
                    If vCliente = ":" Then vCliente = fDevuelveLinea(s, "LEY D.L", 0, 2)
                    ' The premium here is read two steps past "Impuesto General a las" rather than
                    ' from "Importes", then has S/ and dashes stripped.
                    posini = s.IndexOf("Impuesto General a las")
                    posini = fPaseEnter(s, posini, 2)
                    posfin = s.IndexOf(vbLf, posini)
                    vPrima = s.Substring(posini, posfin - posini).Trim
                    vPrima = vPrima.Replace("S/", "")
                    vPrima = vPrima.Replace("-", "").Trim()
                    vPrimaTOTAL = KUTICHIY(0, posfin, s, "Prima Total S/ -", vbLf)
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    Procedimientos.LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    Procedimientos.LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, Pathfilename, vRamo, xCia)
                    Exit For
                End If
            Next
            con.Close()
        Catch ex As Exception
            con.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Initialises once and sets vRamo before the loop, so dates from page 1 persist until a
    ''' coverage or refund proforma page is found.
    ''' </summary>
    Public Sub POSITIVA__VIDALEY_EXCLUSION_OFFICE365(vFilename As String, vTipodoc As String, xCia As String)
        Dim con As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim numPages As Integer = con.NumberOfPages
        Dim Pathfilename As String = System.IO.Path.GetExtension(vFilename)
        Pathfilename = Pathfilename.Replace(".", "").ToUpper()
        vVariasPaginas = IIf(con.NumberOfPages > 1, "SI", "NO")
        Dim dict As New Dictionary(Of String, String)
        dict = con.Info
        Try
            InicializaVariables()
            vRamo = "VIDA LEY"
            For i = 1 To numPages
                Dim st As iTextSharp.text.pdf.parser.ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                Dim s As String = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(con, i, st)
                If i = 1 Then
                    vFecIni = KUTICHIY(0, posfin, s, "Vigencia Desde : ", " ")
                    vFecFin = KUTICHIY(0, posfin, s, "Hasta : ", vbLf)
                End If
                If s.IndexOf("PROFORMA DE COBERTURA") > -1 _
                Or s.IndexOf("PROFORMA DE DEVOLUCION") > -1 Then
                    vLIQ = KUTICHIY(0, posfin, s, "NÚMERO DE PROFORMA : ", " ")
                    vLIQ = IIf(vCliente = "ERR", KUTICHIY(0, posfin, s, "NÚMERO DE PROFORMA : ", " "), vLIQ)
                    vPoliza = KUTICHIY(0, posfin, s, "Póliza N°: ", vbLf)
                    vMoneda = IIf(s.IndexOf("S/") > -1, "SOL", "DOL")
                    ' The client comes from fDevuelveLinea on "Teléfonos", with the same ":"
                    ' fallback to "LEY D.L" as the WORD2016 reader.
                    vCliente = fDevuelveLinea(s, "Teléfonos", 0, 2)
                    If vCliente = ":" Then vCliente = fDevuelveLinea(s, "LEY D.L", 0, 2)
                    posini = s.IndexOf("Impuesto General a las")
                    posini = fPaseEnter(s, posini, 2)
                    posfin = s.IndexOf(vbLf, posini)
                    ' If no line feed follows posini, posfin is -1 and Substring throws; the Catch
                    ' then closes the reader and rethrows.
                    vPrima = s.Substring(posini, posfin - posini).Trim
                    vPrima = vPrima.Replace("S/", "")
                    vPrima = vPrima.Replace("-", "").Trim()
                    vPrimaTOTAL = KUTICHIY(0, posfin, s, "Prima Total S/ -", vbLf)
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    Procedimientos.LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    Procedimientos.LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, Pathfilename, vRamo, xCia)
                    Exit For
                End If
            Next
            con.Close()
        Catch ex As Exception
            con.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Handles certificates by recording only an IA row, tagged with the caller's vTipodoc instead
    ''' of "LIQ", with no dates, currency or premium.
    ''' </summary>
    Public Sub POSITIVA_VIDALEY_CONSTANCIA(vFilename As String, vTipodoc As String, xCia As String)
        Dim con As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim numPages As Integer = con.NumberOfPages
        Dim Pathfilename As String = System.IO.Path.GetExtension(vFilename)
        Pathfilename = Pathfilename.Replace(".", "").ToUpper()
        vVariasPaginas = IIf(con.NumberOfPages > 1, "SI", "NO")
        Dim dict As New Dictionary(Of String, String)
        dict = con.Info
        Try
            For i = 1 To numPages
                Dim st As iTextSharp.text.pdf.parser.ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                Dim s As String = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(con, i, st)
                InicializaVariables()
                vRamo = "VIDA LEY"
                If s.IndexOf("CONSTANCIA") > -1 Then
                    ' The policy runs from the position PosicionCadena returns for "SEGURO VIDA
                    ' LEY POLIZA: " up to the next line feed, trimmed.
                    posini = General.PosicionCadena(0, s, "SEGURO VIDA LEY POLIZA: ")
                    posfin = s.IndexOf(vbLf, posini)
                    vPoliza = s.Substring(posini, posfin - posini).Trim
                    ' A policy of "0" is replaced by NumeroPoliza_de_Archivo, which is given the
                    ' file name and the current value.
                    If vPoliza = "0" Then vPoliza = NumeroPoliza_de_Archivo(vFilename, vPoliza)
                    ' vLIQ is a fixed 7-character slice starting 3 past PosicionCadena's result
                    ' for "VIGENCIA: ", then trimmed. For example, a result of 50 reads characters
                    ' 53 to 59, and a page that ends inside that span makes Substring throw.
                    posini = General.PosicionCadena(0, s, "VIGENCIA: ") + 3
                    vLIQ = s.Substring(posini, 7).Trim

                    Procedimientos.LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, Pathfilename, vRamo, xCia)
                    Exit For
                End If
            Next
            con.Close()
        Catch ex As Exception
            con.Close()
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Handles invoices: the policy read after "POLIZA " also serves as vLIQ, and one IA row is
    ''' added under the caller's vTipodoc.
    ''' </summary>
    Public Sub POSITIVA_VIDALEY_FACTURA(vFilename As String, vTipodoc As String, xCia As String)
        Dim con As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim numPages As Integer = con.NumberOfPages
        Dim Pathfilename As String = System.IO.Path.GetExtension(vFilename)
        Pathfilename = Pathfilename.Replace(".", "").ToUpper()
        vVariasPaginas = IIf(con.NumberOfPages > 1, "SI", "NO")
        Dim dict As New Dictionary(Of String, String)
        dict = con.Info
        Try
            For i = 1 To numPages
                Dim st As iTextSharp.text.pdf.parser.ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                Dim s As String = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(con, i, st)
                InicializaVariables()
                vRamo = "VIDA LEY"
                ' FACTURA is matched anywhere in the page text, so the first page that contains
                ' the word in any context is the one parsed.
                If s.IndexOf("FACTURA") > -1 Then
                    vPoliza = KUTICHIY(0, posfin, s, "POLIZA ", vbLf)
                    vLIQ = vPoliza

                    Procedimientos.LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, Pathfilename, vRamo, xCia)
                    Exit For
                End If
            Next
            con.Close()
        Catch ex As Exception
            con.Close()
            Throw
        End Try
    End Sub

End Module
