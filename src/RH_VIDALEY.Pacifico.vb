' Reads text out of PDF documents with iTextSharp and pulls labelled values (policy number, a
' liquidation or constancy number, dates, client, currency and premium) from fixed markers in that
' text. Each public Sub handles one document layout. It opens a PdfReader, extracts each page with
' a SimpleTextExtractionStrategy, locates values by searching the page text with IndexOf,
' Substring and the General and Procedimientos helpers, and passes the results to
' Procedimientos.LlenaMatriz_IA, adding Procedimientos.LlenaMatriz_SP for premium-adjustment
' pages. Results and cursors live in module-level variables such as posini, posfin, vPoliza and
' vLIQ, which every method shares and which InicializaVariables is called on before extraction.
' Every method closes the reader on success and on failure, and re-raises any error to its caller.
Imports System.Text.RegularExpressions
Imports iTextSharp.text.pdf
Imports iTextSharp.text.pdf.parser

Partial Module RH_VIDALEY
    ''' <summary>
    ''' Handles premium-adjustment pages: every page containing "DOCUMENTO DE AJUSTE DE PRIMAS"
    ''' produces one LlenaMatriz_SP row and one LlenaMatriz_IA row, and other pages are skipped.
    ''' </summary>
    Public Sub PACIFICO_VIDALEY_EXCLUSION_PSCRIPT(ByVal vFilename As String, vTipodoc As String, xCia As String)
        ' The reader is opened before the Try, so a missing or unreadable file raises to the
        ' caller.
        Dim reader As New PdfReader(vFilename)       'Leemos el pdf generado al cual le extraeremos datos
        Dim pageCount As Integer = reader.NumberOfPages   'Obtenemos el nro de pagina del pdf

        Dim currentText As String
        Dim vCoberturas As String = ""

        Dim vExtension As String
        ' The extension is stored without its dot and in upper case, so "report.pdf" becomes
        ' "PDF"; a name with no extension gives an empty string.
        vExtension = System.IO.Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        ' "SI" when the PDF has more than one page, otherwise "NO". IIf returns Object, which VB
        ' converts to the String variable.
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")

        Dim metadata As New Dictionary(Of String, String)
        metadata = reader.Info

        Try
            ' InicializaVariables runs for every page, so values found on one page never leak into
            ' the rows written for the next.
            For page As Integer = 1 To pageCount    'Procedemos a leer cada una de las pagina de la polizas para encontrar los valores en cada una de ella
                Dim strategy As ITextExtractionStrategy
                strategy = New SimpleTextExtractionStrategy
                currentText = PdfTextExtractor.GetTextFromPage(reader, page, strategy)
                InicializaVariables()
                vRamo = constvRamo

                ' Only pages carrying this heading are parsed. Everything inside relies on the
                ' layout's labels being present, and a missing label makes the Substring calls
                ' throw into the Catch.
                If currentText.IndexOf("DOCUMENTO DE AJUSTE DE PRIMAS") > -1 Then
                    vLIQ = Procedimientos.fDevuelveLinea(currentText, "LIQUIDACION DE PRIMA", 0, 1)
                    ' A dd/mm/yyyy date has its first slash two characters after the day begins,
                    ' so stepping back 2 and taking 10 characters captures the first date on the
                    ' page.
                    posini = currentText.IndexOf("/") - 2
                    vFecIni = currentText.Substring(posini, 10).Trim
                    ' Moving 10 past the first date's start also skips that date's second slash,
                    ' so the next IndexOf("/") lands on the second date, which becomes vFecFin.
                    posini = posini + 10
                    posini = currentText.IndexOf("/", posini) - 2

                    vFecFin = currentText.Substring(posini, 10).Trim
                    posini = currentText.IndexOf("LIQUIDACION DE PRIMA") + 1
                    vCoberturas = Procedimientos.fDevuelveLinea(currentText, "LIQUIDACION DE PRIMA", posini, 2)
                    ' Regex.Split on a single space treats every space as a separator, so the
                    ' policy is the text before the first space; a leading space would make
                    ' element 0 empty.
                    Dim strArray() As String = Regex.Split(vCoberturas, " ")
                    vPoliza = strArray(0)
                    ' Currency is "SOL" when the word "SOLES" appears anywhere on the page, and
                    ' "DOL" in every other case.
                    vMoneda = IIf(currentText.IndexOf("SOLES") > -1, "SOL", "DOL")

                    ' The offset of 10 skips the 9 letters of "Asegurado" and one more character,
                    ' so the client is the rest of that line up to the next line feed, trimmed.
                    posini = currentText.IndexOf("Asegurado") + 10
                    posfin = currentText.IndexOf(vbLf, posini)
                    vCliente = currentText.Substring(posini, posfin - posini).Trim

                    posini = currentText.IndexOf("Queda anotado") + 1
                    vPrimaTOTAL = Procedimientos.fDevuelveLinea(currentText, "Queda anotado", posini, 2)
                    ' Every hyphen is removed, so an amount printed as negative is stored without
                    ' its sign; the same is done to vPrima below.
                    vPrimaTOTAL = vPrimaTOTAL.Replace("-", "")

                    posini = currentText.IndexOf("Fecha Emision") + 2
                    vCoberturas = Procedimientos.fDevuelveLinea(currentText, "Fecha Emision", posini, 2)
                    Dim strArray2() As String = Regex.Split(vCoberturas, " ")
                    ' The premium is the first space-separated token of the line fetched relative
                    ' to "Fecha Emision".
                    vPrima = strArray2(0)
                    vPrima = vPrima.Replace("-", "")

                    ' Any date text that IsDate rejects is replaced by "01/01/1900", the same
                    ' fixed date passed in the constant arguments below.
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    ' The trailing literal arguments are fixed for this layout. The LlenaMatriz_IA
                    ' row is tagged "LIQ" rather than vTipodoc, while LlenaMatriz_SP receives
                    ' vTipodoc.
                    Procedimientos.LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    Procedimientos.LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExtension, vRamo, xCia)
                End If
            Next
            reader.Close()
        Catch ex As Exception
            ' The reader is closed on the failure path too, and Throw re-raises the original
            ' exception with its stack trace intact.
            reader.Close()
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Scans pages until both a policy number and a liquidation value are known, then writes one
    ''' LlenaMatriz_IA row and stops; if that never happens, nothing is written.
    ''' </summary>
    Public Sub PACIFICO_VIDALEY_CONSTANCIA_NINGUNO(ByVal vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As New PdfReader(vFilename)       'Leemos el pdf generado al cual le extraeremos datos
        Dim pageCount As Integer = reader.NumberOfPages   'Obtenemos el nro de pagina del pdf
        Dim currentText As String
        Dim vExtension As String
        vExtension = System.IO.Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")

        Dim metadata As New Dictionary(Of String, String)
        metadata = reader.Info

        Try
            ' This is called once, before the loop, so vPoliza found on one page stays set while
            ' later pages are read; the Length tests below depend on that.
            InicializaVariables()
            For page As Integer = 1 To pageCount    'Procedemos a leer cada una de las pagina de la polizas para encontrar los valores en cada una de ella
                Dim strategy As ITextExtractionStrategy
                strategy = New SimpleTextExtractionStrategy
                currentText = PdfTextExtractor.GetTextFromPage(reader, page, strategy)
                vRamo = "VIDA LEY"

                ' VB's And evaluates both sides. A page that lacks the label, or any page after
                ' vLIQ is already filled, sets vLIQ to "LIQ".
                If currentText.IndexOf("Liquidación de prima: ") > -1 And vLIQ.Length = 0 Then
                    vLIQ = General.KUTICHIY(0, posfin, currentText, "Liquidación de prima: ", vbLf)
                Else
                    vLIQ = "LIQ"
                End If
                ' The code treats "ERR" as a failed lookup and tries the markers in order: "Vida
                ' Ley Nº " ending at a comma, then "Nº " ending at a space, then "Nº  " with two
                ' spaces. If all three fail, the result is empty.
                If vPoliza.Length = 0 Then
                    vPoliza = General.KUTICHIY(0, posfin, currentText, "Vida Ley Nº ", ",")
                    If vPoliza = "ERR" Then
                        vPoliza = General.KUTICHIY(0, posfin, currentText, "Nº ", " ")
                    End If
                    If vPoliza = "ERR" Then
                        vPoliza = General.KUTICHIY(0, posfin, currentText, "Nº  ", " ")
                    End If
                    If vPoliza = "ERR" Then
                        vPoliza = ""
                    End If

                    ' A result over 10 characters is cut at its first space. If it has no space,
                    ' it is kept whole.
                    If vPoliza.Length > 10 AndAlso vPoliza.IndexOf(" ") > -1 Then
                        vPoliza = vPoliza.Substring(0, vPoliza.IndexOf(" "))
                    End If
                    ' Commas are stripped after the length cut, so a value such as "123,"
                    ' (trailing comma) is stored as "123".
                    vPoliza = vPoliza.Replace(",", "")

                End If
                ' A liquidation lookup that returned "ERR" falls back to the policy number.
                vLIQ = IIf(vLIQ = "ERR", vPoliza, vLIQ)

                ' A row is written only when both values are non-empty; Exit For makes this the
                ' only row for the file.
                If vPoliza.Length > 0 And vLIQ.Length > 0 Then
                    Procedimientos.LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExtension, vRamo, xCia)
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
    ''' Reads only the first page: if it contains "CONSTANCIA N°", one LlenaMatriz_IA row is written
    ''' from the constancy number and the policy number.
    ''' </summary>
    Public Sub PACIFICO_VIDALEY_CONSTANCIAINCLUSION(ByVal vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As New PdfReader(vFilename)       'Leemos el pdf generado al cual le extraeremos datos
        Dim pageCount As Integer = reader.NumberOfPages   'Obtenemos el nro de pagina del pdf
        Dim currentText As String
        Dim vExtension As String
        vExtension = System.IO.Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")

        Dim metadata As New Dictionary(Of String, String)
        metadata = reader.Info

        Try
            For page As Integer = 1 To pageCount    'Procedemos a leer cada una de las pagina de la polizas para encontrar los valores en cada una de ella
                ' This guard and the Exit For at the end of the body both limit processing to page
                ' 1.
                If page > 1 Then Exit For

                Dim strategy As ITextExtractionStrategy
                strategy = New SimpleTextExtractionStrategy
                currentText = PdfTextExtractor.GetTextFromPage(reader, page, strategy)

                InicializaVariables()
                vRamo = "VIDA LEY"

                If currentText.IndexOf("CONSTANCIA N°") > -1 Then
                    posini = currentText.IndexOf("CONSTANCIA N°")
                    ' fPaseEnter's return value becomes the start of the constancy number, which
                    ' runs to the next line feed and is trimmed.
                    posini = Procedimientos.fPaseEnter(currentText, posini, 3)
                    posfin = currentText.IndexOf(vbLf, posini)
                    vLIQ = currentText.Substring(posini, posfin - posini).Trim

                    ' The policy comes from the "Nº " marker ending at a space, and is used as is,
                    ' so a failed lookup is passed on as "ERR".
                    vPoliza = General.KUTICHIY(0, posfin, currentText, "Nº ", " ")
                    Procedimientos.LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExtension, vRamo, xCia)
                End If
                Exit For
            Next
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Reads only the first page of a certificate. The worker identifier is taken just after
    ''' "Nombre del Trabajador Asegurado", and the policy from the text after "Póliza de Vida Ley N°
    ''' " up to the next comma.
    ''' </summary>
    Public Sub PACIFICO_VIDALEY_CERTIFICADO_CRYSTAL(ByVal vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As New PdfReader(vFilename)       'Leemos el pdf generado al cual le extraeremos datos
        Dim pageCount As Integer = reader.NumberOfPages   'Obtenemos el nro de pagina del pdf
        Dim currentText As String

        Dim vExtension As String
        vExtension = System.IO.Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")

        Dim metadata As New Dictionary(Of String, String)
        metadata = reader.Info

        Try
            For page As Integer = 1 To pageCount    'Procedemos a leer cada una de las pagina de la polizas para encontrar los valores en cada una de ella
                If page > 1 Then Exit For

                Dim strategy As ITextExtractionStrategy
                strategy = New SimpleTextExtractionStrategy
                currentText = PdfTextExtractor.GetTextFromPage(reader, page, strategy)

                InicializaVariables()
                vRamo = "VIDA LEY"

                If currentText.IndexOf("Certificado de Seguro") > -1 Then
                    ' The start is one character after the position PosicionCadena returns for the
                    ' label.
                    posini = General.PosicionCadena(0, currentText, "Nombre del Trabajador Asegurado") + 1
                    ' This takes a fixed 12 characters. If fewer remain, Substring throws, and the
                    ' Catch closes the reader and raises it to the caller.
                    vLIQ = currentText.Substring(posini, 12).Trim
                    ' No offset is added here, unlike the label above, so the policy begins
                    ' exactly at the position returned for "Póliza de Vida Ley N° ".
                    posini = General.PosicionCadena(0, currentText, "Póliza de Vida Ley N° ")
                    posfin = currentText.IndexOf(",", posini)
                    vPoliza = currentText.Substring(posini, posfin - posini).Trim
                    Procedimientos.LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExtension, vRamo, xCia)
                End If
                Exit For
            Next
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Reads the first page of a particular-conditions document. The policy is the rest of the line
    ''' after "DATOS DE LA POLIZA :", and the worker value is the rest of the line after "Trabajador
    ''' Asegurado."
    ''' </summary>
    Public Sub PACIFICO_VIDALEY_CONDICIONESPARTICULARES(ByVal vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As New PdfReader(vFilename) 'Leemos el pdf generado al cual le extraeremos datos
        Dim pageCount As Integer = reader.NumberOfPages 'Obtenemos el nro de pagina del pdf
        Dim currentText As String

        Dim vExtension As String
        vExtension = System.IO.Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")

        Dim metadata As New Dictionary(Of String, String)
        metadata = reader.Info

        Try
            For page As Integer = 1 To pageCount    'Procedemos a leer cada una de las pagina de la polizas para encontrar los valores en cada una de ella
                ' The loop has no Exit For at the end of its body, so this guard alone stops it
                ' when page 2 is reached.
                If page > 1 Then Exit For

                Dim strategy As ITextExtractionStrategy
                strategy = New SimpleTextExtractionStrategy
                currentText = PdfTextExtractor.GetTextFromPage(reader, page, strategy)

                InicializaVariables()
                vRamo = "VIDA LEY"

                If currentText.IndexOf("CONDICIONES PARTICULARES") > -1 Then
                    ' Each value runs from its offset to the next line feed and is trimmed: +1 for
                    ' the policy label and +4 for the worker label.
                    posini = General.PosicionCadena(0, currentText, "DATOS DE LA POLIZA :") + 1
                    posfin = currentText.IndexOf(vbLf, posini)
                    vPoliza = currentText.Substring(posini, posfin - posini).Trim

                    posini = General.PosicionCadena(0, currentText, "Trabajador  Asegurado.") + 4
                    posfin = currentText.IndexOf(vbLf, posini)
                    vLIQ = currentText.Substring(posini, posfin - posini).Trim

                    Procedimientos.LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExtension, vRamo, xCia)
                End If
            Next
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Variant of the particular-conditions layout in which both values are whole lines fetched
    ''' relative to "los datos de identificación"; the policy uses the line argument 2 and the
    ''' liquidation value uses 4.
    ''' </summary>
    Public Sub PACIFICO_VIDALEY_CONDICIONESPARTICULARES_CORREDOR(ByVal vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As New PdfReader(vFilename) 'Leemos el pdf generado al cual le extraeremos datos
        Dim pageCount As Integer = reader.NumberOfPages 'Obtenemos el nro de pagina del pdf
        Dim currentText As String

        Dim vExtension As String
        vExtension = System.IO.Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")

        Dim metadata As New Dictionary(Of String, String)
        metadata = reader.Info

        Try
            For page As Integer = 1 To pageCount    'Procedemos a leer cada una de las pagina de la polizas para encontrar los valores en cada una de ella
                If page > 1 Then Exit For

                Dim strategy As ITextExtractionStrategy
                strategy = New SimpleTextExtractionStrategy
                currentText = PdfTextExtractor.GetTextFromPage(reader, page, strategy)

                InicializaVariables()
                vRamo = "VIDA LEY"

                If currentText.IndexOf("CONDICIONES PARTICULARES") > -1 Then
                    vPoliza = Procedimientos.fDevuelveLinea(currentText, "los datos de identificación", 0, 2).Trim
                    vLIQ = Procedimientos.fDevuelveLinea(currentText, "los datos de identificación", 0, 4).Trim
                    ' Keeps only the last 7 characters. VB's Right returns the whole string when
                    ' it is 7 characters or shorter.
                    vLIQ = Right(vLIQ, 7)

                    Procedimientos.LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExtension, vRamo, xCia)
                End If
            Next
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Parses premium-adjustment pages that can appear in two layouts. The one with single-spaced
    ''' "LIQUIDACION DE PRIMA" fills dates, policy and premium through chains of fallbacks. The one
    ''' with double-spaced "LIQUIDACION  DE  PRIMA" overwrites policy, dates and premium when its
    ''' marker is present.
    ''' </summary>
    Public Sub PACIFICO_VIDALEY_INCLUSION(ByVal vFilename As String, vTipodoc As String, xCia As String)   'Iniciamos a procesar el pdf al cual le extraeremos datos
        Dim reader As New PdfReader(vFilename)       'Leemos el pdf generado al cual le extraeremos datos
        Dim pageCount As Integer = reader.NumberOfPages   'Obtenemos el nro de pagina del pdf
        Dim currentText As String
        Dim vCoberturas As String = ""
        Dim vExtension As String
        vExtension = System.IO.Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")

        Dim metadata As New Dictionary(Of String, String)
        metadata = reader.Info

        Try
            For page As Integer = 1 To pageCount    'Procedemos a leer cada una de las pagina de la polizas para encontrar los valores en cada una de ella
                Dim strategy As ITextExtractionStrategy
                strategy = New SimpleTextExtractionStrategy
                currentText = PdfTextExtractor.GetTextFromPage(reader, page, strategy)
                InicializaVariables()
                vRamo = "VIDA LEY"

                If currentText.IndexOf("DOCUMENTO DE AJUSTE DE PRIMAS") > -1 Then
                    ' Three sources are tried in order, with "ERR" meaning a miss. IIf always
                    ' evaluates both arguments, so each fallback call runs even when the earlier
                    ' lookup succeeded.
                    vLIQ = General.KUTICHIY(0, posfin, currentText, "Nº ", vbLf)
                    vLIQ = IIf(vLIQ <> "ERR", vLIQ, General.KUTICHIY(0, posfin, currentText, "DE PRIMA Nº: ", vbLf))
                    vLIQ = IIf(vLIQ <> "ERR", vLIQ, Procedimientos.fDevuelveLinea(currentText, "LIQUIDACION  DE", 0, 1).Trim)

                    vMoneda = IIf(currentText.IndexOf("SOLES") > -1, "SOL", "DOL")

                    posini = General.PosicionCadena(0, currentText, "Asegurado") + 1
                    posfin = currentText.IndexOf(vbLf, posini)
                    vCliente = currentText.Substring(posini, posfin - posini).Trim

                    ' Block for the single-spaced heading. The double-spaced heading does not
                    ' contain this text, so only one of the two blocks matches it directly.
                    If currentText.IndexOf("LIQUIDACION DE PRIMA") > -1 Then
                        ' Prefixing "FEC" gives the lookup a start marker at the very beginning of
                        ' the captured validity text, with " al" as its end marker for the start
                        ' date. The end date is the last 10 characters, for example the trailing
                        ' dd/mm/yyyy of "dd/mm/yyyy al dd/mm/yyyy".
                        vCoberturas = General.KUTICHIY(0, posfin, currentText, "Vigencia  :  ", vbLf)    'DEL XX/XX/XXXX AL 
                        vCoberturas = "FEC" & vCoberturas
                        vFecIni = General.KUTICHIY(0, posfin, vCoberturas, "FEC", " al")
                        vFecFin = Right(vCoberturas, 10)
                        ' When either date fails IsDate, it is re-read from the alternative labels
                        ' "Vigencia: " (ending at a space) and " al " (ending at a line feed).
                        If Not (IsDate(vFecIni)) Then
                            vFecIni = General.KUTICHIY(0, posfin, currentText, "Vigencia: ", " ")
                        End If
                        If Not (IsDate(vFecFin)) Then
                            vFecFin = General.KUTICHIY(0, posfin, currentText, " al ", vbLf)
                        End If

                        ' The policy comes from "POLIZA : " or, on a miss, "POLIZA N°: ", and each
                        ' is read to the end of its line.
                        vPoliza = General.KUTICHIY(0, posfin, currentText, "POLIZA : ", vbLf)
                        vPoliza = IIf(vPoliza <> "ERR", vPoliza, General.KUTICHIY(0, posfin, currentText, "POLIZA N°: ", vbLf))

                        ' The premium is the text from the computed position up to the next space.
                        ' The start is found through PosicionCadena, beginning its search one
                        ' character past the first "Fecha Emision".
                        posini = currentText.IndexOf("Fecha Emision") + 1
                        posini = General.PosicionCadena(posini, currentText, "Fecha Emision") + 2
                        posfin = currentText.IndexOf(" ", posini)
                        vPrima = currentText.Substring(posini, posfin - posini).Trim
                        ' When the value is not numeric, the line at offset 8 after "TOTAL  A
                        ' COBRAR" is used, or after "TOTAL  A DEVOLVER" when the first label is
                        ' absent; fDevuelveValorDoble is the final fallback.
                        If Not (IsNumeric(vPrima)) Then
                            If currentText.IndexOf("TOTAL  A COBRAR") > -1 Then
                                posini = currentText.IndexOf("TOTAL  A COBRAR") + 2
                                vPrima = Procedimientos.fDevuelveLinea(currentText, "TOTAL  A COBRAR", posini, 8).Trim
                            Else
                                posini = currentText.IndexOf("TOTAL  A DEVOLVER") + 2
                                vPrima = Procedimientos.fDevuelveLinea(currentText, "TOTAL  A DEVOLVER", posini, 8).Trim
                            End If
                        End If


                        If Not (IsNumeric(vPrima)) Then
                            vPrima = Procedimientos.fDevuelveValorDoble(currentText, "Fecha Emision", 1)
                        End If

                    End If


                    ' Double-spaced layout: validity is taken as the first and last 10 characters
                    ' of the text after "Vigencia  : al ", and any values set by the block above
                    ' are overwritten.
                    If currentText.IndexOf("LIQUIDACION  DE  PRIMA") > -1 Then
                        vPoliza = Procedimientos.fDevuelveValorDoble(currentText, "LIQUIDACION  DE", 2)
                        vCoberturas = General.KUTICHIY(0, posfin, currentText, "Vigencia  : al ", vbLf)    'DEL XX/XX/XXXX AL 
                        vFecIni = Left(vCoberturas, 10)
                        vFecFin = Right(vCoberturas, 10)

                        vPrima = Procedimientos.fDevuelveValorDoble(currentText, "Fecha Emision", 2)
                    End If

                    ' vPrimaTOTAL is not assigned in this method, so it is passed with whatever
                    ' value it holds after InicializaVariables.
                    Procedimientos.LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    Procedimientos.LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExtension, vRamo, xCia)
                End If
            Next
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Same adjustment pages as PACIFICO_VIDALEY_INCLUSION, but with text positioned differently.
    ''' Dates are located by slash position, and the policy and premium are the first words of lines
    ''' fetched relative to fixed headings.
    ''' </summary>
    Public Sub PACIFICO_VIDALEY_INCLUSION_PDFCreator(ByVal vFilename As String, vTipodoc As String, xCia As String)   'Iniciamos a procesar el pdf al cual le extraeremos datos
        Dim reader As New PdfReader(vFilename)       'Leemos el pdf generado al cual le extraeremos datos
        Dim pageCount As Integer = reader.NumberOfPages   'Obtenemos el nro de pagina del pdf
        Dim currentText As String
        Dim vCoberturas As String = ""
        Dim vExtension As String
        vExtension = System.IO.Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")

        Dim metadata As New Dictionary(Of String, String)
        metadata = reader.Info

        Try
            For page As Integer = 1 To pageCount    'Procedemos a leer cada una de las pagina de la polizas para encontrar los valores en cada una de ella
                Dim strategy As ITextExtractionStrategy
                strategy = New SimpleTextExtractionStrategy
                currentText = PdfTextExtractor.GetTextFromPage(reader, page, strategy)
                InicializaVariables()
                vRamo = "VIDA LEY"

                If currentText.IndexOf("DOCUMENTO DE AJUSTE DE PRIMAS") > -1 Then
                    ' The liquidation value runs from the position returned for "Nº " to the end
                    ' of that line, trimmed.
                    posini = General.PosicionCadena(0, currentText, "Nº ")
                    posfin = currentText.IndexOf(vbLf, posini)
                    vLIQ = currentText.Substring(posini, posfin - posini).Trim

                    ' This uses the same slash arithmetic as the exclusion parser: step back 2
                    ' from the first slash for the start date, then search again from 10
                    ' characters later for the end date.
                    posini = currentText.IndexOf("/") - 2
                    vFecIni = currentText.Substring(posini, 10).Trim
                    posini = posini + 10

                    posini = currentText.IndexOf("/", posini) - 2

                    vFecFin = currentText.Substring(posini, 10).Trim
                    vCoberturas = Procedimientos.fDevuelveLinea(currentText, "DOCUMENTO DE AJUSTE DE PRIMAS", 0, 4)
                    ' The policy is the text before the first space. If that line has no space,
                    ' IndexOf returns -1, Substring throws, and the Catch re-raises after closing
                    ' the reader.
                    vPoliza = vCoberturas.Substring(0, vCoberturas.IndexOf(" ")).Trim
                    ' The currency test looks for the "S/" symbol instead of the word "SOLES".
                    vMoneda = IIf(currentText.IndexOf("S/") > -1, "SOL", "DOL")

                    posini = General.PosicionCadena(0, currentText, "Asegurado") + 1
                    posfin = currentText.IndexOf(vbLf, posini)
                    vCliente = currentText.Substring(posini, posfin - posini).Trim
                    vCoberturas = Procedimientos.fDevuelveLinea(currentText, "Fecha Vencimiento", 0, 5)
                    ' The premium is the first word of the line fetched with argument 5 relative
                    ' to "Fecha Vencimiento". If it is not numeric, the line at offset 8 after
                    ' "TOTAL  A COBRAR" is used instead.
                    vPrima = vCoberturas.Substring(0, vCoberturas.IndexOf(" ")).Trim
                    If Not (IsNumeric(vPrima)) Then
                        posini = currentText.IndexOf("TOTAL  A COBRAR") + 2
                        vPrima = Procedimientos.fDevuelveLinea(currentText, "TOTAL  A COBRAR", posini, 8).Trim
                    End If
                    ' Dates that IsDate rejects become "01/01/1900" before the rows are written.
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    Procedimientos.LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    Procedimientos.LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExtension, vRamo, xCia)
                End If
            Next
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub

End Module
