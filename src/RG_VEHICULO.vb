' Reads vehicle-insurance PDFs with iTextSharp, one public routine per document layout, and pulls
' out policy, client, validity dates, currency, premium, sum insured, receipt numbers and vehicle
' notes. Each routine opens the file and calls InicializaVariables to reset the module fields it
' shares with the other routines. It then reads the pages in order and fills those fields by
' searching fixed Spanish labels with KUTICHIY and fDevuelveLinea. When the page that completes a
' layout is reached, most routines pass the collected values to LlenaMatriz_SP or
' LlenaMatriz_SP_de_Liquidacion, some first making one LlenaLiquidaciones call per installment,
' then register the file with LlenaMatriz_IA and stop the scan; two routines only call
' LlenaMatriz_IA. Because state lives in module fields, the pages holding policy and client data
' must come before the page that triggers the hand-off. The reader is closed on both the normal
' and the error path, and errors are rethrown.
Imports System.IO
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.xml
Imports System.Text.RegularExpressions
Imports iTextSharp.text.pdf.parser
Imports CapaNegocio

Module RG_VEHICULO
    ''' <summary>
    ''' Module fields are shared by every reader routine, so values from one file survive into the
    ''' next unless InicializaVariables runs first; concurrent calls would also write the same
    ''' copies.
    ''' </summary>
    Dim vPoliza$, vFecIni$, vFecFin$
    Dim vPFecIni As Date, vPFecFin As Date
    Dim vPrima$, vPrimaTOTAL$
    Dim vPPrima As Double
    ''' <summary>
    ''' vSumaasegurada and vInteres are kept as text and handed on as found; vInteres starts at "0"
    ''' rather than empty.
    ''' </summary>
    Dim vSumaasegurada As String, vInteres$
    ''' <summary>
    ''' vLIQ holds the receipt, notice or endorsement number; every routine passes it to
    ''' LlenaMatriz_IA twice, and for some layouts it is simply the policy number.
    ''' </summary>
    Dim vLIQ As String, VPLIQ As String
    Dim vMoneda$, vCliente$, vRamo$
    ''' <summary>
    ''' vVariasPaginas is set by each routine to "SI" or "NO" from the page count. VObs collects
    ''' free text such as brand, model, plate or payment plan, built up across pages.
    ''' </summary>
    Dim vPFilename$, vPExtension$, vPTipoDoc$, VObs$, vTieneEmision$, vVariasPaginas$
    Dim VCia$

    ''' <summary>
    ''' Start and end positions handed to KUTICHIY on each search; InicializaVariables sets both to
    ''' 1, and some routines reset posini to 0 or move it forward before a date search.
    ''' </summary>
    Dim posini%, posfin%
    ''' <summary>
    ''' Installment fields. Their defaults from InicializaVariables are what LlenaMatriz_SP receives
    ''' whenever a layout has no installment schedule.
    ''' </summary>
    Dim VFinanciado$, Vinicial$, Vncupon$, Vimporteprimeraletra$, Vfechavencimientoprimeraletra$

    ''' <summary>
    ''' Branch label copied into vRamo by every routine after InicializaVariables has cleared it.
    ''' </summary>
    Dim constvRamo$ = "VEHICULOS"

    Dim vFecFinXX$ = ""
    Dim vCaracter$ = ""
    ''' <summary>
    ''' Clears every extracted field so a routine starts from empty text. Later checks rely on this,
    ''' for example the vLIQ length test before one hand-off and the vPoliza length test that picks
    ''' the first matching page.
    ''' </summary>
    Sub InicializaVariables()
        vPoliza = ""
        vCliente = ""
        vRamo = ""
        vMoneda = ""
        vTieneEmision = ""
        vLIQ = "" : vPrima = "" : vPrimaTOTAL = "" : vSumaasegurada = ""
        ' Interest starts as "0" so routines that never find an interest label still pass a
        ' numeric text.
        vInteres = "0"
        vFecIni = "" : vFecFin = ""
        posini = 1 : posfin = 1
        vFecFinXX = "" : vCaracter = ""
        VObs = ""
        ' Non-financed defaults: flag "N", zero initial, coupon and first-letter amount, and the
        ' same 01/01/1900 date the routines use when a date fails IsDate.
        VFinanciado = "N" : Vinicial = "0" : Vncupon = "0" : Vimporteprimeraletra = "0" : Vfechavencimientoprimeraletra = "01/01/1900"
    End Sub
    ''' <summary>
    ''' Renewal layout where page 1 carries PÓLIZA Nº, Razón social or Nombre, VIGENCIA DESDE/HASTA
    ''' and Prima Comercial. Receipt lines under RECIBO become one LlenaLiquidaciones call each, and
    ''' the page with ACTUALIZACIÓN DE SUMA ASEGURADA triggers the summary record and ends the scan.
    ''' If that heading never appears, only the installment rows are passed on.
    ''' </summary>
    Public Sub MAPFRE_VEHICULO_RENOVACION(vFilename$, vTipodoc$, xCia$)
        Dim pdfFilename As String = vFilename, pdfText As String, pdfReader As PdfReader
        ' The reader is opened outside the Try, so a missing or unreadable file throws to the
        ' caller. Errors after this point are passed on by the Catch.
        pdfReader = New PdfReader(pdfFilename)
        Dim NumPaginas As Integer = pdfReader.NumberOfPages
        ' IIf gives "SI" for a file of 3 pages and "NO" for a single page.
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim docInfo As Dictionary(Of String, String) = New Dictionary(Of String, String)

        docInfo = pdfReader.Info
        Dim vEndoso As Boolean = False
        Dim vLineaRECIBO$ = "", cadena$ = ""
        Dim Cadenas() As String, F% = 0
        ' For a path ending in "file.pdf", GetExtension gives ".pdf" and the next line turns it
        ' into "PDF", the form passed to LlenaMatriz_IA.
        Dim vExtension = System.IO.Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper

        Try
            InicializaVariables()
            ' Must follow InicializaVariables, which empties vRamo.
            vRamo = constvRamo
            For k As Integer = 1 To NumPaginas
                Dim str As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                ' A new strategy for each page keeps the extracted text limited to that page.
                Dim s As String = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, k, str)

                ' Header fields are read only from the first page; later pages never overwrite
                ' them here.
                If k = 1 Then
                    vPoliza = KUTICHIY(0, posfin, s, "PÓLIZA Nº ", vbLf)
                    vCliente = KUTICHIY(0, posfin, s, "Razón social ", "RUC")
                    ' When "Razón social " up to "RUC" is not found, KUTICHIY's "ERR" result
                    ' switches to the "Nombre " label. IIf evaluates both arguments, so the
                    ' "Nombre " search always runs.
                    vCliente = IIf(vCliente = "ERR", KUTICHIY(0, posfin, s, "Nombre ", vbLf), vCliente)

                    vFecIni = KUTICHIY(0, posfin, s, "VIGENCIA DESDE ", " ")
                    vFecFin = KUTICHIY(0, posfin, s, "VIGENCIA HASTA ", " ")
                    ' Any "US$" anywhere on page 1 marks the policy as dollars; otherwise it is
                    ' taken as soles.
                    vMoneda = IIf(s.IndexOf("US$") > -1, "DOL", "SOL")
                    vPrima = KUTICHIY(0, posfin, s, "Prima Comercial ", vbLf)

                End If


                ' Receipt block. It runs on each page that has the salutation, until the
                ' endorsement page has been seen.
                If s.IndexOf("Señor (es):") > -1 And vEndoso = False Then
                    vLineaRECIBO = fDevuelveLinea(s, "RECIBO", 0, 1)
                    ' The first RECIBO line's first token is kept as vLIQ. The loop below
                    ' overwrites it unless that line has no space in it.
                    Cadenas = Regex.Split(vLineaRECIBO, " ")
                    vLIQ = Cadenas(0)
                    ' Reads up to 10 successive RECIBO lines and stops at the first line that has
                    ' no space. For a line "A B C D", vLIQ becomes A, vPrima C and the due date D.
                    ' Regex.Split breaks on each single space, so a double space adds an empty
                    ' token and shifts those indices.
                    For k1 As Integer = 1 To 10
                        vLineaRECIBO = fDevuelveLinea(s, "RECIBO", 0, k1)
                        Cadenas = Regex.Split(vLineaRECIBO, " ")
                        If Cadenas.Count = 1 Then Exit For
                        Vfechavencimientoprimeraletra = Cadenas(3)
                        Vncupon = k1.ToString
                        vLIQ = Cadenas(0)
                        vPrima = Cadenas(2)
                        ' One call per installment, numbered by k1. After the loop, vLIQ and
                        ' vPrima hold the last line's values, which the summary call below reuses.
                        LlenaLiquidaciones(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda,
                        "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", Vncupon, "0", Vfechavencimientoprimeraletra, vSumaasegurada.Trim, VObs, "0", "0")
                    Next
                End If
                ' Setting vEndoso stops the receipt block from running again. The block just below
                ' then emits the record on this same page.
                If s.IndexOf("ACTUALIZACIÓN DE SUMA ASEGURADA") > -1 And vEndoso = False Then
                    vEndoso = True
                    ' The sum insured is taken from the line fDevuelveLinea returns at index 3 for
                    ' the heading, with the "Propuesta " text removed.
                    vSumaasegurada = fDevuelveLinea(s, "ACTUALIZACIÓN DE SUMA ASEGURADA", 0, 3)
                    vSumaasegurada = vSumaasegurada.Replace("Propuesta ", "").Trim
                    ' Gives "MARCA:x//Placa:y"; a label that is not found contributes KUTICHIY's
                    ' "ERR" text.
                    VObs = "MARCA:" & KUTICHIY(0, posfin, s, "Marca ", vbLf) & "//Placa:" & KUTICHIY(0, posfin, s, "Placa ", vbLf)
                End If
                If vEndoso Then
                    ' Dates are only validated here. Text such as "ERR" that fails IsDate becomes
                    ' 01/01/1900, so the record always carries a parseable date.
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    ' Summary record with financing "N" and zero installments; vPrima is passed
                    ' again as the last argument.
                    LlenaMatriz_SP_de_Liquidacion(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", vSumaasegurada.Trim, VObs, "0", vPrima)
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExtension, vRamo, xCia)
                    ' The scan ends as soon as the endorsement page has produced its record.
                    Exit For
                End If
            Next
            ' The reader is closed here on success and in the Catch on failure, so the file handle
            ' is released on both paths.
            pdfReader.Close()

        Catch ex As Exception
            pdfReader.Close()
            ' A bare Throw rethrows the original exception with its stack trace, after the Catch
            ' has closed the reader.
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Modification layout: only page 1 is read, and only for the policy number. That number also
    ''' serves as the LIQ key, and the caller's document type is passed through instead of "LIQ".
    ''' </summary>
    Public Sub MAPFRE_VEHICULO__ARCHIVO_MODIFICACION(vFilename$, vTipodoc$, xCia$)
        Dim pdfFilename As String = vFilename, pdfText As String, pdfReader As PdfReader
        pdfReader = New PdfReader(pdfFilename)
        Dim NumPaginas As Integer = pdfReader.NumberOfPages
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim docInfo As Dictionary(Of String, String) = New Dictionary(Of String, String)

        docInfo = pdfReader.Info
        Dim vExtension = System.IO.Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper

        Try
            InicializaVariables()
            For k As Integer = 1 To NumPaginas
                Dim str As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                Dim s As String = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, k, str)
                ' Set inside the loop here; since the loop exits on page 1, it is set exactly
                ' once.
                vRamo = constvRamo

                If k = 1 Then
                    vPoliza = KUTICHIY(0, posfin, s, "PÓLIZA Nº ", vbLf)
                    ' This layout has no separate receipt number, so the policy number fills both
                    ' key arguments of LlenaMatriz_IA.
                    vLIQ = vPoliza

                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExtension, vRamo, xCia)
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
    ''' Renewal layout with a collection notice. The AVISO DE COBRANZA page gives client, dates,
    ''' currency, notice number, premium, interest and plan. The "Auto a Medida" text then chooses
    ''' between a fleet annex path, which reads a TOTAL line and the first plate, and a
    ''' single-vehicle path, which reads brand, model and plate. Either path emits the record and
    ''' ends the scan.
    ''' </summary>
    Public Sub PACIFICO_VEHICULO_RENOVACION_HPExstream(vFilename$, vTipodoc$, xCia$)
        Dim pdfFilename As String = vFilename, pdfText As String, pdfReader As PdfReader
        pdfReader = New PdfReader(pdfFilename)
        Dim NumPaginas As Integer = pdfReader.NumberOfPages

        Dim vMarcaVeh$ = "", vModeloVeh$ = "", vPlacaVeh$ = "", vPolizaDePlaca$ = ""
        ' Defaults to "SI", so until the notice page has been read, the annex branch is the active
        ' one.
        Dim vAutoaMedida$ = "SI"

        ' Business-layer object used to look up an existing policy from a vehicle plate.
        Dim cPoliza As New CapaNegocio.Poliza

        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim docInfo As Dictionary(Of String, String) = New Dictionary(Of String, String)

        docInfo = pdfReader.Info
        Dim vExtension = System.IO.Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        Try
            InicializaVariables()
            For k As Integer = 1 To NumPaginas
                Dim str As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                Dim s As String = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, k, str)
                vRamo = constvRamo
                If s.IndexOf("AVISO DE COBRANZA") > -1 Then
                    '*******************************DATOS CLIENTE  RENOVACION NUEVOS USUARIOS
                    vCliente = KUTICHIY(0, posfin, s, "Cliente : ", vbLf)
                    ' Both date searches below start from the beginning of the page text.
                    posini = 0
                    vFecIni = KUTICHIY(posini, posfin, s, "Vigencia       : ", " ")
                    ' The end date runs from " al " to the end of that line.
                    vFecFin = KUTICHIY(posini, posfin, s, " al ", vbLf)

                    vMoneda = IIf(s.IndexOf("Dólares") > -1, "DOL", "SOL")

                    vLIQ = KUTICHIY(0, posfin, s, "AVISO DE COBRANZA N° ", vbLf)
                    vPrima = KUTICHIY(0, posfin, s, "Prima Comercial ", vbLf)
                    vInteres = KUTICHIY(0, posfin, s, "Intereses ", vbLf)
                    VObs = KUTICHIY(0, posfin, s, "Plan de pago : ", vbLf)

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    ' Decides which branch below handles the vehicle pages and which delimiter
                    ' ends the policy number.
                    vAutoaMedida = IIf(s.IndexOf("Auto a Medida") > -1, "SI", "NO")

                    ' For "Auto a Medida" documents the policy ends at the first space; otherwise
                    ' it takes the rest of the line. The delimiter is picked by an inner IIf.
                    vPoliza = KUTICHIY(0, posfin, s, "Póliza :  ", IIf(vAutoaMedida = "SI", " ", vbLf))
                End If
                ' The sum insured is read from the page that carries the capital footer. When
                ' "Suma Asegurada : " is absent ("ERR"), the amount after "Suscrito y Pagado: S/ "
                ' is used.
                If s.IndexOf("Capital Social Suscrito y Pagado:") > -1 Then
                    vSumaasegurada = KUTICHIY(0, posfin, s, "Suma Asegurada : ", " ")
                    If vSumaasegurada = "ERR" Then
                        vSumaasegurada = KUTICHIY(0, posfin, s, "Suscrito y Pagado: S/ ", vbLf)
                        ' Removes every space, so "12 345" becomes "12345".
                        vSumaasegurada = vSumaasegurada.Replace(" ", "")
                    End If
                End If
                If vAutoaMedida = "SI" Then
                    If s.IndexOf("ANEXO DE AUTOMÓVILES") > -1 Then
                        ' Starts again at the current page k, re-extracting its text, and walks
                        ' forward until a page with "TOTAL " is found.
                        For k2 As Integer = k To NumPaginas
                            str = New SimpleTextExtractionStrategy()
                            s = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, k2, str)
                            If s.IndexOf("TOTAL ") > -1 Then
                                posini = s.IndexOf("TOTAL ")
                                ' Splits everything from "TOTAL " onward. Cadenas(4) is the fifth
                                ' token, so "TOTAL a b c d" puts "d Vehiculos /" in front of VObs.
                                ' Fewer tokens throw an index error, which the Catch rethrows.
                                Dim Cadenas() As String = Regex.Split(s.Substring(posini, s.Length - posini), " ")
                                VObs = Cadenas(4) & " Vehiculos /" & VObs
                                vPlacaVeh = fDevuelveLinea(s, "PROPIETARIO", 0, 1)
                                ' Keeps the first six characters of the line fDevuelveLinea
                                ' returns after PROPIETARIO. A shorter line makes Substring throw.
                                vPlacaVeh = vPlacaVeh.Substring(0, 6)
                                VObs = VObs & " PLACA:" & vPlacaVeh & "//"
                                vPolizaDePlaca = cPoliza.DevuelvePolizadePLACA(vPlacaVeh, "VEHICULOS")
                                ' With a lookup result "P1" and a read policy "P2", vPoliza
                                ' becomes "P1//P2". An empty lookup or an equal number leaves
                                ' vPoliza as read.
                                If Not String.IsNullOrEmpty(vPolizaDePlaca) And vPolizaDePlaca <> vPoliza Then vPoliza = vPolizaDePlaca & "//" & vPoliza

                                ' Emitted with flag "SI" and the non-financed defaults from
                                ' InicializaVariables.
                                LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda,
                     "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra, vSumaasegurada, VObs, vInteres, "0")

                                LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExtension, vRamo, xCia)
                                Exit For
                            End If
                        Next
                        ' Leaves the page loop once the annex has been handled, whether or not a
                        ' TOTAL page was found.
                        Exit For
                    End If
                ElseIf vAutoaMedida = "NO" Then
                    ' Single-vehicle path; it runs only after the notice page has set vAutoaMedida
                    ' to "NO".
                    If s.IndexOf("Características del Vehículo Asegurado") > -1 Then

                        vMarcaVeh = KUTICHIY(0, posfin, s, "Marca ", vbLf)
                        vModeloVeh = KUTICHIY(0, posfin, s, "Modelo ", vbLf)
                        vPlacaVeh = KUTICHIY(0, posfin, s, "Placa ", " ")
                        ' VObs becomes "brand/model/plate/plan" after this, since the payment plan
                        ' text was already in VObs.
                        VObs = vMarcaVeh & "/" & vModeloVeh & "/" & vPlacaVeh & "/" & VObs

                        vPolizaDePlaca = cPoliza.DevuelvePolizadePLACA(vPlacaVeh, "VEHICULOS")
                        ' Here the lookup result is used even when empty, so an empty result gives
                        ' "//P2".
                        If vPolizaDePlaca <> vPoliza Then vPoliza = vPolizaDePlaca & "//" & vPoliza

                        vPlacaVeh = "Placa:" & vPlacaVeh
                        LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda,
                     "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra, vSumaasegurada, VObs, vInteres, "0")

                        LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExtension, vRamo, xCia)
                        Exit For
                    End If

                End If
            Next
            pdfReader.Close()

        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Runs the same page tests, label searches and hand-off as the preceding renewal routine, step
    ''' for step.
    ''' </summary>
    Public Sub PACIFICO_VEHICULO_RENOVACION_OpenText(vFilename$, vTipodoc$, xCia$)
        Dim pdfFilename As String = vFilename, pdfText As String, pdfReader As PdfReader
        pdfReader = New PdfReader(pdfFilename)
        Dim NumPaginas As Integer = pdfReader.NumberOfPages

        Dim vMarcaVeh$ = "", vModeloVeh$ = "", vPlacaVeh$ = "", vPolizaDePlaca$ = ""
        Dim vAutoaMedida$ = "SI"

        Dim cPoliza As New CapaNegocio.Poliza

        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim docInfo As Dictionary(Of String, String) = New Dictionary(Of String, String)

        docInfo = pdfReader.Info
        Dim vExtension = System.IO.Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        Try
            InicializaVariables()
            For k As Integer = 1 To NumPaginas
                Dim str As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                Dim s As String = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, k, str)
                vRamo = constvRamo
                If s.IndexOf("AVISO DE COBRANZA") > -1 Then
                    '*******************************DATOS CLIENTE  RENOVACION NUEVOS USUARIOS
                    vCliente = KUTICHIY(0, posfin, s, "Cliente : ", vbLf)
                    ' The date searches start from position 0 rather than the value left by
                    ' InicializaVariables.
                    posini = 0
                    vFecIni = KUTICHIY(posini, posfin, s, "Vigencia       : ", " ")
                    vFecFin = KUTICHIY(posini, posfin, s, " al ", vbLf)

                    vMoneda = IIf(s.IndexOf("Dólares") > -1, "DOL", "SOL")

                    vLIQ = KUTICHIY(0, posfin, s, "AVISO DE COBRANZA N° ", vbLf)
                    vPrima = KUTICHIY(0, posfin, s, "Prima Comercial ", vbLf)
                    vInteres = KUTICHIY(0, posfin, s, "Intereses ", vbLf)
                    VObs = KUTICHIY(0, posfin, s, "Plan de pago : ", vbLf)

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    ' As in the routine above, this flag picks the annex path or the
                    ' single-vehicle path and the delimiter for the policy search.
                    vAutoaMedida = IIf(s.IndexOf("Auto a Medida") > -1, "SI", "NO")

                    vPoliza = KUTICHIY(0, posfin, s, "Póliza :  ", IIf(vAutoaMedida = "SI", " ", vbLf))
                End If
                If s.IndexOf("Capital Social Suscrito y Pagado:") > -1 Then
                    vSumaasegurada = KUTICHIY(0, posfin, s, "Suma Asegurada : ", " ")
                    If vSumaasegurada = "ERR" Then
                        vSumaasegurada = KUTICHIY(0, posfin, s, "Suscrito y Pagado: S/ ", vbLf)
                        vSumaasegurada = vSumaasegurada.Replace(" ", "")
                    End If
                End If
                ' The annex path reads from the current page forward until "TOTAL " appears, then
                ' leaves both loops.
                If vAutoaMedida = "SI" Then
                    If s.IndexOf("ANEXO DE AUTOMÓVILES") > -1 Then
                        For k2 As Integer = k To NumPaginas
                            str = New SimpleTextExtractionStrategy()
                            s = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, k2, str)
                            If s.IndexOf("TOTAL ") > -1 Then
                                posini = s.IndexOf("TOTAL ")
                                Dim Cadenas() As String = Regex.Split(s.Substring(posini, s.Length - posini), " ")
                                VObs = Cadenas(4) & " Vehiculos /" & VObs
                                vPlacaVeh = fDevuelveLinea(s, "PROPIETARIO", 0, 1)
                                ' Needs at least six characters on the line after PROPIETARIO, or
                                ' Substring throws and the Catch rethrows.
                                vPlacaVeh = vPlacaVeh.Substring(0, 6)
                                VObs = VObs & " PLACA:" & vPlacaVeh & "//"
                                vPolizaDePlaca = cPoliza.DevuelvePolizadePLACA(vPlacaVeh, "VEHICULOS")
                                If Not String.IsNullOrEmpty(vPolizaDePlaca) And vPolizaDePlaca <> vPoliza Then vPoliza = vPolizaDePlaca & "//" & vPoliza

                                LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda,
                     "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra, vSumaasegurada, VObs, vInteres, "0")

                                LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExtension, vRamo, xCia)
                                Exit For
                            End If
                        Next
                        Exit For
                    End If
                ElseIf vAutoaMedida = "NO" Then
                    ' Single-vehicle path: brand, model and plate are prepended to VObs, then the
                    ' record is emitted.
                    If s.IndexOf("Características del Vehículo Asegurado") > -1 Then

                        vMarcaVeh = KUTICHIY(0, posfin, s, "Marca ", vbLf)
                        vModeloVeh = KUTICHIY(0, posfin, s, "Modelo ", vbLf)
                        vPlacaVeh = KUTICHIY(0, posfin, s, "Placa ", " ")
                        VObs = vMarcaVeh & "/" & vModeloVeh & "/" & vPlacaVeh & "/" & VObs

                        vPolizaDePlaca = cPoliza.DevuelvePolizadePLACA(vPlacaVeh, "VEHICULOS")
                        ' With no empty check here, an empty lookup yields "//" followed by the
                        ' policy.
                        If vPolizaDePlaca <> vPoliza Then vPoliza = vPolizaDePlaca & "//" & vPoliza

                        vPlacaVeh = "Placa:" & vPlacaVeh
                        LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda,
                     "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra, vSumaasegurada, VObs, vInteres, "0")

                        LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExtension, vRamo, xCia)
                        Exit For
                    End If


                End If
            Next
            pdfReader.Close()

        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Inclusion layout. The notice page supplies client, dates, currency, notice number, policy,
    ''' premium and plan. The first page containing "Condiciones Particulares" adds the vehicle text
    ''' and emits the record, so the notice page must come first or empty fields are passed.
    ''' </summary>
    Public Sub PACIFICO_VEHICULO_INCLUSION_HPExstream(vFilename$, vTipodoc$, xCia$)
        Dim vAutoAdicional$ = "", vModeloVeh$ = "", vPlacaVeh$ = ""
        Dim pdfFilename As String = vFilename, pdfText As String, pdfReader As PdfReader
        pdfReader = New PdfReader(pdfFilename)
        Dim NumPaginas As Integer = pdfReader.NumberOfPages
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim docInfo As Dictionary(Of String, String) = New Dictionary(Of String, String)

        docInfo = pdfReader.Info
        Dim vExtension = System.IO.Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        Try
            InicializaVariables()
            For k As Integer = 1 To NumPaginas
                Dim str As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                Dim s As String = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, k, str)
                vRamo = constvRamo
                If s.IndexOf("AVISO DE COBRANZA") > -1 Then
                    '*******************************DATOS CLIENTE  RENOVACION NUEVOS USUARIOS
                    vCliente = KUTICHIY(0, posfin, s, "Cliente : ", vbLf)
                    ' posini is not reset here, so the search starts from the value
                    ' InicializaVariables gave it.
                    vFecIni = KUTICHIY(posini, posfin, s, "Vigencia       : ", " ")
                    ' The end-date label has no leading space, unlike the renewal routines.
                    vFecFin = KUTICHIY(posini, posfin, s, "al ", vbLf)
                    vMoneda = IIf(s.IndexOf("Dólares") > -1, "DOL", "SOL")

                    vLIQ = KUTICHIY(0, posfin, s, "AVISO DE COBRANZA N° ", vbLf)

                    ' The policy ends at the first space after the label.
                    vPoliza = KUTICHIY(0, posfin, s, "Póliza :  ", " ")
                    vPrima = KUTICHIY(0, posfin, s, "Prima Comercial ", vbLf)
                    VObs = KUTICHIY(0, posfin, s, "Plan de pago : ", vbLf)

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                End If
                If s.IndexOf("Condiciones Particulares") > -1 Then
                    vAutoAdicional = KUTICHIY(0, posfin, s, "VEHICULO (", ")")
                    ' Text between "VEHICULO (" and ")" goes in front of VObs. When it is missing
                    ' ("ERR"), VObs simply starts with "/".
                    VObs = IIf(vAutoAdicional = "ERR", "", vAutoAdicional) & "/" & VObs
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda,
                        "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra, vSumaasegurada, VObs, vInteres, "0")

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
    ''' <summary>
    ''' Exclusion layout: one "Condiciones Particulares" page supplies every field, and the record
    ''' is emitted from it.
    ''' </summary>
    Public Sub PACIFICO_VEHICULO_EXCLUSION_HPExstream(vFilename$, vTipodoc$, xCia$)
        Dim vLinea$ = ""
        Dim pdfFilename As String = vFilename, pdfText As String, pdfReader As PdfReader
        pdfReader = New PdfReader(pdfFilename)
        Dim NumPaginas As Integer = pdfReader.NumberOfPages


        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim docInfo As Dictionary(Of String, String) = New Dictionary(Of String, String)

        docInfo = pdfReader.Info
        Dim vExtension = System.IO.Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        Try
            InicializaVariables()
            For k As Integer = 1 To NumPaginas
                Dim str As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                Dim s As String = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, k, str)
                vRamo = constvRamo
                If s.IndexOf("Condiciones Particulares") > -1 Then
                    '*******************************DATOS CLIENTE  RENOVACION NUEVOS USUARIOS
                    vPoliza = fDevuelveLinea(s, "Póliza N", 0, 1)
                    vPoliza = KUTICHIY(0, posfin, vPoliza, ": ", " ")
                    ' The endorsement number serves as the LIQ key.
                    vLIQ = KUTICHIY(0, posfin, s, "Endoso N° ", vbLf)

                    vCliente = fDevuelveLinea(s, "Contratante", 0, 1)
                    ' Removes every colon and trims, leaving only the name from the
                    ' contracting-party line.
                    vCliente = vCliente.Replace(":", "").Trim
                    vMoneda = IIf(s.IndexOf("Dólares") > -1, "DOL", "SOL")

                    ' Both dates come from the same Vigencia line: after ": " up to a space, and
                    ' after " al " up to a space.
                    vLinea = fDevuelveLinea(s, "Vigencia", 0, 1)

                    vFecIni = KUTICHIY(0, posfin, vLinea, ": ", " ")
                    vFecFin = KUTICHIY(0, posfin, vLinea, " al ", " ")
                    ' The label includes the minus sign, so the premium is read without it.
                    vPrima = KUTICHIY(0, posfin, s, "Prima Comercial -", vbLf)
                    VObs = KUTICHIY(0, posfin, s, "Plan de pago : ", vbLf)

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    ' VObs is replaced by the "SIGUIENTE UNIDAD" line. Runs of three spaces are
                    ' deleted, and then each pair of spaces becomes one: "X   Y  Z" turns into "XY
                    ' Z".
                    VObs = fDevuelveLinea(s, "SIGUIENTE UNIDAD", 0, 1).Replace("   ", "").Trim
                    VObs = VObs.Replace("  ", " ").Trim
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda,
                        "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra, vSumaasegurada, VObs, vInteres, "0")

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

    ''' <summary>
    ''' Payment-agreement layout. On the page titled CONVENIO DE PAGO DE PRIMAS it reads the policy
    ''' number and registers the file with LlenaMatriz_IA using the caller's document type; no
    ''' premium data is extracted.
    ''' </summary>
    Public Sub PACIFICO_VEHICULO_CONVENIO_HPExstream(vFilename$, vTipodoc$, xCia$)
        Dim pdfFilename As String = vFilename, pdfText As String, pdfReader As PdfReader
        pdfReader = New PdfReader(pdfFilename)
        Dim NumPaginas As Integer = pdfReader.NumberOfPages


        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim docInfo As Dictionary(Of String, String) = New Dictionary(Of String, String)

        docInfo = pdfReader.Info
        Dim vExtension = System.IO.Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        Try
            InicializaVariables()

            For k As Integer = 1 To NumPaginas
                Dim str As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                Dim s As String = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, k, str)

                vRamo = constvRamo
                If s.IndexOf("CONVENIO DE PAGO DE PRIMAS") > -1 Then
                    vLIQ = KUTICHIY(0, posfin, s, "Fecha : ", vbLf)

                    ' Falls back to the "Hogar N° " label, whose number ends at a comma rather
                    ' than at the line end.
                    If s.IndexOf("Póliza N° ") > -1 Then

                        vPoliza = KUTICHIY(0, posfin, s, "Póliza N° ", vbLf)
                    Else
                        vPoliza = KUTICHIY(0, posfin, s, "Hogar N° ", ",")
                    End If
                    ' As with the modification layout, the policy number is also the LIQ key.
                    vLIQ = vPoliza
                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExtension, vRamo, xCia)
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
    ''' Renewal endorsement layout. A page with any of three headings gives policy, dates, currency,
    ''' client, proforma number and premium. A description page adds vehicle notes and the sum
    ''' insured, and emits the record only if a proforma number was found. Otherwise a
    ''' payment-agreement page emits one row per coupon, then the summary.
    ''' </summary>
    Public Sub POSITIVA_VEHICULO_RENOVACION_HPExstream(vFilename$, vTipodoc$, xCia$)
        Dim pdfFilename As String = vFilename, pdfText As String, pdfReader As PdfReader
        Dim vLinea$ = ""
        pdfReader = New PdfReader(pdfFilename)
        Dim NumPaginas As Integer = pdfReader.NumberOfPages


        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim docInfo As Dictionary(Of String, String) = New Dictionary(Of String, String)

        Dim vCupones As String = ""
        docInfo = pdfReader.Info
        Dim vExtension = System.IO.Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper

        Try
            InicializaVariables()
            For k As Integer = 1 To NumPaginas
                Dim str As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                Dim s As String = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, k, str)
                vRamo = constvRamo

                ' Any one of the three headings is enough; a later page matching again overwrites
                ' these fields.
                If s.IndexOf("ENDOSO DE RENOVACI") > -1 Or s.IndexOf("NUEVA VIGENCIA Nº") > -1 Or s.IndexOf("Detalle de la Prima") > -1 Then

                    vPoliza = KUTICHIY(0, posfin, s, "Póliza N° ", vbLf)
                    vFecIni = KUTICHIY(posini, posfin, s, "Vigencia-Inicio: ", " ")
                    vFecFin = KUTICHIY(posini, posfin, s, "Término: ", " ")
                    vMoneda = IIf(s.IndexOf("US$") > -1, "DOL", "SOL")
                    ' Removes the nationality text that shares the line with the company name.
                    vCliente = KUTICHIY(posini, posfin, s, "Razón Social: ", vbLf).Replace("Nacionalidad: PERUANO", "").Trim
                    ' vLIQ stays empty unless a proforma number is present, which decides the path
                    ' taken further down.
                    If s.IndexOf("Proforma Nro.  ") > -1 Then

                        '*************************NUMERO DE DOCUMENTO DE RENOVACION DE ENDOSO DE POSITIVA.
                        vLIQ = KUTICHIY(0, posfin, s, "Proforma Nro.  ", " ")
                    End If
                    vPrima = KUTICHIY(0, posfin, s, "Prima Comercial US$ ", vbLf)

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                End If
                If s.IndexOf("Descripción del Bien Asegurado") > -1 Then
                    ' Vehicle notes are taken only from the first description page, giving
                    ' "MODELO:x PLACA:y".
                    If String.IsNullOrEmpty(VObs) Then
                        VObs = VObs & "MODELO:" & KUTICHIY(0, posfin, s, "Modelo : ", " ") & " "
                        VObs = VObs & "PLACA:" & KUTICHIY(0, posfin, s, "Rodaje : ", " ")
                    End If
                    vSumaasegurada = KUTICHIY(0, posfin, s, "Asegurado, hasta US$ ", vbLf)
                    '********************************VCIA POSITIVA SPP
                    If vLIQ.Trim.Length > 0 Then
                        LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda,
               "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra, vSumaasegurada, VObs, vInteres, "0")

                        LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExtension, vRamo, xCia)
                        Exit For
                    End If

                End If
                If s.IndexOf("CONVENIO DE PAGO N°") > -1 Then
                    ' The coupon count is converted from text to Integer; non-numeric text throws,
                    ' and the Catch rethrows. A count of 0 skips the loop.
                    Dim numdecupones As Integer = KUTICHIY(0, posfin, s, "Pagos: ", vbLf)
                    Dim cadenas() As String
                    ' For coupon line e, token 1 becomes vLIQ, token 2 the due date and token 3
                    ' the amount. "C x d a" gives vLIQ x, due date d, premium a.
                    For e As Integer = 1 To numdecupones
                        vCupones = fDevuelveLinea(s, "Cupón", 0, e)
                        cadenas = Regex.Split(vCupones, " ")
                        Vfechavencimientoprimeraletra = cadenas(2)
                        Vncupon = e.ToString
                        vLIQ = cadenas(1)
                        vPrima = cadenas(3)

                        LlenaLiquidaciones(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda,
                        "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", Vncupon, "0", Vfechavencimientoprimeraletra, vSumaasegurada.Trim, VObs, "0", "0")
                    Next
                    ' Summary record carrying the last coupon's vLIQ and vPrima.
                    LlenaMatriz_SP_de_Liquidacion(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda,
                              "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", vSumaasegurada.Trim, VObs, "0", vPrima)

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
    ''' <summary>
    ''' Renewal layout with an installment schedule. The vYaTengoValor flags make sections 0 to 3
    ''' (schedule, receipt number, vehicle data, sum insured) each run only on their first matching
    ''' page. The CONSIDERACIONES page reads interest and dates, emits the summary and ends the
    ''' scan.
    ''' </summary>
    Public Sub RIMAC_VEHICULO_RENOVACION_OpenText_Exstream(vFilename$, vTipodoc$, xCia$)
        Dim pdfFilename As String = vFilename, pdfText As String, pdfReader As PdfReader
        pdfReader = New PdfReader(pdfFilename)
        Dim NumPaginas As Integer = pdfReader.NumberOfPages


        Dim vMarcaVeh$ = "", vModeloVeh$ = "", vPlacaVeh$ = ""
        Dim vAutoaMedida$ = "SI"
        Dim vImporteCuota$ = "NO", vFechasDeVencimientoCuotas$ = "", vLineaCuota$ = ""
        Dim vFechasCuotas$, Cadena$()
        ' Five flags, indexes 0 to 4, one per page section; 0 means not yet read.
        Dim vYaTengoValor(4) As Integer, cPoliza As New CapaNegocio.Poliza

        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim docInfo As Dictionary(Of String, String) = New Dictionary(Of String, String)

        docInfo = pdfReader.Info
        Dim vExtension = System.IO.Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        Try
            InicializaVariables()
            vRamo = constvRamo
            For k As Integer = 1 To NumPaginas
                Dim str As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                Dim s As String = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, k, str)
                ' The client is the line after the greeting on the first page only.
                If k = 1 Then vCliente = fDevuelveLinea(s, "Estimado(a)", 0, 1)
                If fExistWord(s, "Cronograma") And vYaTengoValor(0) = 0 Then
                    vMoneda = IIf(fExistWord(s, "Dólar"), "DOL", "SOL")
                    ' Reads up to 17 "Importe" lines and stops at the first that does not split
                    ' into exactly five tokens. "a b c d e" gives vLIQ c, due date d, premium e.
                    For k2 As Integer = 1 To 17
                        vLineaCuota = fDevuelveLinea(s, "Importe", 0, k2)
                        Cadena = Regex.Split(vLineaCuota, " ")
                        If Cadena.Count = 5 Then
                            Vfechavencimientoprimeraletra = Cadena(3)
                            Vncupon = k2.ToString
                            vLIQ = Cadena(2)
                            vPrima = Cadena(4)

                            ' vPoliza here is whatever an earlier page supplied; if the schedule
                            ' page comes before the vehicle data page, the rows carry an empty
                            ' policy.
                            LlenaLiquidaciones(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda,
                            "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", Vncupon, "0", Vfechavencimientoprimeraletra, vSumaasegurada.Trim, VObs, "0", "0")
                        Else
                            Exit For
                        End If
                    Next
                    ' Marked as read even when no row had five tokens, so the schedule is never
                    ' retried on later pages.
                    vYaTengoValor(0) = 1
                End If
                If s.IndexOf("Tasa de Costo Efectiva Anual (TCEA):") > -1 And vYaTengoValor(1) = 0 Then
                    If s.ToUpper.IndexOf("GENERADOS") > -1 Then
                        ' Uses the upper-cased text, the line fDevuelveLinea returns at index 4
                        ' after "GENERADOS", and its third token.
                        Cadena = Regex.Split(fDevuelveLinea(s.ToUpper, "GENERADOS", 0, 4), " ")
                        vLIQ = Cadena(2)
                        vYaTengoValor(1) = 1
                    Else
                        vImporteCuota = "SI"
                        ' Skips the remaining tests on this page. The check below then picks up
                        ' the receipt number from the first later page that contains "GENERADOS".
                        Continue For


                    End If

                End If
                If vImporteCuota = "SI" And vYaTengoValor(1) = 0 And s.ToUpper.IndexOf("GENERADOS") > -1 Then
                    vFechasCuotas = fDevuelveLinea(s.ToUpper, "GENERADOS", 0, 4)
                    Cadena = Regex.Split(vFechasCuotas, " ")
                    vLIQ = Cadena(2)
                    vYaTengoValor(1) = 1
                End If
                If s.IndexOf("Datos Particulares del Vehículo Asegurado") > -1 And vYaTengoValor(2) = 0 Then
                    vPoliza = KUTICHIY(0, posfin, s, " - ", vbLf)
                    ' When the business layer reports the number as unknown ("NO"), the
                    ' certificate is appended: "P" becomes "P-C".
                    If cPoliza.ExistePoliza(vPoliza.Trim) = "NO" Then vPoliza = vPoliza & "-" & KUTICHIY(0, posfin, s, "Certificado N° ", vbLf).Trim


                    vMarcaVeh = KUTICHIY(0, posfin, s, "Marca del vehiculo : ", vbLf)
                    vModeloVeh = KUTICHIY(0, posfin, s, "Modelo de vehículo : ", vbLf)
                    vPlacaVeh = "Placa:" & KUTICHIY(0, posfin, s, "Numero de rodaje : ", vbLf)

                    ' VObs becomes "brand/model/Placa:plate/" followed by any earlier text.
                    VObs = vMarcaVeh & "/" & vModeloVeh & "/" & vPlacaVeh & "/" & VObs
                    vYaTengoValor(2) = 1
                End If
                If s.IndexOf("Coberturas Suma Asegurada") > -1 And vYaTengoValor(3) = 0 Then
                    vSumaasegurada = KUTICHIY(0, posfin, s, "(valor referencial) US$ ", vbLf)
                    ' Fallback chain: the referential value, then the third-party amount, then 0.
                    ' The Integer 0 from IIf is stored as the text "0".
                    vSumaasegurada = IIf(vSumaasegurada = "ERR", KUTICHIY(0, posfin, s, "frente a terceros US$ ", vbLf), vSumaasegurada)
                    vSumaasegurada = IIf(vSumaasegurada = "ERR", 0, vSumaasegurada)
                    vYaTengoValor(3) = 1
                End If
                ' This section has no flag set inside it, because the Exit For at its end stops
                ' the scan.
                If s.IndexOf("CONSIDERACIONES IMPORTANTES A TENER EN CUENTA") > -1 And vYaTengoValor(4) = 0 Then
                    If s.IndexOf("Intereses") > -1 Then
                        vInteres = KUTICHIY(0, posfin, s, "Intereses ", " ")
                    Else
                        vInteres = "0"
                    End If
                    Cadena = Regex.Split(fDevuelveLinea(s, "Producto Póliza", 0, 1), " ")
                    ' Tokens 4 and 5 of the "Producto Póliza" line are the start and end dates;
                    ' fewer tokens throw, and the Catch rethrows.
                    vFecIni = Cadena(4)
                    vFecFin = Cadena(5)

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    ' Summary record with the receipt number from the GENERADOS line and the
                    ' premium of the last schedule row read.
                    LlenaMatriz_SP_de_Liquidacion(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda,
                              "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", vSumaasegurada.Trim, VObs, "0", vPrima)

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
    ''' <summary>
    ''' Same sections and hand-off as the preceding renewal routine, but done in two passes over the
    ''' pages. The first pass fills vPoliza from the vehicle data page, with the plate lookup
    ''' prefixed, so that installment rows written in the second pass already carry the policy.
    ''' </summary>
    Public Sub RIMAC_VEHICULO_RENOVACION_OpenText_PDFium(vFilename$, vTipodoc$, xCia$)
        Dim pdfFilename As String = vFilename, pdfText As String, pdfReader As PdfReader
        pdfReader = New PdfReader(pdfFilename)
        Dim NumPaginas As Integer = pdfReader.NumberOfPages


        Dim vMarcaVeh$ = "", vModeloVeh$ = "", vPlacaVeh$ = ""
        Dim vAutoaMedida$ = "SI"
        Dim vImporteCuota$ = "NO", vFechasDeVencimientoCuotas$ = "", vLineaCuota$ = ""
        Dim vPolizaDePlaca$ = "", vFechasCuotas$, Cadena$()
        Dim vYaTengoValor(4) As Integer, cPoliza As New CapaNegocio.Poliza

        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim docInfo As Dictionary(Of String, String) = New Dictionary(Of String, String)

        docInfo = pdfReader.Info
        Dim vExtension = System.IO.Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        Try
            InicializaVariables()
            vRamo = constvRamo
            For k As Integer = 1 To NumPaginas
                Dim str As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                Dim s As String = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, k, str)

                ' The Length test limits this to the first matching page.
                If s.IndexOf("Datos Particulares del Vehículo Asegurado") > -1 And vPoliza.Length = 0 Then
                    vPoliza = KUTICHIY(0, posfin, s, " - ", vbLf)
                    If cPoliza.ExistePoliza(vPoliza.Trim) = "NO" Then vPoliza = vPoliza & "-" & KUTICHIY(0, posfin, s, "Certificado N° ", vbLf).Trim

                    vPlacaVeh = "Placa:" & KUTICHIY(0, posfin, s, "Numero de rodaje : ", vbLf)

                    ' The lookup uses the bare plate text, without the "Placa:" prefix built just
                    ' above.
                    vPolizaDePlaca = cPoliza.DevuelvePolizadePLACA(KUTICHIY(0, posfin, s, "Numero de rodaje : ", vbLf), "VEHICULOS")

                    ' The prefix is always added: "P1//P2", or "//P2" when the lookup is empty.
                    vPoliza = vPolizaDePlaca & "//" & vPoliza
                End If
            Next
            ' Second pass, matching the preceding routine except that the vehicle section no
            ' longer touches vPoliza.
            For k As Integer = 1 To NumPaginas
                Dim str As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                Dim s As String = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, k, str)
                If k = 1 Then vCliente = fDevuelveLinea(s, "Estimado(a)", 0, 1)
                If fExistWord(s, "Cronograma") And vYaTengoValor(0) = 0 Then
                    vMoneda = IIf(fExistWord(s, "Dólar"), "DOL", "SOL")
                    For k2 As Integer = 1 To 17
                        vLineaCuota = fDevuelveLinea(s, "Importe", 0, k2)
                        Cadena = Regex.Split(vLineaCuota, " ")
                        If Cadena.Count = 5 Then
                            Vfechavencimientoprimeraletra = Cadena(3)
                            Vncupon = k2.ToString

                            vLIQ = Cadena(2)
                            vPrima = Cadena(4)

                            LlenaLiquidaciones(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda,
                            "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", Vncupon, "0", Vfechavencimientoprimeraletra, vSumaasegurada.Trim, VObs, "0", "0")
                        Else
                            Exit For
                        End If
                    Next
                    vYaTengoValor(0) = 1
                End If
                If s.IndexOf("Tasa de Costo Efectiva Anual (TCEA):") > -1 And vYaTengoValor(1) = 0 Then
                    If s.ToUpper.IndexOf("GENERADOS") > -1 Then
                        Cadena = Regex.Split(fDevuelveLinea(s.ToUpper, "GENERADOS", 0, 4), " ")
                        vLIQ = Cadena(2)
                        vYaTengoValor(1) = 1
                    Else
                        vImporteCuota = "SI"
                        Continue For
                    End If
                End If
                ' Unlike the other schedule routine, this does not test for "GENERADOS" first; the
                ' first page processed after the TCEA page supplies the line.
                If vImporteCuota = "SI" And vYaTengoValor(1) = 0 Then
                    vFechasCuotas = fDevuelveLinea(s.ToUpper, "GENERADOS", 0, 4)
                    Cadena = Regex.Split(vFechasCuotas, " ")
                    vLIQ = Cadena(2)
                    vYaTengoValor(1) = 1
                End If
                If s.IndexOf("Datos Particulares del Vehículo Asegurado") > -1 And vYaTengoValor(2) = 0 Then

                    vMarcaVeh = KUTICHIY(0, posfin, s, "Marca del vehiculo : ", vbLf)
                    vModeloVeh = KUTICHIY(0, posfin, s, "Modelo de vehículo : ", vbLf)
                    vPlacaVeh = "Placa:" & KUTICHIY(0, posfin, s, "Numero de rodaje : ", vbLf)

                    VObs = vMarcaVeh & "/" & vModeloVeh & "/" & vPlacaVeh & "/" & VObs
                    vYaTengoValor(2) = 1
                End If
                If s.IndexOf("Coberturas Suma Asegurada") > -1 And vYaTengoValor(3) = 0 Then
                    vSumaasegurada = KUTICHIY(0, posfin, s, "(valor referencial) US$ ", vbLf)
                    vSumaasegurada = IIf(vSumaasegurada = "ERR", KUTICHIY(0, posfin, s, "frente a terceros US$ ", vbLf), vSumaasegurada)
                    vSumaasegurada = IIf(vSumaasegurada = "ERR", 0, vSumaasegurada)
                    vYaTengoValor(3) = 1
                End If
                ' Interest, then dates from tokens 4 and 5 of the "Producto Póliza" line, then the
                ' summary and the end of the scan.
                If s.IndexOf("CONSIDERACIONES IMPORTANTES A TENER EN CUENTA") > -1 And vYaTengoValor(4) = 0 Then
                    If s.IndexOf("Intereses") > -1 Then
                        vInteres = KUTICHIY(0, posfin, s, "Intereses ", " ")
                    Else
                        vInteres = "0"
                    End If
                    Cadena = Regex.Split(fDevuelveLinea(s, "Producto Póliza", 0, 1), " ")
                    vFecIni = Cadena(4)
                    vFecFin = Cadena(5)

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    LlenaMatriz_SP_de_Liquidacion(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda,
                              "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", vSumaasegurada.Trim, VObs, "0", vPrima)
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
    ''' <summary>
    ''' Renewal layout with a priced quotation. One page gives client, currency and premium; the
    ''' certificate page gives policy, certificate, dates, vehicle notes and sum insured. A page
    ''' that has both the TCEA and "Consolidado de Primas" texts supplies the receipt number and
    ''' emits the record.
    ''' </summary>
    Public Sub RIMAC_VEHICULO_RENOVACION_PRICE_OpenText_Exstream(vFilename$, vTipodoc$, xCia$)
        Dim pdfFilename As String = vFilename, pdfText As String, pdfReader As PdfReader
        pdfReader = New PdfReader(pdfFilename)
        Dim NumPaginas As Integer = pdfReader.NumberOfPages
        Dim vMarcaVeh$ = "", vModeloVeh$ = "", vPlacaVeh$ = "", vPolizaDePlaca$ = ""
        Dim vAutoaMedida$ = "SI"
        Dim vYaTengoValor(4) As Integer, cPoliza As New CapaNegocio.Poliza

        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim docInfo As Dictionary(Of String, String) = New Dictionary(Of String, String)

        docInfo = pdfReader.Info
        Dim vExtension = System.IO.Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        Try
            InicializaVariables()
            vRamo = constvRamo
            For k As Integer = 1 To NumPaginas
                Dim str As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                Dim s As String = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, k, str)
                If s.IndexOf("Web Vehiculos") > -1 And vYaTengoValor(0) = 0 Then
                    ' The client is the line at index 2 from "Web Vehiculos".
                    vCliente = fDevuelveLinea(s, "Web Vehiculos", 0, 2)
                    vMoneda = IIf(s.IndexOf("Dólar") > -1, "DOL", "SOL")
                    ' The premium label appears in upper or mixed case; the upper-case form is
                    ' tried first.
                    If s.IndexOf("PRIMA COMERCIAL ") > -1 Then
                        vPrima = KUTICHIY(0, posfin, s, "PRIMA COMERCIAL ", vbLf)
                    Else
                        vPrima = KUTICHIY(0, posfin, s, "Prima Comercial ", vbLf)
                    End If
                    vYaTengoValor(0) = 1
                End If
                If s.IndexOf("Certificado N°") > -1 And vYaTengoValor(1) = 0 Then
                    ' The policy is the text after this fixed prefix, joined to the certificate
                    ' with "-".
                    vPoliza = KUTICHIY(0, posfin, s, "Póliza N° : 2101 - ", vbLf)
                    vPoliza = vPoliza & "-" & KUTICHIY(0, posfin, s, "Certificado N° ", vbLf)
                    vFecIni = KUTICHIY(posini, posfin, s, "Vigencia : del ", " ")
                    ' Moves the start offset six characters further before the end-date search on
                    ' "al ".
                    posini = posini + 6
                    vFecFin = KUTICHIY(posini, posfin, s, "al ", " ")

                    vMarcaVeh = KUTICHIY(0, posfin, s, "Marca del vehiculo : ", vbLf)
                    vModeloVeh = KUTICHIY(0, posfin, s, "Modelo de vehículo : ", vbLf)
                    vPlacaVeh = "PLACA:" & KUTICHIY(0, posfin, s, "Numero de rodaje : ", vbLf)

                    ' VObs is built fresh here with "//" separators, dropping any earlier text.
                    VObs = vMarcaVeh & "//" & vModeloVeh & "//" & vPlacaVeh & "//"
                    vSumaasegurada = KUTICHIY(0, posfin, s, "(valor referencial) US$ ", vbLf)
                    vInteres = "0"

                    ' The bare plate is read again for the lookup, since vPlacaVeh held the
                    ' "PLACA:" form above.
                    vPlacaVeh = KUTICHIY(0, posfin, s, "Numero de rodaje : ", vbLf)
                    vPolizaDePlaca = cPoliza.DevuelvePolizadePLACA(vPlacaVeh, "VEHICULOS")
                    ' An empty or different lookup result is put in front: "P1//P2" or "//P2".
                    If vPolizaDePlaca <> vPoliza Then vPoliza = vPolizaDePlaca & "//" & vPoliza
                    vYaTengoValor(1) = 1

                End If
                If s.IndexOf("Tasa de Costo Efectiva Anual (TCEA):") > -1 And s.IndexOf("Consolidado de Primas") > -1 Then
                    ' The receipt number is the text after "1 LQ " up to the next space.
                    vLIQ = KUTICHIY(0, posfin, s, "1 LQ ", " ")

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")


                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda,
               "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra, vSumaasegurada, VObs, vInteres, "0")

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
    ''' <summary>
    ''' Inclusion layout. The "Web Vehiculos" page gives client, currency and premium; the TCEA page
    ''' gives the receipt number, from the next page if needed; the vehicle data page gives policy
    ''' and vehicle notes. The CONSIDERACIONES page reads the dates and emits the record.
    ''' </summary>
    Public Sub RIMAC_VEHICULO_INCLUSION_OpenText_Exstream(vFilename$, vTipodoc$, xCia$)
        Dim pdfFilename As String = vFilename, pdfText As String, pdfReader As PdfReader
        pdfReader = New PdfReader(pdfFilename)
        Dim NumPaginas As Integer = pdfReader.NumberOfPages


        Dim vMarcaVeh$ = "", vModeloVeh$ = "", vPlacaVeh$ = ""
        Dim vAutoaMedida$ = "SI", Cadenas$()
        Dim vYaTengoValor(4) As Integer, cPoliza As New CapaNegocio.Poliza

        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim docInfo As Dictionary(Of String, String) = New Dictionary(Of String, String)

        docInfo = pdfReader.Info
        Dim vExtension = System.IO.Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        Try
            InicializaVariables()

            For k As Integer = 1 To NumPaginas

                Dim str As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                Dim s As String = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, k, str)
                vRamo = constvRamo
                If s.IndexOf("Web Vehiculos") > -1 And vYaTengoValor(0) = 0 Then
                    ' The client is the line fDevuelveLinea returns at index 1 after "Póliza".
                    vCliente = fDevuelveLinea(s, "Póliza", 0, 1)
                    vMoneda = IIf(s.IndexOf("Dólar") > -1, "DOL", "SOL")
                    vPrima = KUTICHIY(0, posfin, s, "PRIMA COMERCIAL ", vbLf)
                    vYaTengoValor(0) = 1
                End If
                If s.IndexOf("Tasa de Costo Efectiva Anual (TCEA):") > -1 And vYaTengoValor(1) = 0 Then
                    If s.IndexOf("GENERADOS") = -1 Then
                        ' When "GENERADOS" is not on this page, the next page's text replaces s,
                        ' so the remaining tests in this pass also run against that next page.
                        s = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, k + 1, str)
                    End If
                    Cadenas = Regex.Split(fDevuelveLinea(s.ToUpper, "GENERADOS", 0, 4), " ")
                    ' Third token of the line at index 4 after "GENERADOS".
                    vLIQ = Cadenas(2)
                    vYaTengoValor(1) = 1

                End If

                If s.IndexOf("Datos Particulares del Vehículo Asegurado") > -1 And vYaTengoValor(2) = 0 Then
                    vPoliza = KUTICHIY(0, posfin, s, " - ", vbLf)
                    If cPoliza.ExistePoliza(vPoliza.Trim) = "NO" Then vPoliza = vPoliza & "-" & KUTICHIY(0, posfin, s, "Certificado N° ", vbLf).Trim

                    vMarcaVeh = KUTICHIY(0, posfin, s, "Marca del vehiculo : ", vbLf)
                    vModeloVeh = KUTICHIY(0, posfin, s, "Modelo de vehículo : ", vbLf)
                    vPlacaVeh = "Placa:" & KUTICHIY(0, posfin, s, "Numero de rodaje : ", vbLf)
                    VObs = vMarcaVeh & "/" & vModeloVeh & "/" & vPlacaVeh & "/" & VObs
                    vYaTengoValor(2) = 1
                End If


                ' Dates come from tokens 4 and 5 of the "Producto Póliza" line and are validated
                ' before the record is emitted with flag "SI".
                If s.IndexOf("CONSIDERACIONES IMPORTANTES A TENER EN CUENTA") > -1 And vYaTengoValor(4) = 0 Then

                    Cadenas = Regex.Split(fDevuelveLinea(s, "Producto Póliza", 0, 1), " ")
                    vFecIni = Cadenas(4)
                    vFecFin = Cadenas(5)

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda,
               "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra, vSumaasegurada, VObs, vInteres, "0")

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
    ''' <summary>
    ''' Exclusion layout. Client, currency and premium come first, then the vehicle data page with
    ''' policy, notes and dates. The TCEA page supplies the receipt number and emits the record, so
    ''' the earlier pages must precede it.
    ''' </summary>
    Public Sub RIMAC_VEHICULO_EXCLUSION_OpenText_Exstream(vFilename$, vTipodoc$, xCia$)
        Dim pdfFilename As String = vFilename, pdfText As String, pdfReader As PdfReader
        pdfReader = New PdfReader(pdfFilename)
        Dim NumPaginas As Integer = pdfReader.NumberOfPages


        Dim vMarcaVeh$ = "", vModeloVeh$ = "", vPlacaVeh$ = ""
        Dim vAutoaMedida$ = "SI", Cadenas$()
        Dim vYaTengoValor(4) As Integer, cPoliza As New CapaNegocio.Poliza

        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim docInfo As Dictionary(Of String, String) = New Dictionary(Of String, String)

        docInfo = pdfReader.Info
        Dim vExtension = System.IO.Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        Try
            InicializaVariables()

            For k As Integer = 1 To NumPaginas

                Dim str As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                Dim s As String = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, k, str)
                vRamo = constvRamo
                If s.IndexOf("Web Vehiculos") > -1 And vYaTengoValor(0) = 0 Then
                    vCliente = fDevuelveLinea(s, "Póliza", 0, 1)
                    vMoneda = IIf(s.IndexOf("Dólar") > -1, "DOL", "SOL")
                    vPrima = KUTICHIY(0, posfin, s, "PRIMA COMERCIAL ", vbLf)
                    ' Removes the minus sign, so "-120.00" is passed as "120.00".
                    vPrima = vPrima.Replace("-", "")
                    vYaTengoValor(0) = 1
                End If

                If s.IndexOf("Datos Particulares del Vehículo Asegurado") > -1 And vYaTengoValor(2) = 0 Then
                    vPoliza = KUTICHIY(0, posfin, s, " - ", vbLf)
                    If cPoliza.ExistePoliza(vPoliza.Trim) = "NO" Then vPoliza = vPoliza & "-" & KUTICHIY(0, posfin, s, "Certificado N° ", vbLf).Trim

                    vMarcaVeh = KUTICHIY(0, posfin, s, "Marca del vehiculo : ", vbLf)
                    vModeloVeh = KUTICHIY(0, posfin, s, "Modelo de vehículo : ", vbLf)
                    vPlacaVeh = "Placa:" & KUTICHIY(0, posfin, s, "Numero de rodaje : ", vbLf)
                    VObs = vMarcaVeh & "/" & vModeloVeh & "/" & vPlacaVeh & "/" & VObs

                    ' The end date is searched after "al " with the same start offset as the start
                    ' date.
                    vFecIni = KUTICHIY(posini, posfin, s, "Vigencia : del ", " ")
                    vFecFin = KUTICHIY(posini, posfin, s, "al ", " ")
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    vYaTengoValor(2) = 1
                End If

                If s.IndexOf("Tasa de Costo Efectiva Anual (TCEA):") > -1 And vYaTengoValor(1) = 0 Then
                    If s.IndexOf("GENERADOS") = -1 Then
                        ' Next page's text is used when the receipt line is not on the TCEA page.
                        s = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, k + 1, str)
                    End If
                    Cadenas = Regex.Split(fDevuelveLinea(s.ToUpper, "GENERADOS", 0, 4), " ")
                    vLIQ = Cadenas(2)
                    ' Emitted from the TCEA page with whatever the earlier pages supplied.
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda,
                        "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra, vSumaasegurada, VObs, vInteres, "0")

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
    ''' <summary>
    ''' Renewal layout with coupons. Page 1 gives the policy; the vehicle description page gives
    ''' client, notes, sum insured, coupon count and premium line. The payment-agreement page emits
    ''' one row per coupon, reads the dates, emits the summary and ends the scan.
    ''' </summary>
    Public Sub QUALITAS_VEHICULO_RENOVACION(vFilename$, vTipodoc$, xCia$)
        Dim pdfFilename As String = vFilename, pdfText As String, pdfReader As PdfReader, vLineaCupon$ = ""
        Dim vNa$ = "", vMarcaVeh$ = "", vPlacaVeh$ = "", vPolizaDePlaca$ = ""
        pdfReader = New PdfReader(pdfFilename)
        Dim NumPaginas As Integer = pdfReader.NumberOfPages
        ' Stays 1 unless the description page supplies a coupon count.
        Dim numdecupones As Integer = 1
        Dim vCupones$ = "SI"
        Dim vYaTengoValor(4) As Integer, cPoliza As New CapaNegocio.Poliza


        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim docInfo As Dictionary(Of String, String) = New Dictionary(Of String, String)

        docInfo = pdfReader.Info
        Dim vExtension = System.IO.Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        Try
            InicializaVariables()
            vRamo = constvRamo
            For k As Integer = 1 To NumPaginas
                Dim str As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                Dim s As String = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(pdfReader, k, str)

                ' The policy is read from page 1 only, before the plate lookup can add a prefix.
                If k = 1 Then vPoliza = KUTICHIY(0, posfin, s, "Póliza: ", vbLf)

                If s.IndexOf("DESCRIPCIÓN DEL VEHÍCULO ASEGURADO") > -1 Then
                    ' The client is the line after the truncated heading text.
                    vCliente = fDevuelveLinea(s, "DESCRIPCIÓN DEL VEHÍCUL", 0, 1)

                    ' Currency is fixed to dollars for this layout; no page text is checked.
                    vMoneda = "DOL"
                    ' VObs becomes "<line after Email:>//PLACA:x//".
                    vNa = fDevuelveLinea(s, "Email:", 0, 1)
                    vPlacaVeh = "PLACA:" & KUTICHIY(0, posfin, s, "Placa: ", vbLf)

                    VObs = vNa & "//" & vPlacaVeh & "//"
                    ' The label includes a run of spaces before the amount, and the amount ends at
                    ' the next space.
                    vSumaasegurada = KUTICHIY(0, posfin, s, "Daños Materiales US $         ", " ")
                    vInteres = "0"
                    vPlacaVeh = KUTICHIY(0, posfin, s, "Placa: ", vbLf)

                    vPolizaDePlaca = cPoliza.DevuelvePolizadePLACA(vPlacaVeh, "VEHICULOS")
                    ' With a lookup result "P1" and a page-1 policy "P2", vPoliza becomes
                    ' "P1//P2".
                    If vPolizaDePlaca <> vPoliza Then vPoliza = vPolizaDePlaca & "//" & vPoliza
                    ' Text-to-Integer conversion; non-numeric text throws and the Catch rethrows.
                    numdecupones = KUTICHIY(0, posfin, s, "CUPONES ", " ")
                    ' The full premium line is kept and later passed as the summary's last
                    ' argument.
                    vLineaCupon = fDevuelveLinea(s, "Prima Comercial", 0, 1)

                End If

                If s.IndexOf("CONVENIO DE PAGO DE PRIMAS") > -1 Then
                    Dim cadenas() As String
                    For e As Integer = 1 To numdecupones
                        ' For coupon line e, token 1 is the due date, token 2 vLIQ and token 3 the
                        ' amount.
                        vCupones = fDevuelveLinea(s, "Importe a Pagar", 0, e)
                        cadenas = Regex.Split(vCupones, " ")
                        Vfechavencimientoprimeraletra = cadenas(1)
                        Vncupon = e.ToString
                        vLIQ = cadenas(2)
                        vPrima = cadenas(3)

                        LlenaLiquidaciones(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda,
                        "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", Vncupon, "0", Vfechavencimientoprimeraletra, vSumaasegurada.Trim, VObs, "0", "0")
                    Next
                    ' Dates are read only here, so the coupon rows above carry the empty values
                    ' InicializaVariables left.
                    vFecIni = KUTICHIY(posini, posfin, s, "vigencia del  ", " ")
                    ' The end-date label is built from the raw start-date text: a start of "S"
                    ' makes the search look for "S  al  ".
                    vFecFin = KUTICHIY(posini, posfin, s, vFecIni & "  al  ", " ")

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    ' Summary record carrying the last coupon's vLIQ and vPrima, with the saved
                    ' premium line as the final argument.
                    LlenaMatriz_SP_de_Liquidacion(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda,
                              "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", vSumaasegurada.Trim, VObs, "0", vLineaCupon)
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
