' Reads insurance PDFs with iTextSharp one page at a time. It finds the pages it needs by a fixed
' heading text and cuts out field values such as policy number, constancia or liquidation number,
' dates, currency and premium, using character offsets from known labels. Every method follows the
' same path: open a PdfReader, set the module-level vVariasPaginas flag from the page count,
' extract each page's text, call InicializaVariables, fill the shared vPoliza, vLIQ and related
' fields, and pass them to LlenaMatriz_IA (and, for the EPS invoice and debit-note methods, also
' to LlenaMatriz_SP). Positions pass between steps through the shared posini and posfin fields, so
' each extraction step sets them again before use. The reader is closed on both the normal and the
' error path, and any exception is rethrown to the caller.
Imports System.IO
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.pdf.parser
Imports System.Text.RegularExpressions

Partial Module CiaRamoTipo


#Region "PACIFICO PENSION"

#End Region

#Region "EPS"
    ''' <summary>
    ''' Handles electronic invoice pages ('FACTURA ELECTRÓNICA'). Each matching page yields one
    ''' LlenaMatriz_SP row with client, period, currency, premium and liquidation number, and one
    ''' LlenaMatriz_IA row that uses the literal "LIQ" as document type instead of vTipodoc. Pages
    ''' without the heading are skipped, so a file with no match produces no rows.
    ''' </summary>
    Public Sub PACIFICO_EPS_EPS_INCLUSION_NINGUNO(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)

        ' The reader is created outside the Try, so a file that cannot be opened throws before
        ' there is anything to close.
        Dim reader As PdfReader = New PdfReader(vFilename)
        Dim nPaginas As Integer = reader.NumberOfPages
        Dim Strings As String
        Dim vExtencion As String = System.IO.Path.GetExtension(vFilename)
        vExtencion = vExtencion.Replace(".", "").ToUpper
        ' Set once per file from the page count: a one-page file gives "NO", and two or more pages
        ' give "SI".
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")

        Dim b As New Dictionary(Of String, String)
        b = reader.Info
        Try

            ' iTextSharp numbers pages from 1, so the loop runs 1 To nPaginas.
            For i As Integer = 1 To nPaginas
                ' A new SimpleTextExtractionStrategy per page keeps text from earlier pages from
                ' building up in the strategy.
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                Strings = PdfTextExtractor.GetTextFromPage(reader, i, strategy)

                InicializaVariables()

                vRamo = "EPS"
                If Strings.IndexOf("FACTURA ELECTRÓNICA") > -1 Then
                    posini = General.PosicionCadena(0, Strings, "Asegurado: ")
                    posfin = Strings.IndexOf(vbLf, posini)
                    ' The client name runs from the position PosicionCadena returns for the label
                    ' up to the next line feed. If no line feed follows, IndexOf returns -1 and
                    ' Substring throws, which goes to the Catch.
                    vCliente = Strings.Substring(posini, posfin - posini).Trim
                    posini = Strings.IndexOf("SCTR")
                    posini = Procedimientos.fPaseEnter(Strings, posini, 3)
                    ' Dates are fixed-width. Ten characters are read for the start date, then
                    ' posini moves 13 past its start (the 10 date characters plus 3 separator
                    ' characters) for the end date. For example, a start date at index 200 gives
                    ' an end date read from 213 to 222.
                    vFecIni = Strings.Substring(posini, 10).Trim
                    posini += 13
                    vFecFin = Strings.Substring(posini, 10).Trim

                    ' Currency is decided only by the literal 'Moneda: SOL'. Anything else,
                    ' including a missing currency label, is stored as DOL.
                    vMoneda = IIf(Strings.IndexOf("Moneda: SOL") > -1, "SOL", "DOL")
                    posini = Strings.IndexOf("100 SOLES")
                    posini = Procedimientos.fPaseEnter(Strings, posini, 3)
                    posfin = Strings.IndexOf(" ", posini)
                    ' The liquidation value ends at the first space after the position fPaseEnter
                    ' returns from the '100 SOLES' marker.
                    vLIQ = Strings.Substring(posini, posfin - posini).Trim

                    ' The policy uses the same 'SCTR' anchor as the dates but passes a count of 2
                    ' instead of 3, so it is read from a different position returned by
                    ' fPaseEnter.
                    posini = Strings.IndexOf("SCTR")
                    posini = Procedimientos.fPaseEnter(Strings, posini, 2)
                    posfin = Strings.IndexOf(vbLf, posini)
                    vPoliza = Strings.Substring(posini, posfin - posini).Trim

                    posini = Strings.IndexOf("N° Relación:")
                    ' The +1 starts reading just after the line feed that ends the 'N° Relación:'
                    ' line, so the premium is the whole next line.
                    posini = Strings.IndexOf(vbLf, posini) + 1
                    posfin = Strings.IndexOf(vbLf, posini)
                    vPrima = Strings.Substring(posini, posfin - posini).Trim

                    ' Dates that IsDate rejects are replaced with the fixed default literal, so
                    ' the stored rows carry a parseable date either way.
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExtencion, vRamo, xCia)
                End If
            Next
            ' Closed after the loop; the Catch closes it too before rethrowing, so the file handle
            ' is released on either path.
            reader.Close()

        Catch ex As Exception
            reader.Close()
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Same flow as the invoice method above, but for debit-note pages ('NOTA DE DÉBITO
    ''' ELECTRONICA'), whose labels and offsets differ. It writes the same pair of LlenaMatriz_SP
    ''' and LlenaMatriz_IA rows per matching page.
    ''' </summary>
    Public Sub PACIFICO_EPS_EPS_INCLUSION_PDFCREATOR(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)


        Dim reader As PdfReader = New PdfReader(vFilename)
        Dim nPaginas As Integer = reader.NumberOfPages
        Dim Strings As String
        Dim xPolizas As New CapaNegocio.Poliza
        Dim mPolizaUsar As String = ""

        Dim vExtencion As String = System.IO.Path.GetExtension(vFilename)
        vExtencion = vExtencion.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")

        Dim b As New Dictionary(Of String, String)
        b = reader.Info
        Try

            For i As Integer = 1 To nPaginas
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                Strings = PdfTextExtractor.GetTextFromPage(reader, i, strategy)

                InicializaVariables()
                vRamo = "EPS"

                If Strings.IndexOf("NOTA DE DÉBITO ELECTRONICA") > -1 Then
                    ' The currency test here is any occurrence of 'SOLES' on the page, which is
                    ' broader than the invoice method's 'Moneda: SOL' label.
                    vMoneda = IIf(Strings.IndexOf("SOLES") > -1, "SOL", "DOL")
                    posini = Strings.IndexOf("V. Venta")
                    posini = Procedimientos.fPaseEnter(Strings, posini, 5)
                    posfin = Strings.IndexOf(vbLf, posini)
                    vPrima = Strings.Substring(posini, posfin - posini).Trim

                    ' The +1 moves one character past the position PosicionCadena returns before
                    ' reading to the end of the line.
                    posini = General.PosicionCadena(0, Strings, "Giro A/COB") + 1
                    posfin = Strings.IndexOf(vbLf, posini)
                    vLIQ = Strings.Substring(posini, posfin - posini).Trim

                    ' Uses the same 10 + 13 date layout as the invoice method, anchored one
                    ' character after the position returned for 'Póliza:'.
                    posini = General.PosicionCadena(0, Strings, "Póliza:") + 1
                    vFecIni = Strings.Substring(posini, 10).Trim
                    posini += 13
                    vFecFin = Strings.Substring(posini, 10).Trim

                    posini = Strings.IndexOf("Cliente:")
                    posini = Procedimientos.fPaseEnter(Strings, posini, 5)
                    posfin = Strings.IndexOf(vbLf, posini)
                    vCliente = Strings.Substring(posini, posfin - posini).Trim

                    posini = Strings.IndexOf("NOTA DE DÉBITO ELECTRONICA")
                    posini = Procedimientos.fPaseEnter(Strings, posini, 3)
                    posfin = Strings.IndexOf(" ", posini)
                    ' The policy is the token that runs up to the first space after the position
                    ' fPaseEnter returns from the heading.
                    vPoliza = Strings.Substring(posini, posfin - posini).Trim


                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExtencion, vRamo, xCia)
                End If

            Next
            reader.Close()

        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub

#End Region

#Region "SALUD"
    ''' <summary>
    ''' Reads health renewal constancias. Each page containing 'CONSTANCIA Nº' (with º) stores one
    ''' LlenaMatriz_IA row, with the constancia number as liquidation and the contract number as
    ''' policy, under ramo SALUD and the caller's vTipodoc.
    ''' </summary>
    Public Sub PACIFICO_SCTR_SALUD_CONSTANCIA_RENOV(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim reader As PdfReader = New PdfReader(vFilename)
        Dim nPaginas As Integer = reader.NumberOfPages
        Dim Strings As String
        Dim vExtencion As String = System.IO.Path.GetExtension(vFilename)
        vExtencion = vExtencion.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")

        Dim b As New Dictionary(Of String, String)
        b = reader.Info
        Try

            For i As Integer = 1 To nPaginas
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                Strings = PdfTextExtractor.GetTextFromPage(reader, i, strategy)

                InicializaVariables()

                vRamo = "SALUD"

                If Strings.IndexOf("CONSTANCIA Nº") > -1 Then

                    ' 'CONSTANCIA Nº' is 13 characters, so +14 skips the label and the one
                    ' character after it. A label at index 40 starts the value at 54, and the
                    ' value runs to the end of that line.
                    posini = Strings.IndexOf("CONSTANCIA Nº") + 14
                    posfin = Strings.IndexOf(vbLf, posini)
                    vLIQ = Strings.Substring(posini, posfin - posini).Trim

                    posini = Strings.IndexOf("CONTRATO N°")
                    ' The contract number starts two characters after the first hyphen following
                    ' 'CONTRATO N°' and ends at the next space.
                    posini = Strings.IndexOf("-", posini) + 2
                    posfin = Strings.IndexOf(" ", posini)
                    vPoliza = Strings.Substring(posini, posfin - posini).Trim

                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExtencion, vRamo, xCia)
                End If
            Next
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Handles contract pages ('CONTRATO DE SEGURO'). KUTICHIY takes the policy from between '  001
    ''' ' and a line feed, and the same value is stored as the liquidation number.
    ''' </summary>
    Public Sub PACIFICO_SCTR_SALUD_CONTRATO(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim reader As PdfReader = New PdfReader(vFilename)
        Dim nPaginas As Integer = reader.NumberOfPages
        Dim Strings As String
        Dim vExtencion As String = System.IO.Path.GetExtension(vFilename)
        vExtencion = vExtencion.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")

        Dim b As New Dictionary(Of String, String)
        b = reader.Info
        Try

            For i As Integer = 1 To nPaginas
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                Strings = PdfTextExtractor.GetTextFromPage(reader, i, strategy)

                InicializaVariables()

                vRamo = "SALUD"

                If Strings.IndexOf("CONTRATO DE SEGURO") > -1 Then
                    ' jk starts at 0 for each matching page; KUTICHIY also receives the shared
                    ' posfin.
                    Dim jk As Integer = 0
                    vPoliza = KUTICHIY(jk, posfin, Strings, "  001 ", vbLf)
                    vLIQ = vPoliza
                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExtencion, vRamo, xCia)
                End If
            Next
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Variant for constancias whose label uses the degree sign 'N°'. Instead of reading the
    ''' constancia number, it takes the value after 'CONTRATO N° 001' up to a space and uses it as
    ''' both policy and liquidation number.
    ''' </summary>
    Public Sub PACIFICO_SCTR_SALUD_CONSTANCIA_RENOV_PDFCreator(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim reader As PdfReader = New PdfReader(vFilename)
        Dim nPaginas As Integer = reader.NumberOfPages
        Dim Strings As String
        Dim vExtencion As String = System.IO.Path.GetExtension(vFilename)
        vExtencion = vExtencion.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")

        Dim b As New Dictionary(Of String, String)
        b = reader.Info
        Try

            For i As Integer = 1 To nPaginas
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                Strings = PdfTextExtractor.GetTextFromPage(reader, i, strategy)

                InicializaVariables()

                vRamo = "SALUD"

                If Strings.IndexOf("CONSTANCIA N°") > -1 Then
                    Dim jk As Integer = 0
                    vPoliza = KUTICHIY(jk, posfin, Strings, "CONTRATO N° 001", " ")
                    vLIQ = vPoliza
                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExtencion, vRamo, xCia)
                End If
            Next
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub
#End Region

#Region "ESSALUD"
    ''' <summary>
    ''' Affiliate movement reports take the policy from the file name and read only the process
    ''' number from the page. The loop stops at the first matching page, so each file yields at most
    ''' one row.
    ''' </summary>
    Public Sub PACIFICO_EPS_EPS_INF_MOV_AFILIADO(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)

        Dim reader As PdfReader = New PdfReader(vFilename)
        Dim nPaginas As Integer = reader.NumberOfPages
        Dim Strings As String
        Dim vExtencion As String = System.IO.Path.GetExtension(vFilename)
        vExtencion = vExtencion.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")

        Dim b As New Dictionary(Of String, String)
        b = reader.Info

        ' The name is upper-cased and split on underscores, and the second segment is the policy.
        ' For example, 'abc_123_x.pdf' gives 'ABC', '123', 'X' and policy '123'. A name without an
        ' underscore has no second segment, and nom(1) throws inside the Try.
        Dim Nombre As String = System.IO.Path.GetFileNameWithoutExtension(vFilename).ToUpper
        Dim nom() As String = Regex.Split(Nombre, "_")
        Try

            For i As Integer = 1 To nPaginas
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                Strings = PdfTextExtractor.GetTextFromPage(reader, i, strategy)

                InicializaVariables()

                vRamo = "EPS"

                ' The match needs exactly two spaces between the first two words; a single-spaced
                ' heading does not match.
                If Strings.IndexOf("INFORME  MOVIMIENTO RETROACTIVO DE AFILIADOS") > -1 Then

                    vPoliza = nom(1)
                    posini = General.PosicionCadena(0, Strings, "NÚMERO DE PROCESO: ")
                    posfin = Strings.IndexOf(vbLf, posini)
                    vLIQ = Strings.Substring(posini, posfin - posini).Trim

                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExtencion, vRamo, xCia)
                    Exit For
                End If
            Next
            reader.Close()

        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub
#End Region

#Region "PENSION"
    ''' <summary>
    ''' Pension counterpart of the health renewal method. It uses the same 'CONSTANCIA Nº' offset of
    ''' 14, but anchors the policy on 'POLIZA N°' and files the rows under ramo PENSION.
    ''' </summary>
    Public Sub PACIFICO_SCTR_PENSION_CONSTANCIA_RENOV(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim reader As PdfReader = New PdfReader(vFilename)
        Dim nPaginas As Integer = reader.NumberOfPages
        Dim Strings As String
        Dim vExtencion As String = System.IO.Path.GetExtension(vFilename)
        vExtencion = vExtencion.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")

        Dim b As New Dictionary(Of String, String)
        b = reader.Info
        Try

            For i As Integer = 1 To nPaginas
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                Strings = PdfTextExtractor.GetTextFromPage(reader, i, strategy)

                InicializaVariables()

                vRamo = "PENSION"

                If Strings.IndexOf("CONSTANCIA Nº") > -1 Then
                    posini = Strings.IndexOf("CONSTANCIA Nº") + 14
                    posfin = Strings.IndexOf(vbLf, posini)
                    vLIQ = Strings.Substring(posini, posfin - posini).Trim

                    posini = Strings.IndexOf("POLIZA N°")
                    posini = Strings.IndexOf("-", posini) + 2
                    posfin = Strings.IndexOf(" ", posini)
                    vPoliza = Strings.Substring(posini, posfin - posini).Trim

                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExtencion, vRamo, xCia)
                End If
            Next
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Only page 1 is parsed. fDevuelveLinea is given the marker 'Los  establecidos  en' (with
    ''' double spaces) plus 0 and 2, and its result is stored as both policy and liquidation number.
    ''' </summary>
    Public Sub PACIFICO_SCTR_PENSION_CONDICION_PARTICULAR(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim reader As PdfReader = New PdfReader(vFilename)
        Dim nPaginas As Integer = reader.NumberOfPages
        Dim Strings As String
        Dim vExtencion As String = System.IO.Path.GetExtension(vFilename)
        vExtencion = vExtencion.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")

        Dim b As New Dictionary(Of String, String)
        b = reader.Info
        Try

            For i As Integer = 1 To nPaginas
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                Strings = PdfTextExtractor.GetTextFromPage(reader, i, strategy)

                InicializaVariables()

                vRamo = "PENSION"

                ' This is true on the first pass and is followed by Exit For, so later pages are
                ' never extracted.
                If i = 1 Then
                    vPoliza = fDevuelveLinea(Strings, "Los  establecidos  en", 0, 2)
                    vLIQ = vPoliza
                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExtencion, vRamo, xCia)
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
    ''' Renewal constancias with the 'N°' label. Both values are read from the positions
    ''' PosicionCadena returns for their labels: the constancia number up to the line end, and the
    ''' policy up to the next space.
    ''' </summary>
    Public Sub PACIFICO_SCTR_PENSION_CONSTANCIA_RENOV_NINGUNO(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim reader As PdfReader = New PdfReader(vFilename)
        Dim nPaginas As Integer = reader.NumberOfPages
        Dim Strings As String
        Dim vExtencion As String = System.IO.Path.GetExtension(vFilename)
        vExtencion = vExtencion.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")

        Dim b As New Dictionary(Of String, String)
        b = reader.Info
        Try

            For i As Integer = 1 To nPaginas
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                Strings = PdfTextExtractor.GetTextFromPage(reader, i, strategy)

                InicializaVariables()

                vRamo = "PENSION"

                If Strings.IndexOf("CONSTANCIA N°") > -1 Then
                    posini = General.PosicionCadena(0, Strings, "CONSTANCIA N°")
                    posfin = Strings.IndexOf(vbLf, posini)
                    vLIQ = Strings.Substring(posini, posfin - posini).Trim

                    posini = General.PosicionCadena(0, Strings, "POLIZA N° ")
                    posfin = Strings.IndexOf(" ", posini)
                    vPoliza = Strings.Substring(posini, posfin - posini).Trim

                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExtencion, vRamo, xCia)
                End If
            Next
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub
#End Region

#Region "SALUDPENSION"
    ''' <summary>
    ''' Combined health-and-pension constancia. Only the first page is used, and it produces two
    ''' LlenaMatriz_IA rows that share one constancia number: one under PENSION with the pension
    ''' policy, and one under SALUD with the health policy.
    ''' </summary>
    Public Sub PACIFICO_SCTR_SALUDPENSION_CONSTANCIA_RENOV(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim reader As PdfReader = New PdfReader(vFilename)
        Dim nPaginas As Integer = reader.NumberOfPages
        Dim Strings As String
        Dim vExtencion As String = System.IO.Path.GetExtension(vFilename)
        vExtencion = vExtencion.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")

        Dim b As New Dictionary(Of String, String)
        b = reader.Info
        Dim vSalud As String = ""
        Try

            For i As Integer = 1 To nPaginas
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                Strings = PdfTextExtractor.GetTextFromPage(reader, i, strategy)

                InicializaVariables()
                ' The check comes after extraction, so page 2 text is still read before the loop
                ' ends; rows come from page 1 only.
                If i > 1 Then Exit For
                ' The match uses "CONSTANCIA N" without the sign, and the extraction below looks
                ' for "Nº" first and then for "N°".
                If Strings.IndexOf("CONSTANCIA N") > -1 Then

                    posini = Strings.IndexOf("CONSTANCIA Nº")
                    If posini = -1 Then posini = Strings.IndexOf("CONSTANCIA N°")
                    ' Both label variants are 13 characters long, so the same +14 offset works for
                    ' either.
                    posini += 14
                    posfin = Strings.IndexOf(vbLf, posini)
                    vLIQ = Strings.Substring(posini, posfin - posini).Trim

                    ' 'PENSIÓN N°' is 10 characters, so +10 starts right after the label, and the
                    ' policy is the rest of that line.
                    posini = Strings.IndexOf("PENSIÓN N°") + 10
                    posfin = Strings.IndexOf(vbLf, posini)
                    vPoliza = Strings.Substring(posini, posfin - posini).Trim

                    posini = Strings.IndexOf("vuestra empresa.")
                    ' The health policy is the whole line directly after the one containing
                    ' 'vuestra empresa.'.
                    posini = Strings.IndexOf(vbLf, posini) + 1
                    posfin = Strings.IndexOf(vbLf, posini)
                    vSalud = Strings.Substring(posini, posfin - posini).Trim

                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExtencion, "PENSION", xCia)
                    LlenaMatriz_IA(vSalud, vLIQ, vTipodoc, vLIQ, vFilename, vExtencion, "SALUD", xCia)

                End If
            Next
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Gives the same two-row result as the method above, but takes each value with KUTICHIY
    ''' between a fixed start marker and an end delimiter instead of by offsets.
    ''' </summary>
    Public Sub PACIFICO_SCTR_SALUDPENSION_CONSTANCIA_RENOV_Print2PDF(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim reader As PdfReader = New PdfReader(vFilename)
        Dim nPaginas As Integer = reader.NumberOfPages
        Dim Strings As String
        Dim vExtencion As String = System.IO.Path.GetExtension(vFilename)
        vExtencion = vExtencion.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")

        Dim b As New Dictionary(Of String, String)
        b = reader.Info
        Dim vSalud As String = ""
        Try

            For i As Integer = 1 To nPaginas
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                Strings = PdfTextExtractor.GetTextFromPage(reader, i, strategy)

                InicializaVariables()
                If i > 1 Then Exit For
                If Strings.IndexOf("CONSTANCIA N") > -1 Then
                    Dim jk As Integer = 0
                    vLIQ = KUTICHIY(jk, posfin, Strings, "CONSTANCIA N° ", vbLf)

                    ' jk is set back to 0 before each KUTICHIY call, so every lookup receives a
                    ' zero first argument whatever the previous call left in it.
                    jk = 0
                    vPoliza = KUTICHIY(jk, posfin, Strings, "POLIZA        Nº ", " ")
                    ' Only the pension policy goes through SinCEROS; the health value after 'Nº
                    ' 0010' is stored exactly as KUTICHIY returns it.
                    vPoliza = SinCEROS(vPoliza)

                    jk = 0
                    vSalud = KUTICHIY(jk, posfin, Strings, "Nº 0010", " ")

                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExtencion, "PENSION", xCia)
                    LlenaMatriz_IA(vSalud, vLIQ, vTipodoc, vLIQ, vFilename, vExtencion, "SALUD", xCia)

                End If
            Next
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Its body matches the Print2PDF variant line for line, so a layout change made in one method
    ''' is not picked up by the other.
    ''' </summary>
    Public Sub PACIFICO_SCTR_SALUDPENSION_CONSTANCIA_RENOV_OFFICE365(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim reader As PdfReader = New PdfReader(vFilename)
        Dim nPaginas As Integer = reader.NumberOfPages
        Dim Strings As String
        Dim vExtencion As String = System.IO.Path.GetExtension(vFilename)
        vExtencion = vExtencion.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")

        Dim b As New Dictionary(Of String, String)
        b = reader.Info
        Dim vSalud As String = ""
        Try

            For i As Integer = 1 To nPaginas
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                Strings = PdfTextExtractor.GetTextFromPage(reader, i, strategy)

                InicializaVariables()
                If i > 1 Then Exit For
                If Strings.IndexOf("CONSTANCIA N") > -1 Then
                    Dim jk As Integer = 0
                    vLIQ = KUTICHIY(jk, posfin, Strings, "CONSTANCIA N° ", vbLf)

                    jk = 0
                    vPoliza = KUTICHIY(jk, posfin, Strings, "POLIZA        Nº ", " ")
                    vPoliza = SinCEROS(vPoliza)

                    jk = 0
                    vSalud = KUTICHIY(jk, posfin, Strings, "Nº 0010", " ")

                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExtencion, "PENSION", xCia)
                    LlenaMatriz_IA(vSalud, vLIQ, vTipodoc, vLIQ, vFilename, vExtencion, "SALUD", xCia)

                End If
            Next
            ' Closed once after the loop, with the Catch covering the error path before
            ' rethrowing.
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub
#End Region


End Module
