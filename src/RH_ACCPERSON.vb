' Extracts policy, coverage dates, currency, premium and liquidation values for the
' personal-accident line from insurer PDF documents, with one routine for each insurer and
' document layout. Each routine opens the file with iTextSharp's PdfReader, pulls plain text page
' by page, finds values next to fixed label strings, and passes them to LlenaMatriz_SP,
' LlenaMatriz_IA or both. Parsed values live in module-level fields, so InicializaVariables must
' run before a document is read, and two documents processed at the same time would overwrite each
' other's values. Every routine closes the reader on both the success and the failure path, and
' rethrows any error unchanged.
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.pdf.parser
Imports CapaNegocio

Module RH_ACCPERSON

#Region "Variables"


    ''' <summary>
    ''' The parsed values of the document being read are kept in these module-level fields and reach
    ''' LlenaMatriz_SP and LlenaMatriz_IA only through their arguments. Every routine writes to the
    ''' same fields, so a field that a routine does not set keeps whatever the previous document
    ''' left there.
    ''' </summary>
    Dim vPoliza As String, vFecIni As String, vFecFin As String, vPFecIni As Date, vPFecFin As Date,
        vPrima As String, vPrimaTOTAL As String, vPPrima As Double, vLIQ As String, VPLIQ As String, vMoneda As String, vCliente As String
    ''' <summary>
    ''' vVariasPaginas is set by every routine from the page count: "SI" when the PDF has more than
    ''' one page and "NO" otherwise.
    ''' </summary>
    Dim vRamo As String, vPFilename As String, vPExtension As String, vPTipoDoc As String, vTieneEmision As String,
        vVariasPaginas As String, VCia As String
    ''' <summary>
    ''' These are shared search positions. Routines pass posfin into KUTICHIY and reuse posini and
    ''' posfin between lookups on the same page, so their values depend on the order of the lookups
    ''' before them.
    ''' </summary>
    Dim posini As Integer, posfin As Integer
    ''' <summary>
    ''' This is the line-of-business text passed as vRamo. Routines that do not use this constant
    ''' assign the same literal directly.
    ''' </summary>
    Dim constvRamo As String = "ACCIDENTE PERSONAL"
    ''' <summary>
    ''' vFecFinXX receives a date token from a schedule row in two routines. It is passed on without
    ''' the IsDate check that vFecIni and vFecFin get.
    ''' </summary>
    Dim vFecFinXX As String = "", vCaracter As String = ""

    ''' <summary>
    ''' Resets the per-document text fields to empty and both positions to 1. vCliente,
    ''' vVariasPaginas and the other fields declared above are not touched, so vCliente keeps its
    ''' previous value until a routine assigns it.
    ''' </summary>
    Sub InicializaVariables()
        vPoliza = ""
        vRamo = ""
        vMoneda = ""
        vTieneEmision = ""
        vLIQ = ""
        vPrima = ""
        vPrimaTOTAL = ""
        vFecIni = ""
        vFecFin = ""
        posini = 1
        posfin = 1
        vFecFinXX = ""
        vCaracter = ""
    End Sub

#End Region

#Region "Variables"

    ''' <summary>
    ''' Reads a renewal whose page 1 holds the client, dates, currency and policy. It then walks a
    ''' payment-schedule table on every page that contains the schedule sentence, making one
    ''' LlenaMatriz_SP call for each numeric schedule row, and one LlenaMatriz_IA call for the first
    ''' such row only.
    ''' </summary>
    Sub MAPFRE_ACCPERSON_RENOVACION(vFilename As String, vTipodoc As String, xCia As String)
        ' The reader is opened before the Try, so a missing or unreadable file raises to the
        ' caller.
        Dim pdfReader As New PdfReader(vFilename)
        Dim pdfPageCount = pdfReader.NumberOfPages
        ' This local VPLIQ hides the module-level field of the same name, so the stop text
        ' computed below stays inside this routine.
        Dim completo As String, VPLIQ As String = "", linea As String = "", VFechaTexto As String = ""
        Dim sano As Integer = 0, vExt As String

        ' The extension is taken without its dot and upper-cased, e.g. "doc.pdf" gives "PDF". It
        ' is passed to LlenaMatriz_IA as the file type.
        vExt = System.IO.Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim diccionario As New Dictionary(Of String, String), infoDoc As String
        diccionario = pdfReader.Info

        Try
            ' The reset runs once, before the page loop, so the page-1 values (policy, dates,
            ' currency, client) are still set when a later page holds the schedule.
            InicializaVariables()
            For i = 1 To pdfPageCount
                ' A new strategy is created for each page because SimpleTextExtractionStrategy
                ' accumulates text. Reusing one instance would make completo hold all earlier
                ' pages as well.
                Dim strategy As ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy
                completo = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, i, strategy)
                vRamo = "ACCIDENTE PERSONAL"
                ' Header values are read from page 1 only; later pages are searched only for the
                ' schedule.
                If i = 1 Then
                    vCliente = KUTICHIY(0, posfin, completo, "DIRECCION" & vbLf, vbLf)
                    ' The line read here holds the period. Its first 10 characters are the start
                    ' date, and the text between "Hrs. " and the next space is the end date. A
                    ' line shorter than 10 characters makes Substring throw, which goes to the
                    ' Catch.
                    VFechaTexto = fDevuelveLinea(completo, "CODIGO SBS:", 0, 6)
                    vFecIni = VFechaTexto.Substring(0, 10).Trim
                    vFecFin = KUTICHIY(0, posfin, VFechaTexto, "Hrs. ", " ")
                    ' Currency defaults to soles; any "US$" anywhere on the page switches it to
                    ' dollars.
                    vMoneda = IIf(completo.IndexOf("US$") > -1, "DOL", "SOL")
                    ' The policy is the line that follows a fixed numeric marker line.
                    vPoliza = KUTICHIY(0, posfin, completo, "213-3333" & vbLf, vbLf)
                    ' Everything after the "+   I.G.V. " label up to the end of page 1, trimmed,
                    ' becomes the stop text for the schedule loop below.
                    posini = PosicionCadena(0, completo, "+   I.G.V. ")
                    VPLIQ = completo.Substring(posini, completo.Length - posini).Trim
                    ' Dates that IsDate rejects, including empty text from a failed lookup, are
                    ' replaced by the fallback date string, so LlenaMatriz_SP receives a parsable
                    ' date. IsDate follows the current culture's date format.
                    vFecIni = IIf(IsDate(vFecIni) = True, vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin) = True, vFecFin, "01/01/1900")

                End If

                ' Only pages that contain this sentence are treated as schedule pages. The rows
                ' read are those after the "MONEDA" heading, starting at the position
                ' PosicionCadena returns for it.
                If completo.IndexOf("En las fechas indicadas en la columna") > -1 Then
                    posini = PosicionCadena(0, completo, "MONEDA" & vbLf)
                    posfin = completo.IndexOf(vbLf, posini)
                    linea = completo.Substring(posini, posfin - posini).Trim
                    ' sano counts emitted rows starting at 1, so only the first numeric row also
                    ' triggers LlenaMatriz_IA.
                    sano = 1
                    ' Rows are read until a trimmed row equals the stop text taken from page 1.
                    ' Splitting on a single space means token positions assume exactly one space
                    ' between columns.
                    While linea <> VPLIQ
                        Dim arrSplit() As String = Text.RegularExpressions.Regex.Split(linea, " ")
                        ' Token 0 is the liquidation number and token 2 is the premium. For the
                        ' row "123 01 250.00", vLIQ is "123" and vPrima is "250.00". A row with
                        ' fewer than three tokens throws IndexOutOfRangeException.
                        vLIQ = arrSplit(0)
                        vPrima = arrSplit(2)
                        ' Non-numeric rows, such as headings or wrapped text, are skipped but
                        ' still move the position forward.
                        If IsNumeric(vPrima) = True Then
                            ' The trailing arguments are fixed: "NO" in position 8, then "N",
                            ' several "0" strings, the fallback date string in position 18 and an
                            ' empty string. The call is positional, so inserting a value shifts
                            ' every later argument.
                            LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                            If sano = 1 Then
                                LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExt, vRamo, xCia)
                            End If
                            sano = sano + 1
                        End If
                        ' The next row is found by searching for a line feed from the current
                        ' position, then reading up to the following line feed.
                        posini = PosicionCadena(posini, completo, vbLf)
                        posfin = completo.IndexOf(vbLf, posini)
                        linea = completo.Substring(posini, posfin - posini).Trim
                    End While
                End If
            Next

            ' The reader is closed on both paths. The bare Throw rethrows the original exception
            ' with its stack trace.
            pdfReader.Close()
        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reads an inclusion document. Page 1 supplies the client, coverage dates, currency and
    ''' policy. Each page that contains the schedule sentence produces one LlenaMatriz_SP call and
    ''' one LlenaMatriz_IA call, both from the single row below "NRO. CUOTA".
    ''' </summary>
    Sub MAPFRE_ACCPERSON_INCLUSION(vFilename As String, vTipodoc As String, xCia As String)
        Dim pdfReader As New PdfReader(vFilename)
        Dim pdfPageCount = pdfReader.NumberOfPages
        Dim completo As String, linea As String = "", vLinea As String = "", VFechaTexto As String = ""
        Dim sano As Integer = 0, vExt As String
        Dim vNroPoliza As String
        Dim retorna As String

        vExt = System.IO.Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim diccionario As New Dictionary(Of String, String), infoDoc As String
        diccionario = pdfReader.Info

        Try
            InicializaVariables()
            For i = 1 To pdfPageCount
                Dim strategy As ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy
                completo = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, i, strategy)
                vRamo = "ACCIDENTE PERSONAL"
                If i = 1 Then
                    vCliente = KUTICHIY(0, posfin, completo, "DIRECCION" & vbLf, vbLf)
                    ' The second line after "CONTRA ACCIDENTES" is split on single spaces, and
                    ' tokens 3 and 4 are the start and end dates. For example, "a b c d1 d2" gives
                    ' d1 and d2.
                    VFechaTexto = fDevuelveLinea(completo, "CONTRA ACCIDENTES", 0, 2)
                    Dim arrSplit() As String = Text.RegularExpressions.Regex.Split(VFechaTexto, " ")
                    vFecIni = arrSplit(3)
                    vFecFin = arrSplit(4)
                    vMoneda = IIf(completo.IndexOf("US$") > -1, "DOL", "SOL")
                    vPoliza = KUTICHIY(0, posfin, completo, "213-3333" & vbLf, vbLf)
                    ' Replace removes every occurrence of " 1", not only a trailing one. For
                    ' example, "4567 1" becomes "4567".
                    vPoliza = vPoliza.Replace(" 1", "").Trim
                    vFecIni = IIf(IsDate(vFecIni) = True, vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin) = True, vFecFin, "01/01/1900")

                End If

                If completo.IndexOf("En las fechas indicadas en la columna") > -1 Then
                    ' The seventh line after "NRO. CUOTA" is the schedule row. Token 0 is the
                    ' liquidation, token 2 the premium, and token 4 a date passed as the 18th
                    ' LlenaMatriz_SP argument, where most routines pass the fallback date string.
                    VFechaTexto = fDevuelveLinea(completo, "NRO. CUOTA", 0, 7)
                    Dim arrSplit() As String = Text.RegularExpressions.Regex.Split(VFechaTexto, " ")
                    vLIQ = arrSplit(0)
                    vPrima = arrSplit(2)
                    vFecFinXX = arrSplit(4)
                    ' vPrimaTOTAL is still empty here, because InicializaVariables cleared it and
                    ' this routine never sets it.
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", vFecFinXX, "0", "", "0", "0")
                    ' Each schedule page produces both calls. Two matching pages therefore give
                    ' two rows, each built from the values on its own page.
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExt, vRamo, xCia)

                End If
            Next

            pdfReader.Close()
        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reads an exclusion document laid out like the inclusion one. The difference is that the
    ''' premium comes from page 1 (the line after "Prima Comercial") and the schedule row supplies
    ''' the total instead.
    ''' </summary>
    Sub MAPFRE_ACCPERSON_EXCLUSION(vFilename As String, vTipodoc As String, xCia As String)
        Dim pdfReader As New PdfReader(vFilename)
        Dim pdfPageCount = pdfReader.NumberOfPages
        Dim completo As String, linea As String = "", vLinea As String = "", VFechaTexto As String = ""
        Dim sano As Integer = 0, vExt As String
        Dim vNroPoliza As String
        Dim retorna As String

        vExt = System.IO.Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim diccionario As New Dictionary(Of String, String), infoDoc As String
        diccionario = pdfReader.Info

        Try
            InicializaVariables()
            For i = 1 To pdfPageCount
                Dim strategy As ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy
                completo = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, i, strategy)
                vRamo = "ACCIDENTE PERSONAL"
                If i = 1 Then
                    vCliente = KUTICHIY(0, posfin, completo, "DIRECCION" & vbLf, vbLf)
                    VFechaTexto = fDevuelveLinea(completo, "CONTRA ACCIDENTES", 0, 2)
                    Dim arrSplit() As String = Text.RegularExpressions.Regex.Split(VFechaTexto, " ")
                    vFecIni = arrSplit(3)
                    vFecFin = arrSplit(4)
                    vMoneda = IIf(completo.IndexOf("US$") > -1, "DOL", "SOL")
                    vPoliza = KUTICHIY(0, posfin, completo, "213-3333" & vbLf, vbLf)
                    vPoliza = vPoliza.Replace(" 1", "").Trim
                    ' This premium is read once on page 1 and reused for every schedule page found
                    ' later.
                    vPrima = fDevuelveLinea(completo, "Prima Comercial", 0, 1)
                    vFecIni = IIf(IsDate(vFecIni) = True, vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin) = True, vFecFin, "01/01/1900")

                End If

                If completo.IndexOf("En las fechas indicadas en la columna") > -1 Then
                    VFechaTexto = fDevuelveLinea(completo, "NRO. CUOTA", 0, 7)
                    Dim arrSplit() As String = Text.RegularExpressions.Regex.Split(VFechaTexto, " ")
                    vLIQ = arrSplit(0)
                    vPrimaTOTAL = arrSplit(2)
                    vFecFinXX = arrSplit(4)
                    ' Minus signs are stripped, so both amounts are passed unsigned; for example,
                    ' "-85.40" becomes "85.40". Running the same Replace on later schedule pages
                    ' leaves vPrima unchanged.
                    vPrima = vPrima.Replace("-", "")
                    vPrimaTOTAL = vPrimaTOTAL.Replace("-", "")
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", vFecFinXX, "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExt, vRamo, xCia)

                End If
            Next

            pdfReader.Close()
        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reads a supplement. It only calls LlenaMatriz_IA, and only when page 1 shows a commercial
    ''' premium of "0.00" and the PDF has a page 2.
    ''' </summary>
    Sub MAPFRE_ACCPERSON_SUPLEMENTO(vFilename As String, vTipodoc As String, xCia As String)
        Dim pdfReader As New PdfReader(vFilename)
        Dim pdfPageCount = pdfReader.NumberOfPages
        Dim linea As String = "", completo As String
        Dim vExt As String
        Dim vSuplemento As Integer = 0

        vExt = System.IO.Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim diccionario As New Dictionary(Of String, String), infoDoc As String
        diccionario = pdfReader.Info

        Try
            InicializaVariables()
            For i = 1 To pdfPageCount
                Dim strategy As ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy
                completo = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, i, strategy)
                vRamo = "ACCIDENTE PERSONAL"
                If i = 1 Then
                    ' vCliente is used here to hold the value after the "Prima Comercial" line,
                    ' not a client name. The shared field keeps that value after this routine
                    ' returns.
                    vCliente = KUTICHIY(0, posfin, completo, "Prima Comercial" & vbLf, vbLf)

                    If vCliente = "0.00" Then vSuplemento = 1
                End If
                ' With a nonzero premium, or a one-page file, nothing is recorded, although the
                ' loop still visits every page.
                If i = 2 And vSuplemento = 1 Then

                    ' IndexOf returns -1 when the heading is absent. The position is then moved
                    ' with fPaseEnter (count 2), and the row runs from there to the next line
                    ' feed.
                    posini = completo.IndexOf("POLIZA SUPLEMENTO")
                    posini = fPaseEnter(completo, posini, 2)
                    posfin = completo.IndexOf(vbLf, posini)
                    linea = completo.Substring(posini, posfin - posini).Trim

                    ' Token 0 is the policy and token 1 the supplement number, so the row "9876 3"
                    ' gives policy "9876" and vLIQ "SUPLEMENTO 3".
                    Dim arrSplit() As String = Text.RegularExpressions.Regex.Split(linea, " ")
                    vPoliza = arrSplit(0)

                    vLIQ = "SUPLEMENTO " & arrSplit(1)

                    ' Unlike the premium routines, this passes the caller's vTipodoc as the type
                    ' instead of "LIQ".
                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExt, vRamo, xCia)
                    ' Exit For stops the loop after page 2, so later pages are never read.
                    Exit For

                End If
            Next

            pdfReader.Close()
        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reads a renewal collection notice. It scans pages until one contains "AVISO DE COBRANZA",
    ''' takes every value from that page alone, records it, and stops.
    ''' </summary>
    Sub PACIFICO_ACCPERSON_RENOVACION_HPExstream(vFilename As String, vTipodoc As String, xCia As String)
        Dim pdfReader As New PdfReader(vFilename)
        Dim pdfPageCount = pdfReader.NumberOfPages
        Dim completo As String, vExt As String


        vExt = System.IO.Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim diccionario As New Dictionary(Of String, String), infoDoc As String
        diccionario = pdfReader.Info

        Try
            For i = 1 To pdfPageCount
                Dim strategy As ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy
                completo = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, i, strategy)
                ' The reset runs once per page here, so the positions and fields start fresh on
                ' each page until the notice page is found.
                InicializaVariables()
                vRamo = "ACCIDENTE PERSONAL"
                If completo.IndexOf("AVISO DE COBRANZA") > -1 Then
                    vCliente = KUTICHIY(0, posfin, completo, "Cliente : ", vbLf)
                    ' Two label layouts are handled. With "Vigencia :", the dates are fixed
                    ' 10-character slices. Otherwise they are read between "Vigencia       : " and
                    ' a space, and between " al " and the end of the line.
                    If completo.IndexOf("Vigencia :") > -1 Then
                        posini = PosicionCadena(0, completo, "Vigencia : ")
                        vFecIni = completo.Substring(posini, 10).Trim
                        ' The end date starts 14 characters after the start date: its 10
                        ' characters plus 4 characters of separator. If the page text ends sooner,
                        ' Substring throws.
                        posini += 14
                        vFecFin = completo.Substring(posini, 10).Trim
                    Else
                        vFecIni = KUTICHIY(0, posfin, completo, "Vigencia       : ", " ")
                        vFecFin = KUTICHIY(0, posfin, completo, " al ", vbLf)
                    End If

                    ' Currency defaults to dollars here and switches to soles when "Soles"
                    ' appears, the opposite default from the page-1 routines above.
                    vMoneda = IIf(completo.IndexOf("Soles") > -1, "SOL", "DOL")
                    vLIQ = KUTICHIY(0, posfin, completo, "AVISO DE COBRANZA N° ", vbLf)
                    vPoliza = KUTICHIY(0, posfin, completo, "Póliza : ", vbLf)
                    ' Policy values longer than 12 characters are cut before the first " -". For
                    ' example, "12345678 - XYZ" becomes "12345678".
                    If vPoliza.Length > 12 Then vPoliza = Left(vPoliza.Trim, vPoliza.IndexOf(" -"))
                    ' The premium is the line after "+ IGV", and vPrimaTOTAL stays empty.
                    vPrima = fDevuelveLinea(completo, "+ IGV", 0, 1)
                    vFecIni = IIf(IsDate(vFecIni) = True, vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin) = True, vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExt, vRamo, xCia)
                    ' Only the first notice page is recorded.
                    Exit For
                End If
            Next
            pdfReader.Close()
        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Reads an exclusion collection notice with the same single-page scan as the renewal notice.
    ''' Here the dates always use the fixed-slice "Vigencia : " layout, and both amounts are read
    ''' and stripped of minus signs.
    ''' </summary>
    Sub PACIFICO_ACCPERSON_EXCLUSION_HPExstream(vFilename As String, vTipodoc As String, xCia As String)
        Dim pdfReader As New PdfReader(vFilename)
        Dim pdfPageCount = pdfReader.NumberOfPages
        Dim completo As String, vExt As String


        vExt = System.IO.Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim diccionario As New Dictionary(Of String, String), infoDoc As String
        diccionario = pdfReader.Info

        Try
            For i = 1 To pdfPageCount
                Dim strategy As ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy
                completo = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, i, strategy)
                InicializaVariables()
                vRamo = "ACCIDENTE PERSONAL"
                If completo.IndexOf("AVISO DE COBRANZA") > -1 Then
                    vCliente = KUTICHIY(0, posfin, completo, "Cliente : ", vbLf)
                    posini = PosicionCadena(0, completo, "Vigencia : ")

                    vFecIni = completo.Substring(posini, 10).Trim
                    posini += 14
                    vFecFin = completo.Substring(posini, 10).Trim

                    vMoneda = IIf(completo.IndexOf("Soles") > -1, "SOL", "DOL")
                    vLIQ = KUTICHIY(0, posfin, completo, "AVISO DE COBRANZA N° ", vbLf)
                    vPoliza = KUTICHIY(0, posfin, completo, "Póliza : ", vbLf)
                    ' vPrima is the text after "Prima Comercial " up to the line end. vPrimaTOTAL
                    ' is the line that follows "+ IGV".
                    vPrima = KUTICHIY(0, posfin, completo, "Prima Comercial ", vbLf)
                    vPrimaTOTAL = fDevuelveLinea(completo, "+ IGV", 0, 1)
                    vPrima = vPrima.Replace("-", "")
                    vPrimaTOTAL = vPrimaTOTAL.Replace("-", "")
                    vFecIni = IIf(IsDate(vFecIni) = True, vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin) = True, vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExt, vRamo, xCia)
                    Exit For
                End If
            Next
            pdfReader.Close()
        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Reads a payment agreement. It records only the policy and a date-based identifier, taken
    ''' from the first page that contains "CONVENIO DE PAGO DE PRIMAS".
    ''' </summary>
    Sub PACIFICO_ACCPERSON_CONVENIO_HPExstream(vFilename As String, vTipodoc As String, xCia As String)
        Dim pdfReader As New PdfReader(vFilename)
        Dim pdfPageCount = pdfReader.NumberOfPages
        Dim completo As String, vExt As String


        vExt = System.IO.Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim diccionario As New Dictionary(Of String, String), infoDoc As String
        diccionario = pdfReader.Info

        Try
            InicializaVariables()
            For i = 1 To pdfPageCount
                Dim strategy As ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy
                completo = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, i, strategy)
                vRamo = "ACCIDENTE PERSONAL"

                If completo.IndexOf("CONVENIO DE PAGO DE PRIMAS") > -1 Then

                    ' The value after "Fecha : " is used as the liquidation identifier, and
                    ' vTipodoc is passed as the type.
                    vLIQ = KUTICHIY(0, posfin, completo, "Fecha : ", vbLf)
                    vPoliza = KUTICHIY(0, posfin, completo, "Póliza N° ", vbLf)

                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExt, vRamo, xCia)

                    Exit For
                End If

            Next

            pdfReader.Close()
        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reads a modification notice. The policy after "Póliza :   " doubles as the liquidation
    ''' identifier. That label has three spaces, and they must match the extracted text exactly.
    ''' </summary>
    Sub PACIFICO_ACCPERSON_MODIFICACION(vFilename As String, vTipodoc As String, xCia As String)
        Dim pdfReader As New PdfReader(vFilename)
        Dim pdfPageCount = pdfReader.NumberOfPages
        Dim completo As String, vExt As String

        vExt = System.IO.Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim diccionario As New Dictionary(Of String, String), infoDoc As String
        diccionario = pdfReader.Info

        Try
            InicializaVariables()

            For i = 1 To pdfPageCount
                Dim strategy As ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy
                completo = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, i, strategy)
                vRamo = "ACCIDENTE PERSONAL"

                If completo.IndexOf("AVISO DE COBRANZA") > -1 Then


                    vPoliza = KUTICHIY(0, posfin, completo, "Póliza :   ", vbLf)
                    vLIQ = vPoliza

                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExt, vRamo, xCia)
                    Exit For
                End If

            Next

            pdfReader.Close()
        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reads a renewal spread over several pages. The policy page, the premium summary page and the
    ''' payment-schedule page are each recognized by a marker, and the row is emitted only when the
    ''' schedule page is reached.
    ''' </summary>
    Sub RIMAC_ACCPERSON_RENOVACION_EXSTREAM(vFilename As String, vTipodoc As String, xCia As String)
        Dim pdfReader As New PdfReader(vFilename)
        Dim pdfPageCount = pdfReader.NumberOfPages
        Dim completo As String, VFechaTexto As String = "", vExt As String
        Dim vTexto() As String, RUC As String = ""
        Dim objPM As Poliza = New Poliza
        Dim Zoom_VRuc As String = ""
        Dim sano As Integer = 0


        vExt = System.IO.Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim diccionario As New Dictionary(Of String, String), infoDoc As String
        diccionario = pdfReader.Info


        Try
            ' The reset runs once before the loop, so values from earlier marker pages are still
            ' set on the schedule page. If the schedule page comes before the others, the emitted
            ' row has an empty policy and premium.
            InicializaVariables()

            vRamo = constvRamo
            For i = 1 To pdfPageCount
                Dim strategy As ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy
                completo = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, i, strategy)

                If completo.IndexOf("**POLIZA NUEVA**") > -1 Then
                    ' The RUC lookup starts 10 characters past the first "RUC : " position.
                    ' Poliza.DevuelvePolizadeRUC turns the RUC into a prefix, which is joined with
                    ' "//" to the text after "Nro "; for example, "P1" and "555" give "P1//555".
                    RUC = KUTICHIY(completo.IndexOf("RUC : ") + 10, posfin, completo, "RUC : ", " ")
                    Zoom_VRuc = objPM.DevuelvePolizadeRUC(RUC, "ACCIDENTES PERSONALES")
                    vPoliza = Zoom_VRuc & "//" & KUTICHIY(0, posfin, completo, "Nro ", vbLf)
                    ' The client is the line after "Contratante", with its ": " separator removed.
                    vCliente = fDevuelveLinea(completo, "Contratante", 0, 1)
                    vCliente = vCliente.Replace(": ", "")

                    vFecIni = KUTICHIY(0, posfin, completo, "Vigencia del ", " ")
                    ' The end-date lookup starts from posfin as it stands after the start-date
                    ' lookup, so "al " is looked for after the start date rather than from the top
                    ' of the page.
                    posini = posfin
                    vFecFin = KUTICHIY(posini, posfin, completo, "al ", " ")
                    vMoneda = IIf(completo.IndexOf("Nuevos Soles") > -1, "SOL", "DOL")

                End If

                If completo.IndexOf("Consolidado de Primas") > -1 Then
                    ' The premium lookup starts at the "Facturación :" label, so a matching label
                    ' earlier on the page is not used.
                    posini = PosicionCadena(0, completo, "Facturación :")
                    vPrima = KUTICHIY(posini, posfin, completo, "Prima Comercial + IGV S/. ", vbLf)
                End If


                If completo.IndexOf("CRONOGRAMA, LUGAR Y FORMA DE PAGO DE LA PRIMA") > -1 Then

                    ' Token 6 of the second line after "Vencimiento" is the liquidation number. A
                    ' line with fewer than seven space-separated tokens throws.
                    VFechaTexto = fDevuelveLinea(completo, "Vencimiento", 0, 2)
                    Dim arrSplit() As String = Text.RegularExpressions.Regex.Split(VFechaTexto, " ")
                    vLIQ = arrSplit(6)

                    vFecIni = IIf(IsDate(vFecIni) = True, vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin) = True, vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExt, vRamo, xCia)

                    Exit For
                End If
            Next

            pdfReader.Close()
        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reads a renewal in another layout. Page 1 gives the policy, client, dates and currency. A
    ''' later "Condiciones  Particulares" page can supply dates that page 1 lacked. The "Consolidado
    ''' de Primas" page gives the liquidation and premium and triggers the output.
    ''' </summary>
    Sub RIMAC_ACCPERSON_RENOVACION_NINGUNO(vFilename As String, vTipodoc As String, xCia As String)
        Dim pdfReader As New PdfReader(vFilename)
        Dim pdfPageCount = pdfReader.NumberOfPages
        Dim completo As String, VFechaTexto As String = "", vExt As String, VN As Integer = 0
        Dim vTexto() As String, RUC As String = ""
        Dim objPM As Poliza = New Poliza
        Dim Zoom_VRuc As String = "", vVigencia As String = ""
        Dim sano As Integer = 0


        vExt = System.IO.Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim diccionario As New Dictionary(Of String, String), infoDoc As String
        diccionario = pdfReader.Info


        Try
            InicializaVariables()

            vRamo = constvRamo
            For i = 1 To pdfPageCount
                Dim strategy As ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy
                completo = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, i, strategy)
                If i = 1 Then

                    vPoliza = KUTICHIY(0, posfin, completo, "9001 - ", vbLf)
                    ' A result of "ERR" is treated as not found, and the label is retried without
                    ' spaces. The "9001-" prefix is then added in either case, so "123" becomes
                    ' "9001-123".
                    If vPoliza = "ERR" Then
                        vPoliza = KUTICHIY(0, posfin, completo, "9001-", vbLf)
                    End If

                    vPoliza = "9001-" & vPoliza
                    vCliente = fDevuelveLinea(completo, "Contratante", 0, 3)

                    ' The dates come from the line after "Teléfono": the start date between "del
                    ' " (two spaces) and a space, the end date between "al " and a space.
                    vVigencia = fDevuelveLinea(completo, "Teléfono", 0, 1)
                    vFecIni = KUTICHIY(0, posfin, vVigencia, "del  ", " ")
                    vFecFin = KUTICHIY(posini, posfin, vVigencia, "al ", " ")
                    vMoneda = IIf(completo.IndexOf("Nuevos Soles") > -1, "SOL", "DOL")

                End If
                ' This retry runs only when the page-1 start date came back as "ERR". The search
                ' starts at the "Vigencia" label's position.
                If completo.IndexOf("Condiciones  Particulares") > -1 And vFecIni = "ERR" Then
                    posini = completo.IndexOf("Vigencia")

                    vFecIni = KUTICHIY(posini, posfin, completo, "del  ", " ")
                    vFecFin = KUTICHIY(posini, posfin, completo, "al ", " ")

                End If

                If completo.IndexOf("Consolidado de Primas") > -1 Then


                    vVigencia = fDevuelveLinea(completo, "Prima Total", 0, 4)

                    If vVigencia.Length = 1 Then
                        For N As Integer = 4 To 20
                            vVigencia = fDevuelveLinea(completo, "Prima Total", 0, N)

                            If vVigencia.Length > 2 Then
                                Exit For
                            End If
                            VN = CInt(vVigencia)
                        Next

                        vLIQ = fDevuelveLinea(completo, "Prima Total", 0, 4 + VN)
                        vPrima = fDevuelveLinea(completo, "Prima Total", 0, 4 + (VN * 2))

                    Else
                        ' Otherwise the row is on one line: token 1 is the liquidation, and the
                        ' first non-empty token after it is the premium. Regex.Split leaves empty
                        ' strings for runs of spaces, so "X 123   45.00" gives vLIQ "123" and
                        ' vPrima "45.00".
                        Dim arrSplit() As String = Text.RegularExpressions.Regex.Split(vVigencia, " ")

                        vLIQ = arrSplit(1)
                        For TT As Integer = 2 To arrSplit.Count
                            If Len(arrSplit(TT)) > 0 Then
                                vPrima = arrSplit(TT)
                                Exit For
                            End If

                        Next TT
                    End If
                    vFecIni = IIf(IsDate(vFecIni) = True, vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin) = True, vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExt, vRamo, xCia)

                    ' Only the first premium-summary page is recorded.
                    Exit For
                End If
            Next
            pdfReader.Close()
        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reads a one-page renewal notice. Every value is read from page 1 and recorded at once, then
    ''' the loop ends.
    ''' </summary>
    Sub RIMAC_ACCPERSON_RENOVACION_Bullzip(vFilename As String, vTipodoc As String, xCia As String)
        Dim pdfReader As New PdfReader(vFilename)
        Dim pdfPageCount = pdfReader.NumberOfPages
        Dim completo As String, VFechaTexto As String = "", vExt As String
        Dim objPM As Poliza = New Poliza
        Dim Zoom_VRuc As String = "", vVigencia As String = ""
        Dim sano As Integer = 0


        vExt = System.IO.Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim diccionario As New Dictionary(Of String, String), infoDoc As String
        diccionario = pdfReader.Info


        Try
            InicializaVariables()

            vRamo = constvRamo
            For i = 1 To pdfPageCount
                Dim strategy As ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy
                completo = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, i, strategy)
                If i = 1 Then
                    vPoliza = KUTICHIY(0, posfin, completo, "Nº CONTRATO : ", vbLf)

                    ' When the page text contains one specific contratante name, each "00000" in
                    ' the policy is replaced with "E2-"; for example, "0000012345" becomes
                    ' "E2-12345".
                    If completo.IndexOf("UNIVERSIDAD RICARDO PALMA") > -1 Then
                        vPoliza = vPoliza.Replace("00000", "E2-")
                    End If
                    ' The client is taken from the sixth line after "TRAMITE NRO".
                    vCliente = fDevuelveLinea(completo, "TRAMITE NRO", 0, 6)

                    ' The line after "AVISO COBRANZA" holds both dates, as its first and last 10
                    ' characters. Left and Right return the whole line when it is shorter than 10
                    ' characters.
                    vVigencia = fDevuelveLinea(completo, "AVISO COBRANZA", 0, 1)
                    vFecIni = Microsoft.VisualBasic.Left(vVigencia, 10)
                    vFecFin = Microsoft.VisualBasic.Right(vVigencia, 10)

                    ' Currency is soles whenever "S/" appears anywhere on the page.
                    vMoneda = IIf(completo.IndexOf("S/") > -1, "SOL", "DOL")
                    vVigencia = fDevuelveLinea(completo, "Pag. 1", 0, 1)
                    ' The liquidation number is the first 10 characters of the line after "Pag.
                    ' 1".
                    vLIQ = Microsoft.VisualBasic.Left(vVigencia, 10)

                    vVigencia = fDevuelveLinea(completo, "RIMAC SEGUROS", 0, 1)

                    ' The premium is the text after "S/" and four spaces on the line read above,
                    ' ending at the next space.
                    vPrima = KUTICHIY(0, posfin, vVigencia, "S/    ", " ")


                    vFecIni = IIf(IsDate(vFecIni) = True, vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin) = True, vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExt, vRamo, xCia)

                    Exit For
                End If
            Next
            pdfReader.Close()
        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reads an endorsement-based inclusion with the same three-marker flow as the multi-page
    ''' renewal. The difference is that the first marker is "**ENDOSO**" and the policy is the text
    ''' after "Nro ", with no RUC-derived prefix.
    ''' </summary>
    Sub RIMAC_ACCPERSON_INCLUSION_PDFIUM(vFilename As String, vTipodoc As String, xCia As String)
        Dim pdfReader As New PdfReader(vFilename)
        Dim pdfPageCount = pdfReader.NumberOfPages
        Dim completo As String, VFechaTexto As String = "", vExt As String
        Dim vTexto() As String, RUC As String = ""
        Dim objPM As Poliza = New Poliza
        Dim Zoom_VRuc As String = ""
        Dim sano As Integer = 0


        vExt = System.IO.Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim diccionario As New Dictionary(Of String, String), infoDoc As String
        diccionario = pdfReader.Info


        Try
            InicializaVariables()

            vRamo = constvRamo
            For i = 1 To pdfPageCount
                Dim strategy As ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy
                completo = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, i, strategy)

                If completo.IndexOf("**ENDOSO**") > -1 Then
                    vPoliza = KUTICHIY(0, posfin, completo, "Nro ", vbLf)
                    vCliente = fDevuelveLinea(completo, "Contratante", 0, 1)
                    vCliente = vCliente.Replace(": ", "")

                    vFecIni = KUTICHIY(0, posfin, completo, "Vigencia del ", " ")
                    posini = posfin
                    vFecFin = KUTICHIY(posini, posfin, completo, "al ", " ")
                    vMoneda = IIf(completo.IndexOf("Nuevos Soles") > -1, "SOL", "DOL")

                End If

                If completo.IndexOf("Consolidado de Primas") > -1 Then
                    posini = PosicionCadena(0, completo, "Facturación :")
                    vPrima = KUTICHIY(posini, posfin, completo, "Prima Comercial + IGV S/. ", vbLf)
                End If

                ' The row is emitted only here, so the endorsement and premium-summary pages must
                ' come before this page for their values to be included.
                If completo.IndexOf("CRONOGRAMA, LUGAR Y FORMA DE PAGO DE LA PRIMA") > -1 Then

                    VFechaTexto = fDevuelveLinea(completo, "Vencimiento", 0, 2)
                    Dim arrSplit() As String = Text.RegularExpressions.Regex.Split(VFechaTexto, " ")
                    vLIQ = arrSplit(6)

                    vFecIni = IIf(IsDate(vFecIni) = True, vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin) = True, vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExt, vRamo, xCia)

                    Exit For
                End If
            Next
            pdfReader.Close()
        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Reads an inclusion notice entirely from page 1, using the same labels as the one-page
    ''' renewal notice. The loop exits after page 1 whether or not any lookup succeeded.
    ''' </summary>
    Sub RIMAC_ACCPERSON_INCLUSION_PDFCREATOR(vFilename As String, vTipodoc As String, xCia As String)
        Dim pdfReader As New PdfReader(vFilename)
        Dim pdfPageCount = pdfReader.NumberOfPages
        Dim completo As String, VFechaTexto As String = "", vExt As String
        Dim RUC As String = ""
        Dim objPM As Poliza = New Poliza
        Dim Zoom_VRuc As String = "", VN As Integer = 0


        vExt = System.IO.Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim diccionario As New Dictionary(Of String, String), infoDoc As String
        diccionario = pdfReader.Info


        Try
            InicializaVariables()
            vRamo = constvRamo
            For i = 1 To pdfPageCount

                Dim strategy As ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy
                completo = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, i, strategy)
                If i = 1 Then

                    vPoliza = KUTICHIY(0, posfin, completo, "Nº CONTRATO : ", vbLf)

                    If completo.IndexOf("UNIVERSIDAD RICARDO PALMA") > -1 Then
                        vPoliza = vPoliza.Replace("00000", "E2-")
                    End If
                    vCliente = fDevuelveLinea(completo, "TRAMITE NRO", 0, 6)
                    VFechaTexto = fDevuelveLinea(completo, "AVISO COBRANZA", 0, 1)
                    vFecIni = Microsoft.VisualBasic.Left(VFechaTexto, 10)
                    vFecFin = Microsoft.VisualBasic.Right(VFechaTexto, 10)

                    vMoneda = IIf(completo.IndexOf("S/") > -1, "SOL", "DOL")
                    VFechaTexto = fDevuelveLinea(completo, "Pag. 1", 0, 1)
                    vLIQ = Microsoft.VisualBasic.Left(VFechaTexto, 10)

                    VFechaTexto = fDevuelveLinea(completo, "RIMAC SEGUROS", 0, 1)

                    vPrima = KUTICHIY(0, posfin, VFechaTexto, "S/    ", " ")

                    vFecIni = IIf(IsDate(vFecIni) = True, vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin) = True, vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExt, vRamo, xCia)

                    Exit For
                End If

            Next

            pdfReader.Close()
        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reads an endorsement inclusion in another layout. The "** ENDOSO **" page supplies the
    ''' policy, client, dates and currency. The first "Consolidado de Primas" page supplies the
    ''' premium and liquidation and triggers the output.
    ''' </summary>
    Sub RIMAC_ACCPERSON_INCLUSION_NINGUNO(vFilename As String, vTipodoc As String, xCia As String)
        Dim pdfReader As New PdfReader(vFilename)
        Dim pdfPageCount = pdfReader.NumberOfPages
        Dim completo As String, VFechaTexto As String = "", vExt As String
        Dim vTexto() As String, RUC As String = ""
        Dim objPM As Poliza = New Poliza
        Dim Zoom_VRuc As String = ""
        Dim sano As Integer = 0

        vExt = System.IO.Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim diccionario As New Dictionary(Of String, String), infoDoc As String
        diccionario = pdfReader.Info


        Try
            InicializaVariables()
            vRamo = constvRamo
            For i = 1 To pdfPageCount

                Dim strategy As ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy
                completo = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, i, strategy)
                If completo.IndexOf("** ENDOSO **") > -1 Then
                    vPoliza = KUTICHIY(0, posfin, completo, "Nro. ", vbLf)
                    ' All spaces are removed from the policy, so "12 345" becomes "12345".
                    vPoliza = vPoliza.Replace(" ", "")
                    vCliente = fDevuelveLinea(completo, "Contratante", 0, 1)
                    vCliente = vCliente.Replace(": ", "")

                    ' The start date follows ":     del  " (five spaces, then two), and the
                    ' end-date search continues from the position after it.
                    vFecIni = KUTICHIY(0, posfin, completo, ":     del  ", " ")
                    posini = posfin
                    vFecFin = KUTICHIY(posini, posfin, completo, "al ", " ")
                    vMoneda = IIf(completo.IndexOf("Nuevos Soles") > -1, "SOL", "DOL")

                End If
                If completo.IndexOf("Consolidado de Primas") > -1 Then

                    ' The premium is the text after "Prima Total" and a run of spaces, up to the
                    ' line end. The liquidation is token 1 of the fourth line after "Prima Total".
                    vPrima = KUTICHIY(0, posfin, completo, "Prima Total             ", vbLf)
                    VFechaTexto = fDevuelveLinea(completo, "Prima Total", 0, 4)
                    Dim arrSplit() As String = Text.RegularExpressions.Regex.Split(VFechaTexto, " ")
                    vLIQ = arrSplit(1)


                    vFecIni = IIf(IsDate(vFecIni) = True, vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin) = True, vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExt, vRamo, xCia)

                    Exit For
                End If
            Next

            pdfReader.Close()
        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reads a credit note. Every page that contains "LIQUIDACIÓN DE ABONO" produces a row, because
    ''' the loop has no early exit. Values are read at fixed line offsets after "ACCIDENTES
    ''' PERSONALES".
    ''' </summary>
    Sub RIMAC_ACCPERSON_EXCLUSION(vFilename As String, vTipodoc As String, xCia As String)
        Dim pdfReader As New PdfReader(vFilename)
        Dim pdfPageCount = pdfReader.NumberOfPages
        Dim completo As String, vExt As String
        Dim VFechaInicio As String = ""
        Dim diccionario As New Dictionary(Of String, String)

        vExt = System.IO.Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        diccionario = pdfReader.Info
        Try
            InicializaVariables()
            vRamo = constvRamo
            For i = 1 To pdfPageCount
                Dim strategy As ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                completo = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, i, strategy)

                If completo.IndexOf("LIQUIDACIÓN DE ABONO") > -1 Then

                    vMoneda = IIf(completo.IndexOf("S/") > -1, "SOL", "DOL")


                    vPoliza = fDevuelveLinea(completo, "ACCIDENTES PERSONALES", 0, 2)
                    vLIQ = fDevuelveLinea(completo, "ACCIDENTES PERSONALES", 0, 3)
                    vCliente = fDevuelveLinea(completo, "ACCIDENTES PERSONALES", 0, 7)

                    ' The period is the sixth line after the liquidation text itself, so that text
                    ' must appear exactly as read. The start and end dates are that line's first
                    ' and last 10 characters.
                    VFechaInicio = fDevuelveLinea(completo, vLIQ, 0, 6)
                    vFecIni = VFechaInicio.Substring(0, 10).Trim
                    vFecFin = Microsoft.VisualBasic.Right(VFechaInicio, 10).Trim
                    ' The total is the text after "US$ -". The premium is the total divided by
                    ' 1.2154 and formatted with "00.000", so "121.54" gives 100, written as
                    ' "100.000". CDbl and Format use the current culture, and a non-numeric total
                    ' throws InvalidCastException.
                    vPrimaTOTAL = KUTICHIY(0, posfin, completo, "US$ -", vbLf)
                    vPrima = Format(CDbl(vPrimaTOTAL) / 1.2154, "00.000")
                    vFecIni = IIf(IsDate(vFecIni) = True, vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin) = True, vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    ' Each matching page makes both calls with the values read from that page.
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExt, vRamo, xCia)

                End If
            Next

            pdfReader.Close()
        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reads an endorsement certificate. It records only the policy and liquidation from page 1,
    ''' passing vTipodoc as the type.
    ''' </summary>
    Sub RIMAC_ACCPERSON_CONSTENDOSO(vFilename As String, vTipodoc As String, xCia As String)
        Dim pdfReader As New PdfReader(vFilename)
        Dim pdfPageCount = pdfReader.NumberOfPages
        Dim completo As String, vExt As String
        Dim sano As Integer = 0


        vExt = System.IO.Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim diccionario As New Dictionary(Of String, String), infoDoc As String
        diccionario = pdfReader.Info

        Try
            InicializaVariables()

            For i = 1 To pdfPageCount
                Dim strategy As ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy
                completo = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, i, strategy)
                vRamo = "ACCIDENTE PERSONAL"
                If i = 1 Then

                    ' Client and policy are both read as the text after "9102 " up to the line
                    ' end, so they hold the same value.
                    vCliente = KUTICHIY(0, posfin, completo, "9102 ", vbLf)
                    If completo.IndexOf("UNIVERSIDAD RICARDO PALMA") > -1 Then
                        vPoliza = vPoliza.Replace("02-", "00000")
                    End If
                    vPoliza = KUTICHIY(0, posfin, completo, "9102 ", vbLf)
                    ' For the specific contratante name, "E2-" is put in front of the policy, so
                    ' "345" becomes "E2-345".
                    If completo.IndexOf("UNIVERSIDAD RICARDO PALMA") > -1 Then
                        vPoliza = "E2-" & vPoliza
                    End If
                    ' The liquidation number follows "liquidación número " and ends at the next
                    ' space.
                    vLIQ = KUTICHIY(0, posfin, completo, "liquidación número ", " ")


                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExt, vRamo, xCia)
                    Exit For
                End If
            Next

            pdfReader.Close()
        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reads an endorsement certificate in another layout. The policy after "ACCIDENTES PERSONALES
    ''' Nro. " doubles as the liquidation identifier. The client line is read but only stored in the
    ''' shared field.
    ''' </summary>
    Sub RIMAC_ACCPERSON_CONSTENDOSO_NINGUNO(vFilename As String, vTipodoc As String, xCia As String)
        Dim pdfReader As New PdfReader(vFilename)
        Dim pdfPageCount = pdfReader.NumberOfPages
        Dim completo As String, vExt As String
        Dim sano As Integer = 0


        vExt = System.IO.Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim diccionario As New Dictionary(Of String, String), infoDoc As String
        diccionario = pdfReader.Info

        Try
            InicializaVariables()

            For i = 1 To pdfPageCount
                Dim strategy As ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy
                completo = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, i, strategy)
                vRamo = "ACCIDENTE PERSONAL"
                If i = 1 Then

                    vCliente = fDevuelveLinea(completo, "Contratante **", 0, 1)
                    vPoliza = KUTICHIY(0, posfin, completo, "ACCIDENTES PERSONALES Nro. ", vbLf)
                    vLIQ = vPoliza


                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExt, vRamo, xCia)
                    Exit For
                End If
            Next

            pdfReader.Close()
        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reads an endorsement certificate in a third layout. The policy is the first space-delimited
    ''' word on the line after "Póliza" and doubles as the liquidation identifier.
    ''' </summary>
    Sub RIMAC_ACCPERSON_CONSTENDOSO_PDFCreator(vFilename As String, vTipodoc As String, xCia As String)
        Dim pdfReader As New PdfReader(vFilename)
        Dim pdfPageCount = pdfReader.NumberOfPages
        Dim completo As String, VFechaTexto As String = "", vExt As String

        vExt = System.IO.Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim diccionario As New Dictionary(Of String, String), infoDoc As String
        diccionario = pdfReader.Info

        Try
            InicializaVariables()

            For i = 1 To pdfPageCount
                Dim strategy As ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy
                completo = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, i, strategy)
                vRamo = "ACCIDENTE PERSONAL"
                If i = 1 Then

                    VFechaTexto = fDevuelveLinea(completo, "Póliza", 0, 1)

                    ' If that line has no space, IndexOf returns -1 and Left throws
                    ' ArgumentException, which goes to the Catch.
                    vPoliza = Microsoft.VisualBasic.Left(VFechaTexto, VFechaTexto.IndexOf(" ")).Trim
                    vLIQ = vPoliza


                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExt, vRamo, xCia)

                    Exit For
                End If
            Next

            pdfReader.Close()
        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try
    End Sub

#End Region

End Module
