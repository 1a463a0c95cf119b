' Reads insurer PDF documents for SCTR health and pension policies and turns each one into rows of
' the module's index and billing matrices. Every public Sub opens the file with iTextSharp and
' pulls the plain text of each page. It finds a marker phrase, then cuts each field out of the
' text by label position, a fixed offset and the next line feed or space. The values go into
' module-level variables shared with the rest of the module, such as posini, posfin, vPoliza, vLIQ
' and vRamo. On each page InicializaVariables runs first, then vRamo is set, then the fields are
' parsed, and finally they are handed to LlenaMatriz_IA and, for billing documents,
' LlenaMatriz_SP.
Imports CapaNegocio
Imports System.IO
Imports System.Text.RegularExpressions
Imports iTextSharp.text.pdf
Imports iTextSharp.text.pdf.parser
Partial Module CiaRamoTipo

    ''' <summary>
    ''' Registers a health constancia: it reads the contract number and the coverage month from the
    ''' first page and adds one index row with vRamo set to SALUD.
    ''' </summary>
    Public Sub POSITIVA_SCTR_SALUD_CONSTANCIA(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim oReader As New PdfReader(vFilename)
        Dim paginas As Integer = oReader.NumberOfPages
        Dim currentText As String
        ' Holds the extension without the dot, in upper case, so "file.pdf" gives "PDF"; a path
        ' with no extension gives an empty string.
        Dim vExt As String = Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper
        ' Stored in module state as "SI" when the PDF has more than one page and "NO" otherwise,
        ' for later use outside this Sub.
        vVariasPaginas = IIf(oReader.NumberOfPages > 1, "SI", "NO")
        Dim infoReader As Dictionary(Of String, String)
        infoReader = oReader.Info
        Try
            For paginaActual As Integer = 1 To paginas
                ' A new strategy is built for each page so that text from one page is not carried
                ' into the next extraction.
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                currentText = PdfTextExtractor.GetTextFromPage(oReader, paginaActual, strategy)
                InicializaVariables()
                vRamo = "SALUD"
                ' Only page 1 is parsed; on page 2 the loop exits, but only after
                ' InicializaVariables and the vRamo assignment have already run for that page.
                If paginaActual > 1 Then Exit For
                If currentText.IndexOf("CONSTANCIA") > -1 Then
                    vRamo = "SALUD"
                    ' vRamo was just set to SALUD, so the number is read after "Contrato" plus one
                    ' separator character (8 + 1 = 9); if the label is missing, IndexOf gives -1
                    ' and reading starts at position 8 of the page.
                    If vRamo = "PENSION" Then posini = currentText.IndexOf("Póliza") + 7 Else posini = currentText.IndexOf("Contrato") + 9
                    ' The number runs to the next line feed; if there is none, posfin is -1,
                    ' Substring throws, and the Catch closes the reader and rethrows.
                    posfin = currentText.IndexOf(vbLf, posini)
                    vPoliza = currentText.Substring(posini, posfin - posini).Trim

                    ' Skips the 9-character "VIGENCIA:" label plus one space, so the next 10
                    ' characters are expected to be a date in dd/mm/yyyy form.
                    posini = currentText.IndexOf("VIGENCIA:") + 10
                    vLIQ = currentText.Substring(posini, 10).Trim
                    ' CDate parses the date with the current culture, and the month name is
                    ' uppercased and cut to 3 letters; text that is not a date throws here.
                    vLIQ = CDate(currentText.Substring(posini, 10).Trim).ToString("MMMM").ToUpper.Substring(0, 3)
                    ' The year is the 4 characters at offset 6 of the date, so dd/mm/yyyy gives
                    ' "yyyy" and vLIQ becomes something like "MAR yyyy".
                    vLIQ = vLIQ & " " & currentText.Substring(posini + 6, 4).Trim

                    ' vLIQ is passed in both liquidation positions, and the caller's vTipodoc is
                    ' used as the document type.
                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExt, vRamo, xCia)
                End If
            Next
            ' The reader is closed on both the success and the failure path, and Throw rethrows
            ' the original exception with its stack intact.
            oReader.Close()
        Catch ex As Exception
            oReader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Handles a constancia that lists two numbers on page 1 and writes one index row for each: two
    ''' rows per matching document.
    ''' </summary>
    Public Sub POSITIVA_SCTR_SALUDPENSION_CONSTANCIA(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim oReader As New PdfReader(vFilename)
        Dim paginas As Integer = oReader.NumberOfPages
        Dim currentText As String
        Dim vPolizaPENSION As String = ""
        Dim vExt As String = Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper
        vVariasPaginas = IIf(oReader.NumberOfPages > 1, "SI", "NO")
        Dim infoReader As Dictionary(Of String, String)
        infoReader = oReader.Info
        Try
            For paginaActual As Integer = 1 To paginas
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                currentText = PdfTextExtractor.GetTextFromPage(oReader, paginaActual, strategy)
                InicializaVariables()
                If paginaActual > 1 Then Exit For
                If currentText.IndexOf("CONSTANCIA") > -1 Then


                    ' Reads from the 6-character "Póliza" label plus one separator up to the next
                    ' space, so only the first word after the label is kept.
                    posini = currentText.IndexOf("Póliza") + 7
                    posfin = currentText.IndexOf(" ", posini)
                    vPoliza = currentText.Substring(posini, posfin - posini).Trim

                    ' This second number runs to the end of its line, unlike the first one, which
                    ' stops at a space.
                    posini = currentText.IndexOf("Contrato") + 9
                    posfin = currentText.IndexOf(vbLf, posini)
                    vPolizaPENSION = currentText.Substring(posini, posfin - posini).Trim

                    posini = currentText.IndexOf("VIGENCIA:") + 10
                    vLIQ = currentText.Substring(posini, 10).Trim
                    vLIQ = CDate(currentText.Substring(posini, 10).Trim).ToString("MMMM").ToUpper.Substring(0, 3)
                    vLIQ = vLIQ & " " & currentText.Substring(posini + 6, 4).Trim

                    ' The number found after "Póliza" is registered under PENSION, and the one
                    ' found after "Contrato" under SALUD, with the same vLIQ for both.
                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExt, "PENSION", xCia)
                    LlenaMatriz_IA(vPolizaPENSION, vLIQ, vTipodoc, vLIQ, vFilename, vExt, "SALUD", xCia)
                End If
            Next
            oReader.Close()
        Catch ex As Exception
            oReader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Parses collection notices on every page that carries either marker, so a multi-page file can
    ''' add several billing and index rows.
    ''' </summary>
    Public Sub PROTECTA_SCTR_PENSION_RENOVACION(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim oReader As New PdfReader(vFilename)
        Dim paginas As Integer = oReader.NumberOfPages
        Dim currentText As String
        Dim vExt As String = Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper
        vVariasPaginas = IIf(oReader.NumberOfPages > 1, "SI", "NO")
        Dim infoReader As Dictionary(Of String, String)
        infoReader = oReader.Info
        Try
            For paginaActual As Integer = 1 To paginas
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                currentText = PdfTextExtractor.GetTextFromPage(oReader, paginaActual, strategy)
                InicializaVariables()
                vRamo = "PENSION"
                ' Or evaluates both searches; a page matches if either phrase appears anywhere in
                ' its text.
                If currentText.IndexOf("AVISO DE COBRANZA") > -1 Or currentText.IndexOf("CUOTA DE CREDITO") > -1 Then

                    vMoneda = "SOL"

                    ' The client name is the rest of the line after the 8-character "Usuario:"
                    ' label, trimmed of surrounding spaces.
                    posini = currentText.IndexOf("Usuario:") + 8
                    posfin = currentText.IndexOf(vbLf, posini)
                    vCliente = currentText.Substring(posini, posfin - posini).Trim

                    ' The start date is the 10 characters after "Vigencia: Desde" and one space
                    ' (15 + 1 = 16).
                    posini = currentText.IndexOf("Vigencia: Desde") + 16
                    vFecIni = currentText.Substring(posini, 10).Trim
                    ' "hasta" is searched from the start date onward, so an earlier "hasta" on the
                    ' page is not matched; the end date is the 10 characters after it and one
                    ' space.
                    posini = currentText.IndexOf("hasta", posini) + 6
                    vFecFin = currentText.Substring(posini, 10).Trim
                    vFecFinXX = currentText.Substring(posini, 10).Trim

                    ' Reads after "Contrato:" and one space (9 + 1 = 10) up to the next space.
                    posini = currentText.IndexOf("Contrato:") + 10
                    posfin = currentText.IndexOf(" ", posini)
                    vPoliza = currentText.Substring(posini, posfin - posini).Trim


                    ' vRamo is set to PENSION at the top of the loop, so the liquidation number
                    ' comes from the "AC-SCTR-" suffix and the premium from the rest of the "PRIMA
                    ' TOTAL" line.
                    Select Case vRamo
                        Case "PENSION"
                            posini = currentText.IndexOf("AC-SCTR-") + 8
                            posfin = currentText.IndexOf(vbLf, posini)
                            vLIQ = currentText.Substring(posini, posfin - posini).Trim

                            posini = currentText.IndexOf("PRIMA TOTAL") + 12
                            posfin = currentText.IndexOf(vbLf, posini)
                            vPrima = currentText.Substring(posini, posfin - posini).Trim

                        Case "SALUD"
                            posini = currentText.IndexOf("PF-SCTR-") + 8
                            posfin = currentText.IndexOf(vbLf, posini)
                            vLIQ = currentText.Substring(posini, posfin - posini).Trim

                            posini = currentText.IndexOf(vFecFinXX) + 10
                            posini = currentText.IndexOf(vFecFinXX, posini) + 11
                            posfin = currentText.IndexOf(vbLf, posini)
                            vPrima = currentText.Substring(posini, posfin - posini).Trim

                    End Select
                    ' Dates that IsDate rejects are replaced by the fixed default date used
                    ' throughout this module, so LlenaMatriz_SP always receives parseable dates.
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    ' vPrimaTOTAL is not assigned in this Sub, so it passes whatever value the
                    ' module variable holds after InicializaVariables.
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, _
                                    vLIQ, vMoneda, "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, _
                                    "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    ' The billing row is mirrored as an index row typed "LIQ" rather than the
                    ' caller's vTipodoc.
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExt, vRamo, xCia)

                End If
            Next
            oReader.Close()
        Catch ex As Exception
            oReader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Parses credit notes on any page containing "NOTA DE CRÉDITO" and writes one billing row and
    ''' one index row per such page.
    ''' </summary>
    Public Sub PROTECTA_SCTR_PENSION_EXCLUSION(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim oReader As New PdfReader(vFilename)
        Dim paginas As Integer = oReader.NumberOfPages
        Dim currentText As String
        Dim vExt As String = Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper
        vVariasPaginas = IIf(oReader.NumberOfPages > 1, "SI", "NO")
        Dim infoReader As Dictionary(Of String, String)
        infoReader = oReader.Info
        Try
            For paginaActual As Integer = 1 To paginas
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                currentText = PdfTextExtractor.GetTextFromPage(oReader, paginaActual, strategy)
                InicializaVariables()
                vRamo = "PENSION"
                If currentText.IndexOf("NOTA DE CRÉDITO") > -1 Then

                    ' The liquidation number is the whole line that follows the line containing
                    ' "RUC:".
                    posini = currentText.IndexOf("RUC:")
                    posini = currentText.IndexOf(vbLf, posini) + 1
                    posfin = currentText.IndexOf(vbLf, posini)
                    vLIQ = currentText.Substring(posini, posfin - posini).Trim

                    ' Dates here are 8 characters, dd/mm/yy, starting after "Vigencia Del" and one
                    ' space (12 + 1 = 13).
                    posini = currentText.IndexOf("Vigencia Del") + 13
                    vFecIni = currentText.Substring(posini, 8).Trim
                    ' Inserts "20" before the two-digit year, so dd/mm/yy becomes dd/mm/20yy.
                    vFecIni = Left(vFecIni, 6) & "20" & Right(vFecIni, 2)
                    ' The end date is assumed to start 12 characters after the start date: 8 date
                    ' characters plus a 4-character gap.
                    posini = posini + 12
                    vFecFin = currentText.Substring(posini, 8).Trim
                    vFecFin = Left(vFecFin, 6) & "20" & Right(vFecFin, 2)

                    ' The label is tried first with non-breaking spaces (U+00A0) around the dash,
                    ' then as "SCTR - Pensiones" with plain spaces; the policy is the first word
                    ' of the following line.
                    If currentText.IndexOf("SCTR" & ChrW(&HA0) & "-" & ChrW(&HA0) & "Pensión") > -1 Then posini = currentText.IndexOf("SCTR" & ChrW(&HA0) & "-" & ChrW(&HA0) & "Pensión") Else posini = currentText.IndexOf("SCTR - Pensiones")
                    posini = currentText.IndexOf(vbLf, posini) + 1
                    posfin = currentText.IndexOf(" ", posini)
                    vPoliza = currentText.Substring(posini, posfin - posini).Trim

                    ' Any "S/" anywhere on the page makes the currency SOL; otherwise it is DOL.
                    vMoneda = IIf(currentText.IndexOf("S/") > -1, "SOL", "DOL")

                    posini = currentText.IndexOf("Cliente") + 7
                    posfin = currentText.IndexOf(vbLf, posini)
                    vCliente = currentText.Substring(posini, posfin - posini).Trim

                    ' The amounts are on the line right after the first "SUNAT".
                    posini = currentText.IndexOf("SUNAT")
                    posini = currentText.IndexOf(vbLf, posini) + 1
                    posfin = currentText.IndexOf(vbLf, posini)
                    ' Splits on single spaces, so a line like "X 100.00 118.00" gives a premium of
                    ' 100.00 and a total of 118.00; double spaces create empty items and shift the
                    ' indexes, and fewer than three items throws.
                    Dim vImportes() As String = Regex.Split(currentText.Substring(posini, posfin - posini).Trim, " ")
                    vPrima = vImportes(1)
                    vPrimaTOTAL = vImportes(2)

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, _
                                    vLIQ, vMoneda, "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, _
                                    "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExt, vRamo, xCia)

                End If
            Next
            oReader.Close()
        Catch ex As Exception
            oReader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Parses inclusion collection notices; each page containing "AVISO DE COBRANZA" produces one
    ''' billing row and one index row.
    ''' </summary>
    Public Sub PROTECTA_SCTR_PENSION_INCLUSION(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim oReader As New PdfReader(vFilename)
        Dim paginas As Integer = oReader.NumberOfPages
        Dim currentText As String
        Dim vExt As String = Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper
        vVariasPaginas = IIf(oReader.NumberOfPages > 1, "SI", "NO")
        Dim infoReader As Dictionary(Of String, String)
        infoReader = oReader.Info
        Try
            For paginaActual As Integer = 1 To paginas
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                currentText = PdfTextExtractor.GetTextFromPage(oReader, paginaActual, strategy)
                InicializaVariables()
                vRamo = "PENSION"
                If currentText.IndexOf("AVISO DE COBRANZA") > -1 Then

                    posini = currentText.IndexOf("AC-SCTR-") + 8
                    posfin = currentText.IndexOf(vbLf, posini)
                    vLIQ = currentText.Substring(posini, posfin - posini).Trim

                    ' The label includes its trailing space, so it is 16 characters and no extra
                    ' offset is added.
                    posini = currentText.IndexOf("Vigencia: Desde ") + 16
                    vFecIni = currentText.Substring(posini, 10).Trim
                    ' The end date is read 17 characters after the start date: 10 date characters
                    ' plus a 7-character gap between them.
                    posini = posini + 17
                    vFecFin = currentText.Substring(posini, 10).Trim

                    posini = currentText.IndexOf("Contrato: ") + 10
                    posfin = currentText.IndexOf(" ", posini)
                    vPoliza = currentText.Substring(posini, posfin - posini).Trim

                    vMoneda = "SOL"

                    posini = currentText.IndexOf("Usuario: ") + 9
                    posfin = currentText.IndexOf(vbLf, posini)
                    vCliente = currentText.Substring(posini, posfin - posini).Trim

                    ' vPos starts at 0 for the KUTICHIY call; posfin is passed along with the page
                    ' text, the start label and the end delimiter.
                    Dim vPos As Integer = 0
                    ' vPrimaTOTAL is left unassigned here, just as in the renewal parser.
                    vPrima = KUTICHIY(vPos, posfin, currentText, "PRIMA TOTAL ", vbLf)

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, _
                                    vLIQ, vMoneda, "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, _
                                    "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExt, vRamo, xCia)

                End If
            Next
            oReader.Close()
        Catch ex As Exception
            oReader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Indexes a complementary policy: page 1 only, keyed by the number after "Póliza No. " and by
    ''' a "POLIZA "-prefixed value.
    ''' </summary>
    Public Sub PROTECTA_SCTR_PENSION_POLIZA(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim oReader As New PdfReader(vFilename)
        Dim paginas As Integer = oReader.NumberOfPages
        Dim currentText As String
        Dim vExt As String = Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper
        vVariasPaginas = IIf(oReader.NumberOfPages > 1, "SI", "NO")
        Dim infoReader As Dictionary(Of String, String)
        infoReader = oReader.Info
        Try
            For paginaActual As Integer = 1 To paginas
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                currentText = PdfTextExtractor.GetTextFromPage(oReader, paginaActual, strategy)
                InicializaVariables()
                vRamo = "PENSION"
                If paginaActual > 1 Then Exit For
                If currentText.IndexOf("PÓLIZA DE SEGURO COMPLEMENTARIO") > -1 Then
                    vRamo = "PENSION"
                    posini = currentText.IndexOf("Póliza No. ") + 11
                    posfin = currentText.IndexOf(vbLf, posini)
                    vPoliza = currentText.Substring(posini, posfin - posini).Trim

                    ' Skips 10 characters past the start of "Fecha:", which is 4 more than the
                    ' 6-character label, then takes the rest of the line.
                    posini = currentText.IndexOf("Fecha:") + 10
                    posfin = currentText.IndexOf(vbLf, posini)
                    vLIQ = currentText.Substring(posini, posfin - posini).Trim
                    vLIQ = "POLIZA " & vLIQ

                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExt, vRamo, xCia)
                End If
            Next
            oReader.Close()
        Catch ex As Exception
            oReader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Writes one PENSION index row from page 1 and, when a health number is found, a second SALUD
    ''' row; later pages do nothing, but the loop still visits them.
    ''' </summary>
    Public Sub PROTECTA_SCTR_PENSION_CONSTANCIA(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim oReader As New PdfReader(vFilename)
        Dim paginas As Integer = oReader.NumberOfPages
        Dim currentText As String
        Dim vExt As String = Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper
        vVariasPaginas = IIf(oReader.NumberOfPages > 1, "SI", "NO")
        Dim infoReader As Dictionary(Of String, String)
        infoReader = oReader.Info
        Try
            For paginaActual As Integer = 1 To paginas
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                currentText = PdfTextExtractor.GetTextFromPage(oReader, paginaActual, strategy)
                InicializaVariables()
                vRamo = "PENSION"
                If paginaActual = 1 Then
                    vRamo = "PENSION"
                    Dim vPos As Integer = 0
                    ' The pension number is read from "Pensión N°: " to the end of the line.
                    vPoliza = KUTICHIY(vPos, posfin, currentText, "Pensión N°: ", vbLf)
                    vPos = 0
                    ' vPos is reset to 0 before each KUTICHIY call, so each search starts from the
                    ' same position; the coverage value is cut at the next space.
                    vLIQ = KUTICHIY(vPos, posfin, currentText, "VIGENCIA: ", " ")
                    ' Removing the slashes turns a dd/mm/yyyy coverage date into ddmmyyyy for the
                    ' liquidation key.
                    vLIQ = vLIQ.Replace("/", "")
                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExt, vRamo, xCia)

                    vRamo = "SALUD"
                    vPos = 0
                    vPoliza = KUTICHIY(vPos, posfin, currentText, "Salud N°: ", " ")
                    ' A result of "ERR" skips the SALUD row; otherwise the health number serves as
                    ' both the policy and the liquidation key.
                    If vPoliza <> "ERR" Then
                        vLIQ = vPoliza
                        LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExt, vRamo, xCia)
                    End If
                End If
            Next
            oReader.Close()
        Catch ex As Exception
            oReader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Indexes a contract from page 1 only, using the number after "Póliza No. " as both the policy
    ''' and the liquidation key.
    ''' </summary>
    Public Sub PROTECTA_SCTR_PENSION_CONTRATO(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim oReader As New PdfReader(vFilename)
        Dim paginas As Integer = oReader.NumberOfPages
        Dim currentText As String
        Dim vExt As String = Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper
        vVariasPaginas = IIf(oReader.NumberOfPages > 1, "SI", "NO")
        Dim infoReader As Dictionary(Of String, String)
        infoReader = oReader.Info
        Try
            For paginaActual As Integer = 1 To paginas
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                currentText = PdfTextExtractor.GetTextFromPage(oReader, paginaActual, strategy)
                InicializaVariables()
                vRamo = "PENSION"
                If paginaActual = 1 Then
                    vRamo = "PENSION"
                    Dim vPos As Integer = 0
                    vPoliza = KUTICHIY(vPos, posfin, currentText, "Póliza No. ", vbLf)
                    vLIQ = vPoliza
                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExt, vRamo, xCia)
                End If
            Next
            oReader.Close()
        Catch ex As Exception
            oReader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Parses health proformas on every page that contains either marker, adding a billing row and
    ''' an index row for each one.
    ''' </summary>
    Public Sub SANITAS_SCTR_SALUD_RENOVACION(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim oReader As New PdfReader(vFilename)
        Dim paginas As Integer = oReader.NumberOfPages
        Dim currentText As String
        Dim vExt As String = Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper
        vVariasPaginas = IIf(oReader.NumberOfPages > 1, "SI", "NO")
        Dim infoReader As Dictionary(Of String, String)
        infoReader = oReader.Info
        Try
            For paginaActual As Integer = 1 To paginas
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                currentText = PdfTextExtractor.GetTextFromPage(oReader, paginaActual, strategy)
                InicializaVariables()
                vRamo = "SALUD"
                ' The markers differ from the Protecta renewal parser only in "PROFORMA"; the
                ' field layout that follows is the same.
                If currentText.IndexOf("PROFORMA") > -1 Or currentText.IndexOf("CUOTA DE CREDITO") > -1 Then

                    vMoneda = "SOL"

                    posini = currentText.IndexOf("Usuario:") + 8
                    posfin = currentText.IndexOf(vbLf, posini)
                    vCliente = currentText.Substring(posini, posfin - posini).Trim

                    posini = currentText.IndexOf("Vigencia: Desde") + 16
                    vFecIni = currentText.Substring(posini, 10).Trim
                    posini = currentText.IndexOf("hasta", posini) + 6
                    vFecFin = currentText.Substring(posini, 10).Trim
                    vFecFinXX = currentText.Substring(posini, 10).Trim

                    posini = currentText.IndexOf("Contrato:") + 10
                    posfin = currentText.IndexOf(" ", posini)
                    vPoliza = currentText.Substring(posini, posfin - posini).Trim


                    ' vRamo is SALUD here, so the liquidation number comes from the "PF-SCTR-"
                    ' suffix.
                    Select Case vRamo
                        Case "PENSION"
                            posini = currentText.IndexOf("AC-SCTR-") + 8
                            posfin = currentText.IndexOf(vbLf, posini)
                            vLIQ = currentText.Substring(posini, posfin - posini).Trim

                            posini = currentText.IndexOf("PRIMA TOTAL") + 12
                            posfin = currentText.IndexOf(vbLf, posini)
                            vPrima = currentText.Substring(posini, posfin - posini).Trim

                        Case "SALUD"
                            posini = currentText.IndexOf("PF-SCTR-") + 8
                            posfin = currentText.IndexOf(vbLf, posini)
                            vLIQ = currentText.Substring(posini, posfin - posini).Trim

                            ' Finds the first occurrence of the end-date text, skips its 10
                            ' characters, then finds the second occurrence and takes the text
                            ' after it and one separator (10 + 1 = 11) up to the line feed.
                            posini = currentText.IndexOf(vFecFinXX) + 10
                            posini = currentText.IndexOf(vFecFinXX, posini) + 11
                            posfin = currentText.IndexOf(vbLf, posini)
                            vPrima = currentText.Substring(posini, posfin - posini).Trim
                            ' When that text is not numeric, the premium is taken instead from the
                            ' "Cuota 1 de 1 " label up to the end of the line.
                            If Not IsNumeric(vPrima) Then
                                Dim vPos As Integer = 0
                                vPrima = KUTICHIY(vPos, posfin, currentText, "Cuota 1 de 1 ", vbLf)
                            End If

                    End Select
                    ' Uses the same fallback to the module's default date as the other billing
                    ' parsers.
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, _
                                    vLIQ, vMoneda, "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, _
                                    "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    ' As in the other billing parsers, the index row is typed "LIQ" and keyed by
                    ' the proforma number.
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExt, vRamo, xCia)

                End If
            Next
            oReader.Close()
        Catch ex As Exception
            oReader.Close()
            Throw
        End Try
    End Sub
End Module
