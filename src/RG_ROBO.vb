' Reads robbery-line insurance renewal PDFs page by page with iTextSharp and pulls policy number,
' client, dates, currency, premium, sum insured and a reference number out of the extracted text
' by searching for fixed labels. Each of the two public readers first clears the module-level
' fields through InicializaVariables and fills them as matching pages turn up. When it reaches the
' page that closes the document's data, it hands them to LlenaMatriz_SP and LlenaMatriz_IA. The
' fields live in the module, so values found on an earlier page reach the record written on a
' later one.
Imports iTextSharp.text.pdf

Module RG_ROBO
    ''' <summary>
    ''' Branch value copied into vRamo and passed to both recording calls.
    ''' </summary>
    Private constvRamo As String = "ROBO"
    Private vPoliza As String, vFecIni As String, vFecFin As String, vPFecIni As Date, vPFecFin As Date
    Private vPrima As String, vPrimaTOTAL As String, vPPrima As Double, vLIQ As String, VPLIQ As String, vMoneda As String, vCliente As String, vRamo As String
    Private vPFilename As String, vPExtension As String, vPTipoDoc As String, vTieneEmision As String, vVariasPaginas As String
    Private VCia As String
    ''' <summary>
    ''' posini and posfin are cursors shared across pages and handed to KUTICHIY;
    ''' InicializaVariables sets both back to 1 for each file.
    ''' </summary>
    Private posini As Integer, posfin As Integer, vFecFinXX As String = "", vCaracter As String = ""
    Dim VFinanciado As String, Vinicial As String, Vncupon As String, Vimporteprimeraletra As String, Vfechavencimientoprimeraletra As String, vSumaasegurada As String, vInteres As String, VObs As String
    ''' <summary>
    ''' Each reader calls this before its page loop, so no field from a previous file reaches the
    ''' next record. The financing fields default to not financed, with zero amounts and a
    ''' 01/01/1900 date.
    ''' </summary>
    Public Sub InicializaVariables()
		vPoliza = "" : vCliente = "" : vRamo = "" : vMoneda = "" : vTieneEmision = "" : vLIQ = "" : vPrima = "" : vPrimaTOTAL = ""
		vSumaasegurada = "0" : vInteres = "" : vFecIni = "" : vFecFin = ""
        posini = 1 : posfin = 1 : vFecFinXX = "" : vCaracter = "" : VObs = ""
        VFinanciado = "N" : Vinicial = "0" : Vncupon = "0" : Vimporteprimeraletra = "0" : Vfechavencimientoprimeraletra = "01/01/1900"
    End Sub

    ''' <summary>
    ''' Reads the header fields from a page with the renewal-endorsement heading, then records one
    ''' entry at the first page with the risk-characteristics heading. If that heading never
    ''' appears, nothing is recorded. If it comes before the endorsement page, the record holds the
    ''' defaults.
    ''' </summary>
    Public Sub POSITIVA_ROBO_RENOVACION(vFilename As String, vTipodoc As String, xCia As String)
        Dim txtconvertido As String = "", lector As PdfReader = New PdfReader(vFilename), npaginas As Integer = lector.NumberOfPages, texto As String
        Dim infobase As String = ""
		Dim vEXTENSION As String = System.IO.Path.GetExtension(vFilename)
		vEXTENSION = vEXTENSION.Replace(".", "").ToUpper

		vVariasPaginas = IIf(lector.NumberOfPages > 1, "SI", "NO")
		Dim diccionario As Dictionary(Of String, String) = New Dictionary(Of String, String)()
		diccionario = lector.Info

		Try
            InicializaVariables()

            For pagina = 1 To npaginas
				Dim estrategia As iTextSharp.text.pdf.parser.ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                texto = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(lector, pagina, estrategia)
                vRamo = constvRamo
                If texto.IndexOf("ENDOSO DE RENOVACIÓN") > -1 Then
                    vPoliza = KUTICHIY(0, posfin, texto, "Póliza N° ", vbLf)
                    vFecIni = KUTICHIY(posini, posfin, texto, "Vigencia-Inicio: ", " ")
                    vFecFin = KUTICHIY(posini, posfin, texto, "Término: ", " ")
					' Currency is DOL if "US$" appears anywhere on the page, otherwise SOL.
					vMoneda = IIf(texto.IndexOf("US$") > -1, "DOL", "SOL")
					vCliente = KUTICHIY(posini, posfin, texto, "Razón Social: ", vbLf)
                    vCliente = vCliente.Replace("Nacionalidad: PERUANO", "").Trim
                    vLIQ = KUTICHIY(0, posfin, texto, "Proforma Nro.  ", " ")
                    vPrima = KUTICHIY(0, posfin, texto, "Prima Comercial US$ ", vbLf)
                    ' A date that IsDate rejects, an empty one included, becomes 01/01/1900, so
                    ' the value passed on always parses as a date.
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
				End If
                If texto.IndexOf("Características del Riesgo") > -1 Then
                    vSumaasegurada = KUTICHIY(0, posfin, texto, "Suma Asegurada US$", vbLf).Trim
                    VObs = KUTICHIY(0, posfin, texto, "Ubicación de riesgo:", vbLf).Trim
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra, vSumaasegurada, VObs, vInteres, "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vEXTENSION, vRamo, xCia)
                    ' Exit For ends the scan after one record, so a file yields at most one entry.
                    Exit For
                End If
            Next
            lector.Close()
        Catch ex As Exception
            ' Any extraction error ends this file and is passed to the caller. Anything already recorded stays.
            lector.Close()
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' Same flow for a second layout: the robbery-policy page supplies the header fields, and the
    ''' premium-summary page triggers the record. The reader is opened before Try, and both the
    ''' normal path and the Catch close it.
    ''' </summary>
    Public Sub RIMAC_ROBO_RENOVACION(vFilename As String, vTipodoc As String, xCia As String)
        Dim lector As PdfReader = New PdfReader(vFilename), npaginas As Integer = lector.NumberOfPages, texto As String, linea As String = "", bits As Boolean = True
		Dim vEXTENSION As String = System.IO.Path.GetExtension(vFilename)
		vEXTENSION = vEXTENSION.Replace(".", "").ToUpper

		vVariasPaginas = IIf(lector.NumberOfPages > 1, "SI", "NO")
		Dim diccionario As Dictionary(Of String, String) = New Dictionary(Of String, String)()
		diccionario = lector.Info

		Try
            InicializaVariables()
            vRamo = constvRamo

            For pagina = 1 To npaginas
                Dim estrategia As iTextSharp.text.pdf.parser.ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                texto = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(lector, pagina, estrategia)
                If texto.IndexOf("POLIZA DE ROBO") > -1 Then
                    vPoliza = KUTICHIY(0, posfin, texto, "- ", vbLf)
                    vCliente = KUTICHIY(0, posfin, texto, "Contratante : ", vbLf)
                    vMoneda = IIf(texto.IndexOf("US$") > -1, "DOL", "SOL")
                    ' The validity line is cut out first so the "del  " and "al " searches only
                    ' match inside it. If "Vigencia  " or the line break after it is missing,
                    ' IndexOf gives -1 and Substring throws into the Catch.
                    posini = texto.IndexOf("Vigencia  ")
                    posfin = texto.IndexOf(vbLf, posini)
                    linea = texto.Substring(posini, posfin - posini)
                    vFecIni = KUTICHIY(0, posfin, linea, "del  ", " ")
                    vFecFin = KUTICHIY(0, posfin, linea, "al ", " ")
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    ' Three lines tied to "Certificado 1" are appended to VObs with no separator
                    ' between them.
                    VObs = VObs & fDevuelveLinea(texto, "Certificado 1", 0, 1).Trim
                    VObs = VObs & fDevuelveLinea(texto, "Certificado 1", 0, 2).Trim
                    VObs = VObs & fDevuelveLinea(texto, "Certificado 1", 0, 3).Trim
                    vSumaasegurada = fDevuelveLinea(texto, "DINERO Y/O VALORES", 0, 4).Trim
                End If
                If texto.IndexOf("Consolidado de Primas") > -1 Then
                    vPrima = KUTICHIY(0, posfin, texto, "Prima Comercial ", vbLf).Trim
                    linea = fDevuelvePalabraATRAS((texto), 0, "LQ", vbLf).Trim
                    ' Splitting on a single space keeps empty entries, so "A  B" gives "A", "",
                    ' "B" and partes(1) is empty. A line with no space leaves one element, and
                    ' partes(1) throws into the Catch.
                    Dim partes() As String = System.Text.RegularExpressions.Regex.Split(linea, " ")
                    vLIQ = partes(1)
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", vSumaasegurada, VObs, "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vEXTENSION, vRamo, xCia)
                    Exit For

                End If


            Next
            lector.Close()
		Catch ex As Exception
			' Closes the reader and rethrows the same exception; any record already written for
			' this file stays.
			lector.Close()
			Throw
		End Try

    End Sub

End Module
