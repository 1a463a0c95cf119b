' Reads insurer PDF documents page by page with iTextSharp and pulls policy numbers, settlement
' numbers, clients, coverage dates, currency and premiums from the extracted text, for several
' SCTR health, SCTR pension and EPS layouts. Each public procedure opens a PdfReader on the given
' file and extracts each page's text with a SimpleTextExtractionStrategy. It calls
' InicializaVariables, tests a title phrase that identifies the layout, then finds fields by
' searching for fixed labels and line feeds. Parsed values sit in module-level fields such as
' vPoliza, posini and posfin, which the procedures overwrite, so two calls must never run at the
' same time. Results go to LlenaMatriz_SP and/or LlenaMatriz_IA, and on any exception the reader
' is closed and the exception rethrown.
Imports System.Text
Imports iTextSharp.text.pdf.parser
Imports iTextSharp.text.pdf
Partial Module CiaRamoTipo
    ''' <summary>
    ''' Module-level policy number shared by every procedure here and by the other parts of this
    ''' partial module; each matching page overwrites it before it is recorded.
    ''' </summary>
    Dim vPoliza As String

    Public Sub MAPFRE_SCTR_SALUD_EXCLUSION(vFilename As String, vTipodoc As String, xCia As String)
        ' The reader is opened outside the Try, so a missing or unreadable file raises to the
        ' caller.
        Dim pdfReader As New PdfReader(vFilename)
        Dim NumeroPaginas As Integer = pdfReader.NumberOfPages()
        Dim LineaTexto As String
        Dim vtexto1 As String

        'DEFINE QUE EXTENSION TIENE
        Dim Ifil As String = System.IO.Path.GetExtension(vFilename)
        ' Turns the extension into the bare upper-case form passed to LlenaMatriz_IA, e.g. ".pdf"
        ' becomes "PDF".
        Ifil = Ifil.Replace(".", "").ToUpper

        ' "SI" when the document has more than one page, otherwise "NO"; set once per file, before
        ' any page is read.
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")

        Dim information As Dictionary(Of String, String) = New Dictionary(Of String, String)
        information = pdfReader.Info

        Try

            ' Every page is scanned, and each page that carries the title phrase produces its own
            ' pair of records.
            For pagina As Integer = 1 To NumeroPaginas
                Dim texto As ITextExtractionStrategy = New SimpleTextExtractionStrategy
                LineaTexto = PdfTextExtractor.GetTextFromPage(pdfReader, pagina, texto)

                ' Called before any field is set on each page, so values parsed from an earlier
                ' page are not carried into the next one.
                InicializaVariables()
                vRamo = "SALUD"

                If LineaTexto.IndexOf("SEGURO COMPLEMENTARIO") > -1 Then

                    vMoneda = "SOL"

                    ' "Tasa Prima Resultante" is 21 characters, so adding 22 steps over the label
                    ' and the one character after it. If the label is absent, IndexOf gives -1 and
                    ' reading starts at position 21.
                    posini = LineaTexto.IndexOf("Tasa Prima Resultante") + 22

                    vCaracter = LineaTexto.Substring(posini, 1).Trim

                    ' Skips a colon and the character after it, repeating while one is found. For
                    ' "Tasa Prima Resultante : 12345 678" the first read hits ":", the loop moves
                    ' two places and stops on "1". A space trims to "" and also ends the loop.
                    While vCaracter = ":"
                        posini = posini + 2
                        vCaracter = LineaTexto.Substring(posini, 1).Trim
                    End While

                    ' The policy number runs up to the next space; the settlement number is the
                    ' rest of that same line.
                    posfin = LineaTexto.IndexOf(" ", posini)
                    vPoliza = LineaTexto.Substring(posini, posfin - posini).Trim

                    ' Resumes one past the space that ended the policy number, so vLIQ starts on
                    ' the token that follows it on the same line.
                    posini = LineaTexto.IndexOf(" ", posini) + 1
                    posfin = LineaTexto.IndexOf(vbLf, posini)
                    vLIQ = LineaTexto.Substring(posini, posfin - posini).Trim

                    'RUC CLIENTE
                    posini = LineaTexto.IndexOf(vbLf, posini) + 1
                    posfin = LineaTexto.IndexOf(vbLf, posini)
                    vCliente = LineaTexto.Substring(posini, posfin - posini).Trim

                    'INI
                    posini = LineaTexto.IndexOf("/")
                    If Not IsNumeric(LineaTexto.Substring(posini + 1, 1).Trim) Then
                        posini = LineaTexto.IndexOf("/", posini + 2)
                    End If
                    ' The start date is taken as the first 10 characters of the line after the
                    ' chosen slash, e.g. "dd/mm/yyyy".
                    posini = LineaTexto.IndexOf(vbLf, posini) + 1
                    vFecIni = LineaTexto.Substring(posini, 10).Trim
                    ' Text that IsDate rejects is replaced with "01/01/1900", so downstream code
                    ' always receives a parsable date string.
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")

                    'FIN
                    posini = posini + 11
                    vFecFin = LineaTexto.Substring(posini, 10).Trim
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")


                    'Primera Prima
                    posini = LineaTexto.IndexOf("contratante de la Póliza.")
                    posini = LineaTexto.IndexOf(vbLf, posini) + 1

                    'Segunda Prima
                    posini = LineaTexto.IndexOf(vbLf, posini) + 1
                    posfin = LineaTexto.IndexOf(vbLf, posini)
                    vPrima = LineaTexto.Substring(posini, posfin - posini).Trim

                    ' The total premium comes from fDevuelveLinea, which is given the "Prima
                    ' Total" label and the arguments 0 and 3.
                    vPrimaTOTAL = fDevuelveLinea(LineaTexto, "Prima Total", 0, 3)

                    ' Minus signs are stripped from both amounts, so a value written as "-150.00"
                    ' is stored as "150.00".
                    vPrima = vPrima.Replace("-", "")
                    vPrimaTOTAL = vPrimaTOTAL.Replace("-", "")

                    ' All arguments after xCia are fixed values; they are the same in every
                    ' LlenaMatriz_SP call in this module.
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    ' Here the literal "LIQ" is passed as the document type instead of vTipodoc,
                    ' unlike the policy and certificate procedures.
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, Ifil, vRamo, xCia)
                End If
            Next
            ' The reader is closed on both paths, and Throw rethrows the same exception with its
            ' stack trace intact.
            pdfReader.Close()
        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try

    End Sub

    Public Sub MAPFRE_SCTR_PENSION_POLIZA(vFilename As String, vTipodoc As String, xCia As String)
        Dim pdfReader As New PdfReader(vFilename)
        Dim NumeroPaginas As Integer = pdfReader.NumberOfPages()
        Dim LineaTexto As String
        Dim vtexto1 As String = ""

        'DEFINE QUE EXTENSION TIENE
        Dim Ifil As String = System.IO.Path.GetExtension(vFilename)
        Ifil = Ifil.Replace(".", "").ToUpper

        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")

        Dim information As Dictionary(Of String, String) = New Dictionary(Of String, String)
        information = pdfReader.Info

        Try

            For pagina As Integer = 1 To NumeroPaginas
                Dim texto As ITextExtractionStrategy = New SimpleTextExtractionStrategy
                LineaTexto = PdfTextExtractor.GetTextFromPage(pdfReader, pagina, texto)

                InicializaVariables()
                vRamo = "PENSION"

                ' Only the first page carrying this title is used; Exit For stops the scan, so the
                ' file produces at most one record.
                If LineaTexto.IndexOf("CONDICIONES PARTICULARES") > -1 Then
                    vtexto1 = fDevuelveLinea(LineaTexto, "CODIGO SBS", 0, 1)
                    ' Splits on single spaces, so the policy number is the first token of the line
                    ' returned for "CODIGO SBS". A leading space would make token 0 an empty
                    ' string.
                    Dim numArray() As String = System.Text.RegularExpressions.Regex.Split(vtexto1, " ")
                    vPoliza = numArray(0) 'numero de Certificado
                    ' The same certificate number is recorded both as policy and as settlement.
                    vLIQ = numArray(0) 'numero de Certificado
                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, Ifil, vRamo, xCia)
                    Exit For
                End If

            Next
            pdfReader.Close()
        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try

    End Sub

    Public Sub MAPFRE_SCTR_PENSION_CONSTANCIA(vFilename As String, vTipodoc As String, xCia As String)
        Dim pdfReader As New PdfReader(vFilename)
        Dim NumeroPaginas As Integer = pdfReader.NumberOfPages()
        Dim LineaTexto As String

        'DEFINE QUE EXTENSION TIENE
        Dim Ifil As String = System.IO.Path.GetExtension(vFilename)
        Ifil = Ifil.Replace(".", "").ToUpper

        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")

        Dim information As Dictionary(Of String, String) = New Dictionary(Of String, String)
        information = pdfReader.Info

        Try

            For pagina As Integer = 1 To NumeroPaginas
                Dim texto As ITextExtractionStrategy = New SimpleTextExtractionStrategy
                LineaTexto = PdfTextExtractor.GetTextFromPage(pdfReader, pagina, texto)

                InicializaVariables()
                vRamo = "PENSION"

                If LineaTexto.IndexOf("CONSTANCIA DE ASEGURAMIENTO") > -1 Then

                    ' Adding 4 skips "No." plus one space, so "No. 12345, ..." yields "12345"; the
                    ' number ends at the next comma.
                    posini = LineaTexto.IndexOf("No.") + 4
                    posfin = LineaTexto.IndexOf(",", posini)
                    vPoliza = LineaTexto.Substring(posini, posfin - posini).Trim

                    ' The settlement number is the whole line that follows the line holding the
                    ' insurer's web address.
                    posini = LineaTexto.IndexOf("www.mapfreperu.com")
                    posini = LineaTexto.IndexOf(vbLf, posini) + 1
                    posfin = LineaTexto.IndexOf(vbLf, posini)
                    vLIQ = LineaTexto.Substring(posini, posfin - posini).Trim

                    ' Unlike the policy procedures there is no Exit For, so every certificate page
                    ' adds its own record.
                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, Ifil, vRamo, xCia)
                End If

            Next
            pdfReader.Close()
        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try

    End Sub

    Public Sub MAPFRE_SCTR_SALUD_CONSTANCIA(vFilename As String, vTipodoc As String, xCia As String)
        Dim pdfReader As New PdfReader(vFilename)
        Dim NumeroPaginas As Integer = pdfReader.NumberOfPages()
        Dim LineaTexto As String

        'DEFINE QUE EXTENSION TIENE
        Dim Ifil As String = System.IO.Path.GetExtension(vFilename)
        Ifil = Ifil.Replace(".", "").ToUpper

        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")

        Dim information As Dictionary(Of String, String) = New Dictionary(Of String, String)
        information = pdfReader.Info

        Try

            For pagina As Integer = 1 To NumeroPaginas
                Dim texto As ITextExtractionStrategy = New SimpleTextExtractionStrategy
                LineaTexto = PdfTextExtractor.GetTextFromPage(pdfReader, pagina, texto)

                InicializaVariables()
                vRamo = "SALUD"

                If LineaTexto.IndexOf("CONSTANCIA DE ASEGURAMIENTO") > -1 Then

                    posini = LineaTexto.IndexOf("No.") + 4
                    posfin = LineaTexto.IndexOf(",", posini)
                    vPoliza = LineaTexto.Substring(posini, posfin - posini).Trim

                    posini = LineaTexto.IndexOf("www.mapfreperu.com")
                    posini = LineaTexto.IndexOf(vbLf, posini) + 1
                    posfin = LineaTexto.IndexOf(vbLf, posini)
                    vLIQ = LineaTexto.Substring(posini, posfin - posini).Trim

                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, Ifil, vRamo, xCia)
                End If

            Next
            pdfReader.Close()
        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try

    End Sub

    Public Sub MAPFRE_SCTR_SALUD_POLIZA(vFilename As String, vTipodoc As String, xCia As String)
        Dim pdfReader As New PdfReader(vFilename)
        Dim NumeroPaginas As Integer = pdfReader.NumberOfPages()
        Dim LineaTexto As String
        Dim vtexto1 As String = ""

        'DEFINE QUE EXTENSION TIENE
        Dim Ifil As String = System.IO.Path.GetExtension(vFilename)
        Ifil = Ifil.Replace(".", "").ToUpper

        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")

        Dim information As Dictionary(Of String, String) = New Dictionary(Of String, String)
        information = pdfReader.Info

        Try

            For pagina As Integer = 1 To NumeroPaginas
                Dim texto As ITextExtractionStrategy = New SimpleTextExtractionStrategy
                LineaTexto = PdfTextExtractor.GetTextFromPage(pdfReader, pagina, texto)

                InicializaVariables()
                vRamo = "SALUD"

                If LineaTexto.IndexOf("CONDICIONES PARTICULARES") > -1 Then
                    vtexto1 = fDevuelveLinea(LineaTexto, "SCTR SALUD", 0, 1)
                    Dim numArray() As String = System.Text.RegularExpressions.Regex.Split(vtexto1, " ")
                    vPoliza = numArray(0) 'numero de Certificado
                    vLIQ = numArray(0) 'numero de Certificado
                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, Ifil, vRamo, xCia)
                    Exit For
                End If

            Next
            pdfReader.Close()
        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try

    End Sub

    Public Sub MAPFRE_SCTR_SALUDPENSION_CONSTANCIA(vFilename As String, vTipodoc As String, xCia As String)
        Dim pdfReader As New PdfReader(vFilename)
        Dim NumeroPaginas As Integer = pdfReader.NumberOfPages()
        Dim LineaTexto As String

        'DEFINE QUE EXTENSION TIENE
        Dim Ifil As String = System.IO.Path.GetExtension(vFilename)
        Ifil = Ifil.Replace(".", "").ToUpper

        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")

        Dim information As Dictionary(Of String, String) = New Dictionary(Of String, String)
        information = pdfReader.Info
        Dim vPensiones As String = ""
        Try

            For pagina As Integer = 1 To NumeroPaginas
                Dim texto As ITextExtractionStrategy = New SimpleTextExtractionStrategy
                LineaTexto = PdfTextExtractor.GetTextFromPage(pdfReader, pagina, texto)

                InicializaVariables()

                ' This page type carries two policy numbers, so two records are written with the
                ' line of business passed as a literal; vRamo is not set here.
                If LineaTexto.IndexOf("CONSTANCIA DE ASEGURAMIENTO") > -1 Then

                    ' The first "No." is read up to a space and is recorded under "PENSION".
                    posini = LineaTexto.IndexOf("No.") + 4
                    posfin = LineaTexto.IndexOf(" ", posini)
                    vPoliza = LineaTexto.Substring(posini, posfin - posini).Trim

                    ' The second "No." is searched for from just past the first number and read up
                    ' to a comma; that number is recorded under "SALUD".
                    posini = LineaTexto.IndexOf("No.", posini) + 4
                    posfin = LineaTexto.IndexOf(",", posini)
                    vPensiones = LineaTexto.Substring(posini, posfin - posini).Trim

                    ' Both records share the settlement number taken from the line after the web
                    ' address line.
                    posini = LineaTexto.IndexOf("www.mapfreperu.com")
                    posini = LineaTexto.IndexOf(vbLf, posini) + 1
                    posfin = LineaTexto.IndexOf(vbLf, posini)
                    vLIQ = LineaTexto.Substring(posini, posfin - posini).Trim

                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, Ifil, "PENSION", xCia)
                    LlenaMatriz_IA(vPensiones, vLIQ, vTipodoc, vLIQ, vFilename, Ifil, "SALUD", xCia)
                End If

            Next
            pdfReader.Close()
        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try

    End Sub

    Public Sub MAPFRE_SCTR_SALUDPENSION_CONSTANCIA_WORD(vFilename As String, vTipodoc As String, xCia As String)
        Dim pdfReader As New PdfReader(vFilename)
        Dim NumeroPaginas As Integer = pdfReader.NumberOfPages()
        Dim LineaTexto As String

        'DEFINE QUE EXTENSION TIENE
        Dim Ifil As String = System.IO.Path.GetExtension(vFilename)
        Ifil = Ifil.Replace(".", "").ToUpper

        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")

        Dim information As Dictionary(Of String, String) = New Dictionary(Of String, String)
        information = pdfReader.Info
        Dim vPensiones As String = ""
        Try

            For pagina As Integer = 1 To NumeroPaginas
                Dim texto As ITextExtractionStrategy = New SimpleTextExtractionStrategy
                LineaTexto = PdfTextExtractor.GetTextFromPage(pdfReader, pagina, texto)

                InicializaVariables()

                If LineaTexto.IndexOf("CONSTANCIA DE ASEGURAMIENTO") > -1 Then
                    ' vConteo and the module-level posfin are handed to KUTICHIY with a start
                    ' label and an end delimiter for each field.
                    Dim vConteo As Integer = 0

                    vPoliza = KUTICHIY(vConteo, posfin, LineaTexto, "Pensiones No. ", " ")
                    ' Reset to 0 so the second call starts from the same counter value as the
                    ' first.
                    vConteo = 0
                    vPensiones = KUTICHIY(vConteo, posfin, LineaTexto, "Salud No. ", ",")
                    ' This layout has no separate settlement line, so the pension policy number is
                    ' used as the settlement number.
                    vLIQ = vPoliza

                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, Ifil, "PENSION", xCia)
                    LlenaMatriz_IA(vPensiones, vLIQ, vTipodoc, vLIQ, vFilename, Ifil, "SALUD", xCia)

                End If

            Next
            pdfReader.Close()
        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try

    End Sub

    Public Sub MAPFRE_EPS_EPS_RENOVACION(vFilename As String, vTipodoc As String, xCia As String)

        Dim pdfReader As New PdfReader(vFilename)
        Dim NumeroPaginas As Integer = pdfReader.NumberOfPages()
        Dim LineaTexto As String
        Dim vtexto1 As String

        'DEFINE QUE EXTENSION TIENE
        Dim Ifil As String = System.IO.Path.GetExtension(vFilename)
        Ifil = Ifil.Replace(".", "").ToUpper

        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")

        Dim information As Dictionary(Of String, String) = New Dictionary(Of String, String)
        information = pdfReader.Info

        Try

            For pagina As Integer = 1 To NumeroPaginas
                Dim texto As ITextExtractionStrategy = New SimpleTextExtractionStrategy
                LineaTexto = PdfTextExtractor.GetTextFromPage(pdfReader, pagina, texto)

                InicializaVariables()
                vRamo = "EPS"

                If LineaTexto.IndexOf("PRE FACTURA - SALUD REGULAR") > -1 Then

                    ' "SOL" only when the exact text "Moneda: SOLES" is present; any other page is
                    ' treated as "DOL".
                    vMoneda = IIf(LineaTexto.IndexOf("Moneda: SOLES") > -1, "SOL", "DOL")

                    ' From "Total General" the code skips to the next line plus 4 more characters,
                    ' then to the line after that plus one more. The premium is the text from
                    ' there to the next space.
                    posini = LineaTexto.IndexOf("Total General")
                    posini = LineaTexto.IndexOf(vbLf, posini) + 5
                    posini = LineaTexto.IndexOf(vbLf, posini) + 2
                    posfin = LineaTexto.IndexOf(" ", posini)
                    vPrima = LineaTexto.Substring(posini, posfin - posini).Trim

                    ' The policy is everything from the following line to the end of the page
                    ' text, trimmed.
                    posini = LineaTexto.IndexOf(vbLf, posini) + 1
                    vPoliza = LineaTexto.Substring(posini, LineaTexto.Length - posini).Trim


                    ' The settlement number is the first space-delimited token on the line below
                    ' the "IGV Valor Total" header.
                    posini = LineaTexto.IndexOf("IGV Valor Total")
                    posini = LineaTexto.IndexOf(vbLf, posini) + 1
                    posfin = LineaTexto.IndexOf(" ", posini)
                    vLIQ = LineaTexto.Substring(posini, posfin - posini).Trim

                    'Fecha de Inicio de Cobertura
                    posini = LineaTexto.IndexOf("Vigencia de Cobertura: ") + 23
                    vFecIni = LineaTexto.Substring(posini, 10).Trim
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")

                    'Fecha Final de Cobertura
                    posini = posini + 14
                    vFecFin = LineaTexto.Substring(posini, 10).Trim
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    ' "Contratante:" is 12 characters; adding 13 also skips the space after it,
                    ' and the client runs to the end of that line.
                    posini = LineaTexto.IndexOf("Contratante:") + 13
                    posfin = LineaTexto.IndexOf(vbLf, posini)
                    vCliente = LineaTexto.Substring(posini, posfin - posini).Trim

                    ' A premium record is written for every page that matches, but the settlement
                    ' record below is written only when the match is on page 1.
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")

                    If pagina = 1 Then
                        LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, Ifil, vRamo, xCia)
                    End If
                End If

            Next
            pdfReader.Close()
        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try

    End Sub

    Public Sub MAPFRE_EPS_EPS_FACTURA_JasperReports(vFilename As String, vTipodoc As String, xCia As String)

        Dim pdfReader As New PdfReader(vFilename)
        Dim NumeroPaginas As Integer = pdfReader.NumberOfPages()
        Dim LineaTexto As String

        'DEFINE QUE EXTENSION TIENE
        Dim Ifil As String = System.IO.Path.GetExtension(vFilename)
        Ifil = Ifil.Replace(".", "").ToUpper

        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")

        Dim information As Dictionary(Of String, String) = New Dictionary(Of String, String)
        information = pdfReader.Info

        Try

            For pagina As Integer = 1 To NumeroPaginas
                Dim texto As ITextExtractionStrategy = New SimpleTextExtractionStrategy
                LineaTexto = PdfTextExtractor.GetTextFromPage(pdfReader, pagina, texto)

                InicializaVariables()
                vRamo = "EPS"

                ' Writes no premium record; only the first page's policy and settlement numbers
                ' are recorded, although InicializaVariables and the title test run on every page.
                If LineaTexto.IndexOf("FACTURA ELECTRONICA") > -1 Then

                    ' Both values come from fDevuelveLinea: the policy uses the ": POLIZA " label
                    ' with 0 and 1, the settlement uses "R.U.C." with 0 and 2.
                    vPoliza = fDevuelveLinea(LineaTexto, ": POLIZA ", 0, 1)
                    vLIQ = fDevuelveLinea(LineaTexto, "R.U.C.", 0, 2)

                    If pagina = 1 Then
                        LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, Ifil, vRamo, xCia)
                    End If

                End If

            Next
            pdfReader.Close()
        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try

    End Sub

    Public Sub MAPFRE_EPS_EPS_RENOVACION_PScript5(vFilename As String, vTipodoc As String, xCia As String)

        Dim pdfReader As New PdfReader(vFilename)
        Dim NumeroPaginas As Integer = pdfReader.NumberOfPages()
        Dim LineaTexto As String
        Dim vtexto1 As String = ""
        Dim Arr() As String

        'DEFINE QUE EXTENSION TIENE
        Dim Ifil As String = System.IO.Path.GetExtension(vFilename)
        Ifil = Ifil.Replace(".", "").ToUpper

        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")

        Dim information As Dictionary(Of String, String) = New Dictionary(Of String, String)
        information = pdfReader.Info

        Try

            For pagina As Integer = 1 To NumeroPaginas
                Dim texto As ITextExtractionStrategy = New SimpleTextExtractionStrategy
                LineaTexto = PdfTextExtractor.GetTextFromPage(pdfReader, pagina, texto)

                InicializaVariables()
                vRamo = "EPS"

                If LineaTexto.IndexOf("PRE FACTURA - SALUD REGULAR") > -1 Then

                    ' The currency test here matches "SOLES" anywhere on the page, which is looser
                    ' than the test in MAPFRE_EPS_EPS_RENOVACION.
                    vMoneda = IIf(LineaTexto.IndexOf("SOLES") > -1, "SOL", "DOL")

                    ' Two layouts are told apart by whether the line returned for "IMPORTES DE LA
                    ' DECLARACIÓN" parses as a date.
                    vtexto1 = fDevuelveLinea(LineaTexto, "IMPORTES DE LA DECLARACIÓN", 0, 3)
                    If IsDate(vtexto1) Then
                        vtexto1 = fDevuelveLinea(LineaTexto, "Glosa:", 0, 1)

                        ' In the date layout the "Glosa:" line is split on single spaces; token 6
                        ' is the premium and token 3 the settlement. A line with fewer tokens
                        ' raises IndexOutOfRangeException, which closes the reader and propagates.
                        Arr = System.Text.RegularExpressions.Regex.Split(vtexto1, " ")
                        vPrima = Arr(6)
                        vLIQ = Arr(3)

                        vPoliza = KUTICHIY(0, posfin, LineaTexto, "Número de contrato: ", vbLf)
                        vCliente = fDevuelveLinea(LineaTexto, "Contacto:", 0, 1)
                        ' The end date must be read first, because the start date is then located
                        ' by using the end date plus a space as its label; swapping these two
                        ' lines breaks the start date.
                        vFecFin = KUTICHIY(0, posfin, LineaTexto, "Cobertura: al ", " ")
                        vFecIni = KUTICHIY(0, posfin, LineaTexto, vFecFin & " ", vbLf)

                    Else
                        ' In the other layout the already fetched line is split directly; token 2
                        ' is the premium and token 4 the settlement.
                        Arr = System.Text.RegularExpressions.Regex.Split(vtexto1, " ")
                        vPrima = Arr(2)
                        vLIQ = Arr(4)

                        vCliente = fDevuelveLinea(LineaTexto, "Vigencia de Cobertura:", 0, 2)
                        vPoliza = KUTICHIY(0, posfin, LineaTexto, "Oficina: CAMINOS DEL INCA ", vbLf)
                        ' The raw policy text after the office label is passed through SinCEROS
                        ' before it is recorded.
                        vPoliza = SinCEROS(vPoliza)
                        vFecIni = KUTICHIY(0, posfin, LineaTexto, "Inicio de vigencia: ", vbLf)
                        vFecFin = KUTICHIY(0, posfin, LineaTexto, "Vigencia de Cobertura: ", " ")

                    End If

                    ' Applied to both branches, so either layout sends "01/01/1900" when a date
                    ' does not parse.
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")

                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, Ifil, vRamo, xCia)

                End If

            Next
            pdfReader.Close()
        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try

    End Sub

    Public Sub MAPFRE_EPS_EPS_INCLUSION_PScript5(vFilename As String, vTipodoc As String, xCia As String)

        Dim pdfReader As New PdfReader(vFilename)
        Dim NumeroPaginas As Integer = pdfReader.NumberOfPages()
        Dim LineaTexto As String
        Dim vtexto1 As String = ""
        Dim Arr() As String

        'DEFINE QUE EXTENSION TIENE
        Dim Ifil As String = System.IO.Path.GetExtension(vFilename)
        Ifil = Ifil.Replace(".", "").ToUpper

        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")

        Dim information As Dictionary(Of String, String) = New Dictionary(Of String, String)
        information = pdfReader.Info

        Try

            For pagina As Integer = 1 To NumeroPaginas
                Dim texto As ITextExtractionStrategy = New SimpleTextExtractionStrategy
                LineaTexto = PdfTextExtractor.GetTextFromPage(pdfReader, pagina, texto)

                InicializaVariables()
                vRamo = "EPS"

                If LineaTexto.IndexOf("PRE FACTURA - SALUD REGULAR") > -1 Then

                    ' "SOL" only when "SOLES Moneda" appears; otherwise "DOL".
                    vMoneda = IIf(LineaTexto.IndexOf("SOLES Moneda") > -1, "SOL", "DOL")

                    vtexto1 = fDevuelveLinea(LineaTexto, "IMPORTES DE LA DECLARACIÓN", 0, 3)
                    ' The line returned for "IMPORTES DE LA DECLARACIÓN" is split on single
                    ' spaces; token 2 is the premium and token 4 the settlement, and a shorter
                    ' line raises IndexOutOfRangeException.
                    Arr = System.Text.RegularExpressions.Regex.Split(vtexto1, " ")
                    vPrima = Arr(2)
                    vLIQ = Arr(4)

                    vCliente = fDevuelveLinea(LineaTexto, "Vigencia de Cobertura:", 0, 2)
                    ' Same field lookups as the non-date branch of
                    ' MAPFRE_EPS_EPS_RENOVACION_PScript5. The start and end dates come from
                    ' different labels, so their order here does not matter.
                    vPoliza = KUTICHIY(0, posfin, LineaTexto, "Oficina: CAMINOS DEL INCA ", vbLf)
                    vPoliza = SinCEROS(vPoliza)
                    vFecIni = KUTICHIY(0, posfin, LineaTexto, "Inicio de vigencia: ", vbLf)
                    vFecFin = KUTICHIY(0, posfin, LineaTexto, "Vigencia de Cobertura: ", " ")

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")

                    ' A premium record and a settlement record are written for every matching
                    ' page, not only page 1.
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, Ifil, vRamo, xCia)

                End If

            Next
            pdfReader.Close()
        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try

    End Sub

End Module
