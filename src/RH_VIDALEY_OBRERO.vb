' Pulls policy number, settlement number, coverage dates, currency, client and premium out of the
' plain text of insurer PDF documents and hands each set found to LlenaMatriz_SP and
' LlenaMatriz_IA. Each public sub handles one document layout. It opens the file with iTextSharp's
' PdfReader, extracts each page's text, checks for a marker phrase for that layout, and cuts the
' values out by label positions and fixed character offsets. Parsed values live in module-level
' fields that every sub shares and InicializaVariables clears, so only one parse may run at a
' time. Some subs reset those fields on every page and can write one record pair per matching
' page; others reset once per file, and several stop after the first matching page.
Imports System.Text.RegularExpressions
Imports CapaNegocio
Imports iTextSharp.text.pdf
Imports iTextSharp.text.pdf.parser

Imports System.IO


Module RH_VIDALEY_OBRERO

    ''' <summary>
    ''' Branch tag copied into vRamo before parsing and sent with every record. Only the RIMAC sub
    ''' replaces it, and only when its policy lookup reports another branch.
    ''' </summary>
    Private constvRamo As String = "VIDA LEY OBREROS"
    ''' <summary>
    ''' Raw text cut from the page. The two date strings are checked with IsDate or ValidandoFECHA
    ''' before they are written, while vPoliza is passed on exactly as cut.
    ''' </summary>
    Private vPoliza, vFecIni, vFecFin As String
    Private vPFecIni, vPFecFin As Date
    ''' <summary>
    ''' Premiums stay as text. Only the POSITIVA renewal turns vPrima into a number, and the
    ''' exclusion subs strip minus signs. vPrimaTOTAL stays empty in every sub that never assigns
    ''' it.
    ''' </summary>
    Private vPrima, vPrimaTOTAL As String
    Private vPPrima As Double
    ''' <summary>
    ''' vLIQ holds the number read after the liquidation or proforma label, and it goes to
    ''' LlenaMatriz_IA in both its second and fourth arguments.
    ''' </summary>
    Private vLIQ, VPLIQ As String
    Private vMoneda, vCliente, vRamo As String
    Private vPFilename, vPExtension, vPTipoDoc As String
    ''' <summary>
    ''' vVariasPaginas is set by every sub to "SI" when the PDF has more than one page and "NO"
    ''' otherwise.
    ''' </summary>
    Private vTieneEmision, vVariasPaginas, VCia As String
    Private vFecFinXX As String = ""
    ''' <summary>
    ''' Shared cursors into the page text. posini usually marks where a value starts and posfin
    ''' where it ends; several KUTICHIY calls also receive one of them as an argument. Because they
    ''' are module fields, their values carry over from one step to the next.
    ''' </summary>
    Private posini, posfin As Integer
    Private vCaracter As String = ""


    ''' <summary>
    ''' Clears the parsed text fields and puts both cursors back at 1, so a page does not inherit
    ''' the previous page's values. vRamo is cleared here and set again by each caller, but vCliente
    ''' is not touched and keeps its last value until it is reassigned.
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

    ''' <summary>
    ''' Renewal layout whose extracted text repeats labels twice ("Asegurado Asegurado : : "). It
    ''' writes one record pair for every page containing "LIQUIDACION  DE  PRIMA", reading each
    ''' value from its label up to the next line feed or space.
    ''' </summary>
    Sub PACIFICO_VIDALEY_OBRERO_RENOVACION_CRYSTALREPORT(vFilename As String, vTipodoc As String, xCia As String)

        Dim drPDF As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim npags As Integer = drPDF.NumberOfPages
        Dim vTextoOriginal As String
        ' Extension without the dot, in upper case: "Report.pdf" gives "PDF", and a name with no
        ' extension gives an empty string. This value goes only to LlenaMatriz_IA.
        Dim vExtension As String = Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(drPDF.NumberOfPages > 1, "SI", "NO")

        Dim data As System.Collections.Generic.Dictionary(Of String, String) = New System.Collections.Generic.Dictionary(Of String, String)
        data = drPDF.Info

        ' Any exception on a page ends the whole file. Records already added for earlier pages
        ' stay, later pages are skipped, and the error is raised to the caller. The reader is
        ' opened outside the Try, so an unreadable path still reaches the caller.
        Try

            For ipag As Integer = 1 To npags
                ' A new strategy is needed for each page: SimpleTextExtractionStrategy accumulates
                ' text, so reusing one strategy would mix earlier pages into later ones.
                Dim strategy As ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()

                vTextoOriginal = PdfTextExtractor.GetTextFromPage(drPDF, ipag, strategy)

                ' The reset happens per page, so each matching page builds its record from its own
                ' text; vCliente is the exception.
                InicializaVariables()

                vRamo = constvRamo
                ' The marker must match exactly, including the doubled spaces. Pages without it
                ' write nothing. IndexOf with a string argument compares using the current
                ' culture.
                If vTextoOriginal.IndexOf("LIQUIDACION  DE  PRIMA") > -1 Then

                    ' The client value follows a doubled label, so the length kept is half the
                    ' distance from the returned position to the next line feed. Math.Round uses
                    ' round-half-to-even: a start at 100 with a line feed at 141 gives 20.5, which
                    ' rounds to 20 characters.
                    posini = PosicionCadena(0, vTextoOriginal, "Asegurado Asegurado : : ")
                    posfin = vTextoOriginal.IndexOf(vbLf, posini)
                    posfin = Math.Round((posfin - posini) / 2, 0)
                    vCliente = vTextoOriginal.Substring(posini, posfin).Trim
                    ' The offset given to PosicionCadena is two past the first "Vigencia  : "
                    ' match. With no match, IndexOf returns -1 and the offset becomes 1.
                    posini = vTextoOriginal.IndexOf("Vigencia  : ") + 2
                    posini = PosicionCadena(posini, vTextoOriginal, "Vigencia  :")

                    ' The start date runs up to the first "al" after posini. The end date begins
                    ' three characters later, skipping "al" and one space, and runs to the line
                    ' feed. If "al" is missing, posfin is -1 and Substring throws, which ends the
                    ' whole file.
                    posfin = vTextoOriginal.IndexOf("al", posini)
                    vFecIni = vTextoOriginal.Substring(posini, posfin - posini).Trim

                    posini = posfin + 3
                    posfin = vTextoOriginal.IndexOf(vbLf, posini)
                    vFecFin = vTextoOriginal.Substring(posini, posfin - posini).Trim


                    ' Currency is tested over the whole page: any "S/" anywhere, even outside the
                    ' amounts, marks the record SOL; otherwise it is DOL.
                    vMoneda = IIf(vTextoOriginal.IndexOf("S/") > -1, "SOL", "DOL")
                    posini = PosicionCadena(0, vTextoOriginal, "LIQUIDACION  DE  PRIMA      Nº ")
                    ' The settlement number ends at the first space after the label.
                    posfin = vTextoOriginal.IndexOf(" ", posini)
                    vLIQ = vTextoOriginal.Substring(posini, posfin - posini).Trim

                    posini = PosicionCadena(0, vTextoOriginal, "POLIZA N°")
                    posfin = vTextoOriginal.IndexOf(vbLf, posini)
                    vPoliza = vTextoOriginal.Substring(posini, posfin - posini).Trim

                    ' One character past the position returned for the doubled premium label is
                    ' skipped before reading to the end of the line.
                    posini = PosicionCadena(0, vTextoOriginal, "PRIMA COMERCIAL PRIMA COMERCIAL :") + 1
                    posfin = vTextoOriginal.IndexOf(vbLf, posini)
                    vPrima = vTextoOriginal.Substring(posini, posfin - posini).Trim


                    ' A string that fails IsDate, including the empty string left by
                    ' InicializaVariables, is replaced with a fixed fallback date string before
                    ' the record is written. IsDate judges the string by the current culture.
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    ' Each matching page adds one entry through LlenaMatriz_SP and one through
                    ' LlenaMatriz_IA. vPrimaTOTAL is still empty because this layout never fills
                    ' it. The trailing literal arguments are identical in every sub of this
                    ' module.
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExtension, vRamo, xCia)

                End If
            Next

            ' Close runs on both the normal path and the error path. The bare Throw rethrows with
            ' the original stack trace.
            drPDF.Close()

        Catch ex As Exception
            drPDF.Close()
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Same page walk as the Crystal Reports variant. It differs in the policy lookup, which
    ''' prefers the doubled policy label, and in using the single "PRIMA COMERCIAL : " label with no
    ''' extra skipped character.
    ''' </summary>
    Sub PACIFICO_VIDALEY_OBRERO_RENOVACION_NINGUNO(vFilename As String, vTipodoc As String, xCia As String)

        Dim drPDF As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim npags As Integer = drPDF.NumberOfPages
        Dim vTextoOriginal As String
        Dim vExtension As String = Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(drPDF.NumberOfPages > 1, "SI", "NO")

        Dim data As System.Collections.Generic.Dictionary(Of String, String) = New System.Collections.Generic.Dictionary(Of String, String)
        data = drPDF.Info

        Try

            For ipag As Integer = 1 To npags
                Dim strategy As ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()

                vTextoOriginal = PdfTextExtractor.GetTextFromPage(drPDF, ipag, strategy)

                InicializaVariables()

                vRamo = constvRamo
                If vTextoOriginal.IndexOf("LIQUIDACION  DE  PRIMA") > -1 Then

                    ' The client label and value appear twice here too, so half of the remaining
                    ' line is kept, rounded as in the Crystal Reports variant.
                    posini = PosicionCadena(0, vTextoOriginal, "Asegurado Asegurado : : ")
                    posfin = vTextoOriginal.IndexOf(vbLf, posini)
                    posfin = Math.Round((posfin - posini) / 2, 0)
                    vCliente = vTextoOriginal.Substring(posini, posfin).Trim
                    posini = vTextoOriginal.IndexOf("Vigencia  : ") + 2
                    posini = PosicionCadena(posini, vTextoOriginal, "Vigencia  :")

                    posfin = vTextoOriginal.IndexOf("al", posini)
                    vFecIni = vTextoOriginal.Substring(posini, posfin - posini).Trim

                    posini = posfin + 3
                    posfin = vTextoOriginal.IndexOf(vbLf, posini)
                    vFecFin = vTextoOriginal.Substring(posini, posfin - posini).Trim

                    vMoneda = IIf(vTextoOriginal.IndexOf("S/") > -1, "SOL", "DOL")
                    posini = PosicionCadena(0, vTextoOriginal, "LIQUIDACION  DE  PRIMA      Nº ")
                    posfin = vTextoOriginal.IndexOf(" ", posini)
                    vLIQ = vTextoOriginal.Substring(posini, posfin - posini).Trim

                    ' When the doubled "POLIZA N° POLIZA N° " label exists, the policy ends at the
                    ' next space. Otherwise it is read after "POLIZA N°" up to the line feed.
                    If vTextoOriginal.IndexOf("POLIZA N° POLIZA N° ") > -1 Then
                        posini = PosicionCadena(0, vTextoOriginal, "POLIZA N° POLIZA N° ")
                        posfin = vTextoOriginal.IndexOf(" ", posini)
                    Else
                        posini = PosicionCadena(0, vTextoOriginal, "POLIZA N°")
                        posfin = vTextoOriginal.IndexOf(vbLf, posini)
                    End If
                    vPoliza = vTextoOriginal.Substring(posini, posfin - posini).Trim

                    posini = PosicionCadena(0, vTextoOriginal, "PRIMA COMERCIAL : ")
                    posfin = vTextoOriginal.IndexOf(vbLf, posini)
                    vPrima = vTextoOriginal.Substring(posini, posfin - posini).Trim


                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExtension, vRamo, xCia)

                End If
            Next

            drPDF.Close()

        Catch ex As Exception
            drPDF.Close()
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Client, policy and premium come from helper lookups rather than offsets. The dates and the
    ''' settlement number are still cut by position, as in the variants above.
    ''' </summary>
    Sub PACIFICO_VIDALEY_OBRERO_RENOVACION_PDFCREATOR(vFilename As String, vTipodoc As String, xCia As String)

        Dim drPDF As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim npags As Integer = drPDF.NumberOfPages
        Dim vTextoOriginal As String
        Dim vExtension As String = Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(drPDF.NumberOfPages > 1, "SI", "NO")

        Dim data As System.Collections.Generic.Dictionary(Of String, String) = New System.Collections.Generic.Dictionary(Of String, String)
        data = drPDF.Info

        Try

            For ipag As Integer = 1 To npags
                Dim strategy As ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()

                vTextoOriginal = PdfTextExtractor.GetTextFromPage(drPDF, ipag, strategy)

                InicializaVariables()

                vRamo = constvRamo
                If vTextoOriginal.IndexOf("LIQUIDACION  DE  PRIMA") > -1 Then

                    ' Across this module, the third argument of fDevuelveLinea is 0 or a position
                    ' just past a first match of the label; the position form is used where a
                    ' later occurrence is wanted. Here the client comes from the doubled
                    ' "Asegurado Asegurado" label.
                    vCliente = fDevuelveLinea(vTextoOriginal, "Asegurado Asegurado", 0, 2)

                    posini = vTextoOriginal.IndexOf("Vigencia  : ") + 2
                    posini = PosicionCadena(posini, vTextoOriginal, "Vigencia  :")

                    posfin = vTextoOriginal.IndexOf("al", posini)
                    vFecIni = vTextoOriginal.Substring(posini, posfin - posini).Trim

                    posini = posfin + 3
                    posfin = vTextoOriginal.IndexOf(vbLf, posini)
                    vFecFin = vTextoOriginal.Substring(posini, posfin - posini).Trim


                    vMoneda = IIf(vTextoOriginal.IndexOf("S/") > -1, "SOL", "DOL")
                    posini = PosicionCadena(0, vTextoOriginal, "LIQUIDACION  DE  PRIMA      Nº ")
                    posfin = vTextoOriginal.IndexOf(" ", posini)
                    vLIQ = vTextoOriginal.Substring(posini, posfin - posini).Trim

                    ' KUTICHIY receives posfin as the settlement-number cut left it. The policy is
                    ' the text after "POLIZA N° " up to a space.
                    vPoliza = KUTICHIY(0, posfin, vTextoOriginal, "POLIZA N° ", " ")

                    vPrima = fDevuelveLinea(vTextoOriginal, "PRIMA COMERCIAL PRIMA", 0, 1)

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExtension, vRamo, xCia)

                End If
            Next

            drPDF.Close()

        Catch ex As Exception
            drPDF.Close()
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Layout with single-spaced labels ("LIQUIDACION DE PRIMA", "Vigencia : al "). The end date is
    ''' read first, and the start date is then searched for from a point past that label.
    ''' </summary>
    Sub PACIFICO_VIDALEY_OBRERO_RENOVACION_PScript5(vFilename As String, vTipodoc As String, xCia As String)

        Dim drPDF As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim npags As Integer = drPDF.NumberOfPages
        Dim vTextoOriginal As String
        ' This local vCaracter hides the module field of the same name inside this sub.
        Dim vCaracter As String = ""
        Dim vExtension As String = Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(drPDF.NumberOfPages > 1, "SI", "NO")

        Dim data As System.Collections.Generic.Dictionary(Of String, String) = New System.Collections.Generic.Dictionary(Of String, String)
        data = drPDF.Info

        Try

            For ipag As Integer = 1 To npags
                Dim strategy As ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()

                vTextoOriginal = PdfTextExtractor.GetTextFromPage(drPDF, ipag, strategy)

                InicializaVariables()

                vRamo = constvRamo
                If vTextoOriginal.IndexOf("LIQUIDACION DE PRIMA") > -1 Then

                    vCliente = fDevuelveLinea(vTextoOriginal, "Asegurado Asegurado", 0, 2)

                    ' Text after "Vigencia : al " is stored as the end date. The start date is
                    ' searched for from 10 characters past that label; if the label is absent, -1
                    ' + 10 makes the start 9.
                    vFecFin = KUTICHIY(0, posfin, vTextoOriginal, "Vigencia : al ", " ")
                    posini = vTextoOriginal.IndexOf("Vigencia : al ") + 10
                    vFecIni = KUTICHIY(posini, 2000, vTextoOriginal, "Vigencia : ", " ")


                    vMoneda = IIf(vTextoOriginal.IndexOf("S/") > -1, "SOL", "DOL")
                    ' The settlement number is the text after "PRIMA Nº " up to a space, passing
                    ' posfin as it stands after the reset.
                    vLIQ = KUTICHIY(0, posfin, vTextoOriginal, "PRIMA Nº ", " ")

                    vPoliza = KUTICHIY(0, posfin, vTextoOriginal, "POLIZA N° ", " ")

                    ' Only the premium is still cut by hand here, reading from the "PRIMA
                    ' COMERCIAL : " position to the line feed. If no line feed follows, posfin is
                    ' -1 and Substring throws.
                    posini = PosicionCadena(0, vTextoOriginal, "PRIMA COMERCIAL : ")
                    posfin = vTextoOriginal.IndexOf(vbLf, posini)
                    vPrima = vTextoOriginal.Substring(posini, posfin - posini).Trim

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExtension, vRamo, xCia)

                End If
            Next

            drPDF.Close()

        Catch ex As Exception
            drPDF.Close()
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Adjustment documents marked "DOCUMENTO DE AJUSTE DE PRIMAS". Each such page gives one record
    ''' pair, with alternate labels tried for the settlement number, the policy and the premium.
    ''' </summary>
    Sub PACIFICO_VIDALEY_OBRERO_INCLUSION(vFilename As String, vTipodoc As String, xCia As String)

        Dim drPDF As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim npags As Integer = drPDF.NumberOfPages
        Dim vTextoOriginal As String
        Dim vExtension As String = Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(drPDF.NumberOfPages > 1, "SI", "NO")

        Dim data As System.Collections.Generic.Dictionary(Of String, String) = New System.Collections.Generic.Dictionary(Of String, String)
        data = drPDF.Info

        Try

            For ipag As Integer = 1 To npags
                Dim strategy As ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()

                vTextoOriginal = PdfTextExtractor.GetTextFromPage(drPDF, ipag, strategy)


                InicializaVariables()

                vRamo = constvRamo
                If vTextoOriginal.IndexOf("DOCUMENTO DE AJUSTE DE PRIMAS") > -1 Then

                    ' A KUTICHIY result of "ERR" is treated as a failed lookup, which triggers the
                    ' alternate label.
                    vLIQ = KUTICHIY(0, posfin, vTextoOriginal, "Nº ", vbLf)
                    If vLIQ = "ERR" Then
                        vLIQ = KUTICHIY(0, posfin, vTextoOriginal, "PRIMA Nº: ", vbLf)
                    End If

                    ' The dates are taken as the first two dd/mm/yyyy patterns on the page,
                    ' starting two characters before a slash. For example, a slash at index 52
                    ' gives a 10-character window from 50, and the next search starts at 60, past
                    ' that window's own slashes. A page with no slash makes the start -3, and
                    ' Substring throws.
                    posini = vTextoOriginal.IndexOf("/") - 2
                    vFecIni = vTextoOriginal.Substring(posini, 10).Trim
                    posini = posini + 10
                    posini = vTextoOriginal.IndexOf("/", posini) - 2
                    vFecFin = vTextoOriginal.Substring(posini, 10).Trim


                    ' The "IZA N°: " label is the alternate tried when "POLIZA : " returns "ERR".
                    vPoliza = KUTICHIY(0, posfin, vTextoOriginal, "POLIZA : ", vbLf)
                    If vPoliza = "ERR" Then
                        vPoliza = KUTICHIY(0, posfin, vTextoOriginal, "IZA N°: ", vbLf)
                    End If

                    ' In this layout, currency depends on the word "SOLES" rather than on "S/".
                    vMoneda = IIf(vTextoOriginal.IndexOf("SOLES") > -1, "SOL", "DOL")

                    vCliente = fDevuelveLinea(vTextoOriginal, "Asegurado", 0, 1)

                    ' The premium is searched for from two past the first "TOTAL  A". If the
                    ' result is not numeric, the word before " PRIMA NETA" on its line is used
                    ' instead.
                    vPrima = fDevuelveLinea(vTextoOriginal, "TOTAL  A", vTextoOriginal.IndexOf("TOTAL  A") + 2, 6)

                    If Not IsNumeric(vPrima) Then
                        vPrima = fDevuelvePalabraATRAS(vTextoOriginal, 0, " PRIMA NETA", vbLf).Trim
                    End If

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExtension, vRamo, xCia)

                End If
            Next

            drPDF.Close()

        Catch ex As Exception
            drPDF.Close()
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Fields are reset once per file, not per page, so values found on one matching page remain
    ''' for later pages that don't overwrite them. The two layouts are told apart by how the
    ''' "Vigencia" label is written.
    ''' </summary>
    Sub PACIFICO_VIDALEY_OBRERO_INCLUSION_NINGUNO(vFilename As String, vTipodoc As String, xCia As String)
        'ESTE ARVHIVO DA PROBLEMAS XQ EXISTEN 2 o 3 RAMOS
        Dim drPDF As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim npags As Integer = drPDF.NumberOfPages
        Dim vTextoOriginal As String
        Dim vCaracter As String = ""
        Dim SubLINEA01 As String()
        Dim vExtension As String = Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(drPDF.NumberOfPages > 1, "SI", "NO")

        Dim data As System.Collections.Generic.Dictionary(Of String, String) = New System.Collections.Generic.Dictionary(Of String, String)
        data = drPDF.Info

        Try

            ' Because of the single reset, a matching page whose Vigencia label fits neither
            ' branch still writes a record, using the previous page's values, or empty strings on
            ' the first page.
            InicializaVariables()

            vRamo = constvRamo
            For ipag As Integer = 1 To npags
                Dim strategy As ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                vTextoOriginal = PdfTextExtractor.GetTextFromPage(drPDF, ipag, strategy)
                If vTextoOriginal.IndexOf("DOCUMENTO DE AJUSTE DE PRIMAS") > -1 Then

                    ' +3 skips the two-character "Nº" and one following character. The number then
                    ' runs to the line feed.
                    posini = vTextoOriginal.IndexOf("Nº") + 3
                    posfin = vTextoOriginal.IndexOf(vbLf, posini)
                    vLIQ = vTextoOriginal.Substring(posini, posfin - posini).Trim


                    vMoneda = IIf(vTextoOriginal.IndexOf("SOLES") > -1, "SOL", "DOL")


                    If vTextoOriginal.IndexOf("Vigencia  : al") > -1 Then
                        posini = PosicionCadena(0, vTextoOriginal, "Vigencia  : al")
                        ' The start date is the 10 characters at the returned position. The end
                        ' date is the next dd/mm/yyyy found from 12 characters past that point,
                        ' backing up two from its slash.
                        vFecIni = vTextoOriginal.Substring(posini, 10).Trim

                        posini = posini + 12


                        posini = vTextoOriginal.IndexOf("/", posini) - 2
                        vFecFin = vTextoOriginal.Substring(posini, 10).Trim


                        ' +5 moves past the first "POLIZA :" so that the second search finds the
                        ' next one. The policy is read from one past the position fPaseEnter
                        ' returns, up to a space.
                        posini = vTextoOriginal.IndexOf("POLIZA :") + 5
                        posini = vTextoOriginal.IndexOf("POLIZA :", posini)
                        posini = fPaseEnter(vTextoOriginal, posini, 2) + 1
                        posfin = vTextoOriginal.IndexOf(" ", posini)
                        vPoliza = vTextoOriginal.Substring(posini, posfin - posini).Trim


                        posini = PosicionCadena(0, vTextoOriginal, ": Asegurado ")
                        posfin = vTextoOriginal.IndexOf(vbLf, posini)
                        vCliente = vTextoOriginal.Substring(posini, posfin - posini).Trim


                        ' The premium is the line at the position fPaseEnter returns from "Fecha
                        ' Emision" with argument 3, read up to the line feed.
                        posini = vTextoOriginal.IndexOf("Fecha Emision")
                        posini = fPaseEnter(vTextoOriginal, posini, 3)
                        posfin = vTextoOriginal.IndexOf(vbLf, posini)
                        vPrima = vTextoOriginal.Substring(posini, posfin - posini).Trim

                    ElseIf vTextoOriginal.IndexOf("Vigencia:") > -1 Then
                        ' Both dates come from one line: the start date follows "Vigencia: ", and
                        ' the end date is the rest of the line after the first "al ".
                        vCaracter = fDevuelveLinea(vTextoOriginal, "LIQUIDACION DE PRIMA", 0, 1)

                        vFecIni = KUTICHIY(0, posfin, vCaracter, "Vigencia: ", " ")
                        posini = vCaracter.IndexOf("al ") + 3
                        vFecFin = vCaracter.Substring(posini, vCaracter.Length - posini).Trim

                        ' This swaps the first two slash-separated parts, so "12/31/yyyy" becomes
                        ' "31/12/yyyy" and back. With fewer than three parts, the index throws.
                        SubLINEA01 = Regex.Split(vFecIni, "/")
                        vFecIni = SubLINEA01(1) & "/" & SubLINEA01(0) & "/" & SubLINEA01(2)

                        SubLINEA01 = Regex.Split(vFecFin, "/")
                        vFecFin = SubLINEA01(1) & "/" & SubLINEA01(0) & "/" & SubLINEA01(2)

                        vPoliza = KUTICHIY(0, posfin, vTextoOriginal, "POLIZA N°: ", vbLf)
                        vCliente = KUTICHIY(0, posfin, vTextoOriginal, "Asegurado ", vbLf)

                        ' The premium is the first word on the line after the second ": Fecha
                        ' Emision". If that text has no space, IndexOf returns -1 and Substring(0,
                        ' -1) throws.
                        posini = vTextoOriginal.IndexOf(": Fecha Emision") + 5
                        posini = vTextoOriginal.IndexOf(": Fecha Emision", posini) + 5
                        posini = vTextoOriginal.IndexOf(vbLf, posini) + 1
                        vCaracter = vTextoOriginal.Substring(posini, vTextoOriginal.Length - posini).Trim
                        vPrima = vCaracter.Substring(0, vCaracter.IndexOf(" ")).Trim
                    End If

                    ' ValidandoFECHA takes the place of the IsDate fallback used in the other
                    ' subs.
                    vFecIni = ValidandoFECHA(vFecIni)
                    vFecFin = ValidandoFECHA(vFecFin)

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExtension, vRamo, xCia)

                End If

            Next


            drPDF.Close()

        Catch ex As Exception
            drPDF.Close()
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' PostScript adjustment layout, also reset once per file. The policy, the dates and the
    ''' premium are each the first word or a fixed window of a line located relative to a label.
    ''' </summary>
    Sub PACIFICO_VIDALEY_OBRERO_INCLUSION_PScript(vFilename As String, vTipodoc As String, xCia As String)
        'ESTE ARVHIVO DA PROBLEMAS XQ EXISTEN 2 o 3 RAMOS
        Dim drPDF As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim npags As Integer = drPDF.NumberOfPages
        Dim vTextoOriginal As String
        Dim vCaracter As String = ""
        Dim SubLINEA01 As String()
        Dim vExtension As String = Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(drPDF.NumberOfPages > 1, "SI", "NO")

        Dim data As System.Collections.Generic.Dictionary(Of String, String) = New System.Collections.Generic.Dictionary(Of String, String)
        data = drPDF.Info

        Try

            InicializaVariables()

            vRamo = constvRamo
            For ipag As Integer = 1 To npags
                Dim strategy As ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                vTextoOriginal = PdfTextExtractor.GetTextFromPage(drPDF, ipag, strategy)
                If vTextoOriginal.IndexOf("DOCUMENTO DE AJUSTE DE PRIMAS") > -1 Then

                    vLIQ = fDevuelveLinea(vTextoOriginal, "LIQUIDACION DE PRIMA", 0, 1)
                    vCaracter = fDevuelveLinea(vTextoOriginal, "DOCUMENTO DE AJUSTE", 0, 5)
                    SubLINEA01 = Regex.Split(vCaracter, " ")
                    ' Regex.Split on a single space never returns an empty array, so token 0
                    ' exists even for an empty line; the policy is that first token.
                    vPoliza = SubLINEA01(0)
                    vMoneda = IIf(vTextoOriginal.IndexOf("SOLES") > -1, "SOL", "DOL")

                    vCaracter = fDevuelveLinea(vTextoOriginal, "DOCUMENTO DE AJUSTE", 0, 1)
                    ' The first 10 characters of the line are stored as vFecFin, and the 10 after
                    ' the first "al " as vFecIni. Left returns the whole string when it is
                    ' shorter, while Substring throws if fewer than 10 characters remain.
                    vFecFin = Left(vCaracter, 10)
                    posini = vCaracter.IndexOf("al ") + 3
                    vFecIni = vCaracter.Substring(posini, 10).Trim

                    vCliente = KUTICHIY(0, posfin, vTextoOriginal, "Asegurado ", vbLf)


                    ' The search starts two past the first "Fecha Vencimiento". The premium is the
                    ' first space-separated token of the line found.
                    posini = vTextoOriginal.IndexOf("Fecha Vencimiento") + 2
                    vCaracter = fDevuelveLinea(vTextoOriginal, "Fecha Vencimiento", posini, 3)
                    SubLINEA01 = Regex.Split(vCaracter, " ")
                    vPrima = SubLINEA01(0)

                    vFecIni = ValidandoFECHA(vFecIni)
                    vFecFin = ValidandoFECHA(vFecFin)

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExtension, vRamo, xCia)

                End If

            Next


            drPDF.Close()

        Catch ex As Exception
            drPDF.Close()
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Exclusion layout with two sub-layouts, chosen by whether any text follows the first "Nº".
    ''' Amounts carry a minus sign, which is removed before writing.
    ''' </summary>
    Sub PACIFICO_VIDALEY_OBRERO_EXCLUSION(vFilename As String, vTipodoc As String, xCia As String)

        Dim drPDF As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim npags As Integer = drPDF.NumberOfPages
        Dim vTextoOriginal As String
        Dim vCaracter As String = ""
        Dim vExtension As String = Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(drPDF.NumberOfPages > 1, "SI", "NO")

        Dim data As System.Collections.Generic.Dictionary(Of String, String) = New System.Collections.Generic.Dictionary(Of String, String)
        data = drPDF.Info

        Try

            For ipag As Integer = 1 To npags
                Dim strategy As ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()

                vTextoOriginal = PdfTextExtractor.GetTextFromPage(drPDF, ipag, strategy)


                InicializaVariables()

                vRamo = constvRamo
                If vTextoOriginal.IndexOf("LIQUIDACION  DE  PRIMA") > -1 Then

                    ' +2 skips just "Nº". If the label is missing, IndexOf returns -1 and reading
                    ' starts at 1.
                    posini = vTextoOriginal.IndexOf("Nº") + 2
                    posfin = vTextoOriginal.IndexOf(vbLf, posini)
                    vLIQ = vTextoOriginal.Substring(posini, posfin - posini).Trim

                    vMoneda = IIf(vTextoOriginal.IndexOf("SOLES") > -1, "SOL", "DOL")

                    posini = vTextoOriginal.IndexOf("/") - 2
                    vFecIni = vTextoOriginal.Substring(posini, 10).Trim

                    posini = posini + 10
                    posini = vTextoOriginal.IndexOf("/", posini) - 2
                    vFecFin = vTextoOriginal.Substring(posini, 10).Trim


                    vCliente = KUTICHIY(0, posfin, vTextoOriginal, "Asegurado", vbLf)

                    ' A non-empty number after "Nº" selects the offset-based branch. An empty one
                    ' falls to the fDevuelveLinea branch, which re-reads vLIQ itself.
                    If vLIQ.Trim.Length > 0 Then

                        ' The policy sits on the line after the second "LIQUIDACION  DE  PRIMA".
                        ' +2 steps over the line feed and one more character, then the read stops
                        ' at the next space.
                        posini = (vTextoOriginal.IndexOf("LIQUIDACION  DE  PRIMA")) + 1
                        posini = vTextoOriginal.IndexOf("LIQUIDACION  DE  PRIMA", posini)
                        posini = vTextoOriginal.IndexOf(vbLf, posini) + 2
                        posfin = vTextoOriginal.IndexOf(" ", posini)
                        vPoliza = vTextoOriginal.Substring(posini, posfin - posini).Trim

                        posini = vTextoOriginal.IndexOf("TOTAL  A DEVOLVER") + 1
                        posini = fPaseEnter(vTextoOriginal, posini, 6)
                        posfin = vTextoOriginal.IndexOf(vbLf, posini)
                        vPrimaTOTAL = vTextoOriginal.Substring(posini, posfin - posini).Trim
                        ' Removing minus signs stores the amount as positive: "-150.00" becomes
                        ' "150.00".
                        vPrimaTOTAL = vPrimaTOTAL.Replace("-", "")

                        ' The premium comes from the second "Fecha Vencimiento", at the position
                        ' fPaseEnter returns with argument 2.
                        posini = vTextoOriginal.IndexOf("Fecha Vencimiento") + 2
                        posini = vTextoOriginal.IndexOf("Fecha Vencimiento", posini)
                        posini = fPaseEnter(vTextoOriginal, posini, 2)
                        posfin = vTextoOriginal.IndexOf(vbLf, posini)
                        vPrima = vTextoOriginal.Substring(posini, posfin - posini).Trim
                        vPrima = vPrima.Replace("-", "")


                    Else
                        ' Here the settlement number is read from the marker line itself. The
                        ' policy is the first word of a line found from 10 past the marker. If
                        ' that line has no space, Left receives -1 and throws ArgumentException.
                        vLIQ = fDevuelveLinea(vTextoOriginal, "LIQUIDACION  DE  PRIMA", 0, 1)
                        vCaracter = fDevuelveLinea(vTextoOriginal, "LIQUIDACION  DE  PRIMA", vTextoOriginal.IndexOf("LIQUIDACION  DE  PRIMA") + 10, 2)
                        vPoliza = Left(vCaracter, vCaracter.IndexOf(" ")).Trim

                        ' The total follows "Queda  anotado", searched from 10 characters past its
                        ' first match, with the minus sign stripped as above.
                        vPrimaTOTAL = fDevuelveLinea(vTextoOriginal, "Queda  anotado", vTextoOriginal.IndexOf("Queda  anotado") + 10, 2)
                        vPrimaTOTAL = vPrimaTOTAL.Replace("-", "")


                        vCaracter = fDevuelveLinea(vTextoOriginal, "Fecha Vencimiento", 0, 5)
                        vPrima = Left(vCaracter, vCaracter.IndexOf(" ")).Trim
                        vPrima = vPrima.Replace("-", "")
                    End If


                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExtension, vRamo, xCia)

                End If
            Next

            drPDF.Close()

        Catch ex As Exception
            drPDF.Close()
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' PostScript exclusion layout. The dates come from the first two slash patterns, the policy
    ''' and premium are the first tokens of lines near their labels, and the minus signs are
    ''' removed.
    ''' </summary>
    Sub PACIFICO_VIDALEY_OBRERO_EXCLUSION_PSCRIPT(vFilename As String, vTipodoc As String, xCia As String)

        Dim drPDF As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim npags As Integer = drPDF.NumberOfPages
        Dim vTextoOriginal As String
        Dim vCaracter As String = ""
        Dim vExtension As String = Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(drPDF.NumberOfPages > 1, "SI", "NO")

        Dim data As System.Collections.Generic.Dictionary(Of String, String) = New System.Collections.Generic.Dictionary(Of String, String)
        data = drPDF.Info

        Try

            For ipag As Integer = 1 To npags
                Dim strategy As ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()

                vTextoOriginal = PdfTextExtractor.GetTextFromPage(drPDF, ipag, strategy)


                InicializaVariables()

                vRamo = constvRamo
                If vTextoOriginal.IndexOf("DOCUMENTO DE AJUSTE DE PRIMAS") > -1 Then

                    vLIQ = fDevuelveLinea(vTextoOriginal, "LIQUIDACION DE PRIMA", 0, 1)

                    posini = vTextoOriginal.IndexOf("/") - 2
                    vFecIni = vTextoOriginal.Substring(posini, 10).Trim
                    posini = posini + 10
                    posini = vTextoOriginal.IndexOf("/", posini) - 2
                    vFecFin = vTextoOriginal.Substring(posini, 10).Trim

                    posini = vTextoOriginal.IndexOf("LIQUIDACION DE PRIMA") + 1
                    vCaracter = fDevuelveLinea(vTextoOriginal, "LIQUIDACION DE PRIMA", posini, 2)
                    Dim SubLINEA() As String = Regex.Split(vCaracter, " ")
                    vPoliza = SubLINEA(0)

                    vMoneda = IIf(vTextoOriginal.IndexOf("SOLES") > -1, "SOL", "DOL")

                    ' +10 skips "Asegurado" (9 characters) and one separator. If the label is
                    ' missing, reading starts at 9.
                    posini = vTextoOriginal.IndexOf("Asegurado") + 10
                    posfin = vTextoOriginal.IndexOf(vbLf, posini)
                    vCliente = vTextoOriginal.Substring(posini, posfin - posini).Trim

                    ' The search starts one past the first "Queda anotado", and the line it
                    ' returns becomes the positive total.
                    posini = vTextoOriginal.IndexOf("Queda anotado") + 1
                    vPrimaTOTAL = fDevuelveLinea(vTextoOriginal, "Queda anotado", posini, 2)
                    vPrimaTOTAL = vPrimaTOTAL.Replace("-", "")

                    posini = vTextoOriginal.IndexOf("Fecha Emision") + 2
                    vCaracter = fDevuelveLinea(vTextoOriginal, "Fecha Emision", posini, 2)
                    Dim SubLINEA02() As String = Regex.Split(vCaracter, " ")
                    vPrima = SubLINEA02(0)

                    vPrima = vPrima.Replace("-", "")

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExtension, vRamo, xCia)

                End If
            Next
            drPDF.Close()

        Catch ex As Exception
            drPDF.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' POSITIVA renewal proforma. Fields are reset once, the first page containing "PROFORMA DE
    ''' COBERTURA" is parsed, and the loop ends there, so a file yields at most one record pair.
    ''' </summary>
    Sub POSITIVA__VIDALEY_OBRERO_RENOVACION(vFilename As String, vTipodoc As String, xCia As String)

        Dim drPDF As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim npags As Integer = drPDF.NumberOfPages
        Dim vTextoOriginal As String
        Dim vExtension As String = Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(drPDF.NumberOfPages > 1, "SI", "NO")

        Dim data As System.Collections.Generic.Dictionary(Of String, String) = New System.Collections.Generic.Dictionary(Of String, String)
        data = drPDF.Info

        Try
            InicializaVariables()

            vRamo = constvRamo
            For ipag As Integer = 1 To npags
                Dim strategy As ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()

                vTextoOriginal = PdfTextExtractor.GetTextFromPage(drPDF, ipag, strategy)


                If vTextoOriginal.IndexOf("PROFORMA DE COBERTURA") > -1 Then

                    ' The accented "NÚMERO DE PROFORMA" layout reads the premium from "Prima Total
                    ' S/ ". The unaccented layout in the Else branch reads it from the line
                    ' located from "Prima Total".
                    If vTextoOriginal.IndexOf("NÚMERO DE PROFORMA") > -1 Then

                        vPrima = KUTICHIY(0, posfin, vTextoOriginal, "Prima Total S/ ", vbLf)
                        If IsNumeric(vPrima) Then
                            ' A numeric premium is divided by 1.18 and rounded to 2 decimals: 118
                            ' becomes 100, and 250 becomes 211.86. A non-numeric value is kept as
                            ' text.
                            vPrima = Math.Round(vPrima / 1.18, 2).ToString
                        End If

                        vLIQ = KUTICHIY(0, posfin, vTextoOriginal, "NÚMERO DE PROFORMA : ", " ")
                        ' Within the accented layout, "Póliza Nro. : " marks a labelled header.
                        ' Without that label, the policy, dates and client come from line lookups
                        ' around other labels.
                        If vTextoOriginal.IndexOf("Póliza Nro. : ") > -1 Then
                            vPoliza = KUTICHIY(0, posfin, vTextoOriginal, "Póliza Nro. : ", " ")
                            vFecIni = KUTICHIY(0, posfin, vTextoOriginal, "Vigencia Desde : ", " ")
                            ' posini takes posfin as the preceding KUTICHIY call left it, and that
                            ' value is passed as the search start for "Hasta :".
                            posini = posfin
                            vFecFin = KUTICHIY(posini, posfin, vTextoOriginal, "Hasta :", vbLf)
                            vCliente = KUTICHIY(0, posfin, vTextoOriginal, "Contratante : ", vbLf)
                        Else
                            vPoliza = KUTICHIY(0, posfin, vTextoOriginal, "Póliza N°: ", vbLf)
                            ' The start date is tried at three places in turn, and each later
                            ' place is used only when IsDate rejects the earlier result.
                            vFecIni = fDevuelveLinea(vTextoOriginal, "Certificado:", 0, 1)
                            If Not IsDate(vFecIni) Then
                                vFecIni = fDevuelveLinea(vTextoOriginal, "Dirección", 0, 9)
                                If Not IsDate(vFecIni) Then
                                    vFecIni = fDevuelveLinea(vTextoOriginal, "Certificado:", 0, 3)
                                End If
                            End If
                            ' The end date's line may keep a colon, which is removed so that
                            ' IsDate can judge it.
                            vFecFin = fDevuelveLinea(vTextoOriginal, ": VIDA LEY", 0, 1)
                            vFecFin = vFecFin.Replace(":", "").Trim
                            vCliente = fDevuelveLinea(vTextoOriginal, "Endosatario", 0, 1)
                            ' A client line holding only ":" means the value is elsewhere, so the
                            ' line next to "VIDA LEY" is used.
                            If vCliente.Trim = ":" Then
                                vCliente = fDevuelveLinea(vTextoOriginal, "VIDA LEY", 0, 2)
                            End If

                        End If

                    Else
                        ' Unaccented layout: the premium is read from the position fPaseEnter
                        ' returns from "Prima Total" with argument 2, and "S/" is stripped from
                        ' it.
                        posini = vTextoOriginal.IndexOf("Prima Total")
                        posini = fPaseEnter(vTextoOriginal, posini, 2)
                        posfin = vTextoOriginal.IndexOf(vbLf, posini)
                        vPrima = vTextoOriginal.Substring(posini, posfin - posini).Trim
                        vPrima = vPrima.Replace("S/", "").Trim


                        vLIQ = KUTICHIY(0, posfin, vTextoOriginal, "NUMERO DE PROFORMA : ", " ")
                        vPoliza = KUTICHIY(0, posfin, vTextoOriginal, "Poliza Nro. : ", " ")
                        vFecIni = KUTICHIY(0, posfin, vTextoOriginal, "Vigencia Desde: ", " ")
                        posini = posfin
                        vFecFin = KUTICHIY(posini, posfin, vTextoOriginal, "Hasta :", vbLf)
                        vCliente = KUTICHIY(0, posfin, vTextoOriginal, "Contratante : ", vbLf)
                    End If

                    ' Currency is decided after either branch, using "S/" anywhere on the page.
                    vMoneda = IIf(vTextoOriginal.IndexOf("S/") > -1, "SOL", "DOL")

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExtension, vRamo, xCia)
                    ' Stopping here means later proforma pages in the same file are never parsed.
                    Exit For

                End If
            Next

            drPDF.Close()

        Catch ex As Exception
            drPDF.Close()
            Throw
        End Try


    End Sub

    ''' <summary>
    ''' POSITIVA exclusion proforma. This sub resets per page, but Exit For means only the first
    ''' page containing "PROFORMA DE COBERTURA" writes a record.
    ''' </summary>
    Sub POSITIVA_VIDALEY_OBRERO_EXCLUSION_HP_Exstream(vFilename As String, vTipodoc As String, xCia As String)

        Dim drPDF As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim npags As Integer = drPDF.NumberOfPages
        Dim vTextoOriginal As String
        Dim vExtension As String = Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(drPDF.NumberOfPages > 1, "SI", "NO")

        Dim data As System.Collections.Generic.Dictionary(Of String, String) = New System.Collections.Generic.Dictionary(Of String, String)
        data = drPDF.Info

        Try

            For ipag As Integer = 1 To npags
                Dim strategy As ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()

                vTextoOriginal = PdfTextExtractor.GetTextFromPage(drPDF, ipag, strategy)

                InicializaVariables()

                vRamo = constvRamo
                If vTextoOriginal.IndexOf("PROFORMA DE COBERTURA") > -1 Then

                    vLIQ = KUTICHIY(0, posfin, vTextoOriginal, "NÚMERO DE PROFORMA : ", " ")
                    vPoliza = KUTICHIY(0, posfin, vTextoOriginal, "Póliza Nro. : ", " ")
                    vFecIni = KUTICHIY(0, posini, vTextoOriginal, "Vigencia Desde : ", " ")
                    ' The end date is a fixed 10-character window starting 9 past posini as it
                    ' stands after the start-date lookup.
                    posini = posini + 9
                    vFecFin = vTextoOriginal.Substring(posini, 10).Trim
                    vMoneda = IIf(vTextoOriginal.IndexOf("S/") > -1, "SOL", "DOL")


                    vCliente = KUTICHIY(0, posfin, vTextoOriginal, "Contratante : ", vbLf)
                    ' Including "S/ -" in the label keeps both the currency sign and the minus
                    ' sign out of the value.
                    vPrima = KUTICHIY(0, posfin, vTextoOriginal, "Vida Ley S/ -", vbLf)
                    vPrimaTOTAL = KUTICHIY(0, posfin, vTextoOriginal, "Prima Total S/ -", vbLf)

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExtension, vRamo, xCia)

                    Exit For

                End If
            Next

            drPDF.Close()

        Catch ex As Exception
            drPDF.Close()
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' POSITIVA exclusion layout in which client, policy and dates are read only from page 1. The
    ''' premium and settlement number come from the first page containing "PROFORMA DE COBERTURA",
    ''' and the loop then ends.
    ''' </summary>
    Sub POSITIVA__VIDALEY_OBRERO_EXCLUSION_WORD2016(vFilename As String, vTipodoc As String, xCia As String)

        Dim drPDF As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim npags As Integer = drPDF.NumberOfPages
        Dim vTextoOriginal As String
        Dim vExtension As String = Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(drPDF.NumberOfPages > 1, "SI", "NO")

        Dim data As System.Collections.Generic.Dictionary(Of String, String) = New System.Collections.Generic.Dictionary(Of String, String)
        data = drPDF.Info

        Try
            ' One reset before the loop keeps the page-1 header values for the page that writes
            ' the record.
            InicializaVariables()

            For ipag As Integer = 1 To npags
                Dim strategy As ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()

                vTextoOriginal = PdfTextExtractor.GetTextFromPage(drPDF, ipag, strategy)
                vRamo = constvRamo

                ' If page 1 lacks these labels, the fields keep whatever KUTICHIY returned. They
                ' are not read again from later pages.
                If ipag = 1 Then
                    vCliente = KUTICHIY(0, posfin, vTextoOriginal, "Contratante : ", vbLf)
                    vPoliza = KUTICHIY(0, posfin, vTextoOriginal, "Póliza N°: ", vbLf)
                    vFecIni = KUTICHIY(0, posfin, vTextoOriginal, "Vigencia Desde : ", " ")
                    vFecFin = KUTICHIY(0, posfin, vTextoOriginal, "Hasta : ", vbLf)
                End If

                If vTextoOriginal.IndexOf("PROFORMA DE COBERTURA") > -1 Then

                    vLIQ = KUTICHIY(0, posfin, vTextoOriginal, "NÚMERO DE PROFORMA : ", " ")
                    vMoneda = IIf(vTextoOriginal.IndexOf("S/") > -1, "SOL", "DOL")

                    ' The line after "Importes" loses "S/" and any minus sign, so "S/ -123.45"
                    ' becomes "123.45".
                    vPrima = fDevuelveLinea(vTextoOriginal, "Importes", 0, 1)
                    vPrima = vPrima.Replace("S/", "")
                    vPrima = vPrima.Replace("-", "").Trim


                    vPrimaTOTAL = KUTICHIY(0, posfin, vTextoOriginal, "Prima Total S/ -", vbLf)

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExtension, vRamo, xCia)

                    Exit For

                End If
            Next


            drPDF.Close()

        Catch ex As Exception
            drPDF.Close()
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' RIMAC renewal layout. The first page containing "LiquidacionNro." is parsed and the loop
    ''' stops, giving at most one record pair per file.
    ''' </summary>
    Sub RIMAC_VIDALEY_OBRERO_RENOVACION(vFilename As String, vTipodoc As String, xCia As String)

        Dim drPDF As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim npags As Integer = drPDF.NumberOfPages
        Dim vTextoOriginal As String

        ' This object is created once per file and is used only to look up the branch already
        ' stored for the parsed policy.
        Dim objPoliza As Poliza = New Poliza
        Dim vExtension As String = Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(drPDF.NumberOfPages > 1, "SI", "NO")

        Dim data As System.Collections.Generic.Dictionary(Of String, String) = New System.Collections.Generic.Dictionary(Of String, String)
        data = drPDF.Info

        Try


            For ipag As Integer = 1 To npags
                Dim strategy As ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()

                vTextoOriginal = PdfTextExtractor.GetTextFromPage(drPDF, ipag, strategy)

                InicializaVariables()

                vRamo = constvRamo
                ' The marker has no space between "Liquidacion" and "Nro.", unlike the
                ' settlement-number label read below.
                If vTextoOriginal.IndexOf("LiquidacionNro.") > -1 Then

                    posini = PosicionCadena(0, vTextoOriginal, "Contratante: ")
                    posfin = vTextoOriginal.IndexOf(vbLf, posini)
                    vCliente = vTextoOriginal.Substring(posini, posfin - posini).Trim

                    ' Each date is read as a 14-character window with its spaces removed, so "dd /
                    ' mm / yyyy" collapses to "dd/mm/yyyy". The end date's window starts 23
                    ' characters after the start date's.
                    posini = PosicionCadena(0, vTextoOriginal, "Vigencia de Póliza:  Desde ")
                    vFecIni = vTextoOriginal.Substring(posini, 14).Trim
                    vFecIni = vFecIni.Replace(" ", "")
                    posini = posini + 23
                    vFecFin = vTextoOriginal.Substring(posini, 14).Trim
                    vFecFin = vFecFin.Replace(" ", "")

                    ' Currency is fixed to SOL for this layout, with no test of the page text.
                    vMoneda = "SOL"

                    posini = PosicionCadena(0, vTextoOriginal, "LiquidacionNro. ")
                    posfin = vTextoOriginal.IndexOf(" ", posini)
                    vLIQ = vTextoOriginal.Substring(posini, posfin - posini).Trim

                    posini = PosicionCadena(0, vTextoOriginal, "Póliza No. ")
                    posfin = vTextoOriginal.IndexOf(vbLf, posini)
                    vPoliza = vTextoOriginal.Substring(posini, posfin - posini).Trim

                    posini = PosicionCadena(0, vTextoOriginal, "Prima Comercial:  ")
                    posfin = vTextoOriginal.IndexOf(vbLf, posini)
                    vPrima = vTextoOriginal.Substring(posini, posfin - posini).Trim

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    ' When the stored branch for this policy is "VIDA LEY EMPLEADOS", the record
                    ' is tagged "VIDA LEY" instead of the module's branch tag.
                    If objPoliza.DevuelvePolizaRAMO(vPoliza) = "VIDA LEY EMPLEADOS" Then
                        vRamo = "VIDA LEY"
                    End If


                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExtension, vRamo, xCia)

                    ' Later pages are ignored once a record pair is written.
                    Exit For

                End If
            Next


            drPDF.Close()

        Catch ex As Exception
            drPDF.Close()
            Throw

        End Try

    End Sub

End Module
