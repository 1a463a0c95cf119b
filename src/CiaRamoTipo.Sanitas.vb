' Reads insurer PDF documents page by page with iTextSharp and pulls client, policy, period,
' receipt number and premium out of the extracted text by finding fixed labels and cutting
' substrings at set offsets or up to the next line feed. Every routine follows the same path: open
' a PdfReader, set vVariasPaginas from the page count, extract each page with its own strategy,
' call InicializaVariables, test the page for a marker phrase, then pass the values to
' LlenaMatriz_SP and/or LlenaMatriz_IA. Positions and values (posini, posfin, vPoliza, vLIQ and
' the rest) are shared fields, not locals, so two of these routines must not run at the same time.
' The reader is closed on both the normal and the exception path, and the exception is rethrown.
Option Strict Off
Imports System.IO
Imports System.Text.RegularExpressions
Imports iTextSharp.text.pdf
Imports iTextSharp.text.pdf.parser
Imports BaseDatos
Imports CapaNegocio
Partial Module CiaRamoTipo

    '-------------------------------------------------------------SANITAS------------------------------------------------------------------

    Sub SANITAS_SCTR_SALUD_INCLUSION(vFilename As String, vTipodoc As String, xCia As String)
        ' The reader is created before the Try, so a file that cannot be opened as a PDF throws
        ' straight to the caller with nothing to close; pages are read until the first one marked
        ' PROFORMA or CUOTA DE CREDITO, after which the loop exits.
        Dim pdfReader As New PdfReader(vFilename)
        Dim n_hojas As Integer = pdfReader.NumberOfPages
        Dim chunk As String
        Dim extension As String
        extension = System.IO.Path.GetExtension(vFilename)
        extension = extension.Replace(".", "").ToUpper

        ' IIf returns Object, and its assignment to a String field relies on Option Strict Off;
        ' vVariasPaginas is "SI" for two or more pages and "NO" for one.
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")

        Dim Metadata As New Dictionary(Of String, String)
        Metadata = pdfReader.Info

        Try
            For hoja = 1 To n_hojas
                ' A fresh SimpleTextExtractionStrategy per page is needed because the strategy
                ' accumulates text; reusing one would append each page to the text of the pages
                ' before it.
                Dim its As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                chunk = PdfTextExtractor.GetTextFromPage(pdfReader, hoja, its)

                ' Runs on every page before vRamo and the other shared fields are set for that
                ' page, so the order of these two lines matters.
                InicializaVariables()
                vRamo = "SALUD"

                ' Only the first matching page is used; Exit For below stops the loop, so later
                ' pages of the same file produce no rows.
                If chunk.IndexOf("PROFORMA") > -1 Or chunk.IndexOf("CUOTA DE CREDITO") > -1 Then
                    vMoneda = "SOL"

                    ' Each offset is the label length plus any following space: "Usuario:" is 8
                    ' characters, so +8 lands on the client name. If a label is absent IndexOf
                    ' returns -1, and -1 + 8 = 7 would read from near the start of the page
                    ' instead of failing.
                    posini = chunk.IndexOf("Usuario:") + 8
                    posfin = chunk.IndexOf(vbLf, posini)
                    vCliente = chunk.Substring(posini, posfin - posini).Trim
                    ' "Vigencia: Desde" is 15 characters, so +16 also skips the space; both dates
                    ' are read as exactly 10 characters, as in dd/mm/yyyy, and "hasta" (5) +6
                    ' likewise skips its space.
                    posini = chunk.IndexOf("Vigencia: Desde") + 16
                    vFecIni = chunk.Substring(posini, 10).Trim
                    posini = chunk.IndexOf("hasta", posini) + 6
                    vFecFin = chunk.Substring(posini, 10).Trim
                    ' vFecFinXX keeps the raw end-date text, because vFecFin may be replaced by
                    ' the 01/01/1900 default further down.
                    vFecFinXX = chunk.Substring(posini, 10).Trim
                    ' "Contrato:" is 9 characters; the policy number runs from after the space to
                    ' the next space, not to the end of the line.
                    posini = chunk.IndexOf("Contrato:") + 10
                    posfin = chunk.IndexOf(" ", posini)
                    vPoliza = chunk.Substring(posini, posfin - posini).Trim

                    Dim vRecibo() As String

                    Dim contado As Integer
                    contado = 0
                    ' contado is reset to 0 before each KUTICHIY call, and the receipt number is
                    ' taken using the "PF-SCTR-" marker with a line feed as the end.
                    vLIQ = KUTICHIY(contado, posfin, chunk, "PF-SCTR-", vbLf)
                    ' Finds the "CONCEPTO IMPORTE" header, then steps to the start of the line
                    ' after it, which is the single detail line read below.
                    posini = chunk.IndexOf("CONCEPTO IMPORTE")
                    posfin = chunk.IndexOf(vbLf, posini) + 1
                    posini = posfin
                    posfin = chunk.IndexOf(vbLf, posini)
                    ' Splitting on a single space keeps empty tokens when spaces repeat, and those
                    ' count toward the index; a line with fewer than eight tokens makes vRecibo(7)
                    ' throw, which the Catch closes and rethrows.
                    vRecibo = Regex.Split(chunk.Substring(posini, posfin - posini).Trim, " ")
                    vPrima = vRecibo(7)

                    ' When the eighth token is not a number, the premium is read instead using the
                    ' "Cuota 1 de 1 " marker, with contado reset again.
                    If Not IsNumeric(vPrima) Then
                        contado = 0
                        vPrima = KUTICHIY(contado, posfin, chunk, "Cuota 1 de 1 ", vbLf)
                    End If

                    ' Any date text that IsDate rejects is replaced by "01/01/1900" before
                    ' storing, so a misread date does not stop the row from being written.
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    ' vPrimaTOTAL is not assigned in this routine, so it goes in with whatever
                    ' value it holds after InicializaVariables; the eighth argument is "SI" here.
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    ' The index row is filed with the fixed type "LIQ" rather than vTipodoc, and
                    ' vLIQ is passed both as the key and as the value.
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extension, vRamo, xCia)
                    Exit For

                End If
            Next hoja
            pdfReader.Close()

        Catch ex As Exception
            ' The reader is closed on failure as well, and Throw without an argument rethrows the
            ' original exception with its stack trace.
            pdfReader.Close()
            Throw
        End Try

    End Sub

    Sub SANITAS_SCTR_SALUD_EXCLUSION(vFilename As String, vTipodoc As String, xCia As String)
        ' Handles two exclusion layouts, chosen per page; pages with neither marker are skipped
        ' and, unlike the inclusion routine, every matching page is processed.
        Dim pdfReader As New PdfReader(vFilename)
        Dim n_hojas As Integer = pdfReader.NumberOfPages
        Dim chunk As String
        Dim extension As String
        extension = System.IO.Path.GetExtension(vFilename)
        extension = extension.Replace(".", "").ToUpper
        Dim xTipoP As String = ""
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")

        Dim Metadata As New Dictionary(Of String, String)
        Metadata = pdfReader.Info

        Try
            For hoja = 1 To n_hojas
                Dim its As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                chunk = PdfTextExtractor.GetTextFromPage(pdfReader, hoja, its)

                InicializaVariables()
                vRamo = "SALUD"
                ' xTipoP is cleared on each page, and the checks run in order: a page containing
                ' "ELECTRÓNICA" is classed NOTA ELECTRONICA even if it also contains the older
                ' exclusion heading, since the second check needs xTipoP still empty.
                xTipoP = ""
                If chunk.IndexOf("ELECTRÓNICA") > -1 And xTipoP = "" Then xTipoP = "NOTA ELECTRONICA"
                If chunk.IndexOf("EXCLUSION DE AFILIADOS DE SCTR") > -1 And xTipoP = "" Then xTipoP = "ANTERIOR"

                If xTipoP = "NOTA ELECTRONICA" Then
                    If chunk.IndexOf("ELECTRÓNICA") > -1 Then
                        vMoneda = "SOL"
                        ' "Señor(es): " is 11 characters including its trailing space, so the
                        ' client name starts right after it and runs to the line feed.
                        posini = chunk.IndexOf("Señor(es): ") + 11
                        posfin = chunk.IndexOf(vbLf, posini)
                        vCliente = chunk.Substring(posini, posfin - posini).Trim
                        posini = chunk.IndexOf("Vigencia: ") + 10
                        vFecIni = chunk.Substring(posini, 10).Trim
                        ' The end date starts 13 characters after the start date: 10 for the start
                        ' date plus a 3-character separator, as in "dd/mm/yyyy - dd/mm/yyyy",
                        ' where the second date begins at offset 13.
                        posini = posini + 13
                        vFecFin = chunk.Substring(posini, 10).Trim
                        posini = chunk.IndexOf("Contrato:") + 10
                        posfin = chunk.IndexOf(vbLf, posini)
                        vPoliza = chunk.Substring(posini, posfin - posini).Trim
                        ' The receipt number is found from the company heading: the position
                        ' fPaseEnter returns with count 2 is where the search for the first hyphen
                        ' starts, and the number is the text after that hyphen up to the line
                        ' feed.
                        posini = chunk.IndexOf("SANITAS PERÚ S.A. - EPS")
                        posini = fPaseEnter(chunk, posini, 2)
                        posini = chunk.IndexOf("-", posini) + 1
                        posfin = chunk.IndexOf(vbLf, posini)
                        vLIQ = chunk.Substring(posini, posfin - posini).Trim
                        ' "Op. Gravadas" is 12 characters; the net premium is the rest of that
                        ' line.
                        posini = chunk.IndexOf("Op. Gravadas") + 12
                        posfin = chunk.IndexOf(vbLf, posini)
                        vPrima = chunk.Substring(posini, posfin - posini).Trim
                        posini = PosicionCadena(0, chunk, "Importe Total")
                        posfin = chunk.IndexOf(vbLf, posini)
                        vPrimaTOTAL = chunk.Substring(posini, posfin - posini).Trim

                        vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                        vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                        ' Electronic notes are stored with "SI" in the eighth argument, while the
                        ' older layout below uses "NO".
                        LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                        LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extension, vRamo, xCia)
                    End If

                    ' Ends this page once the electronic-note branch has run, so the older-layout
                    ' branch below is never reached for it.
                    Continue For
                End If

                If xTipoP = "ANTERIOR" Then
                    If chunk.IndexOf("EXCLUSION DE AFILIADOS DE SCTR") > -1 Then
                        vMoneda = "SOL"

                        posini = chunk.IndexOf("Usuario:") + 8
                        posfin = chunk.IndexOf(vbLf, posini)
                        vCliente = chunk.Substring(posini, posfin - posini).Trim
                        ' IndexOf is case-sensitive, so the lowercase "vigencia desde " (15
                        ' characters) is the label this layout needs; "hasta" +6 skips its
                        ' trailing space as before.
                        posini = chunk.IndexOf("vigencia desde ") + 15
                        vFecIni = chunk.Substring(posini, 10).Trim
                        posini = chunk.IndexOf("hasta", posini) + 6
                        vFecFin = chunk.Substring(posini, 10).Trim
                        posini = chunk.IndexOf("Contrato:") + 10
                        posfin = chunk.IndexOf(vbLf, posini)
                        vPoliza = chunk.Substring(posini, posfin - posini).Trim

                        ' The receipt number is the text after the first hyphen that follows "F.
                        ' Emisión:", up to the line feed.
                        posini = chunk.IndexOf("F. Emisión:")
                        posini = chunk.IndexOf("-", posini) + 1
                        posfin = chunk.IndexOf(vbLf, posini)
                        vLIQ = chunk.Substring(posini, posfin - posini).Trim

                        ' IndexOf finds the first "S/-", and "TOTAL S/-" also contains it, so the
                        ' net amount must appear before the total line or vPrima would get the
                        ' total.
                        posini = chunk.IndexOf("S/-") + 3
                        posfin = chunk.IndexOf(vbLf, posini)
                        vPrima = chunk.Substring(posini, posfin - posini).Trim

                        posini = PosicionCadena(0, chunk, "TOTAL S/-")
                        posfin = chunk.IndexOf(vbLf, posini)
                        vPrimaTOTAL = chunk.Substring(posini, posfin - posini).Trim

                        vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                        vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                        ' The older exclusion layout is stored with "NO" in the eighth argument.
                        LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                        LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extension, vRamo, xCia)
                    End If
                End If
            Next hoja
            pdfReader.Close()

        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try

    End Sub

    Sub SANITAS_SALUDPENSION_CONSTANCIA(vFilename As String, vTipodoc As String, xCia As String)
        ' Makes two index rows per matching page from one "CONSTANCIA": one filed under PENSION
        ' and one under SALUD, both keyed by a month-and-year label.
        Dim pdfReader As New PdfReader(vFilename)
        Dim n_hojas As Integer = pdfReader.NumberOfPages
        Dim chunk As String
        Dim vPolizaPension As String = ""
        Dim extension As String
        extension = System.IO.Path.GetExtension(vFilename)
        extension = extension.Replace(".", "").ToUpper

        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")

        Dim Metadata As New Dictionary(Of String, String)
        Metadata = pdfReader.Info

        Try
            For hoja = 1 To n_hojas
                Dim its As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                chunk = PdfTextExtractor.GetTextFromPage(pdfReader, hoja, its)

                InicializaVariables()
                vRamo = "PENSION"

                If chunk.IndexOf("CONSTANCIA") > -1 Then
                    posini = chunk.IndexOf("VIGENCIA:") + 10
                    vLIQ = chunk.Substring(posini, 10).Trim

                    ' CDate parses the 10-character date using the current culture and "MMMM"
                    ' gives the month name in that culture, so the label is its first three
                    ' letters in upper case; for text in dd/mm/yyyy form, characters 6 to 9 give
                    ' the year, making a result of the form "MMM yyyy".
                    vLIQ = CDate(chunk.Substring(posini, 10).Trim).ToString("MMMM").ToUpper.Substring(0, 3)
                    vLIQ = vLIQ & " " & chunk.Substring(posini + 6, 4).Trim

                    ' "N°:" is 3 characters, so +4 also skips the space; the first number ends at
                    ' a space and the second "N°:" is searched from just after it, ending at the
                    ' line feed.
                    posini = chunk.IndexOf("N°:") + 4
                    posfin = chunk.IndexOf(" ", posini)
                    vPolizaPension = chunk.Substring(posini, posfin - posini).Trim
                    posini = chunk.IndexOf("N°:", posini) + 4
                    posfin = chunk.IndexOf(vbLf, posini)
                    vPoliza = chunk.Substring(posini, posfin - posini).Trim
                    ' Both numbers on the page are recorded with the same month label and
                    ' vTipodoc, one with ramo PENSION and one with SALUD.
                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, extension, "PENSION", xCia)
                    LlenaMatriz_IA(vPolizaPension, vLIQ, vTipodoc, vLIQ, vFilename, extension, "SALUD", xCia)
                End If
            Next hoja
            pdfReader.Close()
        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try
    End Sub

    Sub SANITAS_SALUD_CONSTANCIA_MIGRADOC(vFilename As String, vTipodoc As String, xCia As String)
        Dim pdfReader As New PdfReader(vFilename)
        Dim n_hojas As Integer = pdfReader.NumberOfPages
        Dim chunk As String
        Dim vPolizaSalud As String = ""
        Dim extension As String
        extension = System.IO.Path.GetExtension(vFilename)
        extension = extension.Replace(".", "").ToUpper

        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")

        Dim Metadata As New Dictionary(Of String, String)
        Metadata = pdfReader.Info

        Try
            For hoja = 1 To n_hojas
                Dim its As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                chunk = PdfTextExtractor.GetTextFromPage(pdfReader, hoja, its)

                InicializaVariables()
                vRamo = "SALUD"
                If chunk.IndexOf("VIGENCIA: ") > -1 Then
                    ' Here vLIQ keeps the raw 10-character text after the label, with no date
                    ' conversion.
                    posini = PosicionCadena(0, chunk, "VIGENCIA: ")
                    vLIQ = chunk.Substring(posini, 10).Trim

                    ' The policy number runs from the position PosicionCadena returns for "SCTR -
                    ' Salud N°:" up to the line feed; if there is no line feed after it, Substring
                    ' throws.
                    posini = PosicionCadena(0, chunk, "SCTR - Salud N°:")
                    posfin = chunk.IndexOf(vbLf, posini)
                    vPoliza = chunk.Substring(posini, posfin - posini).Trim

                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, extension, vRamo, xCia)
                End If
            Next hoja
            pdfReader.Close()

        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try
    End Sub

    Sub SANITAS_SALUD_CONTRATO(vFilename As String, vTipodoc As String, xCia As String)
        Dim pdfReader As New PdfReader(vFilename)
        Dim n_hojas As Integer = pdfReader.NumberOfPages
        Dim chunk As String
        Dim vPolizaSalud As String = ""
        Dim extension As String
        extension = System.IO.Path.GetExtension(vFilename)
        extension = extension.Replace(".", "").ToUpper

        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")

        Dim Metadata As New Dictionary(Of String, String)
        Metadata = pdfReader.Info

        Try
            For hoja = 1 To n_hojas
                Dim its As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                chunk = PdfTextExtractor.GetTextFromPage(pdfReader, hoja, its)

                InicializaVariables()
                vRamo = "SALUD"

                ' Only the first page is read; the policy number found there also serves as vLIQ.
                If hoja = 1 Then
                    Dim contador As Integer
                    contador = 0
                    ' The label uses an en dash and the "º" sign, and must match the PDF text
                    ' exactly, including the trailing space.
                    vPoliza = KUTICHIY(contador, posfin, chunk, "SCTR – SALUD Nº ", vbLf)
                    vLIQ = vPoliza

                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, extension, vRamo, xCia)
                End If
            Next hoja
            pdfReader.Close()

        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try
    End Sub

    Sub SANITAS_SALUDPENSION_CONSTANCIA_MS2010(vFilename As String, vTipodoc As String, xCia As String)
        Dim pdfReader As New PdfReader(vFilename)
        Dim n_hojas As Integer = pdfReader.NumberOfPages
        Dim chunk As String
        Dim vPolizaPension As String = ""
        Dim extension As String
        extension = System.IO.Path.GetExtension(vFilename)
        extension = extension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")

        Dim Metadata As New Dictionary(Of String, String)
        Metadata = pdfReader.Info

        Try
            For hoja = 1 To n_hojas
                Dim its As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                chunk = PdfTextExtractor.GetTextFromPage(pdfReader, hoja, its)

                InicializaVariables()
                ' vRamo is not set in this routine, so each LlenaMatriz_IA call below passes its
                ' ramo explicitly.
                If chunk.IndexOf("CONSTANCIA") > -1 Then
                    posini = PosicionCadena(0, chunk, "VIGENCIA: ")
                    vLIQ = chunk.Substring(posini, 10).Trim
                    ' Slashes become hyphens, so text like dd/mm/yyyy is stored as dd-mm-yyyy.
                    vLIQ = vLIQ.Replace("/", "-")

                    posini = PosicionCadena(0, chunk, "Pensión N°: ")
                    ' The pension number ends where "AMBOS" begins, not at a line feed, and is
                    ' trimmed.
                    posfin = PosicionCaracter(posini, chunk, "AMBOS")
                    vPolizaPension = chunk.Substring(posini, posfin - posini).Trim

                    posini = PosicionCadena(0, chunk, "Salud N°: ")
                    posfin = chunk.IndexOf(vbLf, posini)
                    ' When the health policy number is the last text on the page there is no line
                    ' feed after it, so the value runs to the end of the text.
                    If posfin = -1 Then posfin = chunk.Length
                    vPoliza = chunk.Substring(posini, posfin - posini).Trim
                    LlenaMatriz_IA(vPolizaPension, vLIQ, vTipodoc, vLIQ, vFilename, extension, "PENSION", xCia)
                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, extension, "SALUD", xCia)
                End If

            Next hoja
            pdfReader.Close()

        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try
    End Sub

    Sub SANITAS_SALUD_CONSTANCIAEXCLUSION(vFilename As String, vTipodoc As String, xCia As String)
        Dim pdfReader As New PdfReader(vFilename)
        Dim n_hojas As Integer = pdfReader.NumberOfPages
        Dim chunk As String
        Dim vPolizaPension As String = ""
        Dim extension As String
        extension = System.IO.Path.GetExtension(vFilename)
        extension = extension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")

        Dim Metadata As New Dictionary(Of String, String)
        Metadata = pdfReader.Info

        Try
            For hoja = 1 To n_hojas
                Dim its As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                chunk = PdfTextExtractor.GetTextFromPage(pdfReader, hoja, its)

                InicializaVariables()
                vRamo = "SALUD"
                If chunk.IndexOf("CONSTANCIA DE EXCLUSIÓN") > -1 Then
                    ' The first 10 characters of the page are treated as the date; CDate throws if
                    ' they are not one, and then the Catch closes the reader and rethrows.
                    vLIQ = chunk.Substring(0, 10).Trim
                    vLIQ = CDate(vLIQ).ToString("MMMM").ToUpper.Substring(0, 3)
                    vLIQ = vLIQ & " " & chunk.Substring(6, 4).Trim

                    ' "Nº" is 2 characters, so +3 skips the following space; the policy number
                    ' runs to the line feed.
                    posini = chunk.IndexOf("Nº") + 3
                    posfin = chunk.IndexOf(vbLf, posini)
                    vPoliza = chunk.Substring(posini, posfin - posini).Trim

                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, extension, vRamo, xCia)
                End If
            Next hoja
            pdfReader.Close()


        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try

    End Sub

    Sub SANITAS_SALUD_CONSTANCIAEXCLUSION_MIGRADOC(vFilename As String, vTipodoc As String, xCia As String)
        Dim pdfReader As New PdfReader(vFilename)
        Dim n_hojas As Integer = pdfReader.NumberOfPages
        Dim chunk As String
        Dim vPolizaPension As String = ""
        Dim extension As String
        extension = System.IO.Path.GetExtension(vFilename)
        extension = extension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")

        Dim Metadata As New Dictionary(Of String, String)
        Metadata = pdfReader.Info

        Try
            For hoja = 1 To n_hojas
                Dim its As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                chunk = PdfTextExtractor.GetTextFromPage(pdfReader, hoja, its)

                InicializaVariables()
                vRamo = "SALUD"
                If chunk.IndexOf("CONSTANCIA DE EXCLUSIÓN") > -1 Then
                    Dim contador As Integer
                    contador = 0
                    ' The label includes a space before the colon and a trailing space, so the
                    ' issue date starts right after it; its slashes are replaced with hyphens
                    ' below.
                    vLIQ = KUTICHIY(contador, posfin, chunk, "Fecha de Emisión : ", vbLf)
                    vLIQ = vLIQ.Replace("/", "-")

                    contador = 0
                    vPoliza = KUTICHIY(contador, posfin, chunk, "SALUD Nº ", vbLf)

                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, extension, vRamo, xCia)
                End If
            Next hoja
            pdfReader.Close()


        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try

    End Sub

    Sub SANITAS_EPS_RENOVACION(vFilename As String, vTipodoc As String, xCia As String)
        Dim pdfReader As New PdfReader(vFilename)
        Dim n_hojas As Integer = pdfReader.NumberOfPages
        Dim chunk As String
        Dim extension As String
        extension = System.IO.Path.GetExtension(vFilename)
        extension = extension.Replace(".", "").ToUpper

        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")

        Dim Metadata As New Dictionary(Of String, String)
        Metadata = pdfReader.Info
        Try
            For hoja = 1 To n_hojas
                Dim its As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                chunk = PdfTextExtractor.GetTextFromPage(pdfReader, hoja, its)

                InicializaVariables()
                vRamo = "EPS"

                ' Invoice pages and sales-receipt pages are read by two separate If blocks, so a
                ' page containing both markers produces two pairs of rows.
                If chunk.IndexOf("FACTURA ELECTRÓNICA") > -1 Then
                    ' Any currency other than "Moneda: SOLES" is stored as "DOL".
                    vMoneda = IIf(chunk.IndexOf("Moneda: SOLES") > -1, "SOL", "DOL")

                    ' The client is the whole line after the one holding "Fecha de Emisión:".
                    posini = chunk.IndexOf("Fecha de Emisión:")
                    posini = chunk.IndexOf(vbLf, posini) + 1
                    posfin = chunk.IndexOf(vbLf, posini)
                    vCliente = chunk.Substring(posini, posfin - posini).Trim
                    posini = chunk.IndexOf("Contrato:")
                    posini = chunk.IndexOf(vbLf, posini) + 1
                    ' Both dates sit on the line after "Contrato:": the start date is its first 10
                    ' characters and the end date begins 12 characters in, after a 2-character
                    ' separator.
                    vFecIni = chunk.Substring(posini, 10).Trim
                    posini = posini + 12
                    vFecFin = chunk.Substring(posini, 10).Trim
                    posini = chunk.IndexOf("Información Adicional:")
                    posini = chunk.IndexOf(vbLf, posini) + 1
                    posfin = chunk.IndexOf(vbLf, posini)
                    vPoliza = chunk.Substring(posini, posfin - posini).Trim

                    posini = chunk.IndexOf("FACTURA ELECTRÓNICA")
                    ' The +5 steps past the line feed and then 4 more characters, so the first 4
                    ' characters of the next line are dropped before the receipt number.
                    posini = chunk.IndexOf(vbLf, posini) + 5
                    posfin = chunk.IndexOf(vbLf, posini)
                    vLIQ = chunk.Substring(posini, posfin - posini).Trim
                    posini = chunk.IndexOf("IGV")
                    posini = chunk.IndexOf(vbLf, posini) + 1
                    posini = chunk.IndexOf(vbLf, posini) + 1
                    ' Three line feeds are skipped after the line holding "IGV", and the premium
                    ' is the first space-delimited word of that third line.
                    posini = chunk.IndexOf(vbLf, posini) + 1
                    posfin = chunk.IndexOf(" ", posini)
                    vPrima = chunk.Substring(posini, posfin - posini).Trim

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extension, vRamo, xCia)
                End If

                ' The sales receipt uses the same client, date, policy and premium layout, but its
                ' receipt number is the whole line after "Vigencia:".
                If chunk.IndexOf("BOLETA DE VENTA") > -1 Then
                    vMoneda = IIf(chunk.IndexOf("Moneda: SOLES") > -1, "SOL", "DOL")

                    posini = chunk.IndexOf("Fecha de Emisión:")
                    posini = chunk.IndexOf(vbLf, posini) + 1
                    posfin = chunk.IndexOf(vbLf, posini)
                    vCliente = chunk.Substring(posini, posfin - posini).Trim
                    posini = chunk.IndexOf("Contrato:")
                    posini = chunk.IndexOf(vbLf, posini) + 1
                    vFecIni = chunk.Substring(posini, 10).Trim
                    posini = posini + 12
                    vFecFin = chunk.Substring(posini, 10).Trim
                    posini = chunk.IndexOf("Información Adicional:")
                    posini = chunk.IndexOf(vbLf, posini) + 1
                    posfin = chunk.IndexOf(vbLf, posini)
                    vPoliza = chunk.Substring(posini, posfin - posini).Trim

                    posini = chunk.IndexOf("Vigencia:")
                    posini = chunk.IndexOf(vbLf, posini) + 1
                    posfin = chunk.IndexOf(vbLf, posini)
                    vLIQ = chunk.Substring(posini, posfin - posini).Trim

                    posini = chunk.IndexOf("IGV")
                    posini = chunk.IndexOf(vbLf, posini) + 1
                    posini = chunk.IndexOf(vbLf, posini) + 1
                    posini = chunk.IndexOf(vbLf, posini) + 1
                    posfin = chunk.IndexOf(" ", posini)
                    vPrima = chunk.Substring(posini, posfin - posini).Trim

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    ' Both layouts store "NO" in the eighth argument and file the index row as
                    ' "LIQ" under ramo EPS.
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extension, vRamo, xCia)
                End If
            Next hoja
            ' Closing here, after every page, releases the file on the normal path; the Catch
            ' handles the failure path.
            pdfReader.Close()

        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try
    End Sub

End Module
