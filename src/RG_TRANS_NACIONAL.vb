''' <summary>
''' Parses domestic-transport policy PDFs page by page with iTextSharp. Each page is recognised by a
''' fixed Spanish phrase, and the values after its labels are copied into module-level fields that
''' persist from page to page. Because of this, page order decides which values a registration call
''' sees. Payment schedules with several installments send one LlenaLiquidaciones call per
''' installment, then a single LlenaMatriz_SP_de_Liquidacion summary and a LlenaMatriz_IA call. The
''' single-installment case and the inclusion routine use LlenaMatriz_SP instead.
''' InicializaVariables clears the fields at the start of every parse.
''' </summary>
Module RG_TRANS_NACIONAL
    Dim vPoliza As String
    Dim vFecIni As String
    Dim vFecFin As String
    Dim vPFecIni As Date
    Dim vPFecFin As Date
    Dim vPrima As String
    Dim vPrimaTOTAL As String
    Dim vPPrima As Double
    Dim vLIQ As String
    Dim VPLIQ As String
    Dim vMoneda As String
    Dim vCliente As String
    Dim vRamo As String
    Dim vPFilename As String
    Dim vPExtension As String
    Dim vPTipoDoc As String
    Dim vTieneEmision As String
    Dim vVariasPaginas As String
    Dim VCia As String

    Dim posini As Integer
    Dim posfin As Integer

    Dim VFinanciado As String
    Dim Vinicial As String
    Dim Vncupon As String
    Dim Vimporteprimeraletra As String
    Dim Vfechavencimientoprimeraletra As String
    Dim vSumaasegurada As String
    Dim vInteres As String
    Dim VObs As String
    Dim constvRamo As String = "TRANSPORTE NACIONAL"

    Dim vFecFinXX As String = ""
    Dim vCaracter As String = ""
    ''' <summary>
    ''' Resets the per-document fields to empty text, "0" amounts, financing "N", first-due date
    ''' "01/01/1900" and positions 1. constvRamo and vVariasPaginas are left as they are.
    ''' </summary>
    Sub InicializaVariables()
        vPoliza = "" : vCliente = "" : vRamo = "" : vMoneda = "" : vTieneEmision = "" : vLIQ = "" : vPrima = "" : vPrimaTOTAL = ""
        vSumaasegurada = "0" : vInteres = "" : vFecIni = "" : vFecFin = "" : posini = 1 : posfin = 1 : vFecFinXX = ""
        vCaracter = "" : VObs = ""


        VFinanciado = "N"
        Vinicial = "0"
        Vncupon = "0"
        Vimporteprimeraletra = "0"
        Vfechavencimientoprimeraletra = "01/01/1900"

    End Sub


    Sub PACIFICO_TRANS_NAC_RENOVACION(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)

        Dim ALLTEXT As String = ""
        Dim oReader As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim numberOfPages As Integer = oReader.NumberOfPages
        Dim sText As String
        Dim eachline As String = ""
        Dim extension As String = IO.Path.GetExtension(vFilename)
        extension = extension.Replace(".", "").ToUpper()
        vVariasPaginas = IIf(oReader.NumberOfPages > 1, "SI", "NO")

        Dim info As New Dictionary(Of String, String)
        info = oReader.Info
        Try

            InicializaVariables()

            For pagina As Integer = 1 To numberOfPages
                Dim currentText As iTextSharp.text.pdf.parser.ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                sText = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(oReader, pagina, currentText)
                vRamo = constvRamo


                ' The client is the first line after Señor(a), and the policy lookup uses a hyphen
                ' as its terminator.
                If sText.IndexOf("Queremos agradecerle la") > -1 Then
                    vCliente = fDevuelveLinea(sText, "Señor(a)", 0, 1)
                    Dim i = 0
                    vPoliza = KUTICHIY(i, posfin, sText, "Póliza N°: ", "-")


                    ' Both dates are looked up with the shared posini, which InicializaVariables
                    ' sets to 1, rather than a fresh 0. The end date follows the " - " separator
                    ' and ends at the line feed.
                    vFecIni = KUTICHIY(posini, posfin, sText, "Fecha de vigencia: ", " ")
                    vFecFin = KUTICHIY(posini, posfin, sText, " - ", vbLf)


                    vMoneda = "DOL"
                End If

                If sText.IndexOf("convenio de pago de primas") > -1 Then

                    vPrimaTOTAL = fDevuelveLinea(sText, "Orden Cod", 0, 1).Trim
                    Dim Cantidadcolumnas As Integer = 0
                    ' Prefixing a marker line gives fDevuelveLinea an anchor at the very top of
                    ' the page text, so offset n selects the page's own n-th line.
                    sText = "ILLARY" + vbLf + sText
                    Dim x As Integer
                    ' Counts the leading lines that are 10-character dates and leaves at the first
                    ' line that is not. With three such lines x stops at 4, giving a count of 3.
                    ' If all 20 qualify, x ends at 21 and the count is 20.
                    For x = 1 To 20
                        eachline = fDevuelveLinea(sText, "ILLARY", 0, x)
                        If eachline.Length = 10 And IsDate(eachline) = True Then
                        Else
                            Exit For
                        End If
                    Next
                    Cantidadcolumnas = IIf(x - 1 = 0, 1, x - 1)

                    ' A single installment sits on one line split at single spaces: words(0) is
                    ' the due date, words(2) the settlement number and words(3) the premium.
                    If Cantidadcolumnas = 1 Then
                        eachline = fDevuelveLinea(sText, "ILLARY", 0, 1)

                        Dim words() = System.Text.RegularExpressions.Regex.Split(eachline, " ")
                        Vfechavencimientoprimeraletra = words(0)
                        Vncupon = "1"
                        vLIQ = words(2)
                        vPrima = words(3)
                        LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra, vSumaasegurada, VObs, vInteres, "0")
                    Else
                        For x = 1 To Cantidadcolumnas
                            Vfechavencimientoprimeraletra = fDevuelveLinea(sText, "ILLARY", 0, x)
                            Vncupon = x.ToString

                            vLIQ = fDevuelveLinea(sText, "ILLARY", 0, Cantidadcolumnas * 2 + x)
                            vPrima = fDevuelveLinea(sText, "ILLARY", 0, Cantidadcolumnas * 3 + x)
                            LlenaLiquidaciones(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", Vncupon, "0", Vfechavencimientoprimeraletra, vSumaasegurada.Trim, VObs, "0", "0")

                        Next
                        ' After the loop, vPrima and vLIQ hold the last installment's values.
                        ' These feed the summary record (vPrima also as its last argument) and the
                        ' LlenaMatriz_IA call below.
                        Procedimientos.LlenaMatriz_SP_de_Liquidacion(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", vSumaasegurada.Trim, VObs, "0", vPrima)

                    End If

                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extension, vRamo, xCia)
                    ' Only the first schedule page is processed; later pages are never read.
                    Exit For
                End If
            Next
            oReader.Close()


        Catch ex As Exception
            oReader.Close()
            Throw
        End Try

    End Sub

    Sub PACIFICO_TRANS_NAC_INCLUSION(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)

        Dim ALLTEXT As String = ""
        Dim oReader As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim numberOfPages As Integer = oReader.NumberOfPages
        Dim sText As String
        Dim eachline As String = ""
        Dim extension As String = IO.Path.GetExtension(vFilename)
        extension = extension.Replace(".", "").ToUpper()
        vVariasPaginas = IIf(oReader.NumberOfPages > 1, "SI", "NO")

        Dim info As New Dictionary(Of String, String)
        info = oReader.Info
        Try

            InicializaVariables()

            For pagina As Integer = 1 To numberOfPages
                Dim currentText As iTextSharp.text.pdf.parser.ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                sText = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(oReader, pagina, currentText)
                vRamo = constvRamo

                ' The notice and the certificate sit on separate pages. The notice page must come
                ' first for its settlement number, client and premium to reach the registration;
                ' otherwise those go out with their reset values.
                If sText.IndexOf("AVISO DE COBRANZA") > -1 Then
                    Dim i = 0
                    vLIQ = KUTICHIY(i, posfin, sText, "DE COBRANZA N° ", vbLf)
                    vCliente = fDevuelveLinea(sText, "Emisor", 0, 5)
                    vMoneda = "DOL"
                    vPrima = fDevuelveLinea(sText, "Póliza  ", 0, 3).Trim
                End If

                ' No Exit For here, so each certificate page makes its own registration with the
                ' latest notice values.
                If sText.IndexOf("CERTIFICADO N") > -1 Then
                    Dim i = 0
                    vPoliza = KUTICHIY(i, posfin, sText, "TRCA - ", vbLf)
                    ' The start date is the line after the DESDE HASTA header and is reused as the
                    ' end date. The remarks are the line after the goods-description header.
                    vFecIni = fDevuelveLinea(sText, "DESDE HASTA", 0, 1)

                    vFecFin = vFecIni
                    VObs = fDevuelveLinea(sText, "DESCRIPCION DE LA MERCANCIA", 0, 1)

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra, vSumaasegurada, VObs, vInteres, "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extension, vRamo, xCia)

                End If
            Next
            oReader.Close()


        Catch ex As Exception
            oReader.Close()
            Throw
        End Try

    End Sub

    Sub POSITIVA_TRANS_NAC_RENOVACION(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)

        Dim ALLTEXT As String = ""
        Dim oReader As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim numberOfPages As Integer = oReader.NumberOfPages
        Dim sText As String
        Dim eachline As String = ""
        Dim extension As String = IO.Path.GetExtension(vFilename)
        extension = extension.Replace(".", "").ToUpper()
        vVariasPaginas = IIf(oReader.NumberOfPages > 1, "SI", "NO")

        Dim info As New Dictionary(Of String, String)
        info = oReader.Info
        Try

            InicializaVariables()

            For pagina As Integer = 1 To numberOfPages
                Dim currentText As iTextSharp.text.pdf.parser.ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                sText = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(oReader, pagina, currentText)
                vRamo = constvRamo

                ' On each page this block runs before the endorsement block. If the schedule page
                ' comes before the endorsement page, installments are registered with policy,
                ' dates, currency and client still at their reset values.
                If sText.IndexOf("CONVENIO DE PAGO") > -1 Then
                    VObs = ""
                    eachline = fDevuelveLinea(sText, "Cronograma de Pagos", 0, 1).Trim
                    Dim i As Integer = 0
                    vLIQ = KUTICHIY(i, posfin, sText, "1 ", " ")

                    i = 0
                    ' The text after "Pagos: " is converted implicitly to Integer. Non-numeric
                    ' text raises InvalidCastException, which the Catch passes on after closing
                    ' the reader. A count of zero registers no installments.
                    Dim nro_cupos As Integer = KUTICHIY(i, posfin, sText, "Pagos: ", vbLf)
                    Dim k As Integer
                    For k = 1 To nro_cupos
                        ' Installment k is the k-th line after the Cupón header, split at single
                        ' spaces: words(1) is the settlement number, words(2) the due date and
                        ' words(3) the premium.
                        eachline = fDevuelveLinea(sText, "Cupón", 0, k)
                        Dim words() = System.Text.RegularExpressions.Regex.Split(eachline, " ")
                        Vfechavencimientoprimeraletra = words(2)
                        Vncupon = k.ToString
                        vLIQ = words(1)
                        vPrima = words(3)
                        LlenaLiquidaciones(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", Vncupon, "0", Vfechavencimientoprimeraletra, vSumaasegurada.Trim, VObs, "0", "0")
                    Next
                End If


                If sText.IndexOf("ENDOSO DE RENOVACIÓN") > -1 Then
                    Dim i = 0
                    vPoliza = KUTICHIY(i, posfin, sText, "liza N° ", vbLf)


                    vFecIni = KUTICHIY(posini, posfin, sText, "Vigencia-Inicio: ", " ")
                    vFecFin = KUTICHIY(posini, posfin, sText, "Término: ", " ")

                    ' DOL when US$ appears anywhere on the page, otherwise SOL.
                    vMoneda = IIf(sText.IndexOf("US$") > -1, "DOL", "SOL")

                    vCliente = KUTICHIY(posini, posfin, sText, "Razón Social: ", vbLf)
                    vCliente = vCliente.Replace("Nacionalidad: PERUANO", "").Trim
                End If

                ' Dates that IsDate rejects become "01/01/1900" before the summary, which receives
                ' the last installment's vPrima and vLIQ. Exit For then ends the parse, so later
                ' pages are skipped.
                If sText.IndexOf("Estimado Anual") > -1 Then
                    Dim i = 0
                    vSumaasegurada = KUTICHIY(i, posfin, sText, "Estimado Anual US$   ", vbLf).Trim
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    LlenaMatriz_SP_de_Liquidacion(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", vSumaasegurada.Trim, VObs, "0", vPrima)
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extension, vRamo, xCia)

                    Exit For
                End If
            Next
            oReader.Close()


        Catch ex As Exception
            oReader.Close()
            Throw
        End Try

    End Sub
End Module
