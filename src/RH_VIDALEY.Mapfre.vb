' Turns MAPFRE VIDA LEY PDF documents into records: each Sub opens the file with iTextSharp,
' extracts each page's plain text and cuts values out of it by finding fixed labels, spaces and
' line feeds. The values go into module-level variables such as vPoliza, vLIQ, vFecIni and vPrima,
' and InicializaVariables is called before each page is parsed. The renewal and exclusion readers
' send the values to both LlenaMatriz_SP and LlenaMatriz_IA, while the certificate, constancia and
' policy readers send them only to LlenaMatriz_IA. The Subs differ in which pages they read: all
' pages, only the first, only the last, or pages up to the first match. Every Sub closes the
' reader on both the normal path and the error path, and rethrows any error.
Imports System.IO
Imports iTextSharp.text.pdf
Imports iTextSharp.text.pdf.parser
Imports System.Text.RegularExpressions

Partial Module RH_VIDALEY

    ''' <summary>
    ''' Handles renewal documents. Every page holding "CONDICIONES PARTICULARES" yields one record,
    ''' so a file with several pages can add several records. The fields are read in a fixed order
    ''' because each search starts from the position the previous one left.
    ''' </summary>
    Sub MAPFRE_VIDALEY_RENOVACION(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim pdfReader As PdfReader = New PdfReader(vFilename)
        Dim page As Integer = pdfReader.NumberOfPages, pageContent As String
        Dim vExtension As String = Path.GetExtension(vFilename) : vExtension = vExtension.Replace(".", "").ToUpper()

        ' "SI" for more than one page, otherwise "NO". It is set once per file, before the page
        ' loop.
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")

        Dim pdfDictionary As Dictionary(Of String, String) = New Dictionary(Of String, String)
        pdfDictionary = pdfReader.Info
        Try
            For i As Integer = 1 To page
                Dim its As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                pageContent = PdfTextExtractor.GetTextFromPage(pdfReader, i, its)
                ' Called on each page before that page's fields are filled, which is why vRamo and
                ' vMoneda are assigned after it.
                InicializaVariables()
                vRamo = "VIDA LEY"
                If pageContent.IndexOf("CONDICIONES PARTICULARES") > -1 Then
                    vMoneda = "SOL"

                    ' Starts one past the position PosicionCadena returns. The loop then skips
                    ' each ':' found there two characters at a time, the colon plus the character
                    ' after it. The policy number is then the run of text up to the next space.
                    posini = PosicionCadena(0, pageContent, "Tasa Prima Resultante") + 1
                    vCaracter = pageContent.Substring(posini, 1).Trim
                    Do While vCaracter = ":"
                        posini = posini + 2
                        vCaracter = pageContent.Substring(posini, 1).Trim
                    Loop
                    posfin = pageContent.IndexOf(" ", posini)
                    vPoliza = pageContent.Substring(posini, posfin - posini).Trim

                    ' vLIQ is the rest of the line after the space that ended the policy number,
                    ' and vCliente is the whole of the following line.
                    posini = pageContent.IndexOf(" ", posini) + 1
                    posfin = pageContent.IndexOf(vbLf, posini)
                    vLIQ = pageContent.Substring(posini, posfin - posini).Trim

                    posini = pageContent.IndexOf(vbLf, posini) + 1
                    posfin = pageContent.IndexOf(vbLf, posini)
                    vCliente = pageContent.Substring(posini, posfin - posini).Trim

                    ' Dates are anchored on the first '/' on the page, and parsing starts at the
                    ' line after the one holding it. That line must begin with two dd/mm/yyyy
                    ' values: the first is read as 10 characters at offset 0 and the second as 10
                    ' characters at offset 11, one separator later. Any value that fails IsDate
                    ' becomes the placeholder date.
                    posini = pageContent.IndexOf("/")
                    posini = pageContent.IndexOf(vbLf, posini) + 1
                    vFecIni = pageContent.Substring(posini, 10).Trim
                    vFecIni = IIf(IsDate(vFecIni) = True, vFecIni, "01/01/1900")
                    posini = posini + 11
                    vFecFin = pageContent.Substring(posini, 10).Trim
                    vFecFin = IIf(IsDate(vFecFin) = True, vFecFin, "01/01/1900")

                    ' posfin still points at the line feed that ends the client line. If
                    ' KUTICHIY's result is not numeric, fDevuelveLinea on "Recibo como contratante
                    ' " supplies the premium instead.
                    vPrima = KUTICHIY(0, posfin, pageContent, "MAPFRE SOLES", vbLf)
                    If Not IsNumeric(vPrima) Then vPrima = fDevuelveLinea(pageContent, "Recibo como contratante ", 0, 1)

                    ' vPrimaTOTAL is not assigned in this Sub, so it is passed as it stands after
                    ' InicializaVariables.
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    ' The third argument is the fixed text "LIQ" rather than vTipodoc, and vLIQ
                    ' fills both the second and fourth arguments.
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExtension, vRamo, xCia)
                End If
            Next
            pdfReader.Close()
        Catch x As Exception
            ' Any exception ends the rest of the file and is passed on to the caller once the
            ' reader is closed. This includes Substring on a label or line break that was not
            ' found. Records already added for earlier pages stay.
            pdfReader.Close()
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Crystal exclusion layout. It is parsed like the renewal reader, but the label offset, the
    ''' date anchor and the premium sources differ, and the eighth argument to LlenaMatriz_SP is
    ''' "SI" instead of "NO".
    ''' </summary>
    Sub MAPFRE_VIDALEY_EXCLUSION_Crystal(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim pdfReader As PdfReader = New PdfReader(vFilename)
        Dim page As Integer = pdfReader.NumberOfPages, pageContent As String
        Dim vExtension As String = Path.GetExtension(vFilename) : vExtension = vExtension.Replace(".", "").ToUpper()

        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")

        Dim pdfDictionary As Dictionary(Of String, String) = New Dictionary(Of String, String)
        pdfDictionary = pdfReader.Info
        Try
            For i As Integer = 1 To page
                Dim its As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                pageContent = PdfTextExtractor.GetTextFromPage(pdfReader, i, its)
                InicializaVariables()
                vRamo = "VIDA LEY"
                If pageContent.IndexOf("CONDICIONES PARTICULARES") > -1 Then
                    vMoneda = "SOL"

                    ' "Tasa Prima Resultante" is 21 characters, so adding 22 lands one character
                    ' past its end. For example, a label at index 100 gives posini 122.
                    posini = pageContent.IndexOf("Tasa Prima Resultante") + 22
                    vCaracter = pageContent.Substring(posini, 1).Trim
                    Do While vCaracter = ":"
                        posini = posini + 2
                        vCaracter = pageContent.Substring(posini, 1).Trim
                    Loop
                    posfin = pageContent.IndexOf(" ", posini)
                    vPoliza = pageContent.Substring(posini, posfin - posini).Trim

                    posini = pageContent.IndexOf(" ", posini) + 1
                    posfin = pageContent.IndexOf(vbLf, posini)
                    vLIQ = pageContent.Substring(posini, posfin - posini).Trim

                    posini = pageContent.IndexOf(vbLf, posini) + 1
                    posfin = pageContent.IndexOf(vbLf, posini)
                    vCliente = pageContent.Substring(posini, posfin - posini).Trim

                    posini = pageContent.IndexOf("/")
                    ' If the character after the first '/' is not a digit, that slash is passed
                    ' over. The next '/' at least two characters further on becomes the date
                    ' anchor.
                    If Not IsNumeric(pageContent.Substring(posini + 1, 1).Trim) Then posini = pageContent.IndexOf("/", posini + 2)

                    posini = pageContent.IndexOf(vbLf, posini) + 1
                    vFecIni = pageContent.Substring(posini, 10).Trim
                    vFecIni = IIf(IsDate(vFecIni) = True, vFecIni, "01/01/1900")
                    posini = posini + 11
                    vFecFin = pageContent.Substring(posini, 10).Trim
                    vFecFin = IIf(IsDate(vFecFin) = True, vFecFin, "01/01/1900")

                    ' Each amount has one fallback label, tried when fDevuelveLinea returns "ERR".
                    ' Offsets from "Prima Total" are 7 lines for vPrima and 3 lines for
                    ' vPrimaTOTAL.
                    vPrima = fDevuelveLinea(pageContent, "Prima Total", 0, 7)
                    If vPrima = "ERR" Then vPrima = fDevuelveLinea(pageContent, "contratante de la", 0, 1)

                    vPrimaTOTAL = fDevuelveLinea(pageContent, "Prima Total", 0, 3)
                    If vPrimaTOTAL = "ERR" Then vPrimaTOTAL = KUTICHIY(0, posfin, pageContent, "omercial + IGV : -", vbLf)
                    ' Hyphens are stripped from both amounts, so "-150.00" is recorded as
                    ' "150.00".
                    vPrima = vPrima.Replace("-", "")
                    vPrimaTOTAL = vPrimaTOTAL.Replace("-", "")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExtension, vRamo, xCia)
                End If
            Next
            pdfReader.Close()
        Catch x As Exception
            pdfReader.Close()
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Exclusion layout read only from the last page, because page holds NumberOfPages. At most one
    ''' record is produced per file, and only when that page contains "CONDICIONES PARTICULARES".
    ''' </summary>
    Sub MAPFRE_VIDALEY_EXCLUSION(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim pdfReader As PdfReader = New PdfReader(vFilename)
        Dim page As Integer = pdfReader.NumberOfPages, pageContent As String, Linea As String = ""
        Dim vExtension As String = Path.GetExtension(vFilename) : vExtension = vExtension.Replace(".", "").ToUpper()

        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")

        Dim pdfDictionary As Dictionary(Of String, String) = New Dictionary(Of String, String)
        pdfDictionary = pdfReader.Info
        Try
            Dim its As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
            pageContent = PdfTextExtractor.GetTextFromPage(pdfReader, page, its)
            InicializaVariables()
            vRamo = "VIDA LEY"
            If pageContent.IndexOf("CONDICIONES PARTICULARES") > -1 Then

                ' Client, dates and amounts are taken from lines located relative to labels, not
                ' from running positions. The date labels include their padding spaces, so they
                ' must match the extracted text exactly.
                vCliente = fDevuelveLinea(pageContent, "VIDA EN GRUPO", 0, 2)
                vFecIni = KUTICHIY(0, posfin, pageContent, "Vencimiento                        : ", vbLf)
                vFecFin = fDevuelveLinea(pageContent, "Vencimiento               ", 0, 1)

                vMoneda = "SOL"
                Linea = fDevuelveLinea(pageContent, "VIDA EN GRUPO", 0, 1)
                Dim Valores As String()
                ' The line after "VIDA EN GRUPO" must begin with the policy number and then the
                ' settlement number, with one space between them. Splitting on a single space
                ' gives empty entries wherever spaces repeat. Fewer than two entries throws, nothing
                ' is recorded, and the Catch passes the error on after closing the reader.
                Valores = System.Text.RegularExpressions.Regex.Split(Linea, " ")
                vLIQ = Valores(1)
                vPoliza = Valores(0)

                ' The premium is one line after "Interes" and the total is five lines after it.
                ' Both lose their hyphens below.
                vPrima = fDevuelveLinea(pageContent, "Interes", 0, 1)
                vPrimaTOTAL = fDevuelveLinea(pageContent, "Interes", 0, 5)
                vPrima = vPrima.Replace("-", "")
                vPrimaTOTAL = vPrimaTOTAL.Replace("-", "")

                ' As in the other readers, a date that fails IsDate falls back to the placeholder
                ' date.
                vFecIni = IIf(IsDate(vFecIni) = True, vFecIni, "01/01/1900")
                vFecFin = IIf(IsDate(vFecFin) = True, vFecFin, "01/01/1900")

                LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExtension, vRamo, xCia)
            End If
            pdfReader.Close()
        Catch x As Exception
            pdfReader.Close()
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Certificate documents. Only page 1 is examined, since the loop leaves after its first pass
    ''' whether or not the heading is found. No LlenaMatriz_SP record is made, and vTipodoc is
    ''' passed on to LlenaMatriz_IA.
    ''' </summary>
    Sub MAPFRE_VIDALEY_CERTIFICADO_CRYSTAL(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim pdfReader As PdfReader = New PdfReader(vFilename)
        Dim page As Integer = pdfReader.NumberOfPages, pageContent As String
        Dim vExtension As String = Path.GetExtension(vFilename) : vExtension = vExtension.Replace(".", "").ToUpper()

        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")

        Dim pdfDictionary As Dictionary(Of String, String) = New Dictionary(Of String, String)
        pdfDictionary = pdfReader.Info
        Try
            For i As Integer = 1 To page
                If i > 1 Then Exit For
                Dim its As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                pageContent = PdfTextExtractor.GetTextFromPage(pdfReader, i, its)
                InicializaVariables()
                vRamo = "VIDA LEY"
                If pageContent.IndexOf("CERTIFICADO DE SEGUROS") > -1 Then
                    ' The policy number runs from the position PosicionCadena returns to the next
                    ' space. The "-" search then starts from that same position, and vLIQ runs
                    ' from there to the end of the line.
                    posini = PosicionCadena(0, pageContent, "CERTIFICADO DE SEGUROS Nº ")
                    posfin = pageContent.IndexOf(" ", posini)
                    vPoliza = pageContent.Substring(posini, posfin - posini).Trim

                    posini = PosicionCadena(posini, pageContent, "-")
                    posfin = pageContent.IndexOf(vbLf, posini)
                    vLIQ = pageContent.Substring(posini, posfin - posini).Trim

                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExtension, vRamo, xCia)
                End If
                Exit For
            Next
            pdfReader.Close()
        Catch x As Exception
            pdfReader.Close()
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Constancia documents. Every page with "CONSTANCIA DE ASEGURAMIENTO" adds its own
    ''' LlenaMatriz_IA record, and no LlenaMatriz_SP record is made.
    ''' </summary>
    Sub MAPFRE_VIDALEY_CONSTANCIA(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim pdfReader As PdfReader = New PdfReader(vFilename)
        Dim page As Integer = pdfReader.NumberOfPages, pageContent As String
        Dim vExtension As String = Path.GetExtension(vFilename) : vExtension = vExtension.Replace(".", "").ToUpper()

        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")

        Dim pdfDictionary As Dictionary(Of String, String) = New Dictionary(Of String, String)
        pdfDictionary = pdfReader.Info
        Try
            For i As Integer = 1 To page
                Dim its As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                pageContent = PdfTextExtractor.GetTextFromPage(pdfReader, i, its)
                InicializaVariables()
                vRamo = "VIDA LEY"
                If pageContent.IndexOf("CONSTANCIA DE ASEGURAMIENTO") > -1 Then
                    posini = PosicionCadena(0, pageContent, "N° ")
                    posfin = pageContent.IndexOf(" ", posini)
                    vPoliza = pageContent.Substring(posini, posfin - posini).Trim

                    ' This search restarts at 0, so vLIQ does not depend on where the policy
                    ' number was found. Each field comes from the first occurrence of its label on
                    ' the page.
                    posini = PosicionCadena(0, pageContent, "VLEY-")
                    posfin = pageContent.IndexOf(vbLf, posini)
                    vLIQ = pageContent.Substring(posini, posfin - posini).Trim

                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExtension, vRamo, xCia)
                End If
            Next
            pdfReader.Close()
        Catch x As Exception
            pdfReader.Close()
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Policy documents. Pages are checked in order, and the first page that matches either heading
    ''' produces the only record before the loop stops. vLIQ is always set equal to vPoliza.
    ''' </summary>
    Sub MAPFRE_VIDALEY_POLIZA(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim pdfReader As PdfReader = New PdfReader(vFilename)
        Dim page As Integer = pdfReader.NumberOfPages, pageContent As String, Linea As String = ""
        Dim vExtension As String = Path.GetExtension(vFilename) : vExtension = vExtension.Replace(".", "").ToUpper()

        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")

        Dim pdfDictionary As Dictionary(Of String, String) = New Dictionary(Of String, String)
        pdfDictionary = pdfReader.Info
        Try
            For i As Integer = 1 To page
                Dim its As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                pageContent = PdfTextExtractor.GetTextFromPage(pdfReader, i, its)
                InicializaVariables()
                vRamo = "VIDA LEY"
                ' The categorised heading is tested first, so a page containing both headings
                ' takes this branch.
                If pageContent.IndexOf("CONDICIONES PARTICULARES POR CATEGORIA") > -1 Then
                    vPoliza = fDevuelveLinea(pageContent, "POLIZA  DE  SEGURO", 0, 2)
                    vLIQ = vPoliza
                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExtension, vRamo, xCia)
                    Exit For
                ElseIf pageContent.IndexOf("POLIZA  DE  SEGURO  DE  VIDA  LEY") > -1 Then
                    ' Here the policy number is the first space-separated token on the line after
                    ' "SBS: ".
                    Linea = fDevuelveLinea(pageContent, "SBS: ", 0, 1)
                    Dim Valores As String()
                    Valores = System.Text.RegularExpressions.Regex.Split(Linea, " ")
                    vPoliza = Valores(0)
                    vLIQ = vPoliza
                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExtension, vRamo, xCia)
                    Exit For
                End If
            Next
            pdfReader.Close()
        Catch x As Exception
            pdfReader.Close()
            Throw
        End Try
    End Sub

End Module
