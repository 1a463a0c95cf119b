' Reads TREC renewal PDFs page by page with iTextSharp and turns the extracted text into records
' passed to LlenaLiquidaciones, LlenaMatriz_SP, LlenaMatriz_SP_de_Liquidacion and LlenaMatriz_IA.
' Each of the three public readers calls InicializaVariables, sets vRamo to constvRamo, then scans
' every page for fixed marker phrases, and each marker fills some fields from lines near a label.
' The fields are module-level state, so values found on an earlier page feed the record written on
' a later one. The page with the closing marker writes the record and ends the scan through a
' GoTo. The reader is closed both at the normal end and in the Catch, which rethrows.
Imports iTextSharp.text.pdf
Imports iTextSharp.text.pdf.parser
Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Math
Module RG_TREC

    ''' <summary>
    ''' Module-level fields shared by all readers. They keep their values between calls, which is
    ''' why each reader resets them first.
    ''' </summary>
    Dim vPoliza As String         '0 POLIZA
    Dim constvRamo As String = "TREC"
    Dim vFecIni As String         '1  Inicio Vigencia
    Dim vFecFin As String         '2  Fin de Vigencia
    Dim vPFecIni, vPFecFin As Date
    Dim vPrima As String          '5
    Dim vPrimaTOTAL As String
    Dim vPrimaPoliza As String    '6
    Dim vPPrima As Double
    Dim vLIQ As String            '  Numero de Recibo
    Dim VPLIQ As String           '  Numero de Recibo
    Dim vMoneda As String
    Dim vCliente As String
    Dim vRamo As String
    Dim vPFilename As String
    Dim vPExtension As String
    Dim vPTipoDoc As String
    Dim vTieneEmision As String
    Dim vVariasPaginas As String
    Dim VCia As String
    ''' <summary>
    ''' Passed into every KUTICHIY call. InicializaVariables resets both to 1 for each document.
    ''' </summary>
    Dim posini, posfin As Integer
    Dim VFinanciado As String
    Dim Vinicial As String
    Dim Vncupon As String
    Dim Vimporteprimeraletra As String
    Dim Vfechavencimientoprimeraletra As String
    Dim vFecFinXX As String = ""
    Dim vCaracter As String = ""
    Dim vSumaasegurada As String
    Dim vInteres As String
    Dim VObs As String
    ''' <summary>
    ''' Sets the defaults a record receives when a marker never appears: empty text, "0" for amounts
    ''' and counts, "N" for financed, and 01/01/1900 as the placeholder date. vVariasPaginas, VCia
    ''' and the vP-prefixed fields are not reset here.
    ''' </summary>
    Public Sub InicializaVariables()
        vPoliza = "" ' 0 1POLIZA'' Numero de Poliza 
        vCliente = ""
        vRamo = "" ' 2 RAMO 
        vMoneda = "" '3MONEDA
        vTieneEmision = "" '6 TIENE EMISION (si il NO)
        vLIQ = ""
        vPrima = ""
        vPrimaTOTAL = ""
        vSumaasegurada = "0"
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
    ''' Writes one installment record per payment line on the first payment-agreement page, then one
    ''' summary record on the page that has both the TREC heading and the sum insured.
    ''' </summary>
    Public Sub PACIFICO_TREC_RENOVACION(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)

        Dim reader As PdfReader = New PdfReader(vFilename)
        Dim pagenumber As Integer = reader.NumberOfPages
        Dim ss As String
        Dim vLinea As String = ""
        Dim vPrimera As Boolean = True
        Dim vPrimera1 As Boolean = True
        Dim vprimera2 As Boolean = True
        Dim i As Integer
        Dim ncuotas As Integer = 0
        Dim ext1 As String = Path.GetExtension(vFilename)
        ext1 = ext1.Replace(".", "").ToUpper
        ' Set before InicializaVariables runs, which leaves this field alone.
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")  '1
        Dim infop As Dictionary(Of String, String) = New Dictionary(Of String, String)
        infop = reader.Info
        Try
            Call InicializaVariables()
            vRamo = constvRamo

            '-------------------------------------------------------------
            For page = 1 To pagenumber
                Dim strategy1 As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                ss = PdfTextExtractor.GetTextFromPage(reader, page, strategy1)

                If ss.IndexOf("AVISO DE COBRANZA") > -1 Then
                    ' Any "S/." on a collection-notice page gives SOL, otherwise DOL. Installment
                    ' records take whatever currency has been set by the time they are written.
                    vMoneda = IIf(ss.IndexOf("S/.") > -1, "SOL", "DOL")
                End If

                ' vPrimera limits installment records to the first agreement page.
                If ss.IndexOf("CONVENIO  DE  PAGO  DE  PRIMAS") > -1 And vPrimera = True Then
                    vPoliza = KUTICHIY(0, posfin, ss, "Póliza N° ", vbLf)
                    vFecIni = KUTICHIY(posini, posfin, ss, "vigencia del ", " ")
                    vFecFin = KUTICHIY(posini, posfin, ss, "al ", " ")
                    ' An unparseable date becomes the 01/01/1900 placeholder.
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    ' Gives fDevuelveLinea a fixed label at the very top of the page, so the
                    ' offsets below count from the start of the page text. ss keeps this prefix
                    ' for the remaining checks on this page.
                    ss = "ILLARY" & vbLf & ss
                    i = 1
                    ' Counts the leading date lines: the loop stops at the first line that is not
                    ' a 10-character date, and ncuotas = i - 1. Three dd/mm/yyyy lines followed by
                    ' other text stop at i = 4, giving 3. Twenty dates end at i = 21, giving 20. A
                    ' non-date first line gives 0, so no installment record is written.
                    Do
                        vLinea = fDevuelveLinea(ss, "ILLARY", 0, i)
                        If (vLinea.Length = 10 And IsDate(vLinea)) Then
                        Else
                            Exit Do
                        End If
                        i = i + 1
                    Loop While i <= 20
                    ncuotas = i - 1

                    For i = 1 To ncuotas
                        Vfechavencimientoprimeraletra = fDevuelveLinea(ss, "ILLARY", 0, i)
                        ' Only the leading digits of the coupon line are kept.
                        Vncupon = Regex.Match(fDevuelveLinea(ss, "ILLARY", 0, ncuotas + i), "^\d+").Value
                        vLIQ = fDevuelveLinea(ss, "ILLARY", 0, ncuotas * 2 + i)
                        vPrima = fDevuelveLinea(ss, "ILLARY", 0, ncuotas * 3 + i)

                        ' vSumaasegurada is still its reset "0" here, because it is set only in
                        ' the block that ends the scan. vCliente holds only a value found on an
                        ' earlier page, since the client check comes after this block.
                        Call LlenaLiquidaciones(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", Vncupon, "0", Vfechavencimientoprimeraletra, vSumaasegurada.Trim, VObs, "0", "0")

                    Next

                    vPrimera = False
                End If

                If ss.IndexOf("CAPITAL SOCIAL SUSCRITO Y PAGADO") > -1 And vPrimera1 = True Then
                    ' The client is the first line after "VIGENCIA", taken from the first matching
                    ' page only.
                    vCliente = fDevuelveLinea(ss, "VIGENCIA", 0, 1)
                    vPrimera1 = False
                End If

                If ss.IndexOf("SECCION: RESPONSABILIDAD CIVIL") > -1 And vprimera2 = True Then

                    VObs = VObs + fDevuelveLinea(ss, "MAQUINARIA TREC:", 0, 2)
                    If VObs <> "ERR" Then
                        VObs = VObs + fDevuelveLinea(ss, "MAQUINARIA TREC:", 0, 3)
                        VObs = VObs + fDevuelveLinea(ss, "MAQUINARIA TREC:", 0, 4)
                    Else
                        VObs = ""
                    End If
                    vprimera2 = False
                End If


                If ss.IndexOf("TODO RIESGO EQ. CONTRATISTA (TREC)") > -1 And ss.IndexOf("SUMA ASEGURADA") > -1 Then

                    ' This first read only tests for "ERR", which gives "0". Any other result is
                    ' replaced by the line after "PRIMA ANUAL".
                    vSumaasegurada = fDevuelveLinea(ss, "SUMA ASEGURADA", 0, 2).Trim
                    If vSumaasegurada = "ERR" Then
                        vSumaasegurada = "0"
                    Else
                        vSumaasegurada = fDevuelveLinea(ss, "PRIMA ANUAL", 0, 1).Trim
                    End If

                    ' vPrima and vLIQ are the last installment's values left by the loop, or empty
                    ' if no agreement page came first. vPrima is also passed as the final
                    ' argument.
                    Call LlenaMatriz_SP_de_Liquidacion(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", vSumaasegurada.Trim, VObs, "0", vPrima)
                    Call LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, ext1, vRamo, xCia)
                    ' Skips all remaining pages.
                    GoTo FINDEPACIFICO_TREC_RENOVACION
                End If

            Next

FINDEPACIFICO_TREC_RENOVACION:
            ' Closed on both paths. An exception ends the read and is passed on, and records already
            ' passed on earlier are kept.
            reader.Close()

        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Builds a single record from three marker pages and writes it when the sum-insured page is
    ''' reached.
    ''' </summary>
    Public Sub MAPFRE_TREC_RENOVACION(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)

        Dim reader As PdfReader = New PdfReader(vFilename)
        Dim pagenumber As Integer = reader.NumberOfPages
        Dim ss As String
        Dim vLinea As String = ""
        Dim vPrimera As Boolean = True
        Dim ext1 As String = Path.GetExtension(vFilename)
        ext1 = ext1.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")  '1
        Dim infop As Dictionary(Of String, String) = New Dictionary(Of String, String)
        infop = reader.Info
        Try
            Call InicializaVariables()
            vRamo = constvRamo

            '-------------------------------------------------------------
            For page = 1 To pagenumber
                Dim strategy1 As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                ss = PdfTextExtractor.GetTextFromPage(reader, page, strategy1)

                ' The two spaces must match exactly. Every matching page overwrites the fields set
                ' here.
                If ss.IndexOf("CAPITAL  SOCIAL") > -1 Then
                    vPoliza = fDevuelveLinea(ss, "Direccion:", 0, 1)
                    vCliente = fDevuelveLinea(ss, "DATOS DEL CONTRATANTE ", 0, 3)
                    ' US$ gives DOL, otherwise SOL.
                    vMoneda = IIf(ss.IndexOf("US$") > -1, "DOL", "SOL")
                    vLinea = fDevuelveLinea(ss, "Direccion:", 0, 2)
                    ' The start date is the first 10 characters of the second line after
                    ' "Direccion:". A shorter line makes Substring throw, so the Catch closes the
                    ' reader and rethrows.
                    vFecIni = vLinea.Substring(0, 10).Trim
                    vFecFin = KUTICHIY(0, posfin, vLinea, "Hrs. ", " ")
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    vPrima = KUTICHIY(0, posfin, ss, "Prima Comercial ", vbLf)
                End If

                If ss.IndexOf("NRO. CUOTA") > -1 Then
                    vLinea = fDevuelveLinea(ss, "NRO. CUOTA", 0, 7)
                    ' Keeps the text before the first space on the seventh line. A line with no
                    ' space gives IndexOf -1, and Substring then throws.
                    vLIQ = vLinea.Substring(0, vLinea.IndexOf(" ")).Trim
                End If

                If ss.IndexOf("SUMA ASEGURADA") > -1 Then
                    vLinea = fDevuelveLinea(ss, "VALOR DE REPOSICION TOTAL", 0, 2)
                    ' Splitting on single spaces keeps the leading amount, so "1,250,000.00 US$"
                    ' gives "1,250,000.00". A line starting with a space gives an empty first
                    ' token.
                    Dim strings As String() = Regex.Split(vLinea, " ")
                    vSumaasegurada = strings(0)
                    VObs = fDevuelveLinea(ss, "UBICACION  DEL  RIESGO", 0, 1)
                    ' vPrimaTOTAL is never set in this routine, so it goes in as the reset empty
                    ' string.
                    Call LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", vSumaasegurada, VObs, "0", "0")
                    Call LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, ext1, vRamo, xCia)
                    GoTo FINDEMAPFRE_TREC_RENOVACION
                End If
            Next

FINDEMAPFRE_TREC_RENOVACION:
            reader.Close()

        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Builds a single record from the policy heading, the first certificate and the premium
    ''' summary, and writes it when the summary page is found.
    ''' </summary>
    Public Sub RIMAC_TREC_RENOVACION(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)

        Dim reader As PdfReader = New PdfReader(vFilename)
        Dim pagenumber As Integer = reader.NumberOfPages
        Dim ss As String
        Dim vLinea As String = ""
        Dim vPrimera As Boolean = True
        Dim ext1 As String = Path.GetExtension(vFilename)
        ext1 = ext1.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")  '1
        Dim infop As Dictionary(Of String, String) = New Dictionary(Of String, String)
        infop = reader.Info
        Try
            Call InicializaVariables()
            vRamo = constvRamo

            '-------------------------------------------------------------
            For page = 1 To pagenumber
                Dim strategy1 As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                ss = PdfTextExtractor.GetTextFromPage(reader, page, strategy1)

                ' Every matching page overwrites policy, client, currency, dates and premium.
                If ss.IndexOf("POLIZA TODO RIESGO EQ. Y MAQ. DE CONTRATISTA(TREC)") > -1 Then
                    vPoliza = KUTICHIY(0, posfin, ss, "-", " ")
                    vCliente = fDevuelveLinea(ss, "PRIMA COMERCIAL", 0, 1)
                    vMoneda = IIf(ss.IndexOf("US$") > -1, "DOL", "SOL")
                    vLinea = fDevuelveLinea(ss, "DIRECCIÓN DE COBRANZA", 0, 1)
                    ' Unlike the routine above, the start date is not trimmed before the IsDate
                    ' check. A line under 10 characters makes Substring throw.
                    vFecIni = vLinea.Substring(0, 10)
                    vFecFin = KUTICHIY(0, posfin, vLinea, "al ", " ")
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    vPrima = fDevuelveLinea(ss, "I.G.V.", 0, 1)
                End If

                If ss.IndexOf("Certificado Nro. 1") > -1 Then
                    VObs = fDevuelveLinea(ss, "LOCAL 001 :", 0, 1)
                    vSumaasegurada = fDevuelveLinea(ss, "I Sección", 0, 1)
                    ' Drops the US$ symbol so only the amount is kept.
                    vSumaasegurada = vSumaasegurada.Replace("US$", "").Trim
                End If

                ' The summary page supplies the receipt number, writes both records and stops the
                ' scan.
                If ss.IndexOf("Consolidado de Primas") > -1 Then
                    vLIQ = KUTICHIY(0, posfin, ss, "1 LQ ", " ")
                    Call LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", vSumaasegurada, VObs, "0", "0")
                    Call LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, ext1, vRamo, xCia)
                    GoTo FINDERIMAC_TREC_RENOVACION
                End If
            Next

FINDERIMAC_TREC_RENOVACION:
            reader.Close()

        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub

End Module
