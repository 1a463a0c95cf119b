' Reads insurer PDF documents for the EPS health product with iTextSharp and turns each recognised
' page into rows for the program's result tables. Each routine opens the file, extracts the plain
' text of every page in turn, and resets the shared parse variables with InicializaVariables
' before parsing that page. It then locates fixed labels in the text and cuts values out by index
' arithmetic on line feeds and spaces. Values go into module-level variables such as posini,
' posfin, vPoliza, vLIQ and vFecIni, so calls must not overlap. LlenaMatriz_SP and LlenaMatriz_IA
' then record the parsed row. The reader is closed on success and on any exception, and the
' exception is rethrown.
Imports System.IO
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.pdf.parser
Imports CapaNegocio
Partial Module CiaRamoTipo


#Region "PACIFICO"
#Region "83-EPS SCTR SALUD PENSION"
    ''' <summary>
    ''' Handles the SCTR renewal certificate, which names both a policy and a contract on its first
    ''' page. It writes two image-index rows that share the certificate number as LIQ: one for the
    ''' policy under PENSION and one for the contract under SALUD.
    ''' </summary>
    Public Sub PACIFICO_EPS_SCTR_SALUDPENSION_CONSTANCIA_RENOV(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        ' The reader keeps the file open until Close is called, so every exit path below calls
        ' Close.
        Dim pdfReader As PdfReader = New PdfReader(vFilename)
        Dim cadena As String
        Dim nroTotalPaginas As Integer = pdfReader.NumberOfPages
        Dim ArchivoPDF As String = System.IO.Path.GetExtension(vFilename)
        ' Turns an extension such as ".pdf" into "PDF", which is passed to LlenaMatriz_IA as the
        ' file type.
        ArchivoPDF = ArchivoPDF.Replace(".", "").ToUpper()
        ' IIf evaluates both branches and returns Object. Here it only sets the shared flag to
        ' "SI" for multi-page files and "NO" otherwise.
        vVariasPaginas = IIf(pdfReader.NumberOfPages > 1, "SI", "NO")
        Dim metadata = New Dictionary(Of String, String)
        metadata = pdfReader.Info
        Dim CONTRATO As String = ""
        Try
            For i As Integer = 1 To nroTotalPaginas
                ' SimpleTextExtractionStrategy returns text in content-stream order with lines
                ' separated by line feeds, which is why every field below is delimited with vbLf.
                Dim textFromPage = PdfTextExtractor.GetTextFromPage(pdfReader, i, New SimpleTextExtractionStrategy())
                cadena = textFromPage

                ' The shared variables are cleared on each iteration before the page check, so
                ' values from a previous call never leak into this page.
                InicializaVariables()

                ' Only page 1 is parsed; later pages end the loop.
                If i > 1 Then
                    Exit For
                End If

                ' The label is matched literally. It uses the degree sign (°), while the policy
                ' and contract labels below use the ordinal sign (º), and the extracted text must
                ' contain the exact character and spacing.
                If cadena.IndexOf("CONSTANCIA N°") > -1 Then
                    posini = PosicionCadena(0, cadena, "CONSTANCIA N° ")
                    posfin = cadena.IndexOf(vbLf, posini)
                    ' The certificate number runs from the end of the label to the next line feed.
                    ' If no line feed follows, IndexOf returns -1, Substring throws, and the Catch
                    ' closes the reader.
                    vLIQ = cadena.Substring(posini, posfin - posini).Trim


                    ' The run of spaces inside the label must match the extracted text exactly;
                    ' the value then ends at the next space.
                    posini = PosicionCadena(0, cadena, "POLIZA        Nº ")
                    posfin = cadena.IndexOf(" ", posini)
                    vPoliza = cadena.Substring(posini, posfin - posini).Trim
                    vPoliza = SinCEROS(vPoliza)

                    ' The search text includes the leading digits "001", so the contract number
                    ' taken here starts after them.
                    posini = PosicionCadena(0, cadena, "CONTRATO  Nº 001")
                    posfin = cadena.IndexOf(" ", posini)
                    CONTRATO = cadena.Substring(posini, posfin - posini).Trim
                    CONTRATO = SinCEROS(CONTRATO)

                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, ArchivoPDF, "PENSION", xCia)
                    LlenaMatriz_IA(CONTRATO, vLIQ, vTipodoc, vLIQ, vFilename, ArchivoPDF, "SALUD", xCia)
                End If
            Next
            ' Closing inside the Try covers the normal path, and the Catch covers failures. A bare
            ' Throw keeps the original stack trace.
            pdfReader.Close()
        Catch ex As Exception
            pdfReader.Close()
            Throw
        End Try
    End Sub
#End Region

#Region "57-EPS EPS"
    ''' <summary>
    ''' Handles the EPS renewal certificate. It reads only the first page and, when the certificate
    ''' label is present, takes the certificate number and the policy number and writes one
    ''' image-index row under EPS.
    ''' </summary>
    Public Sub PACIFICO_EPS_EPS_CONSTANCIA_RENOV(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim Lecturas = New PdfReader(vFilename)
        Dim cResul As String

        Dim nroTotalPaginas As Integer = Lecturas.NumberOfPages
        Dim ArchivoPDF As String = System.IO.Path.GetExtension(vFilename)
        ArchivoPDF = ArchivoPDF.Replace(".", "").ToUpper()
        vVariasPaginas = IIf(Lecturas.NumberOfPages > 1, "SI", "NO")
        Dim metadata = New Dictionary(Of String, String)
        metadata = Lecturas.Info
        Dim CONTRATO As String = ""

        Try
            For i As Integer = 1 To nroTotalPaginas

                Dim k As Integer


                Dim textFromPage = PdfTextExtractor.GetTextFromPage(Lecturas, i, New SimpleTextExtractionStrategy())
                cResul = textFromPage

                InicializaVariables()

                If i > 1 Then
                    Exit For
                End If

                If cResul.IndexOf("CONSTANCIA N°") > -1 Then
                    k = 0
                    ' KUTICHIY receives k and the shared posfin along with the start and end
                    ' markers. Its result becomes the certificate number.
                    vLIQ = KUTICHIY(k, posfin, cResul, "CONSTANCIA N° ", vbLf)

                    k = 0
                    ' The policy is located after the literal "N° 0010", so that prefix is part of
                    ' the search text and not of the value.
                    vPoliza = KUTICHIY(k, posfin, cResul, "N° 0010", " ")

                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, ArchivoPDF, "EPS", xCia)
                End If
            Next
            Lecturas.Close()
        Catch ex As Exception
            Lecturas.Close()
            Throw
        End Try
    End Sub
#End Region

#Region "58-EPS EPS RENOVACION"
    ''' <summary>
    ''' Handles EPS renewal billing documents in three text layouts. These are the older invoice
    ''' ("FACTURA No."), the collection notice ("Aviso de Cobranza") and the electronic invoice
    ''' ("FACTURA ELECTRONICA"). Every page is scanned, unlike the certificate routines. The three
    ''' checks are independent, so a page whose text matches more than one layout produces a row
    ''' pair for each. Each match writes one premium row with LlenaMatriz_SP and one image-index row
    ''' with LlenaMatriz_IA of type "LIQ".
    ''' </summary>
    Public Sub PACIFICO_EPS_EPS_RENOVACION(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim Lecturas = New PdfReader(vFilename)
        Dim cResul As String
        Dim cadena_MOTIVOS As String = ""
        Dim NEGO As New CapaNegocio.Poliza
        Dim cadena_RUC As String = ""


        Dim nroTotalPaginas As Integer = Lecturas.NumberOfPages
        Dim ArchivoPDF As String = System.IO.Path.GetExtension(vFilename)
        ArchivoPDF = ArchivoPDF.Replace(".", "").ToUpper()
        vVariasPaginas = IIf(Lecturas.NumberOfPages > 1, "SI", "NO")
        Dim metadata = New Dictionary(Of String, String)
        metadata = Lecturas.Info

        Try
            For i As Integer = 1 To nroTotalPaginas

                Dim k As Integer

                Dim textFromPage = PdfTextExtractor.GetTextFromPage(Lecturas, i, New SimpleTextExtractionStrategy())
                cResul = textFromPage

                InicializaVariables()
                ' vRamo is set after InicializaVariables because that call resets the shared
                ' variables.
                vRamo = "EPS"

                If cResul.IndexOf("FACTURA No.") > -1 Then
                    ' Currency is decided by whether "S/" appears anywhere on the page, so any
                    ' other text containing "S/" also yields SOL.
                    vMoneda = IIf(cResul.IndexOf("S/") > -1, "SOL", "DOL")

                    ' "/ COB DOCUMENTO" occurs twice. The first search plus 3 moves past the first
                    ' occurrence so that the second search finds the next one, and the premium is
                    ' the whole line that follows it.
                    posini = cResul.IndexOf("/ COB DOCUMENTO") + 3
                    posini = cResul.IndexOf("/ COB DOCUMENTO", posini)
                    posini = cResul.IndexOf(vbLf, posini) + 1
                    posfin = cResul.IndexOf(vbLf, posini)
                    vPrima = cResul.Substring(posini, posfin - posini).Trim

                    ' After the premium line, the next line feed plus 7 skips the first seven
                    ' characters of the following line, and the document number runs to the next
                    ' space.
                    posini = cResul.IndexOf(vbLf, posini) + 7
                    posfin = cResul.IndexOf(" ", posini)
                    vLIQ = cResul.Substring(posini, posfin - posini).Trim

                    ' Dates are found by their first slash. For "15/03/2024" the first "/" sits
                    ' two characters after the day starts, so stepping back 2 and taking 10
                    ' characters yields the full date.
                    posini = cResul.IndexOf("/", posini) - 2
                    vFecIni = cResul.Substring(posini, 10).Trim

                    ' Skipping 10 characters moves past the start date, so the next slash found
                    ' belongs to the end date.
                    posini = posini + 10
                    posini = cResul.IndexOf("/", posini) - 2
                    vFecFin = cResul.Substring(posini, 10).Trim

                    ' The client name is the second line below the "EMISIÓN" label; the first line
                    ' after it is skipped.
                    posini = cResul.IndexOf("EMISIÓN")
                    posini = cResul.IndexOf(vbLf, posini) + 1
                    posini = cResul.IndexOf(vbLf, posini) + 1
                    posfin = cResul.IndexOf(vbLf, posini)
                    vCliente = cResul.Substring(posini, posfin - posini).Trim

                    ' The tax ID sits two lines below "[S/]". The invoice itself shows no policy
                    ' number, so the policy is looked up from that ID below.
                    posini = cResul.IndexOf("[S/]")
                    posini = cResul.IndexOf(vbLf, posini) + 1
                    posini = cResul.IndexOf(vbLf, posini) + 1
                    posfin = cResul.IndexOf(vbLf, posini)
                    cadena_RUC = cResul.Substring(posini, posfin - posini).Trim

                    ' The business layer maps the tax ID to a policy of type "SALUD". That lookup
                    ' supplies the policy for this layout.
                    vPoliza = NEGO.DevuelvePolizadeRUC(cadena_RUC, "SALUD")
                    ' Any text that IsDate rejects under the current culture is replaced with the
                    ' sentinel 01/01/1900. This keeps the row insertable even when the date
                    ' cut-out missed.
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    ' The trailing literals fill the remaining LlenaMatriz_SP parameters with
                    ' fixed values, in the same order in every call in this file.
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, ArchivoPDF, vRamo, xCia)

                End If

                If fExistWord(cResul, "Aviso de Cobranza") Then

                    vMoneda = IIf(cResul.IndexOf("S/") > -1, "SOL", "DOL")

                    k = 0
                    vPoliza = KUTICHIY(k, posfin, cResul, "SALUD - ", vbLf)

                    k = 0
                    vLIQ = KUTICHIY(k, posfin, cResul, "Aviso de Cobranza ", " ")

                    vPrima = fDevuelveLinea(cResul, "Intereses", 0, 2)
                    ' The amount may carry an "S/." prefix, which is removed so that only the
                    ' number remains.
                    vPrima = vPrima.Replace("S/.", "").Trim

                    cadena_MOTIVOS = fDevuelveLinea(cResul, "Contrato SALUD", 0, 1)
                    ' The contract line is expected to begin with the start date and end with the
                    ' end date, as in "01/03/2024 - 28/02/2025". Left and Right then take 10
                    ' characters each. A shorter line returns whatever is there, which then falls
                    ' to the 1900 sentinel.
                    vFecIni = Microsoft.VisualBasic.Left(cadena_MOTIVOS, 10)
                    vFecFin = Microsoft.VisualBasic.Right(cadena_MOTIVOS, 10)
                    vCliente = fDevuelveLinea(cResul, "Cliente", 0, 5)

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, ArchivoPDF, vRamo, xCia)
                End If

                If fExistWord(cResul, "FACTURA ELECTRONICA") Then

                    vMoneda = IIf(cResul.IndexOf("SOLES") > -1, "SOL", "DOL")
                    vCliente = fDevuelveLinea(cResul, "Cliente", 0, 6)
                    cadena_MOTIVOS = fDevuelveLinea(cResul, "FACTURA ", 0, 3)
                    ' The policy is the text before the first space on that line. A line without a
                    ' space makes IndexOf return -1, and Substring(0, -1) throws.
                    vPoliza = cadena_MOTIVOS.Substring(0, cadena_MOTIVOS.IndexOf(" ")).Trim

                    vLIQ = fDevuelveLinea(cResul, "Giro A", 0, 1).Trim
                    vPrima = fDevuelveLinea(cResul, "V. Venta", 0, 5).Trim

                    ' The same period line feeds both dates: its first 10 characters are the
                    ' start, and the text after "- " gives the end.
                    cadena_MOTIVOS = fDevuelveLinea(cResul, "FACTURA ELECTRONICA", 0, 4)
                    vFecIni = Microsoft.VisualBasic.Left(cadena_MOTIVOS, 10)

                    k = 0
                    vFecFin = KUTICHIY(k, posfin, cadena_MOTIVOS, "- ", " ")

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, ArchivoPDF, vRamo, xCia)
                End If
            Next
            Lecturas.Close()
        Catch ex As Exception
            Lecturas.Close()
            Throw
        End Try
    End Sub
#End Region

#Region "58-EPS EPS RENOV PDFCreator"
    ''' <summary>
    ''' Handles the same EPS renewal invoices as the routine above, for files produced with
    ''' PDFCreator. The "FACTURA No." layout is parsed identically. In the electronic invoice, whose
    ''' label is matched without its accent, labels carry colons and the policy comes from a tax ID
    ''' lookup.
    ''' </summary>
    Public Sub PACIFICO_EPS_EPS_RENOVACION_PDFCreator(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim Lecturas = New PdfReader(vFilename)
        Dim cResul As String
        Dim NEGO As New CapaNegocio.Poliza
        Dim cadena_RUC As String = ""
        Dim cadena_MONEDA As String = ""


        Dim nroTotalPaginas As Integer = Lecturas.NumberOfPages
        Dim ArchivoPDF As String = System.IO.Path.GetExtension(vFilename)
        ArchivoPDF = ArchivoPDF.Replace(".", "").ToUpper()
        vVariasPaginas = IIf(Lecturas.NumberOfPages > 1, "SI", "NO")
        Dim metadata = New Dictionary(Of String, String)
        metadata = Lecturas.Info

        Try
            For i As Integer = 1 To nroTotalPaginas

                Dim k As Integer

                Dim textFromPage = PdfTextExtractor.GetTextFromPage(Lecturas, i, New SimpleTextExtractionStrategy())
                cResul = textFromPage

                InicializaVariables()
                vRamo = "EPS"

                If cResul.IndexOf("FACTURA No.") > -1 Then
                    vMoneda = IIf(cResul.IndexOf("S/") > -1, "SOL", "DOL")

                    posini = cResul.IndexOf("/ COB DOCUMENTO") + 3
                    posini = cResul.IndexOf("/ COB DOCUMENTO", posini)
                    posini = cResul.IndexOf(vbLf, posini) + 1
                    posfin = cResul.IndexOf(vbLf, posini)
                    vPrima = cResul.Substring(posini, posfin - posini).Trim

                    posini = cResul.IndexOf(vbLf, posini) + 7
                    posfin = cResul.IndexOf(" ", posini)
                    vLIQ = cResul.Substring(posini, posfin - posini).Trim

                    posini = cResul.IndexOf("/", posini) - 2
                    vFecIni = cResul.Substring(posini, 10).Trim

                    posini = posini + 10
                    posini = cResul.IndexOf("/", posini) - 2
                    vFecFin = cResul.Substring(posini, 10).Trim

                    posini = cResul.IndexOf("EMISIÓN")
                    posini = cResul.IndexOf(vbLf, posini) + 1
                    posini = cResul.IndexOf(vbLf, posini) + 1
                    posfin = cResul.IndexOf(vbLf, posini)
                    vCliente = cResul.Substring(posini, posfin - posini).Trim

                    posini = cResul.IndexOf("[S/]")
                    posini = cResul.IndexOf(vbLf, posini) + 1
                    posini = cResul.IndexOf(vbLf, posini) + 1
                    posfin = cResul.IndexOf(vbLf, posini)
                    cadena_RUC = cResul.Substring(posini, posfin - posini).Trim

                    vPoliza = NEGO.DevuelvePolizadeRUC(cadena_RUC, "SALUD")
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, ArchivoPDF, vRamo, xCia)

                End If

                ' Matching only "FACTURA ELECTR" accepts the label with or without an accented O.
                If cResul.IndexOf("FACTURA ELECTR") > -1 Then

                    cadena_MONEDA = fDevuelveLinea(cResul, "Moneda:", 0, 3).Trim

                    vMoneda = IIf(cResul.IndexOf("SOLES") > -1, "SOL", "DOL")

                    vPrima = fDevuelveLinea(cResul, "V. Venta", 0, 5).Trim
                    ' The document number is the value fDevuelveLinea returns for "Giro A/COB"
                    ' with offset 1.
                    vLIQ = fDevuelveLinea(cResul, "Giro A/COB", 0, 1).Trim

                    ' The variable is reused to hold the period line found from "Póliza:". Its
                    ' first 10 characters are the start date, and Substring throws if the line is
                    ' shorter than 10.
                    cadena_MONEDA = fDevuelveLinea(cResul, "Póliza:", 0, 1).Trim

                    vFecIni = cadena_MONEDA.Substring(0, 10)

                    k = 0
                    vFecFin = KUTICHIY(k, posfin, cadena_MONEDA, "- ", " ").Trim

                    vCliente = fDevuelveLinea(cResul, "Cliente:", 0, 5).Trim

                    ' The tax ID is expected to be exactly 11 characters. If the value at offset 3
                    ' from "Cliente:" has any other length, the value at offset 4 is used instead,
                    ' and that one is not checked again.
                    cadena_RUC = fDevuelveLinea(cResul, "Cliente:", 0, 3).Trim

                    If cadena_RUC.Length <> 11 Then
                        cadena_RUC = fDevuelveLinea(cResul, "Cliente:", 0, 4).Trim
                    End If

                    ' As in the older layout, the policy comes from the tax ID lookup rather than
                    ' from the invoice text.
                    vPoliza = NEGO.DevuelvePolizadeRUC(cadena_RUC, "SALUD")
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, ArchivoPDF, vRamo, xCia)
                End If
            Next
            Lecturas.Close()
        Catch ex As Exception
            Lecturas.Close()
            Throw
        End Try
    End Sub
#End Region

#Region "59-EPS EPS AJUSTES POSITIVO"
    ''' <summary>
    ''' Handles the positive adjustment, an electronic debit note, on every page that contains its
    ''' title. Most values sit a fixed count of line advances below labels. The dates come from
    ''' fixed offsets after "Póliza:", and the policy number comes from the text under the title.
    ''' </summary>
    Public Sub PACIFICO_EPS_EPS_AJUSTEPOSITIVO(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim Lecturas = New PdfReader(vFilename)
        Dim cResul As String
        Dim NEGO As New CapaNegocio.Poliza
        Dim cadena_RUC As String = ""

        Dim nroTotalPaginas As Integer = Lecturas.NumberOfPages
        Dim ArchivoPDF As String = System.IO.Path.GetExtension(vFilename)
        ArchivoPDF = ArchivoPDF.Replace(".", "").ToUpper()
        vVariasPaginas = IIf(Lecturas.NumberOfPages > 1, "SI", "NO")
        Dim metadata = New Dictionary(Of String, String)
        metadata = Lecturas.Info

        Try
            For i As Integer = 1 To nroTotalPaginas

                Dim textFromPage = PdfTextExtractor.GetTextFromPage(Lecturas, i, New SimpleTextExtractionStrategy())
                cResul = textFromPage

                InicializaVariables()
                vRamo = "EPS"

                If cResul.IndexOf("NOTA DE DÉBITO ELECTRONICA") > -1 Then
                    vMoneda = IIf(cResul.IndexOf("S/") > -1, "SOL", "DOL")

                    posini = cResul.IndexOf("V. Venta")
                    ' fPaseEnter moves the position forward from the "V. Venta" label with a count
                    ' of 5, and the premium is the line found there.
                    posini = fPaseEnter(cResul, posini, 5)
                    posfin = cResul.IndexOf(vbLf, posini)
                    vPrima = cResul.Substring(posini, posfin - posini).Trim

                    ' The document number starts one character past the position PosicionCadena
                    ' gives for "Giro A/COB" and runs to the end of that line.
                    posini = PosicionCadena(0, cResul, "Giro A/COB") + 1
                    posfin = cResul.IndexOf(vbLf, posini)
                    vLIQ = cResul.Substring(posini, posfin - posini).Trim

                    posini = PosicionCadena(0, cResul, "Póliza:") + 1
                    vFecIni = cResul.Substring(posini, 10).Trim
                    ' The period is laid out as "01/01/2024 - 31/12/2024". The start date takes 10
                    ' characters, and adding 13 (the 10 date characters plus " - ") lands on the
                    ' first character of the end date.
                    posini = posini + 13
                    vFecFin = cResul.Substring(posini, 10).Trim

                    posini = cResul.IndexOf("Cliente:")
                    posini = fPaseEnter(cResul, posini, 5)
                    posfin = cResul.IndexOf(vbLf, posini)
                    vCliente = cResul.Substring(posini, posfin - posini).Trim

                    posini = cResul.IndexOf("NOTA DE DÉBITO ELECTRONICA")
                    posini = fPaseEnter(cResul, posini, 3)
                    posfin = cResul.IndexOf(" ", posini)
                    ' The policy is the first space-delimited token found from the title after a
                    ' fPaseEnter count of 3.
                    vPoliza = cResul.Substring(posini, posfin - posini).Trim

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, ArchivoPDF, vRamo, xCia)

                End If
            Next
            Lecturas.Close()
        Catch ex As Exception
            Lecturas.Close()
            Throw
        End Try
    End Sub
#End Region

#Region "60-EPS EPS AJUSTE NEGATIVO"
    ''' <summary>
    ''' Handles the negative adjustment, an electronic credit note. Client, document number,
    ''' premium, period and policy are each anchored on their own label: "Cliente: ", a dashed
    ''' separator, "N° Relación:" and "SCTR".
    ''' </summary>
    Public Sub PACIFICO_EPS_EPS_AJUSTENEGATIVO(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)
        Dim Lecturas = New PdfReader(vFilename)
        Dim cResul As String
        Dim NEGO As New CapaNegocio.Poliza
        Dim cadena_RUC As String = ""

        Dim nroTotalPaginas As Integer = Lecturas.NumberOfPages
        Dim ArchivoPDF As String = System.IO.Path.GetExtension(vFilename)
        ArchivoPDF = ArchivoPDF.Replace(".", "").ToUpper()
        vVariasPaginas = IIf(Lecturas.NumberOfPages > 1, "SI", "NO")
        Dim metadata = New Dictionary(Of String, String)
        metadata = Lecturas.Info

        Try
            For i As Integer = 1 To nroTotalPaginas

                Dim textFromPage = PdfTextExtractor.GetTextFromPage(Lecturas, i, New SimpleTextExtractionStrategy())
                cResul = textFromPage

                InicializaVariables()
                vRamo = "EPS"

                ' The title must match with accents on both É and Ó, unlike the debit note title.
                If cResul.IndexOf("NOTA DE CRÉDITO ELECTRÓNICA") > -1 Then
                    ' Currency is SOL only when the exact text "Moneda: SOL" appears; anything
                    ' else, including other spacing, yields DOL.
                    vMoneda = IIf(cResul.IndexOf("Moneda: SOL") > -1, "SOL", "DOL")

                    ' Adding 9 skips the nine characters of "Cliente: ", so the name is the rest
                    ' of that line.
                    posini = cResul.IndexOf("Cliente: ") + 9
                    posfin = cResul.IndexOf(vbLf, posini)
                    vCliente = cResul.Substring(posini, posfin - posini).Trim

                    posini = cResul.IndexOf("-----------")
                    ' The document number is the first word of the line right after the first
                    ' dashed separator.
                    posini = cResul.IndexOf(vbLf, posini) + 1
                    posfin = cResul.IndexOf(" ", posini)
                    vLIQ = cResul.Substring(posini, posfin - posini).Trim

                    posini = cResul.IndexOf("N° Relación:")
                    posini = cResul.IndexOf(vbLf, posini) + 1
                    posfin = cResul.IndexOf(vbLf, posini)
                    vPrima = cResul.Substring(posini, posfin - posini).Trim

                    posini = cResul.IndexOf("SCTR")
                    ' Counting from the first "SCTR", a fPaseEnter count of 3 reaches the period,
                    ' and a count of 2 reaches the policy line. The end date again starts 13
                    ' characters after the start date.
                    posini = fPaseEnter(cResul, posini, 3)
                    vFecIni = cResul.Substring(posini, 10).Trim
                    posini = posini + 13
                    posfin = cResul.IndexOf(vbLf, posini)
                    vFecFin = cResul.Substring(posini, 10).Trim

                    posini = cResul.IndexOf("SCTR")
                    posini = fPaseEnter(cResul, posini, 2)
                    posfin = cResul.IndexOf(vbLf, posini)
                    ' The policy is the whole trimmed line, not just its first token as in the
                    ' debit note.
                    vPoliza = cResul.Substring(posini, posfin - posini).Trim

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, ArchivoPDF, vRamo, xCia)

                End If
            Next
            ' As in every routine here, closing on both paths releases the file before the
            ' exception, if any, reaches the caller.
            Lecturas.Close()
        Catch ex As Exception
            Lecturas.Close()
            Throw
        End Try
    End Sub
#End Region

#End Region

End Module
