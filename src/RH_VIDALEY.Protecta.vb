' Reads VIDA LEY insurance documents and records each one through LlenaMatriz_IA; the invoice and
' credit-note layouts are also recorded through LlenaMatriz_SP. Each PDF handler opens the file
' with iTextSharp and extracts each page's text. It checks for a marker phrase, then cuts fields
' out by searching for fixed labels and taking text up to a space or line feed. The handlers share
' module-level state with their helpers: vPoliza, vLIQ, the date, premium, client and currency
' fields, vRamo, vVariasPaginas, and the cursors posini and posfin. On each page they process,
' they call InicializaVariables first and only then assign vRamo and the extracted fields.
Partial Module RH_VIDALEY

    Public Sub PROTECTA_VIDALEY_INCLUSION(vFilename As String, vTipodoc As String, xCia As String)
        ' The reader is opened before the Try. A missing or unreadable PDF therefore throws to the
        ' caller, and any error during parsing is passed on to the caller by the Catch below.
        Dim reader As New iTextSharp.text.pdf.PdfReader(vFilename)
        ' Page numbers in iTextSharp start at 1, so the loop below runs from 1 to this count
        ' inclusive.
        Dim pagecount As Integer = reader.NumberOfPages
        Dim text As String
        Dim extension As String
        Dim vRazonSocial_Cliente As String = ""
        extension = IO.Path.GetExtension(vFilename)
        extension = extension.Replace(".", "").ToUpper
        ' vVariasPaginas is module state read outside this method. It is "SI" for any PDF with two
        ' or more pages and "NO" for a single page.
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")

        Dim dict As New Dictionary(Of String, String)
        dict = reader.Info
        ' If a label is missing, IndexOf returns -1 and Substring throws. The Catch then stops
        ' processing the remaining pages and passes the error to the caller. The reader is closed on both
        ' paths.
        Try
            For I As Integer = 1 To pagecount
                Dim strategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy
                ' A fresh strategy is built for each page because SimpleTextExtractionStrategy
                ' accumulates text. Reusing it would carry earlier pages into the text of later
                ' ones.
                strategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy
                text = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(reader, I, strategy)
                ' InicializaVariables runs before vRamo is assigned, so vRamo keeps "VIDA LEY"
                ' whatever that call does to the shared fields.
                InicializaVariables()
                vRamo = "VIDA LEY"
                ' This instance is used only to look up the policy number from a RUC further down.
                Dim lPoliza As New CapaNegocio.Poliza

                'Liquidación Protecta
                If (text.IndexOf("FACTURA") > -1) Then

                    vMoneda = "SOL"
                    vLIQ = fDevuelveLinea(text, "RUC:", 0, 1)
                    vRazonSocial_Cliente = fDevuelveLinea(text, ": Póliz", 0, 1)
                    ' Both dates are cut from the line held in vRazonSocial_Cliente, not from the
                    ' whole page. The start date runs from "a Del " to the next space, and the end
                    ' date from " al " to the next space.
                    vFecIni = KUTICHIY(0, posfin, vRazonSocial_Cliente, "a Del ", " ")
                    vFecFin = KUTICHIY(0, posfin, vRazonSocial_Cliente, " al ", " ")
                    ' Dashes become slashes, so a value such as dd-mm-yyyy reaches the IsDate test
                    ' below as dd/mm/yyyy.
                    vFecIni = vFecIni.Replace("-", "/")
                    vFecFin = vFecFin.Replace("-", "/")
                    vCliente = KUTICHIY(0, posfin, text, "Cliente ", vbLf)
                    ' The text is cut at the first space, so only the first token after the label
                    ' is kept as the premium.
                    vPrima = KUTICHIY(0, posfin, text, "Operaciones Gravadas: ", " ")
                    vPoliza = fDevuelveLinea(text, "Dirección :", 0, 1)
                    ' The policy is not read from the page. The value found near "Dirección :" is
                    ' passed to DevuelvePolizadeRUC with "VIDA LEY EMPLEADOS", and the returned
                    ' value replaces it.
                    vPoliza = lPoliza.DevuelvePolizadeRUC(vPoliza, "VIDA LEY EMPLEADOS")

                    ' Any value IsDate rejects is swapped for the fixed fallback date. The dates
                    ' passed to LlenaMatriz_SP are therefore always parseable.
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    ' vPrimaTOTAL is not assigned in this method, so it carries whatever the
                    ' shared state holds after InicializaVariables.
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    ' The document type passed here is the literal "LIQ", not vTipodoc. The PDF
                    ' handlers further down that record only through LlenaMatriz_IA pass vTipodoc
                    ' instead.
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extension, vRamo, xCia)
                End If

            Next
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Reads the inclusion-endorsement layout by direct index arithmetic instead of the label
    ''' helpers. Every label must be present, or Substring or IndexOf throws and the error goes to
    ''' the caller.
    ''' </summary>
    Public Sub PROTECTA_VIDALEY_INCLUSION_MS2010(vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim pagecount As Integer = reader.NumberOfPages

        Dim text As String
        Dim extension As String

        extension = IO.Path.GetExtension(vFilename)
        extension = extension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")

        Dim dict As New Dictionary(Of String, String)
        dict = reader.Info
        Try
            For I As Integer = 1 To pagecount
                Dim strategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy
                strategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy
                text = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(reader, I, strategy)
                InicializaVariables()
                vRamo = "VIDA LEY"

                If (text.IndexOf("ENDOSO DE INCLUSION") > -1) Then

                    posini = PosicionCadena(0, text, "ENDOSO N°: ")
                    posfin = text.IndexOf(" ", posini)
                    ' The endorsement number runs from the position PosicionCadena reports for
                    ' "ENDOSO N°: " up to the next space.
                    vLIQ = text.Substring(posini, posfin - posini).Trim

                    posini = text.IndexOf("PÓLIZA N°:")
                    ' The start date is found as the first slash after "PÓLIZA N°:", stepped back
                    ' two characters to include the day. Ten characters are then taken, so a slash
                    ' at index 120 gives the range 118 to 127.
                    posini = text.IndexOf("/", posini) - 2
                    vFecIni = text.Substring(posini, 10).Trim

                    ' Moving 15 characters past the start of the first date skips its own slashes.
                    ' Continuing the example, the search resumes at 133 and the next slash, less
                    ' two, marks the end date.
                    posini = posini + 15
                    posini = text.IndexOf("/", posini) - 2
                    vFecFin = text.Substring(posini, 10).Trim

                    posini = PosicionCadena(0, text, "PÓLIZA N°: ")
                    posfin = text.IndexOf(" ", posini)

                    vPoliza = text.Substring(posini, posfin - posini).Trim
                    vPoliza = SinCEROS(vPoliza)
                    vMoneda = "SOL"

                    posini = PosicionCadena(0, text, "Razón Social  :")
                    posfin = text.IndexOf(vbLf, posini)
                    vCliente = text.Substring(posini, posfin - posini).Trim

                    posini = PosicionCadena(0, text, "Prima Comercial Total S/")
                    ' Subtracting one stops the cut one character before the line feed, before
                    ' Trim runs.
                    posfin = text.IndexOf(vbLf, posini) - 1
                    vPrima = text.Substring(posini, posfin - posini).Trim

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    ' Unlike the invoice handler, this one reads the policy straight from the page
                    ' and passes it through SinCEROS, with no RUC lookup.
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extension, vRamo, xCia)
                End If
            Next
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub
    Public Sub PROTECTA_VIDALEY_EXCLUSION(vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim pagecount As Integer = reader.NumberOfPages

        Dim text As String
        Dim extension As String

        extension = IO.Path.GetExtension(vFilename)
        extension = extension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")

        Dim dict As New Dictionary(Of String, String)
        dict = reader.Info
        Try
            For I As Integer = 1 To pagecount
                Dim strategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy
                strategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy
                text = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(reader, I, strategy)
                InicializaVariables()
                vRamo = "VIDA LEY"

                If (text.IndexOf("NOTA DE CRÉDITO") > -1) Then
                    'Número de RUC 
                    posini = text.IndexOf("RUC:")
                    ' vLIQ is the whole line that follows the one containing "RUC:". The +1 skips
                    ' the line feed itself.
                    posini = text.IndexOf(vbLf, posini) + 1
                    posfin = text.IndexOf(vbLf, posini)
                    vLIQ = text.Substring(posini, posfin - posini).Trim

                    ' The offset 13 is the length of "Vigencia Del" (12) plus one space. The next
                    ' eight characters are a date with a two-digit year.
                    posini = text.IndexOf("Vigencia Del") + 13
                    vFecIni = text.Substring(posini, 8).Trim
                    ' The first six characters are kept and "20" is inserted before the last two,
                    ' so a dd/mm/yy value becomes dd/mm/20yy.
                    vFecIni = Microsoft.VisualBasic.Left(vFecIni, 6) + "20" + Microsoft.VisualBasic.Right(vFecIni, 2)

                    ' The end date is read 12 characters after the start of the start date, which
                    ' covers the eight-character date plus a four-character separator such as " al
                    ' ".
                    posini = posini + 12
                    vFecFin = text.Substring(posini, 8).Trim
                    vFecFin = Microsoft.VisualBasic.Left(vFecFin, 6) + "20" + Microsoft.VisualBasic.Right(vFecFin, 2)

                    If (text.IndexOf("SCTR" & ChrW(160) & "-" & ChrW(160) & "Pensión") > -1) Then
                        posini = text.IndexOf("SCTR" & ChrW(160) & "-" & ChrW(160) & "Pensión")
                    Else
                        posini = text.IndexOf("SCTR - Pensiones")
                    End If

                    vPoliza = fDevuelvePalabraATRAS(text, 0, " : Póliza", vbLf).Trim()
                    ' The currency is "SOL" if "S/" appears anywhere on the page, otherwise "DOL".
                    ' A stray "S/" elsewhere on the page would decide it.
                    vMoneda = IIf((text.IndexOf("S/") > -1), "SOL", "DOL")


                    ' The offset 7 is the length of "Cliente", so the client name is the rest of
                    ' that line.
                    posini = text.IndexOf("Cliente") + 7
                    posfin = text.IndexOf(vbLf, posini)
                    vCliente = text.Substring(posini, posfin - posini).Trim

                    posini = text.IndexOf("SUNAT")
                    posini = text.IndexOf(vbLf, posini) + 1
                    posfin = text.IndexOf(vbLf, posini)
                    ' The line after the one containing "SUNAT" is split on single spaces. With "X
                    ' 100.00 118.00", vPrima is "100.00" and vPrimaTOTAL is "118.00". Fewer than
                    ' three tokens throws, and doubled spaces create empty tokens that shift these
                    ' positions.
                    Dim arr3() As String = System.Text.RegularExpressions.Regex.Split(text.Substring(posini, posfin - posini).Trim, " ")
                    vPrima = arr3(1)
                    vPrimaTOTAL = arr3(2)

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    ' This credit-note handler passes "SI" as the eighth argument, where both
                    ' inclusion handlers pass "NO".
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extension, vRamo, xCia)
                End If
            Next
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Word files are not opened. The policy number comes from the file name alone, and any failure
    ''' is passed on without a record.
    ''' </summary>
    Public Sub PROTECTA_VIDALEY_CONDICIONESCOBERTURAS_Word(vFilename As String, vTipodoc As String, xCia As String)

        Dim extension As String = IO.Path.GetExtension(vFilename)
        extension = extension.Replace(".", "").ToUpper
        Dim filename As String = IO.Path.GetFileName(vFilename)

        Try
            InicializaVariables()
            vRamo = "VIDA LEY"
            vPoliza = NumeroPoliza_de_Archivo(vFilename, "")

            ' The document and its number key are both the policy number taken from the file name,
            ' and vTipodoc is passed through unchanged.
            vLIQ = vPoliza
            LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, extension, vRamo, xCia)
        Catch ex As Exception
            Throw
        End Try
    End Sub
    Public Sub PROTECTA_VIDALEY_ENDOSO(vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim pagecount As Integer = reader.NumberOfPages

        Dim text As String
        Dim extension As String

        extension = IO.Path.GetExtension(vFilename)
        extension = extension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")

        Dim dict As New Dictionary(Of String, String)
        dict = reader.Info
        Try
            For I As Integer = 1 To pagecount
                ' Only page 1 is read; the loop leaves as soon as it reaches page 2.
                If I > 1 Then Exit For
                Dim strategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy
                strategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy
                text = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(reader, I, strategy)
                InicializaVariables()
                vRamo = "VIDA LEY"

                ' There is no marker check, so any PDF whose first page lacks either label throws
                ' instead of being skipped.
                posini = PosicionCadena(0, text, "PÓLIZA N°: ")
                posfin = text.IndexOf(" ", posini)
                vPoliza = text.Substring(posini, posfin - posini).Trim

                posini = PosicionCadena(0, text, "ENDOSO N°: ")
                posfin = text.IndexOf(" ", posini)
                ' posini and posfin are reused for the second label, so the policy cut must finish
                ' before this search starts.
                vLIQ = text.Substring(posini, posfin - posini).Trim

                LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, extension, vRamo, xCia)
            Next
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub
    Public Sub PROTECTA_VIDALEY_CERTIFICADO_DE_SEGURO(vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim pagecount As Integer = reader.NumberOfPages

        Dim text As String
        Dim extension As String

        extension = IO.Path.GetExtension(vFilename)
        extension = extension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")

        Dim dict As New Dictionary(Of String, String)
        dict = reader.Info
        Try
            For I As Integer = 1 To pagecount
                If I > 1 Then Exit For
                Dim strategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy
                strategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy
                text = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(reader, I, strategy)
                InicializaVariables()
                vRamo = "VIDA LEY"


                ' The policy is the rest of the line after "PÓLIZA DE SEGURO N° " and doubles as
                ' the record key in vLIQ.
                vPoliza = KUTICHIY(0, posfin, text, "PÓLIZA DE SEGURO N° ", vbLf)
                vLIQ = vPoliza
                LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, extension, vRamo, xCia)

                ' The handler stops after the first page whether or not a policy was found.
                Exit For
            Next
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub
    Public Sub PROTECTA_VIDALEY_CONST_EXCLUSION(vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim pagecount As Integer = reader.NumberOfPages

        Dim text As String
        Dim extension As String

        extension = IO.Path.GetExtension(vFilename)
        extension = extension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")

        Dim dict As New Dictionary(Of String, String)
        dict = reader.Info
        Try
            For I As Integer = 1 To pagecount
                If I > 1 Then Exit For
                Dim strategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy
                strategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy
                text = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(reader, I, strategy)
                InicializaVariables()
                vRamo = "VIDA LEY"


                ' The policy is the rest of the line after "PÓLIZA: ", and vLIQ repeats it as the
                ' key.
                vPoliza = KUTICHIY(0, posfin, text, "PÓLIZA: ", vbLf)
                vLIQ = vPoliza
                LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, extension, vRamo, xCia)

                Exit For
            Next
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub
    Public Sub PROTECTA_VIDALEY_ENDOSO_PDFium(vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim pagecount As Integer = reader.NumberOfPages

        Dim text As String
        Dim extension As String

        extension = IO.Path.GetExtension(vFilename)
        extension = extension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")

        Dim dict As New Dictionary(Of String, String)
        dict = reader.Info
        Try
            For I As Integer = 1 To pagecount
                If I > 1 Then Exit For
                Dim strategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy
                strategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy
                text = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(reader, I, strategy)
                InicializaVariables()
                vRamo = "VIDA LEY"

                ' Only a first page carrying this heading is recorded; any other file closes
                ' without a record.
                If (text.IndexOf("PÓLIZA DE SEGURO DE VIDA LEY") > -1) Then

                    vPoliza = KUTICHIY(0, posfin, text, "PÓLIZA N°: ", " ")
                    ' The fallback label is tried only when the first search returns an empty
                    ' string. The conditions-particulares handlers test for "ERR" instead.
                    If vPoliza = "" Then vPoliza = KUTICHIY(0, posfin, text, "Póliza ", vbLf)
                    ' vLIQ here is the text after "Código SBS: " up to the line end, not the
                    ' policy number as in the neighbouring handlers.
                    vLIQ = KUTICHIY(0, posfin, text, "Código SBS: ", vbLf)

                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, extension, vRamo, xCia)
                End If
            Next
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub
    Public Sub PROTECTA_VIDALEY_RELACIONASEGURADOS(vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim pagecount As Integer = reader.NumberOfPages

        Dim text As String
        Dim lpoliza As New CapaNegocio.Poliza

        Dim extension As String
        extension = IO.Path.GetExtension(vFilename)
        extension = extension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")

        Dim dict As New Dictionary(Of String, String)
        dict = reader.Info
        Try
            For I As Integer = 1 To pagecount
                Dim strategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy
                strategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy
                text = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(reader, I, strategy)
                InicializaVariables()
                vRamo = "VIDA LEY"
                If (text.IndexOf("RELACIÓN DE ASEGURADOS") > -1) Then
                    posini = PosicionCadena(0, text, "LIZA N° ")
                    ' If " VIGENCIA: " appears later on the page, the policy number ends at the
                    ' next space; otherwise it runs to the end of the line.
                    If (text.IndexOf(" VIGENCIA: ", posini) > -1) Then
                        posfin = text.IndexOf(" ", posini)
                    Else
                        posfin = text.IndexOf(vbLf, posini)
                    End If
                    vPoliza = text.Substring(posini, posfin - posini).Trim

                    ' vLIQ is seven characters starting three past the position PosicionCadena
                    ' reports for "VIGENCIA: ".
                    posini = PosicionCadena(0, text, "VIGENCIA: ") + 3
                    vLIQ = text.Substring(posini, 7).Trim

                    vFecIni = KUTICHIY(0, posfin, text, "VIGENCIA: ", " ")
                    vFecFin = KUTICHIY(0, posfin, text, " al ", vbLf)

                    ' The policy's validity dates are updated with the raw extracted strings; no
                    ' IsDate check is applied here.
                    lpoliza.ModificaFechaVigencia(vPoliza, vFecIni, vFecFin)

                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, extension, vRamo, xCia)
                End If
                ' This Exit For runs on every iteration, so only page 1 is ever examined, matching
                ' or not.
                Exit For
            Next

            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub
    Public Sub PROTECTA_VIDALEY_CONDICIONESPARTICULARES_NINGUNO(vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim pagecount As Integer = reader.NumberOfPages

        Dim text As String
        Dim lpoliza As New CapaNegocio.Poliza

        Dim extension As String
        extension = IO.Path.GetExtension(vFilename)
        extension = extension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")

        Dim dict As New Dictionary(Of String, String)
        dict = reader.Info
        Try
            For I As Integer = 1 To pagecount
                If I > 1 Then Exit For
                Dim strategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy
                strategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy
                text = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(reader, I, strategy)
                InicializaVariables()
                vRamo = "VIDA LEY"
                ' Or evaluates both IndexOf calls. Either heading qualifies the page.
                If (text.IndexOf("PÓLIZA DE SEGURO DE VIDA") > -1 Or text.IndexOf("Condiciones Particulares ") > -1) Then

                    vPoliza = KUTICHIY(0, posfin, text, "PÓLIZA N°: ", " ")
                    ' IIf evaluates both of its arguments, so the "PÓLIZA : " search always runs.
                    ' Its result is used only when the first search returned "ERR".
                    vPoliza = IIf(vPoliza = "ERR", KUTICHIY(0, posfin, text, "PÓLIZA : ", vbLf), vPoliza)

                    vLIQ = vPoliza

                    ' The dates run from each time-of-day phrase to the end of its line.
                    vFecIni = KUTICHIY(0, posfin, text, "00:00 horas del ", vbLf)
                    vFecFin = KUTICHIY(0, posfin, text, "23:59 horas del ", vbLf)

                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, extension, vRamo, xCia)
                    ' The loop ends after the first matching page, so a file yields at most one
                    ' record.
                    Exit For
                End If
            Next

            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub
    Public Sub PROTECTA_VIDALEY_CONDICIONESPARTICULARES(vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim pagecount As Integer = reader.NumberOfPages

        Dim text As String
        Dim lpoliza As New CapaNegocio.Poliza

        Dim extension As String
        extension = IO.Path.GetExtension(vFilename)
        extension = extension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")

        Dim dict As New Dictionary(Of String, String)
        dict = reader.Info
        Try
            For I As Integer = 1 To pagecount
                If I > 1 Then Exit For
                Dim strategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy
                strategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy
                text = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(reader, I, strategy)
                InicializaVariables()
                vRamo = "VIDA LEY"
                ' Either heading qualifies the page, upper-case or title-case.
                If (text.IndexOf("CONDICIONES PARTICULARES") > -1 Or text.IndexOf("Condiciones Particulares ") > -1) Then


                    ' The primary label has four spaces before the colon; if that search returns
                    ' "ERR", the single-space form is tried.
                    vPoliza = KUTICHIY(0, posfin, text, "PÓLIZA    :", vbLf)
                    vPoliza = IIf(vPoliza = "ERR", KUTICHIY(0, posfin, text, "PÓLIZA : ", vbLf), vPoliza)

                    vLIQ = vPoliza

                    vFecIni = KUTICHIY(0, posfin, text, "00:00 horas del ", vbLf)
                    vFecFin = KUTICHIY(0, posfin, text, "23:59 horas del ", vbLf)

                    ' The dates are written to the policy before the record is added, so a failure
                    ' in LlenaMatriz_IA leaves the dates already changed.
                    lpoliza.ModificaFechaVigencia(vPoliza, vFecIni, vFecFin)

                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, extension, vRamo, xCia)
                    ' Only the first matching page is used, and the I > 1 check above means that
                    ' can only be page 1.
                    Exit For
                End If
            Next

            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub
End Module
