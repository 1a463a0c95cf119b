''' <summary>
''' Reads hull-insurance renewal PDFs in one issuer's layout and passes the extracted values to
''' LlenaMatriz_SP and LlenaMatriz_IA. The procedure resets the module-level fields through
''' InicializaVariables, then walks the pages in order. It fills fields from several marker pages
''' and records the result on the first "SECCION: CASCOS NO PESQUEROS" page, which also ends the
''' scan.
''' </summary>
Module RG_CASCOS
    Dim vPoliza, vFecIni, vFecFin As String
    Dim vPFecIni, vPFecFin As Date
    Dim vPrima, vPrimaTOTAL As String
    Dim vPPrima As Double
    Dim vLIQ, VPLIQ As String
    Dim vMoneda, vCliente, vRamo As String
    Dim vPFilename, vPExtension, vPTipoDoc, vTieneEmision, vVariasPaginas As String
    Dim VCia As String
    Dim posini, posfin As Integer
    Dim VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra As String
    Dim vSumaasegurada, vInteres, VObs As String
    Private constvRamo As String = "CASCOS"

    Private vFecFinXX As String = ""
    Private vCaracter As String = ""
    ''' <summary>
    ''' Clears the per-document fields, including vRamo, so the caller sets constvRamo afterwards;
    ''' the sum insured starts at "0" and the financing fields at "N", "0" and "01/01/1900".
    ''' </summary>
    Public Sub InicializaVariables()
        vPoliza = "" : vCliente = "" : vRamo = "" : vMoneda = "" : vTieneEmision = ""
        vLIQ = "" : vPrima = "" : vPrimaTOTAL = "" : vSumaasegurada = "0" : vInteres = ""
        vFecIni = "" : vFecFin = ""
        posini = 1 : posfin = 1 : vFecFinXX = "" : vCaracter = "" : VObs = ""
        VFinanciado = "N" : Vinicial = "0" : Vncupon = "0" : Vimporteprimeraletra = "0"
        Vfechavencimientoprimeraletra = "01/01/1900"
    End Sub

    ''' <summary>
    ''' Follows the same page flow as the contractor-risk parser for this issuer. The vCambia and
    ''' vcambia1 flags keep the first payment-agreement and capital pages. The notice block has no
    ''' flag, so its last occurrence before the section page wins.
    ''' </summary>
    Public Sub PACIFICO_CASCOS_RENOVACION(vFilename As String, vTipodoc As String, xCia As String)
        Dim pdfReader As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim uPag As Integer = pdfReader.NumberOfPages
        Dim lineaBC, cadenarecibo As String
        cadenarecibo = ""
        Dim vCambia = True
        Dim vcambia1 = True
        Dim vExtension As String = IO.Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim oInfo As New Dictionary(Of String, String)
        oInfo = pdfReader.Info
        Try
            InicializaVariables()
            vRamo = constvRamo

            For I = 1 To uPag
                Dim Strategia As iTextSharp.text.pdf.parser.ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy
                lineaBC = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, I, Strategia)

                If lineaBC.IndexOf("AVISO DE COBRANZA") > -1 Then
                    vLIQ = KUTICHIY(0, posfin, lineaBC, "AVISO DE COBRANZA N° ", Chr(10))
                    ' Requires "S/." with a period; without a notice page before the section page,
                    ' vMoneda stays "".
                    vMoneda = IIf(lineaBC.IndexOf("S/.") > -1, "SOL", "DOL")
                End If

                If lineaBC.IndexOf("CONVENIO  DE  PAGO  DE  PRIMAS") > -1 And vCambia = True Then
                    vPoliza = KUTICHIY(0, posfin, lineaBC, "Póliza N° ", Chr(10))
                    vFecIni = KUTICHIY(posini, posfin, lineaBC, "vigencia del ", " ")
                    vFecFin = KUTICHIY(posini, posfin, lineaBC, "al ", " ")
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    vCambia = False

                End If

                If lineaBC.IndexOf("CAPITAL SOCIAL SUSCRITO Y PAGADO") > -1 And vcambia1 Then
                    vCliente = fDevuelveLinea(lineaBC, "VIGENCIA", 0, 1)
                    vPrima = fDevuelveLinea(lineaBC, "CAPITAL SOCIAL SUSCRITO Y PAGADO", 0, 1)
                    vPrima = vPrima.Replace("PRIMA COMERCIAL", "").Trim
                    vcambia1 = False

                End If


                If lineaBC.IndexOf("SECCION: CASCOS NO PESQUEROS") > -1 Then
                    ' Builds the observation as label-value pairs read with 7 as the last
                    ' argument, joined by "/". The result looks like
                    ' "MATRICULA<value>/BANDERA<value>/AÑO FABRICACION<value>", with no space
                    ' added after a label. VObs starts empty from the reset and is appended only
                    ' once because the loop exits right after.
                    VObs = VObs + "MATRICULA" & fDevuelveLinea(lineaBC, "MATRICULA", 0, 7)
                    VObs = VObs + "/BANDERA" & fDevuelveLinea(lineaBC, "BANDERA", 0, 7)
                    VObs = VObs + "/AÑO FABRICACION" & fDevuelveLinea(lineaBC, "AÑO FABRICACION", 0, 7)
                    ' The sum insured is read from the "COBERTURA GLOBAL" marker with 6 as the
                    ' last argument and trimmed.
                    vSumaasegurada = fDevuelveLinea(lineaBC, "COBERTURA GLOBAL", 0, 6).Trim
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, _
                 vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", _
                 "01/01/1900", vSumaasegurada.Trim, VObs, "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExtension, vRamo, xCia)
                    Exit For

                End If

            Next

            pdfReader.Close()
        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try

    End Sub


End Module
