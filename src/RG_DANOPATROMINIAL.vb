' Reads property-insurance PDFs with iTextSharp, one page at a time, and pulls out fields such as
' policy number, validity dates, currency, premium, settlement number, sum insured and notes by
' searching the page text for fixed headings. Each public routine opens a PdfReader, resets the
' shared module fields through InicializaVariables, scans pages in order and hands the collected
' values to the LlenaMatriz_* or LlenaLiquidaciones routines. The reader is closed on both the
' normal and the exception path, and errors are rethrown. The module fields are shared by all
' routines, so calls have to run one at a time.
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.pdf.parser
Imports System.IO
Imports System.Text.RegularExpressions

Module RG_DANOPATROMINIAL
    ''' <summary>
    ''' Extraction results live at module level and keep their values between calls, so each routine
    ''' calls InicializaVariables before reading pages.
    ''' </summary>
    Dim vPoliza, vFecIni, vFecFin As String
    Dim vPFecIni, vPFecFin As Date
    Dim vPrima, vPrimaTOTAL As String
    Dim vPPrima As Double
    Dim vSumaasegurada, vInteres, vLIQ, VPLIQ, vMoneda, vCliente, vRamo, vPFilename, vPExtension, vPTipoDoc, VObs As String
    Dim vTieneEmision, vVariasPaginas As String
    Dim VCia As String
    Dim posini, posfin As Integer
    Dim constvRamo As String = "DAÑOS PATRIMONIALES"
    Dim vFecFinXX As String = ""
    Dim vCaracter As String = ""
    Dim VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra As String

    ''' <summary>
    ''' Financing defaults are "N" and "0", and "01/01/1900" serves as the placeholder date, the
    ''' same value used below when a parsed date fails IsDate.
    ''' </summary>
    Public Sub InicializaVariables()
        vPoliza = ""
        vRamo = ""
        vMoneda = ""
        vTieneEmision = ""
        vLIQ = ""
        vPrima = ""
        vPrimaTOTAL = ""
        vSumaasegurada = ""
        vInteres = ""
        vFecIni = ""
        vFecFin = ""
        posini = 1
        posfin = 1
        vFecFinXX = ""
        vCaracter = ""
        VObs = ""
        VFinanciado = "N"
        Vinicial = "0"
        Vncupon = "0"
        Vimporteprimeraletra = "0"
        Vfechavencimientoprimeraletra = "01/01/1900"
    End Sub

    ''' <summary>
    ''' Pages are scanned in order. A collection-notice page supplies settlement number, currency,
    ''' client and premium, and the payment-agreement page supplies policy, dates and one
    ''' LlenaLiquidaciones call per instalment. The page with the outdoor-goods clause records the
    ''' notes and sum insured and ends the scan.
    ''' </summary>
    Public Sub PACIFICO_DAÑOPATRIMONIAL_RENOVACION(vFilename As String, vTipodoc As String, xCia As String)
        ' The reader is opened outside the Try, so a file that cannot be opened raises to the
        ' caller.
        Dim miPDF As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim cantHojas As Integer = miPDF.NumberOfPages
        Dim clsStrategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy
        Dim LineaTexto As String
        Dim vStringFinal As String = ""
        Dim vNroFinal As String = ""
        Dim procesar As Boolean = True
        Dim i, cuantas As Integer
        cuantas = 0
        Dim extension As String = System.IO.Path.GetExtension(vFilename)
        extension = extension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(miPDF.NumberOfPages > 1, "SI", "NO")
        Dim InfoDic As New Dictionary(Of String, String)
        InfoDic = miPDF.Info

        Try
            InicializaVariables()
            vRamo = constvRamo

            For l = 1 To cantHojas
                clsStrategy = New SimpleTextExtractionStrategy
                LineaTexto = PdfTextExtractor.GetTextFromPage(miPDF, l, clsStrategy)

                If LineaTexto.IndexOf("AVISO DE COBRANZA") > -1 Then
                    Dim y As Integer = 0

                    vLIQ = KUTICHIY(y, posfin, LineaTexto, "AVISO DE COBRANZA N° ", vbLf)
                    ' Currency is "SOL" when "S/." appears anywhere on the page, otherwise "DOL".
                    vMoneda = IIf(LineaTexto.IndexOf("S/.") > -1, "SOL", "DOL")
                    vCliente = fDevuelveLinea(LineaTexto, "Póliza  ", 0, 8)
                    vPrima = fDevuelveLinea(LineaTexto, "Póliza  ", 0, 2).Trim
                    ' When the second line after the marker starts with "0", the premium is taken
                    ' from the third line instead.
                    If Left(vPrima, 1) = "0" Then
                        vPrima = fDevuelveLinea(LineaTexto, "Póliza  ", 0, 3).Trim
                    End If

                End If

                ' procesar limits this block to the first page carrying the agreement heading; it
                ' is set to False after the instalments are emitted.
                If LineaTexto.IndexOf("CONVENIO  DE  PAGO  DE  PRIMAS") > -1 And procesar Then
                    Dim y As Integer = 0
                    vPoliza = KUTICHIY(y, posfin, LineaTexto, "Póliza N° ", vbLf)
                    vFecIni = KUTICHIY(posini, posfin, LineaTexto, "vigencia del ", " ")
                    vFecFin = KUTICHIY(posini, posfin, LineaTexto, "al ", " ")
                    ' Dates that fail IsDate fall back to the placeholder "01/01/1900".
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    ' The "ILLARY" marker is placed at the very top of the page text, so the
                    ' fDevuelveLinea calls below are anchored at the page start.
                    LineaTexto = "ILLARY" & vbLf & LineaTexto
                    For i = 1 To 20
                        vStringFinal = fDevuelveLinea(LineaTexto, "ILLARY", 0, i)
                        If vStringFinal.Length = 10 And IsDate(vStringFinal) Then
                            Continue For
                        Else
                            Exit For
                        End If
                    Next
                    cuantas = i - 1

                    ' With no leading date lines, vStringFinal holds the first line, split on
                    ' single spaces: token 0 is the due date, token 2 the settlement and token 3
                    ' the premium, and the coupon is fixed at "1".
                    If cuantas = 0 Then
                        Dim datos() As String = Regex.Split(vStringFinal, " ")
                        Vfechavencimientoprimeraletra = datos(0)
                        Vncupon = "1"
                        vLIQ = datos(2)
                        vPrima = datos(3)
                        LlenaLiquidaciones(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", Vncupon, "0", Vfechavencimientoprimeraletra, vSumaasegurada.Trim, VObs, "0", "0")
                    Else
                        For i = 1 To cuantas
                            Vfechavencimientoprimeraletra = fDevuelveLinea(LineaTexto, "ILLARY", 0, i)
                            Vncupon = Regex.Match(fDevuelveLinea(LineaTexto, "ILLARY", 0, cuantas + i), "^\d+").Value
                            vLIQ = fDevuelveLinea(LineaTexto, "ILLARY", 0, cuantas * 2 + i)
                            vPrima = fDevuelveLinea(LineaTexto, "ILLARY", 0, cuantas * 3 + i)
                            LlenaLiquidaciones(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", Vncupon, "0", Vfechavencimientoprimeraletra, vSumaasegurada.Trim, VObs, "0", "0")
                        Next
                    End If

                    procesar = False


                End If

                ' This value is kept as a fallback sum insured for the check after the loop.
                If LineaTexto.IndexOf("TODO RIESGO A VALOR TOTAL ") > -1 Then
                    Dim y As Integer = 0
                    vNroFinal = KUTICHIY(y, posfin, LineaTexto, "TODO RIESGO A VALOR TOTAL ", vbLf)

                End If
                ' Second source, tried only while vNroFinal is still empty. A non-numeric line
                ' yields "0", which is non-empty and therefore still triggers the post-loop
                ' fallback.
                If fExistWord(LineaTexto, "SEGURO PATRIMONIAL") And fExistWord(LineaTexto, "VALORES DECLARADOS") And String.IsNullOrEmpty(vNroFinal) Then
                    vStringFinal = fDevuelveLinea(LineaTexto, "VALORES DECLARADOS", 0, 1)
                    vNroFinal = IIf(IsNumeric(vStringFinal), vStringFinal, "0")
                End If

                ' Notes are up to five lines after "BAJO ESA CONDICIÓN", stopping at "UBICACIÓN
                ' DEL RIESGO", joined with spaces. The sum insured is then tried from three
                ' sources in order, each only while the previous one gave "ERR" or "".
                If LineaTexto.IndexOf("INCLUYENDO BIENES A LA INTEMPERIE (SIEMPRE QUE") > -1 Then
                    For i = 1 To 5
                        vStringFinal = fDevuelveLinea(LineaTexto, "BAJO ESA CONDICIÓN", 0, i)
                        If vStringFinal = "UBICACIÓN DEL RIESGO" Then
                            Exit For
                        End If
                        VObs = VObs & vStringFinal.Trim & " "
                    Next
                    If vSumaasegurada = "ERR" Or vSumaasegurada = "" Then
                        vSumaasegurada = fDevuelveLinea(LineaTexto, "LÍMITE MÁXIMO", 0, 1)
                    End If
                    If vSumaasegurada = "ERR" Or vSumaasegurada = "" Then
                        Dim y As Integer = 0
                        vSumaasegurada = KUTICHIY(y, posfin, LineaTexto, "TODO RIESGO A PRIMER RIESGO ", vbLf)
                    End If
                    If vSumaasegurada = "ERR" Or vSumaasegurada = "" Then
                        Dim y As Integer = 0
                        vSumaasegurada = KUTICHIY(y, posfin, LineaTexto, "TODO RIESGO A VALOR TOTAL ", vbLf)
                    End If
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", vSumaasegurada.Trim, VObs, "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extension, vRamo, xCia)
                    ' Later pages are not read once this page has been recorded.
                    Exit For

                End If
            Next

            miPDF.Close()
            ' Runs only when no page supplied a sum insured but vNroFinal was found. In that case
            ' it records through the settlement variant and passes vPrima as the final argument.
            If vNroFinal.Length > 0 And vSumaasegurada.Length = 0 Then
                vSumaasegurada = vNroFinal
                LlenaMatriz_SP_de_Liquidacion(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", vSumaasegurada.Trim, VObs, "0", vPrima)
                LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extension, vRamo, xCia)
            End If
        Catch ex As Exception
            miPDF.Close()
            Throw
        End Try
    End Sub


    Public Sub RIMAC_DAÑOPATRIMONIAL_RENOVACION(vFilename As String, vTipodoc As String, xCia As String)
        Dim miPDF As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim cantHojas As Integer = miPDF.NumberOfPages
        Dim clsStrategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy
        Dim LineaTexto As String
        Dim vStringFinal As String = ""
        Dim vNroFinal As String = ""
        Dim procesar As Boolean = True

        Dim extension As String = System.IO.Path.GetExtension(vFilename)
        extension = extension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(miPDF.NumberOfPages > 1, "SI", "NO")
        Dim InfoDic As New Dictionary(Of String, String)
        InfoDic = miPDF.Info

        Try
            InicializaVariables()
            vRamo = constvRamo

            For l = 1 To cantHojas
                clsStrategy = New SimpleTextExtractionStrategy
                LineaTexto = PdfTextExtractor.GetTextFromPage(miPDF, l, clsStrategy)
                If l = 1 Then
                    If LineaTexto.IndexOf("N° LIQUIDACI") > -1 And procesar Then
                        vLIQ = fDevuelveLinea(LineaTexto, "N° LIQUIDACI", 0, 1)
                        vStringFinal = fDevuelveLinea(LineaTexto, "N° LIQUIDACI", 0, 5)
                        vPoliza = vStringFinal.Replace("1301-", "")
                        vCliente = fDevuelveLinea(LineaTexto, "Sumario Seguro", 0, 1)
                        vMoneda = IIf(LineaTexto.IndexOf("DÓLAR") > -1, "DOL", "SOL")
                        vPrima = fDevuelveLinea(LineaTexto, "PRIMA COMERCIAL", 0, 3).Trim
                        VObs = ""
                        vStringFinal = fDevuelveLinea(LineaTexto, "N° LIQUIDACI", 0, 2)
                        vFecIni = Left(vStringFinal, 10)
                        vFecFin = KUTICHIY(posini, posfin, vStringFinal, "al ", " ")

                        vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                        vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                        procesar = False
                    End If
                End If


                ' When the premium came back as "ERR", it is taken from the first space-separated
                ' token of the line after "CONSOLIDADO DE", and the record is written there.
                If vPrima = "ERR" And LineaTexto.IndexOf("CONSOLIDADO DE PRIMAS") > -1 And LineaTexto.IndexOf("FACTURACION:") > -1 Then
                    vStringFinal = fDevuelveLinea(LineaTexto, "CONSOLIDADO DE", 0, 1).Trim()
                    vPrima = vStringFinal.Split(" "c)(0)

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", vSumaasegurada.Trim, VObs, "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extension, vRamo, xCia)
                    Exit For

                End If

                If LineaTexto.IndexOf("BIENES ASEGURADOS Y VALORES") > -1 And LineaTexto.IndexOf("MODALIDAD DE ASEGURAMIENTO") > -1 Then
                    vStringFinal = fDevuelveLinea(LineaTexto, "MODALIDAD DE ASEGURAMIENTO", 0, 1).Trim()
                    ' The sum insured is the text before the first space of the line after the
                    ' modality heading.
                    vSumaasegurada = Left(vStringFinal, vStringFinal.IndexOf(" "))
                    ' Writes here only when the premium is already known; an "ERR" premium leaves
                    ' the write to the consolidated-premium page.
                    If vPrima <> "ERR" Then
                        LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", vSumaasegurada.Trim, VObs, "0", "0")
                        LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extension, vRamo, xCia)
                        Exit For
                    End If
                End If
            Next

            miPDF.Close()

        Catch ex As Exception
            miPDF.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Records only the first page containing "ENDOSO DE DERECHOS". The policy number runs from
    ''' "PÓLIZA N°: " to the line feed and is reused as the settlement number. It is recorded under
    ''' the caller's vTipodoc rather than "LIQ".
    ''' </summary>
    Public Sub POSITIVA_DAÑOPATRIMONIAL_ENDOSO(vFilename As String, vTipodoc As String, xCia As String)
        Dim miPDF As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim cantHojas As Integer = miPDF.NumberOfPages
        Dim clsStrategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy
        Dim LineaTexto As String

        Dim extension As String = System.IO.Path.GetExtension(vFilename)
        extension = extension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(miPDF.NumberOfPages > 1, "SI", "NO")
        Dim InfoDic As New Dictionary(Of String, String)
        InfoDic = miPDF.Info

        Try
            InicializaVariables()

            For l = 1 To cantHojas
                clsStrategy = New SimpleTextExtractionStrategy
                LineaTexto = PdfTextExtractor.GetTextFromPage(miPDF, l, clsStrategy)

                ' vRamo is reassigned on every page because InicializaVariables cleared it before
                ' the loop.
                vRamo = constvRamo

                If LineaTexto.IndexOf("ENDOSO DE DERECHOS") > -1 Then
                    Dim y As Integer = 0
                    vPoliza = KUTICHIY(y, posfin, LineaTexto, "PÓLIZA N°: ", vbLf)
                    vLIQ = vPoliza
                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, extension, vRamo, xCia)
                    Exit For

                End If
            Next

            miPDF.Close()

        Catch ex As Exception
            miPDF.Close()
            Throw
        End Try
    End Sub

End Module
