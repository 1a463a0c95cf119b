''' <summary>
''' Reads group-life insurance PDFs with iTextSharp and pulls out the policy, client, liquidation
''' number, dates and premium by searching the page text for fixed labels. It hands these values on
''' as rows through Procedimientos.LlenaMatriz_SP and LlenaMatriz_IA. The renewal routine scans
''' every page, while the exclusion routine and the first constancy routine read only page one. The
''' second constancy routine stops at the first page with a policy heading. All routines share the
''' module-level fields, so each resets them with InicializaVariables before extracting, and each
''' closes the reader on success and failure alike, rethrowing any error.
''' </summary>
Module RH_VIDAENGRUPO
    ''' <summary>
    ''' Module-level state shared by every routine, so values survive from one call to the next
    ''' unless InicializaVariables or the routine itself overwrites them.
    ''' </summary>
    Dim vPoliza, vFecIni, vFecFin As String
    Dim vPFecIni, vPFecFin As Date
    Dim vPrima, vPrimaTOTAL As String
    Dim vPPrima As Double
    Dim vLIQ, VPLIQ As String
    Dim vMoneda, vCliente, vRamo As String
    Dim vPFilename, vPExtension, vPTipoDoc, vTieneEmision, vVariasPaginas, VCia As String
    Dim posini, posfin As Integer
    Dim constvRamo As String = "VIDA EN GRUPO"
    Dim vFecFinXX As String = ""
    Dim vCaracter As String = ""

    ''' <summary>
    ''' Clears the extraction fields, sets both positions to 1 and restores vRamo to the group-life
    ''' constant; vCliente is not cleared, so it keeps the previous document's value until a routine
    ''' assigns it again.
    ''' </summary>
    Sub InicializaVariables()
        vPoliza = ""
        vRamo = constvRamo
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


    Public Sub RIMAC_VIDAENGRUPO_RENOVACION(vFilename As String, vTipodoc As String, xCia As String) ' Rimac - VIDA EN GRUPO
        Dim sText As String
        Dim nValor As Integer
        Dim pdfreader_liqrenovatemp As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim numpags As Integer = pdfreader_liqrenovatemp.NumberOfPages
        Dim pextension As String
        ' For example, "Poliza.pdf" gives ".pdf", which becomes "PDF" once the dot is removed and
        ' the text upper-cased.
        pextension = (System.IO.Path.GetExtension(vFilename))
        pextension = pextension.Replace(".", "").ToUpper
        vVariasPaginas = CType(IIf(pdfreader_liqrenovatemp.NumberOfPages > 1, "SI", "NO"), String)
        Dim retorno As New Dictionary(Of String, String)
        retorno = pdfreader_liqrenovatemp.Info
        Dim CantidadPaginas As Integer
        Try
            CantidadPaginas = numpags
            ' Reset happens once before the loop, and the loop never assigns vPrimaTOTAL, so every
            ' renewal row is sent with an empty total premium.
            InicializaVariables()
            For nPageNumber = 1 To CantidadPaginas
                Dim strategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                sText = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfreader_liqrenovatemp, nPageNumber, strategy)

                ' Pages without this marker are read but produce no row.
                If sText.IndexOf("LiquidacionNro.") > -1 Then
                    posini = General.PosicionCadena(0, sText, "Contratante: ")
                    ' If no line feed follows the client name, IndexOf returns -1, the length
                    ' passed to Substring is negative, and the exception goes to the Catch below.
                    posfin = sText.IndexOf(vbLf, posini)
                    vCliente = sText.Substring(posini, posfin - posini).Trim

                    'FECHA INICIO Y TERMINO
                    posini = General.PosicionCadena(0, sText, "Vigencia de Póliza:  Desde ")
                    ' The dates are read as fixed-width slices: if posini is 100, the start date
                    ' comes from characters 100 to 113 and the end date from 123 to 136, with
                    ' spaces removed from each.
                    vFecIni = sText.Substring(posini, 14).Trim
                    vFecIni = vFecIni.Replace(" ", "")
                    posini = posini + 23
                    vFecFin = sText.Substring(posini, 14).Trim
                    vFecFin = vFecFin.Replace(" ", "")

                    vMoneda = "SOL"

                    'NRO DE LIQUIDACION
                    posini = General.PosicionCadena(0, sText, "LiquidacionNro. ")
                    ' The liquidation number runs only up to the next space, so anything after it
                    ' on the same line is left out.
                    posfin = sText.IndexOf(" ", posini)
                    vLIQ = sText.Substring(posini, posfin - posini).Trim

                    'NRO DE POLIZA
                    posini = General.PosicionCadena(0, sText, "Póliza No. ")
                    posfin = sText.IndexOf(vbLf, posini)
                    vPoliza = sText.Substring(posini, posfin - posini).Trim
                    'PRIMA COMERCIAL
                    nValor = 0
                    ' The premium is taken after the label ending in four spaces and read up to
                    ' the next single space, searching from the posfin left by the policy lookup.
                    vPrima = General.KUTICHIY(nValor, posfin, sText, "(Incluyen IGV):    ", " ")
                    'FECHA INI FIN POR si lee mal
                    vFecIni = CType(IIf(IsDate(vFecIni), vFecIni, "01/01/1900"), String)
                    vFecFin = CType(IIf(IsDate(vFecFin), vFecFin, "01/01/1900"), String)
                    ' One row per matching page: a three-page renewal with the marker on two pages
                    ' sends two rows here but only one LlenaMatriz_IA call after the loop.
                    Call Procedimientos.LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, _
                                                  vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, _
                                                  "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                End If
            Next
            ' This runs once after the loop, so it records the values of the last page that
            ' carried "LiquidacionNro.".
            Call Procedimientos.LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, pextension, vRamo, xCia)
            pdfreader_liqrenovatemp.Close()
        Catch ex As Exception
            ' Any failure closes the reader and is passed on to the caller. Rows already sent for
            ' earlier pages stay sent, and LlenaMatriz_IA is skipped.
            pdfreader_liqrenovatemp.Close()
            Throw
        End Try
    End Sub


    Public Sub RIMAC_VIDAENGRUPO_EXCLUSION(vFilename As String, vTipodoc As String, xCia As String)
        Dim sText As String
        Dim nValor As Integer
        Dim pdfreader_liqrenovatemp As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim numpags As Integer = pdfreader_liqrenovatemp.NumberOfPages
        Dim vAseguradora, pextension, Pproducto As String
        Pproducto = ""
        pextension = (System.IO.Path.GetExtension(vFilename))
        pextension = pextension.Replace(".", "").ToUpper
        vVariasPaginas = CType(IIf(pdfreader_liqrenovatemp.NumberOfPages > 1, "SI", "NO"), String)
        Dim retorno As New Dictionary(Of String, String)
        retorno = pdfreader_liqrenovatemp.Info
        Dim CantidadPaginas As Integer
        Try
            InicializaVariables()
            vRamo = constvRamo
            CantidadPaginas = numpags
            For nPageNumber = 1 To CantidadPaginas
                Dim strategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                sText = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfreader_liqrenovatemp, nPageNumber, strategy)
                ' Only the first page is parsed; the Exit For after the calls means later pages
                ' are never read.
                If nPageNumber = 1 Then 'SI ES PRIMERA PAGINA
                    'NRO DE POLIZA
                    nValor = 0
                    vPoliza = General.KUTICHIY(nValor, posfin, sText, "Póliza No. ", vbLf)
                    'CLIENTE
                    nValor = 0
                    vCliente = General.KUTICHIY(nValor, posfin, sText, "Contratante: ", vbLf)
                    'NRO DE LIQUIDACION
                    nValor = 0
                    vLIQ = General.KUTICHIY(nValor, posfin, sText, "Liquidación de Prima:   ", vbLf)
                    'FECHA INICIO Y TERMINO
                    nValor = 0
                    ' Both dates are read between a "Desde" label and "Hasta": the start comes
                    ' from the policy line and the end from the endorsement line.
                    vFecIni = General.KUTICHIY(nValor, posfin, sText, "Póliza:  Desde ", "Hasta")
                    vFecFin = General.KUTICHIY(posini, posfin, sText, "Endoso: Desde ", "Hasta")
                    vFecIni = vFecIni.Replace(" ", "")
                    vFecFin = vFecFin.Replace(" ", "")
                    vMoneda = "SOL"
                    'PRIMA COMERCIAL
                    nValor = 0
                    vPrima = General.KUTICHIY(nValor, posfin, sText, "Prima Comercial:  ", vbLf)
                    'PRIMA TOTAL
                    nValor = 0
                    ' The total is read up to the first "So" after the label, and then trimmed
                    ' because the spacing in front of that marker stays in the result.
                    vPrimaTOTAL = General.KUTICHIY(nValor, posfin, sText, "Incluyen IGV):    ", "So")
                    vPrimaTOTAL = vPrimaTOTAL.Trim
                    'FECHA INI FIN POR si lee mal
                    vFecIni = CType(IIf(IsDate(vFecIni), vFecIni, "01/01/1900"), String)
                    vFecFin = CType(IIf(IsDate(vFecFin), vFecFin, "01/01/1900"), String)
                    ' Unlike the renewal routine, both rows are sent from inside the loop, so an
                    ' exclusion yields exactly one of each when page one is read.
                    Call Procedimientos.LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, _
                                                  vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, _
                                                  "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    Call Procedimientos.LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, pextension, vRamo, xCia)
                    Exit For
                End If
            Next
            pdfreader_liqrenovatemp.Close()
        Catch ex As Exception
            pdfreader_liqrenovatemp.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Handles group-life certificates by reading only the first page and registering a single
    ''' LlenaMatriz_IA row when the certificate marker is found.
    ''' </summary>
    Public Sub RIMAC_VIDAENGRUPO_CONSTANCIA(vFilename As String, vTipodoc As String, xCia As String)
        Dim sText As String
        Dim nValor As Integer
        Dim pdfreader_liqremp As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim numpags As Integer = pdfreader_liqremp.NumberOfPages
        Dim pextension As String
        pextension = (System.IO.Path.GetExtension(vFilename))
        pextension = pextension.Replace(".", "").ToUpper
        vVariasPaginas = CType(IIf(pdfreader_liqremp.NumberOfPages > 1, "SI", "NO"), String)
        Dim retorno As New Dictionary(Of String, String)
        retorno = pdfreader_liqremp.Info
        Dim CantidadPaginas As Integer
        Try
            CantidadPaginas = numpags
            For nPageNumber = 1 To CantidadPaginas
                ' The check comes before text extraction, so page two onward is never parsed.
                If nPageNumber > 1 Then
                    Exit For
                End If
                Dim strategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                sText = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfreader_liqremp, nPageNumber, strategy)
                ' Reset runs per page, restoring vRamo to the group-life constant used in the row
                ' below.
                InicializaVariables()
                If sText.IndexOf("CONSTANCI") > -1 Then
                    nValor = 0
                    vPoliza = General.KUTICHIY(nValor, posfin, sText, "Vida Grupo N°", vbLf)
                    nValor = 0
                    ' The code treats "ERR" as the not-found result and falls back to the
                    ' upper-case label. IIf evaluates both arguments, so the second search always
                    ' runs, but its result is used only when the first returned "ERR".
                    vPoliza = CType(IIf(vPoliza <> "ERR", vPoliza, General.KUTICHIY(nValor, posfin, sText, "VIDA GRUPO N° ", vbLf)), String)
                    vPoliza = vPoliza.Trim
                    ' No separate liquidation number is read here, so the policy number fills that
                    ' slot too.
                    vLIQ = vPoliza
                    ' The caller's document type is passed where the other routines pass "LIQ".
                    Call Procedimientos.LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, pextension, vRamo, xCia)
                End If
            Next
            pdfreader_liqremp.Close()
        Catch ex As Exception
            pdfreader_liqremp.Close()
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Scans pages until one contains "POLIZA DE SEGURO", registers one LlenaMatriz_IA row from it,
    ''' and stops.
    ''' </summary>
    Public Sub RIMAC_VIDENGRUPO_CONSTANCIA(vFilename As String, vTipodoc As String, xCia As String)

        Dim sText As String
        Dim nValor As Integer
        Dim pdfreader_liqremp As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim numpags As Integer = pdfreader_liqremp.NumberOfPages
        Dim pextension As String
        pextension = (System.IO.Path.GetExtension(vFilename))
        pextension = pextension.Replace(".", "").ToUpper
        vVariasPaginas = CType(IIf(pdfreader_liqremp.NumberOfPages > 1, "SI", "NO"), String)
        Dim retorno As New Dictionary(Of String, String)
        retorno = pdfreader_liqremp.Info
        Dim CantidadPaginas As Integer
        Try
            CantidadPaginas = numpags
            For nPageNumber = 1 To CantidadPaginas
                Dim strategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                sText = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfreader_liqremp, nPageNumber, strategy)
                InicializaVariables()
                ' Set after the reset, so rows from this routine carry VIDA LEY instead of the
                ' module's group-life constant.
                vRamo = "VIDA LEY"
                If sText.IndexOf("POLIZA DE SEGURO") > -1 Then
                    'NRO ENDOSO Y LIQ
                    If sText.IndexOf("EndosoAut  ") > -1 Then
                        nValor = 0
                        vLIQ = General.KUTICHIY(nValor, posfin, sText, "EndosoAut  ", vbLf)
                    Else
                        nValor = 0
                        vLIQ = General.KUTICHIY(nValor, posfin, sText, "EndosoAut ", vbLf)
                    End If
                    nValor = 0
                    vPoliza = General.KUTICHIY(nValor, posfin, sText, "Póliza: ", vbLf)
                    ' When no endorsement number is found, the policy number is used as the
                    ' liquidation number.
                    vLIQ = CType(IIf(vLIQ = "ERR", vPoliza, vLIQ), String)
                    Call Procedimientos.LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, pextension, vRamo, xCia)
                    ' Only the first page carrying the heading is registered; a document without
                    ' it produces no row.
                    Exit For
                End If
            Next
            pdfreader_liqremp.Close()
        Catch ex As Exception
            pdfreader_liqremp.Close()
            Throw
        End Try
    End Sub

End Module
