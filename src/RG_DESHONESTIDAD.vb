' Reads DESHONESTIDAD policy PDFs and turns each document into a record, with one routine per
' issuer layout. Each routine opens the file with iTextSharp, extracts the plain text of every
' page in order, and fills the module-level fields as it meets that layout's marker phrases. When
' it reaches the page that ends the layout's data, it hands the fields to LlenaMatriz_SP and
' LlenaMatriz_IA and stops reading. All routines share the same module fields, so
' InicializaVariables must run at the start of every parse, and parses must not overlap.
Imports iTextSharp.text.pdf
Imports iTextSharp.text.pdf.parser
Imports System.IO
Imports System.Text.RegularExpressions

Module RG_DESHONESTIDAD
    ''' <summary>
    ''' Branch name written into vRamo for every record this module produces.
    ''' </summary>
    Private constvRamo As String = "DESHONESTIDAD"
    Private vPoliza As String
    Private vFecIni As String
    Private vFecFin As String
    Private vFecFinXX As String = ""
    Private vPFecIni As Date
    Private vPFecFin As Date
    Private vPrima As String
    Private vPrimaTOTAL As String
    Private vPPrima As Double
    Private vLIQ As String
    Private VPLIQ As String
    Private vMoneda As String
    Private vCliente As String
    Private vRamo As String
    Private vPFilename As String
    Private vPExtension As String
    Private vPTipoDoc As String
    Private vTieneEmision As String
    Private vVariasPaginas As String
    Private VCia As String
    Private posini As Integer
    Private posfin As Integer
    Private vCaracter As String = ""
    Private VFinanciado As String
    Private Vinicial As String
    Private Vncupon As String
    Private Vimporteprimeraletra As String
    Private Vfechavencimientoprimeraletra As String
    Private vSumaasegurada As String
    Private vInteres As String
    Private VObs As String

    ''' <summary>
    ''' Resets every per-document field before a parse: text fields start empty, numeric ones as
    ''' "0", the financing flag as "N", and the first-installment date as "01/01/1900", the same
    ''' placeholder the routines use for unreadable dates. Skipping it would carry the previous
    ''' file's values into the next record.
    ''' </summary>
    Sub InicializaVariables()
        vPoliza = ""
        vRamo = ""
        vCliente = ""
        vMoneda = ""
        vTieneEmision = ""
        vLIQ = ""
        vPrima = ""
        vPrimaTOTAL = ""
        vSumaasegurada = "0"
        vInteres = ""
        vFecIni = ""
        vFecFin = ""
        ' Both positions restart at 1 for each document.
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
    ''' Parses the layout marked by "CAPITAL  SOCIAL". That page gives policy, client, currency,
    ''' dates and premium, a "NRO. CUOTA" page gives the liquidation number, and the "SUMA
    ''' ASEGURADA" page gives the insured sum and writes the record. Values from earlier pages
    ''' survive only because they live in module fields.
    ''' </summary>
    Sub MAPFRE_DESHONESTIDAD_RENOVACION(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim vPages As PdfReader = New PdfReader(vFilename)
        Dim vNoPages As Integer = vPages.NumberOfPages
        Dim vTextoLinea As String
        Dim vTexto As String = ""
        Dim VFlag As Boolean = True
        Dim xExt As String = Path.GetExtension(vFilename)
        ' ".pdf" becomes "PDF", the form passed to LlenaMatriz_IA.
        xExt = xExt.Replace(".", "").ToUpper

        vVariasPaginas = IIf(vPages.NumberOfPages > 1, "SI", "NO")

        Dim vInfoPdf As Dictionary(Of String, String) = New Dictionary(Of String, String)()
        vInfoPdf = vPages.Info
        Try
            InicializaVariables()
            vRamo = constvRamo

            For i = 1 To vNoPages
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                vTextoLinea = PdfTextExtractor.GetTextFromPage(vPages, i, strategy)
                ' The match is exact, including the double space, so it must agree with the
                ' extractor's output.
                If vTextoLinea.IndexOf("CAPITAL  SOCIAL") > -1 Then
                    vPoliza = fDevuelveLinea(vTextoLinea, "Direccion:", 0, 1)
                    vCliente = fDevuelveLinea(vTextoLinea, "DATOS DEL CONTRATANTE ", 0, 3)
                    vMoneda = IIf(vTextoLinea.IndexOf("US$") > -1, "DOL", "SOL")

                    vTexto = fDevuelveLinea(vTextoLinea, "Direccion:", 0, 2)
                    ' The start date is the first ten characters of the second line after
                    ' "Direccion:", so a line beginning "dd/mm/yyyy ..." yields that date. The end
                    ' date is looked up after "Hrs. " on the same line.
                    vFecIni = vTexto.Substring(0, 10).Trim
                    vFecFin = KUTICHIY(0, posfin, vTexto, "Hrs. ", " ")

                    ' Any value that IsDate rejects becomes "01/01/1900", so a misread date never
                    ' reaches the record as raw text.
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    vPrima = KUTICHIY(0, posfin, vTextoLinea, "Prima Comercial ", vbLf)
                End If
                If vTextoLinea.IndexOf("NRO. CUOTA") > -1 Then
                    vTexto = fDevuelveLinea(vTextoLinea, "NRO. CUOTA", 0, 7)
                    ' Keeps only the first space-separated token of the seventh line after the
                    ' header.
                    vLIQ = vTexto.Substring(0, vTexto.IndexOf(" ")).Trim
                End If
                If vTextoLinea.IndexOf("SUMA ASEGURADA") > -1 Then
                    vTexto = fDevuelveLinea(vTextoLinea, "SUMA ASEGURADA", 0, 1)
                    ' The insured sum is the last space-separated token of the line after the
                    ' header, and the text before it is the observation. For example, "Fidelidad
                    ' empleados 50,000.00" gives sum "50,000.00" and observation "Fidelidad
                    ' empleados".
                    Dim keywords As String() = Regex.Split(vTexto, " ")
                    vSumaasegurada = keywords(keywords.Length - 1)
                    VObs = Left(vTexto, vTexto.IndexOf(vSumaasegurada)).Trim
                    ' Financing values are passed as fixed defaults here. vPrimaTOTAL is still
                    ' empty because this layout never sets it.
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", vSumaasegurada, VObs, "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, xExt, vRamo, xCia)
                    ' Exit For ends the scan, so later pages are not read. If no page has this
                    ' marker, nothing is recorded.
                    Exit For
                End If
            Next
            vPages.Close()
        Catch ex As Exception
            ' The reader is closed on both paths, and the exception is rethrown unchanged to the
            ' caller.
            vPages.Close()
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Parses the layout whose data page carries "ENDOSO DE RENOVACIÓN". Its risk page
    ''' ("Características del Riesgo", with or without the accent) ends the scan and writes the
    ''' record.
    ''' </summary>
    Sub POSITIVA_DESHONESTIDAD_RENOVACION_HPExstream(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim vTexto As String = ""
        Dim vPages As PdfReader = New PdfReader(vFilename)
        Dim vNoPages As Integer = vPages.NumberOfPages
        Dim vTextoLinea As String
        ' This local hides the module field of the same name, so the line loop below writes only
        ' to the local.
        Dim vCaracter As String = ""
        Dim xExt As String = Path.GetExtension(vFilename)
        xExt = xExt.Replace(".", "").ToUpper

        vVariasPaginas = IIf(vPages.NumberOfPages > 1, "SI", "NO")

        Dim vInfoPdf As Dictionary(Of String, String) = New Dictionary(Of String, String)()
        vInfoPdf = vPages.Info
        Try
            InicializaVariables()


            For i = 1 To vNoPages
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                vTextoLinea = PdfTextExtractor.GetTextFromPage(vPages, i, strategy)


                vRamo = constvRamo
                If vTextoLinea.IndexOf("ENDOSO DE RENOVACIÓN") > -1 Then
                    vPoliza = KUTICHIY(0, posfin, vTextoLinea, "Póliza N° ", vbLf)
                    ' These lookups pass posini, which InicializaVariables resets to 1, instead of
                    ' 0.
                    vFecIni = KUTICHIY(posini, posfin, vTextoLinea, "Vigencia-Inicio: ", " ")
                    vFecFin = KUTICHIY(posini, posfin, vTextoLinea, "Término: ", " ")
                    vMoneda = IIf(vTextoLinea.IndexOf("US$") > -1, "DOL", "SOL")
                    vCliente = KUTICHIY(posini, posfin, vTextoLinea, "Razón Social: ", vbLf)
                    ' Removes a nationality label that the extractor leaves on the same line as
                    ' the company name.
                    vCliente = vCliente.Replace("Nacionalidad: PERUANO", "").Trim

                    vLIQ = KUTICHIY(0, posfin, vTextoLinea, "Proforma Nro.  ", " ")

                    ' This label contains "US$", unlike the currency test above, which accepts
                    ' both currencies.
                    vPrima = KUTICHIY(0, posfin, vTextoLinea, "Prima Comercial US$ ", vbLf)

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                End If
                If vTextoLinea.IndexOf("Caracteristicas del Riesgo") > -1 Or vTextoLinea.IndexOf("Características del Riesgo") > -1 Then
                    vSumaasegurada = KUTICHIY(0, posfin, vTextoLinea, "Suma Asegurada US$   ", vbLf)
                    ' Collects up to ten lines after the column header into VObs, stopping at the
                    ' first line that contains "US$". Each line is prefixed with a space, so VObs
                    ' starts with one. Because VObs was reset to "", it holds only this document's
                    ' text.
                    For SAS = 1 To 10
                        vCaracter = fDevuelveLinea(vTextoLinea, "Clase Descripción Suma Asegurada", 0, SAS)
                        If vCaracter.IndexOf("US$") > -1 Then
                            Exit For
                        Else
                            VObs = VObs & " " & vCaracter
                        End If
                    Next

                    ' Unlike the other routines, this one passes the module financing fields,
                    ' which still hold their InicializaVariables defaults.
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra, vSumaasegurada, VObs, vInteres, "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, xExt, vRamo, xCia)
                    Exit For
                End If
            Next
            vPages.Close()
        Catch ex As Exception
            vPages.Close()
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Parses a layout spread over several pages. Header data come from the first "POLIZA DE
    ''' DESHONESTIDAD" page, and dates are retried on later pages of that kind. A fallback insured
    ''' sum comes from "CONDICIONES ESPECIALES". The "Consolidado de Primas" page gives premium and
    ''' liquidation number and writes the record.
    ''' </summary>
    Sub RIMAC_DESHONESTIDAD_RENOVACION(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim vPages As PdfReader = New PdfReader(vFilename)
        Dim vNoPages As Integer = vPages.NumberOfPages
        Dim vTextoLinea As String
        Dim vTexto As String = ""
        Dim VFlag As Boolean = True
        Dim xExt As String = Path.GetExtension(vFilename)
        xExt = xExt.Replace(".", "").ToUpper

        vVariasPaginas = IIf(vPages.NumberOfPages > 1, "SI", "NO")

        Dim vInfoPdf As Dictionary(Of String, String) = New Dictionary(Of String, String)()
        vInfoPdf = vPages.Info
        Try
            InicializaVariables()
            vRamo = constvRamo

            For i = 1 To vNoPages
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                vTextoLinea = PdfTextExtractor.GetTextFromPage(vPages, i, strategy)
                ' The vPoliza = "" guard means that once vPoliza holds any non-empty value, later
                ' matching pages skip this block.
                If vTextoLinea.IndexOf("POLIZA DE DESHONESTIDAD") > -1 And vPoliza = "" Then
                    vPoliza = KUTICHIY(0, posfin, vTextoLinea, "501 - ", vbLf)
                    ' "ERR" marks a failed lookup; in that case a second label and delimiter are
                    ' tried.
                    vPoliza = IIf(vPoliza = "ERR", KUTICHIY(0, posfin, vTextoLinea, "1505-", " "), vPoliza)
                    vCliente = fDevuelveLinea(vTextoLinea, "Objeto Social", 0, 2)
                    vMoneda = IIf(vTextoLinea.IndexOf("US$") > -1, "DOL", "SOL")

                    vTexto = fDevuelveLinea(vTextoLinea, "Moneda", 0, 1)
                    vFecIni = KUTICHIY(0, posfin, vTexto, "del  ", " ")
                    vFecFin = KUTICHIY(0, posfin, vTexto, "al ", " ")

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    VObs = ""

                    vSumaasegurada = fDevuelveLinea(vTextoLinea, "DESHONESTIDAD Sección", 0, 1)
                    vSumaasegurada = vSumaasegurada.Replace("US$", "").Trim
                End If

                ' Runs while the start date still holds the placeholder, so a later page can
                ' supply the dates when the first one did not.
                If vTextoLinea.IndexOf("POLIZA DE DESHONESTIDAD") > -1 And vFecIni = "01/01/1900" Then
                    vTexto = fDevuelveLinea(vTextoLinea, "Moneda", 0, 1)
                    vFecIni = KUTICHIY(0, posfin, vTexto, "del  ", " ")
                    vFecFin = KUTICHIY(0, posfin, vTexto, "al ", " ")

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                End If


                ' Fills the insured sum only when the earlier lookup left "ERR". It takes the
                ' first token of the eighth line after "3D CONVENIO".
                If vTextoLinea.IndexOf("CONDICIONES ESPECIALES") > -1 And vTextoLinea.IndexOf("Suma Asegurada") > -1 And vSumaasegurada = "ERR" Then
                    vTexto = fDevuelveLinea(vTextoLinea, "3D CONVENIO", 0, 8).Trim
                    vSumaasegurada = Left(vTexto, vTexto.IndexOf(" "))
                End If

                If vTextoLinea.IndexOf("Consolidado de Primas") > -1 Then
                    vPrima = KUTICHIY(0, posfin, vTextoLinea, "Prima Comercial ", vbLf).Trim
                    ' Strips the label again in case it remains inside the captured text.
                    vPrima = vPrima.Replace("Prima Comercial ", "").Trim

                    vLIQ = KUTICHIY(0, posfin, vTextoLinea, "1 LQ ", " ").Trim
                    ' VObs stays empty for this layout.
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", vSumaasegurada, VObs, "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, xExt, vRamo, xCia)
                    Exit For
                End If
            Next
            vPages.Close()
        Catch ex As Exception
            vPages.Close()
            Throw
        End Try
    End Sub

End Module
