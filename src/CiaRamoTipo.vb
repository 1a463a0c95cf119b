' Reads insurance documents (PDF, CSV, XLSM, XLS and XML) and pulls out the policy number,
' settlement number, client, validity dates and premium, then passes them to LlenaMatriz_SP and
' LlenaMatriz_IA. The module-level fields hold the values of the document being read, so they
' carry data from one document at a time. InicializaVariables clears them before each file or
' page. The PDF routines pull each page's text with iTextSharp's SimpleTextExtractionStrategy.
' They find values by searching for fixed labels and cutting the text at the next space or line
' feed (vbLf).
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.Text.RegularExpressions
Imports iTextSharp.text.pdf.parser

Partial Module CiaRamoTipo
    Dim vFecFinXX As String = ""
    ''' <summary>
    ''' Holds the single character checked just after the "Tasa Prima Resultante" label. The MAPFRE
    ''' routines use it to step over a colon before the policy number.
    ''' </summary>
    Dim vCaracter As String = ""
    ''' <summary>
    ''' Start and end dates are kept as text. Before they are stored, the routines replace any value
    ''' that IsDate rejects with "01/01/1900".
    ''' </summary>
    Dim vFecIni As String
    Dim vFecFin As String
    Dim vPFecIni As Date
    Dim vPFecFin As Date
    ''' <summary>
    ''' Premium amounts are kept as the raw text read from the page, not as numbers. Only
    ''' MAPFRE_SCTR_PENSION_EXCLUSION fills vPrimaTOTAL; the other routines pass on the empty value
    ''' left by InicializaVariables.
    ''' </summary>
    Dim vPrima, vPrimaTOTAL As String
    Dim vPPrima As Double
    Dim vLIQ, VPLIQ As String
    Dim vMoneda As String
    Dim vCliente As String
    Dim vRamo As String
    Dim vPFilename As String
    Dim vPExtension As String
    Dim vPTipoDoc As String
    Dim vTieneEmision As String
    Dim vVariasPaginas As String  'SI o NO
    Dim VCia As String
    ''' <summary>
    ''' Text cursors shared by the MAPFRE routines, which move them forward through the page as each
    ''' value is read. CRECER_SCTR_PENSION_INCLUSION declares its own local posini, which hides this
    ''' one.
    ''' </summary>
    Dim posini, posfin As Integer
    ''' <summary>
    ''' Empties the per-document fields and sets both cursors to 1. vCliente, VCia and
    ''' vVariasPaginas are not reset here, so they keep the last document's values until a routine
    ''' overwrites them.
    ''' </summary>
    Public Sub InicializaVariables()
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
    ''' Sorts each file in the folder by its extension, compared in upper case. It builds the policy
    ''' and settlement values from the file name (CSV, XLSM) or from AnalizaEXCEL (XLS), and records
    ''' a row through LlenaMatriz_IA. Any other extension is skipped.
    ''' </summary>
    Public Sub AdjuntosExtras(vDirectorio As String)
        Dim vExt As String = ""
        Dim vArchivo As String = ""
        Dim vTipoDoc As String = ""
        ' GetFiles with only a path lists the top folder, not subfolders. Each file has its own
        ' Try, so an exception on one file is reported and the scan goes on with the next file.
        For Each Foundfile As String In My.Computer.FileSystem.GetFiles(vDirectorio)
            Try
                vExt = IO.Path.GetExtension(Foundfile)
                ' Reset for every file so that values from the previous file cannot carry over to
                ' this one.
                InicializaVariables()
                Select Case vExt.ToUpper
                    Case ".CSV"
                        vArchivo = IO.Path.GetFileName(Foundfile)
                        ' The length test makes both Substring calls safe: characters 0 to 9 must
                        ' read "MILAVAN Y_" and characters 20 to 28 must read "POBLACION". The
                        ' policy sits in characters 11 to 18.
                        If vArchivo.Length >= 29 AndAlso (vArchivo.Substring(0, 10) = "MILAVAN Y_" And vArchivo.Substring(20, 9) = "POBLACION") Then
                            VCia = "RIMAC"
                            ' Takes 7 characters ending 4 before the end of the name. With a
                            ' ".csv" extension, that is the 7 characters just before the
                            ' extension. For a 40-character name, it reads characters 29 to 35.
                            vLIQ = vArchivo.Substring(vArchivo.Length - 11, 7)
                            ' Reads the 8 characters between the two fixed parts of the name and
                            ' trims any padding spaces.
                            vPoliza = vArchivo.Substring(11, 8).Trim
                            vTipoDoc = "CONTROL AFILIADOS"
                            vRamo = "EPS"
                            ' The settlement value is passed twice, as the settlement and as the
                            ' document key.
                            Call LlenaMatriz_IA(vPoliza, vLIQ, vTipoDoc, vLIQ, Foundfile, vExt, vRamo, VCia)
                        End If
                    Case ".XLSM"
                        ' The name is upper-cased without its extension, so "P_" is matched
                        ' whatever its case.
                        vArchivo = IO.Path.GetFileNameWithoutExtension(Foundfile).ToUpper
                        If vArchivo.StartsWith("P_") Then
                            ' Regex.Split with "_" works as a literal underscore split. For
                            ' example, "P_12345_X" gives "P", "12345" and "X", and the second
                            ' piece becomes both the policy and the settlement number.
                            Dim r As String() = Regex.Split(vArchivo, "_")
                            If r.Length >= 2 Then
                                VCia = "PACIFICO EPS"
                                vPoliza = r(1)
                                vLIQ = vPoliza
                                vTipoDoc = "INFORME CONTROL AFILIADOS"
                                vRamo = "EPS"
                                Call LlenaMatriz_IA(vPoliza, vLIQ, vTipoDoc, vLIQ, Foundfile, vExt, vRamo, VCia)
                            End If

                        End If
                    Case ".XLS"
                        Call AnalizaEXCEL(Foundfile, vPoliza, vLIQ, vTipoDoc, vExt, vRamo, VCia)    '*** ANALIZA EXCEL
                        ' vPoliza was emptied by InicializaVariables, so a row is added only when
                        ' AnalizaEXCEL supplied a policy for this file.
                        If vPoliza.Length > 0 Then Call LlenaMatriz_IA(vPoliza, vLIQ, vTipoDoc, vLIQ, Foundfile, vExt, vRamo, VCia)
                End Select
            Catch ex As Exception
                ' The failing path and message go to standard error, and the loop continues.
                Console.Error.WriteLine(Foundfile & ": " & ex.Message)
            End Try
        Next
    End Sub
    '--------------------------------------------------------------
    '---------------- MILAVAN   -------------------------
    '--------------------------------------------------------------
    Public Sub MILAVAN_CORREO_CARTA(vFilename As String, vTipodoc As String, xCia As String)
        ' Looks only at page 1 for a recipient code built from the file name, and records the
        ' first recipient type found. The reader is opened before the Try, so a file that cannot
        ' be opened throws straight to the caller.
        Dim pdfReader As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim pageContent As String
        Dim m_strTipoDoc1 As String = ""
        Dim m_strTipoDoc1_IA As String = ""
        Dim vExt As String = ""
        Try
            Dim m_strNomArch As String = ""
            m_strNomArch = IO.Path.GetFileNameWithoutExtension(vFilename).ToUpper
            vExt = IO.Path.GetExtension(vFilename)

            '--- Primer strategy para los correos en formato de CARTA
            Dim strategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy
            strategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
            ' Only the first page is read. The recipient code is expected there.
            pageContent = PdfTextExtractor.GetTextFromPage(pdfReader, 1, strategy)
            ' The reader is closed as soon as the text is in memory, because the rest of the
            ' method works only on pageContent.
            pdfReader.Close()
            Dim r As String() = Regex.Split(m_strNomArch, "_")
            ' The name must split into exactly three parts. For example, "A_123_456" gives policy
            ' 123 and settlement 456; any other count records nothing.
            If r.Length = 3 Then
                VCia = "MILAVAN"
                vPoliza = r(1)
                vLIQ = r(2)
                vRamo = "SACS CARTA"
                ' Builds the suffix "-policy-settlement", for example "-123-456". Each check below
                ' then searches for a prefix plus this suffix, such as "CLI-123-456".
                m_strTipoDoc1_IA = "-" & vPoliza.Trim & "-" & vLIQ
                ' Checks run in the order CLI, CIA, AJU, CCA, TAL, and the first match wins. A
                ' match replaces the suffix with a digit code from 5 to 9. Each later check is
                ' guarded by m_strTipoDoc1 = "", so it never searches with that replaced value.
                If m_strTipoDoc1 = "" Then
                    If pageContent.IndexOf("CLI" & m_strTipoDoc1_IA) > -1 Then m_strTipoDoc1 = "CLIENTE" : m_strTipoDoc1_IA = "5"
                End If
                If m_strTipoDoc1 = "" Then
                    If pageContent.IndexOf("CIA" & m_strTipoDoc1_IA) > -1 Then m_strTipoDoc1 = "CIA" : m_strTipoDoc1_IA = "6"
                End If
                If m_strTipoDoc1 = "" Then
                    If pageContent.IndexOf("AJU" & m_strTipoDoc1_IA) > -1 Then m_strTipoDoc1 = "AJUSTADOR" : m_strTipoDoc1_IA = "7"
                End If
                If m_strTipoDoc1 = "" Then
                    If pageContent.IndexOf("CCA" & m_strTipoDoc1_IA) > -1 Then m_strTipoDoc1 = "CLINICAS" : m_strTipoDoc1_IA = "8"
                End If
                If m_strTipoDoc1 = "" Then
                    If pageContent.IndexOf("TAL" & m_strTipoDoc1_IA) > -1 Then m_strTipoDoc1 = "TALLER" : m_strTipoDoc1_IA = "9"
                End If
                ' The recorded type is the caller's vTipodoc plus the label, for example
                ' "<vTipodoc> CLIENTE". The company passed on is xCia, not the VCia set above. If
                ' no code matched, nothing is recorded.
                If m_strTipoDoc1 <> "" Then Call LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc & " " & m_strTipoDoc1, m_strTipoDoc1_IA, vFilename, vExt, vRamo, xCia)
            End If
        Catch ex As Exception
            ' Errors are not rethrown here. The reader is closed, and the file simply gives no
            ' row.
            pdfReader.Close()
        End Try
    End Sub

    Public Sub MILAVAN_XML(vFilename As String, vTipodoc As String, xCia As String)
        Dim vExt As String = ""
        vExt = IO.Path.GetExtension(vFilename)
        ' Strips the dot and upper-cases the extension, so ".xml" becomes "XML" before it is
        ' stored.
        vExt = vExt.Replace(".", "").ToUpper
        Dim m_strNomArch As String = IO.Path.GetFileName(vFilename)
        Try
            Call InicializaVariables()
            vRamo = "VARIOS"
            ' The policy comes from NumeroPoliza_de_Archivo, and the settlement number is set to
            ' the same value. An empty result records nothing. Any exception is swallowed, so a
            ' failed file gives no row and no message.
            vPoliza = NumeroPoliza_de_Archivo(vFilename, "")
            If vPoliza.Length > 0 Then
                vLIQ = vPoliza
                Call LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExt, vRamo, xCia)
            End If
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Scans the pages in order for the first page containing "AVISO DE COBRANZA". It records that
    ''' page once in both tables and stops.
    ''' </summary>
    Public Sub CRECER_SCTR_PENSION_INCLUSION(vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim pageCount As Integer = reader.NumberOfPages
        Dim pageContent As String
        Dim vExt As String = ""
        vExt = IO.Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper
        '********* Averiguando si el documento PDF tiene varias paginas *******
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")
        '********* Fin de Averiguando si el documento PDF tiene varias paginas 
        '--------------------------------------
        '--- Verificando propiedades del pdf
        Dim dic As New Dictionary(Of String, String)
        dic = reader.Info
        '----------------------- fin de verificando propiedades
        Try
            For i As Integer = 1 To pageCount
                Dim strategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy
                strategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                pageContent = PdfTextExtractor.GetTextFromPage(reader, i, strategy)
                Call InicializaVariables()
                vRamo = "PENSION"
                If pageContent.IndexOf("AVISO DE COBRANZA") > -1 Then
                    vMoneda = "SOL"
                    ' Resetting posini to 0 before each KUTICHIY call makes each label search
                    ' start from the beginning of the page, so the labels can appear in any order.
                    Dim posini As Integer = 0
                    ' Each value is the text after its label, up to the given end marker. The
                    ' policy ends at a space, and the other values end at a line feed.
                    vPoliza = KUTICHIY(posini, posfin, pageContent, "Contrato: ", " ")
                    posini = 0 : vFecIni = KUTICHIY(posini, posfin, pageContent, "Vigencia: Desde ", " ")
                    posini = 0 : vFecFin = KUTICHIY(posini, posfin, pageContent, "hasta ", vbLf)
                    posini = 0 : vLIQ = KUTICHIY(posini, posfin, pageContent, "CS-SCTR-", vbLf)
                    posini = 0 : vCliente = KUTICHIY(posini, posfin, pageContent, "Usuario: ", vbLf)
                    posini = 0 : vPrima = KUTICHIY(posini, posfin, pageContent, "PRIMA TOTAL ", vbLf)
                    ' A date that IsDate rejects, including an empty string when the label was not
                    ' found, is stored as "01/01/1900".
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    Call LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    ' The document type recorded is always "LIQ", keyed by the settlement number.
                    Call LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExt, vRamo, xCia)
                    ' Leaves after the first matching page. The MAPFRE routines below instead
                    ' record every matching page.
                    Exit For
                End If
            Next
            reader.Close()
        Catch ex As Exception
            ' The reader is closed before the exception is rethrown, so the caller still sees the
            ' failure.
            reader.Close()
            Throw
        End Try
    End Sub
    '----------------------
    '-----------------------------------------------
    '----- NUEVA RUTINA PARA LOS SCTR DE PENSION
    '-----------------------------------------------

    Public Sub MAPFRE_SCTR_PENSION_RENOVACION(vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim pageCount As Integer = reader.NumberOfPages
        Dim pageContent As String
        Dim vExt As String = ""
        vExt = IO.Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper
        '********* Averiguando si el documento PDF tiene varias paginas *******
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")
        '********* Fin de Averiguando si el documento PDF tiene varias paginas *******
        '--------------------------------------
        '--- Verificando propiedades del pdf
        Dim dic As New Dictionary(Of String, String)
        dic = reader.Info
        '----------------------- fin de verificando propiedades
        Try
            For i As Integer = 1 To pageCount
                Dim strategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy
                strategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                pageContent = PdfTextExtractor.GetTextFromPage(reader, i, strategy)
                Call InicializaVariables()
                vRamo = "PENSION"
                If pageContent.IndexOf("SEGURO COMPLEMENTARIO") > -1 Then
                    vMoneda = "SOL"
                    ' The label "Tasa Prima Resultante" is 21 characters long, so adding 22 lands
                    ' one character past its end.
                    posini = pageContent.IndexOf("Tasa Prima Resultante") + 22
                    vCaracter = pageContent.Substring(posini, 1).Trim
                    ' While the character at the cursor is a colon, the cursor moves 2 places,
                    ' past the colon and the character after it. For "Resultante : 1234 5678", the
                    ' cursor stops on "1". Trim turns a space into "", so a space ends the loop.
                    While vCaracter = ":"
                        posini = posini + 2
                        vCaracter = pageContent.Substring(posini, 1).Trim
                    End While

                    ' The policy runs from the cursor to the next space. In the example above, it
                    ' is "1234".
                    posfin = pageContent.IndexOf(" ", posini)
                    vPoliza = pageContent.Substring(posini, posfin - posini).Trim

                    ' The settlement number is the rest of that line after the space, "5678" in
                    ' the example. The client is the whole line that follows.
                    posini = pageContent.IndexOf(" ", posini) + 1
                    posfin = pageContent.IndexOf(vbLf, posini)
                    vLIQ = pageContent.Substring(posini, posfin - posini).Trim

                    posini = pageContent.IndexOf(vbLf, posini) + 1
                    posfin = pageContent.IndexOf(vbLf, posini)
                    vCliente = pageContent.Substring(posini, posfin - posini).Trim

                    posini = pageContent.IndexOf("IMPORTES DE LA DECLARACIÓN")
                    ' The start date is read as 10 characters from the position fPaseEnter
                    ' returns, counted from the heading.
                    posini = fPaseEnter(pageContent, posini, 22)
                    vFecIni = pageContent.Substring(posini, 10).Trim

                    ' Adding 11 skips the 10-character start date and one separator. For example,
                    ' in "dd/mm/yyyy dd/mm/yyyy" the end date starts at offset 11.
                    posini = posini + 11
                    vFecFin = pageContent.Substring(posini, 10).Trim
                    '******* PRIMA *****************
                    Dim posPrima As Integer = 0 : vPrima = KUTICHIY(posPrima, posfin, pageContent, "Comercial + IGV : ", vbLf)
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    ' The pension routines pass "SI" in this position, while the health routines
                    ' pass "NO".
                    Call LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    Call LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExt, vRamo, xCia)
                End If
            Next
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Same page layout and reading steps as the pension renewal. The differences are that the line
    ''' is "SALUD", the premium is taken from a line near "contratante de la Póliza", and "NO" is
    ''' passed instead of "SI".
    ''' </summary>
    Public Sub MAPFRE_SCTR_SALUD_RENOVACION(vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim pageCount As Integer = reader.NumberOfPages
        Dim pageContent As String
        Dim vExt As String = ""
        vExt = IO.Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper
        '********* Averiguando si el documento PDF tiene varias paginas *******
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")
        '********* Fin de Averiguando si el documento PDF tiene varias paginas *******
        '--------------------------------------
        '--- Verificando propiedades del pdf
        Dim dic As New Dictionary(Of String, String)
        dic = reader.Info
        '----------------------- fin de verificando propiedades
        Try
            For i As Integer = 1 To pageCount
                Dim strategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy
                strategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                pageContent = PdfTextExtractor.GetTextFromPage(reader, i, strategy)
                Call InicializaVariables()
                vRamo = "SALUD"
                If pageContent.IndexOf("SEGURO COMPLEMENTARIO") > -1 Then
                    vMoneda = "SOL"
                    posini = pageContent.IndexOf("Tasa Prima Resultante") + 22
                    vCaracter = pageContent.Substring(posini, 1).Trim
                    While vCaracter = ":"
                        posini = posini + 2
                        vCaracter = pageContent.Substring(posini, 1).Trim
                    End While

                    posfin = pageContent.IndexOf(" ", posini)
                    vPoliza = pageContent.Substring(posini, posfin - posini).Trim

                    posini = pageContent.IndexOf(" ", posini) + 1
                    posfin = pageContent.IndexOf(vbLf, posini)
                    vLIQ = pageContent.Substring(posini, posfin - posini).Trim

                    posini = pageContent.IndexOf(vbLf, posini) + 1
                    posfin = pageContent.IndexOf(vbLf, posini)
                    vCliente = pageContent.Substring(posini, posfin - posini).Trim

                    posini = pageContent.IndexOf("IMPORTES DE LA DECLARACIÓN")
                    posini = fPaseEnter(pageContent, posini, 22)
                    vFecIni = pageContent.Substring(posini, 10).Trim
                    ' Each date here is checked right after it is read, before the cursor moves
                    ' on.
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")

                    posini = posini + 11
                    vFecFin = pageContent.Substring(posini, 10).Trim
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    ' The premium is the line fDevuelveLinea returns for the label with arguments
                    ' 0 and 1, trimmed.
                    vPrima = fDevuelveLinea(pageContent, "contratante de la Póliza", 0, 1).Trim
                    Call LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    Call LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExt, vRamo, xCia)
                End If
            Next
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Reads the policy, settlement number and client the same way as the renewals, but finds the
    ''' dates by a slash on the page instead of a heading.
    ''' </summary>
    Public Sub MAPFRE_SCTR_PENSION_INCLUSION(vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim pageCount As Integer = reader.NumberOfPages
        Dim pageContent As String
        Dim vExt As String = ""
        vExt = IO.Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper
        '********* Averiguando si el documento PDF tiene varias paginas *******
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")
        '********* Fin de Averiguando si el documento PDF tiene varias paginas *******
        '--------------------------------------
        '--- Verificando propiedades del pdf
        Dim dic As New Dictionary(Of String, String)
        dic = reader.Info
        '----------------------- fin de verificando propiedades
        Try
            For i As Integer = 1 To pageCount
                Dim strategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy
                strategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                pageContent = PdfTextExtractor.GetTextFromPage(reader, i, strategy)
                Call InicializaVariables()
                vRamo = "PENSION"
                If pageContent.IndexOf("SEGURO COMPLEMENTARIO") > -1 Then
                    vMoneda = "SOL"
                    posini = pageContent.IndexOf("Tasa Prima Resultante") + 22
                    vCaracter = pageContent.Substring(posini, 1).Trim
                    While vCaracter = ":"
                        posini = posini + 2
                        vCaracter = pageContent.Substring(posini, 1).Trim
                    End While

                    posfin = pageContent.IndexOf(" ", posini)
                    vPoliza = pageContent.Substring(posini, posfin - posini).Trim

                    posini = pageContent.IndexOf(" ", posini) + 1
                    posfin = pageContent.IndexOf(vbLf, posini)
                    vLIQ = pageContent.Substring(posini, posfin - posini).Trim

                    posini = pageContent.IndexOf(vbLf, posini) + 1
                    posfin = pageContent.IndexOf(vbLf, posini)
                    vCliente = pageContent.Substring(posini, posfin - posini).Trim

                    ' The first slash on the page is used only if a digit follows it. Otherwise
                    ' the search moves to the next slash. Only one retry is made.
                    posini = pageContent.IndexOf("/")
                    If Not IsNumeric(pageContent.Substring(posini + 1, 1).Trim) Then
                        posini = pageContent.IndexOf("/", posini + 2)
                    End If

                    ' The dates start at the beginning of the line after that slash. The end date
                    ' begins 11 characters later.
                    posini = pageContent.IndexOf(vbLf, posini) + 1
                    vFecIni = pageContent.Substring(posini, 10).Trim

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")

                    posini = posini + 11
                    vFecFin = pageContent.Substring(posini, 10).Trim
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    Dim posPrima As Integer = 0 : vPrima = KUTICHIY(posPrima, posfin, pageContent, "Comercial + IGV : ", vbLf)
                    Call LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    Call LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExt, vRamo, xCia)
                End If
            Next
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Same layout as the pension inclusion. It also fills both vPrima and vPrimaTOTAL from lines
    ''' near "Prima Total".
    ''' </summary>
    Public Sub MAPFRE_SCTR_PENSION_EXCLUSION(vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim pageCount As Integer = reader.NumberOfPages
        Dim pageContent As String
        Dim vExt As String = ""
        vExt = IO.Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper
        '********* Averiguando si el documento PDF tiene varias paginas *******
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")
        '********* Fin de Averiguando si el documento PDF tiene varias paginas *******
        '--------------------------------------
        '--- Verificando propiedades del pdf
        Dim dic As New Dictionary(Of String, String)
        dic = reader.Info
        '----------------------- fin de verificando propiedades
        Try
            For i As Integer = 1 To pageCount
                Dim strategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy
                strategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                pageContent = PdfTextExtractor.GetTextFromPage(reader, i, strategy)
                Call InicializaVariables()
                vRamo = "PENSION"
                If pageContent.IndexOf("SEGURO COMPLEMENTARIO") > -1 Then
                    vMoneda = "SOL"
                    posini = pageContent.IndexOf("Tasa Prima Resultante") + 22
                    vCaracter = pageContent.Substring(posini, 1).Trim
                    While vCaracter = ":"
                        posini = posini + 2
                        vCaracter = pageContent.Substring(posini, 1).Trim
                    End While

                    posfin = pageContent.IndexOf(" ", posini)
                    vPoliza = pageContent.Substring(posini, posfin - posini).Trim

                    posini = pageContent.IndexOf(" ", posini) + 1
                    posfin = pageContent.IndexOf(vbLf, posini)
                    vLIQ = pageContent.Substring(posini, posfin - posini).Trim

                    posini = pageContent.IndexOf(vbLf, posini) + 1
                    posfin = pageContent.IndexOf(vbLf, posini)
                    vCliente = pageContent.Substring(posini, posfin - posini).Trim

                    posini = pageContent.IndexOf("/")
                    If Not IsNumeric(pageContent.Substring(posini + 1, 1).Trim) Then
                        posini = pageContent.IndexOf("/", posini + 2)
                    End If

                    posini = pageContent.IndexOf(vbLf, posini) + 1
                    vFecIni = pageContent.Substring(posini, 10).Trim
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")

                    posini = posini + 11
                    vFecFin = pageContent.Substring(posini, 10).Trim
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    ' Two lines near "Prima Total" are taken, using offset 7 for the premium and
                    ' offset 3 for the total.
                    vPrima = fDevuelveLinea(pageContent, "Prima Total", 0, 7)
                    vPrimaTOTAL = fDevuelveLinea(pageContent, "Prima Total", 0, 3)
                    ' Removing every "-" stores the amounts without a sign. For example, "-150.00"
                    ' becomes "150.00".
                    vPrima = vPrima.Replace("-", "") : vPrimaTOTAL = vPrimaTOTAL.Replace("-", "")
                    Call LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    Call LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExt, vRamo, xCia)
                End If
            Next
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Health version of the inclusion layout. Dates are found by slash as in the pension
    ''' inclusion, the premium comes from "contratante de la Póliza", and "NO" is passed to
    ''' LlenaMatriz_SP.
    ''' </summary>
    Public Sub MAPFRE_SCTR_SALUD_INCLUSION(vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim pageCount As Integer = reader.NumberOfPages
        Dim pageContent As String
        Dim vExt As String = ""
        vExt = IO.Path.GetExtension(vFilename)
        vExt = vExt.Replace(".", "").ToUpper
        '********* Averiguando si el documento PDF tiene varias paginas *******
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")
        '********* Fin de Averiguando si el documento PDF tiene varias paginas *******
        '--------------------------------------
        '--- Verificando propiedades del pdf
        Dim dic As New Dictionary(Of String, String)
        dic = reader.Info
        '----------------------- fin de verificando propiedades
        Try
            For i As Integer = 1 To pageCount
                Dim strategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy
                strategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                pageContent = PdfTextExtractor.GetTextFromPage(reader, i, strategy)
                Call InicializaVariables()
                vRamo = "SALUD"
                If pageContent.IndexOf("SEGURO COMPLEMENTARIO") > -1 Then
                    vMoneda = "SOL"
                    posini = pageContent.IndexOf("Tasa Prima Resultante") + 22
                    vCaracter = pageContent.Substring(posini, 1).Trim
                    While vCaracter = ":"
                        posini = posini + 2
                        vCaracter = pageContent.Substring(posini, 1).Trim
                    End While

                    posfin = pageContent.IndexOf(" ", posini)
                    vPoliza = pageContent.Substring(posini, posfin - posini).Trim

                    posini = pageContent.IndexOf(" ", posini) + 1
                    posfin = pageContent.IndexOf(vbLf, posini)
                    vLIQ = pageContent.Substring(posini, posfin - posini).Trim

                    posini = pageContent.IndexOf(vbLf, posini) + 1
                    posfin = pageContent.IndexOf(vbLf, posini)
                    vCliente = pageContent.Substring(posini, posfin - posini).Trim

                    ' As in the pension inclusion, a slash followed by a non-digit is skipped once
                    ' before the date line is located.
                    posini = pageContent.IndexOf("/")
                    If Not IsNumeric(pageContent.Substring(posini + 1, 1).Trim) Then
                        posini = pageContent.IndexOf("/", posini + 2)
                    End If
                    posini = pageContent.IndexOf(vbLf, posini) + 1
                    vFecIni = pageContent.Substring(posini, 10).Trim
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")

                    posini = posini + 11
                    vFecFin = pageContent.Substring(posini, 10).Trim
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    ' The premium is taken the same way as in the health renewal, and vPrimaTOTAL
                    ' stays empty.
                    vPrima = fDevuelveLinea(pageContent, "contratante de la Póliza", 0, 1).Trim

                    Call LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    Call LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExt, vRamo, xCia)
                End If
            Next
            ' Closed after every page has been checked. On an exception, the reader is closed and
            ' the exception is rethrown to the caller.
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub
End Module
