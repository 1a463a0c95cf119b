' Reads page one of a SOAT renewal PDF in one of several insurer layouts and passes the fields it
' finds to LlenaMatriz_SP and LlenaMatriz_IA. Every public routine takes the same path: it opens
' the file with iTextSharp, resets the module fields through InicializaVariables, sets vRamo, and
' extracts the text of page one. It then picks out the policy, client, dates, currency, premium
' and observation text using anchors specific to that layout, replaces any date that IsDate
' rejects with 01/01/1900, and hands everything on. The module-level fields are the state shared
' between InicializaVariables and the routines, so two routines running at once would overwrite
' each other's values. Any error raised while parsing closes the reader and is rethrown unchanged.
Imports System.IO

Module RG_SOAT
    ''' <summary>
    ''' The policy and dates are refilled for every file. The dates stay strings until the IsDate
    ''' check, and any that fails becomes 01/01/1900.
    ''' </summary>
    Dim vPoliza, vFecIni, vFecFin As String
    Dim vPFecIni, vPFecFin As Date
    Dim vPrima, vPrimaTOTAL As String
    Dim vPPrima As Double
    Dim vLIQ, VPLIQ, vMoneda, vCliente As String
    Dim vRamo As String
    Dim vPFilename As String
    Dim vPExtension As String
    Dim vPTipoDoc, vTieneEmision, vVariasPaginas As String
    Dim VCia As String
    ''' <summary>
    ''' These are offsets handed to the text helpers. InicializaVariables sets both to 1, so every
    ''' file starts its searches from the same offset.
    ''' </summary>
    Dim posini, posfin As Integer
    Dim vFecFinXX As String = ""
    ''' <summary>
    ''' No routine in this module changes the financing fields after the reset, so each call to
    ''' LlenaMatriz_SP receives N, 0, 0, 0 and 01/01/1900 for them.
    ''' </summary>
    Dim VFinanciado As String
    Dim Vinicial As String
    Dim Vncupon As String
    Dim Vimporteprimeraletra As String
    Dim Vfechavencimientoprimeraletra As String
    Dim vSumaasegurada, vInteres As String
    Dim vCaracter As String = ""
    Dim VObs As String
    ''' <summary>
    ''' This is copied into vRamo after each reset, because InicializaVariables clears vRamo to an
    ''' empty string.
    ''' </summary>
    Dim constvRamo As String = "SOAT"

    ''' <summary>
    ''' Puts the per-file fields back to their starting values. It must run before any page text is
    ''' read, or a field that a layout never sets would carry over the previous file's value;
    ''' vPrimaTOTAL is one such field, since no routine here fills it. vSumaasegurada starts as 0
    ''' rather than empty. vVariasPaginas is not touched here, so it keeps what the caller set just
    ''' before.
    ''' </summary>
    Public Sub InicializaVariables()
        vPoliza = ""
        vCliente = ""
        vRamo = ""
        vMoneda = ""
        vTieneEmision = ""
        vLIQ = ""
        vPrima = "" : vPrimaTOTAL = "" : vSumaasegurada = "0" : vInteres = ""
        vFecIni = "" : vFecFin = ""
        posini = 1 : posfin = 1 : vFecFinXX = "" : vCaracter = ""
        VObs = ""

        VFinanciado = "N"
        Vinicial = "0"
        Vncupon = "0"
        Vimporteprimeraletra = "0"
        Vfechavencimientoprimeraletra = "01/01/1900"

    End Sub

    ''' <summary>
    ''' Reads the Interseguro layout. The first line of page one is taken as the policy number, and
    ''' the client, dates and plate data are read with that number as the anchor for fDevuelveLinea.
    ''' </summary>
    Public Sub INTERSEGURO_SOAT_RENOVACION(vFilename As String, vTipodoc As String, xCia As String)
        ' The reader is opened outside the Try, so an unreadable or missing file throws to the
        ' caller.
        Dim reader As iTextSharp.text.pdf.PdfReader = New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim NumeroPginas As Integer = reader.NumberOfPages ' determinamos el nmero de pginas del pdf
        Dim vtexto As String
        Dim vNROPOLIZA As String
        Dim vEncontrado As Boolean = False
        Dim vBuscar As String = "" : Dim vObservaciones As String = ""
        Dim vRetornoInsert, vNumeroInt As Integer
        vNumeroInt = 0
        Dim vExtension As String = Path.GetExtension(vFilename)
        Dim vNomArchAbr As String = Path.GetFileNameWithoutExtension(vFilename).ToUpper
        vExtension = vExtension.Replace(".", "").ToUpper
        ' This is SI when there is more than one page. It is set before InicializaVariables runs,
        ' and that routine leaves it alone.
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")


        Dim D As New Dictionary(Of String, String)
        D = reader.Info
        Try
            'Limpiamos variables
            Call InicializaVariables()
            vRamo = constvRamo
            ' The loop runs over every page, but its body acts only on page 1 and then exits, so
            ' later pages are never read. If the page count were zero, no LlenaMatriz call would
            ' be made.
            For PNumPag As Integer = 1 To NumeroPginas  ' recorremos todas las pginas
                Dim strategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy
                ' A new strategy is created for each page because SimpleTextExtractionStrategy
                ' accumulates all the text it is fed.
                strategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                vtexto = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(reader, PNumPag, strategy) ' capturamos todas las lneas d ela pagina
                If PNumPag = 1 Then
                    ' This keeps the text before the first line feed minus one more character. For
                    ' example, "ABC123X" followed by a line feed gives IndexOf 7, so Left 6
                    ' returns ABC123. With no line feed, or one at position 0, the length is
                    ' negative, so Left throws and the Catch closes the reader and rethrows.
                    vPoliza = Left(vtexto, vtexto.IndexOf(vbLf) - 1)
                    vCliente = fDevuelveLinea(vtexto, vPoliza, 0, 9)
                    vFecIni = fDevuelveLinea(vtexto, vPoliza, 0, 1)
                    vFecFin = fDevuelveLinea(vtexto, vPoliza, 0, 2)

                    ' Any S/ on the page, including the S/. form, gives SOL. A page with no S/ at
                    ' all is treated as DOL.
                    vMoneda = IIf(vtexto.IndexOf("S/") > -1, "SOL", "DOL")

                    vPrima = KUTICHIY(0, posfin, vtexto, "S/ ", Chr(10))
                    vLIQ = SOAT_NombreArchivoSPLIT(vNomArchAbr)
                    ' This overwrites the value from the previous line. The value kept is SOAT-
                    ' followed by the policy, so policy ABC123 gives SOAT-ABC123, and that same
                    ' string is passed to LlenaMatriz_IA twice.
                    vLIQ = "SOAT-" & vPoliza
                    ' VObs joins its parts with //, for example PLACA:ABC123//A//B, where each
                    ' part is a different offset from the policy anchor.
                    VObs = "PLACA:" & fDevuelveLinea(vtexto, vPoliza, 0, 5)
                    VObs = VObs & "//" & fDevuelveLinea(vtexto, vPoliza, 0, 6)
                    VObs = VObs & "//" & fDevuelveLinea(vtexto, vPoliza, 0, 7)
                    ' IsDate follows the current culture, so a date that parses on one machine may
                    ' fall back to 01/01/1900 on another.
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    ' vPrimaTOTAL is still empty from InicializaVariables at this point, and the
                    ' last two arguments are fixed 0 strings.
                    Call LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra, vSumaasegurada, VObs, "0", "0")
                    Call LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExtension, vRamo, xCia)
                    Exit For
                End If
            Next
            reader.Close()
        Catch ex As Exception
            ' The reader is closed on both paths. Throw with no argument keeps the original stack
            ' trace for the caller.
            reader.Close()
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Reads the MAPFRE layout, where each field is found by a label on page one, such as Nº
    ''' Póliza, Placa, Desde Desde and Hasta Hasta, rather than by the policy number.
    ''' </summary>
    Public Sub MAPFRE_SOAT_RENOVACION(vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As iTextSharp.text.pdf.PdfReader = New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim NumeroPginas As Integer = reader.NumberOfPages ' determinamos el nmero de pginas del pdf
        Dim vtexto As String
        Dim vNROPOLIZA As String
        Dim vEncontrado As Boolean = False
        Dim vBuscar As String = "" : Dim vObservaciones As String = "" : Dim vRaizPoliza As String = ""
        Dim vRetornoInsert, vNumeroInt As Integer
        vNumeroInt = 0
        Dim vExtension As String = Path.GetExtension(vFilename)
        Dim vNomArchAbr As String = Path.GetFileNameWithoutExtension(vFilename).ToUpper
        vExtension = vExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")


        Dim D As New Dictionary(Of String, String)
        D = reader.Info
        Try
            'Limpiamos variables
            Call InicializaVariables()
            vRamo = constvRamo
            For PNumPag As Integer = 1 To NumeroPginas  ' recorremos todas las pginas
                Dim strategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy
                strategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                vtexto = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(reader, PNumPag, strategy) ' capturamos todas las lneas d ela pagina
                If PNumPag = 1 Then
                    ' Only the first 13 characters are kept. Left returns the whole string when it
                    ' is shorter, so a short value passes through unchanged.
                    vRaizPoliza = fDevuelveLinea(vtexto, "Nº Póliza ", 0, 1) : vPoliza = Left(vRaizPoliza, 13)

                    vCliente = fDevuelveLinea(vtexto, "Placa", 0, 2)
                    ' Keeping ten characters leaves room for a dd/mm/yyyy date and drops anything
                    ' after it. IsDate further down still decides whether the result is used.
                    vFecIni = fDevuelveLinea(vtexto, "Desde Desde", 0, 1) : vFecIni = Left(vFecIni, 10)
                    vFecFin = fDevuelveLinea(vtexto, "Hasta Hasta", 0, 1) : vFecFin = Left(vFecFin, 10)

                    vMoneda = IIf(vtexto.IndexOf("S/") > -1, "SOL", "DOL")

                    vPrima = KUTICHIY(0, posfin, vtexto, "S/ ", Chr(10))
                    vLIQ = SOAT_NombreArchivoSPLIT(vNomArchAbr)
                    vLIQ = "SOAT-" & vPoliza
                    VObs = "PLACA:" & fDevuelveLinea(vtexto, "Placa", 0, 1)
                    ' The label includes the trailing slash, so it must match the extracted text
                    ' exactly, slash and spacing included.
                    VObs = VObs & "//Categoría:" & fDevuelveLinea(vtexto, "Categoría /", 0, 1)

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    Call LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra, vSumaasegurada, VObs, "0", "0")
                    Call LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExtension, vRamo, xCia)
                    Exit For
                End If
            Next
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Reads the Pacifico layout. Every field on page one is found from one fixed anchor, and the
    ''' fifth offset from it holds both the plate and the client name.
    ''' </summary>
    Public Sub PACIFICO_SOAT_RENOVACION(vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As iTextSharp.text.pdf.PdfReader = New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim NumeroPginas As Integer = reader.NumberOfPages ' determinamos el nmero de pginas del pdf
        Dim vtexto As String
        Dim vNROPOLIZA As String
        Dim vEncontrado As Boolean = False
        Dim vBuscar As String = "" : Dim vObservaciones As String = ""
        Dim vRetornoInsert, vNumeroInt As Integer
        vNumeroInt = 0
        Dim vExtension As String = Path.GetExtension(vFilename)
        Dim vNomArchAbr As String = Path.GetFileNameWithoutExtension(vFilename).ToUpper
        vExtension = vExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")
        Dim vRazon As String = ""

        Dim D As New Dictionary(Of String, String)
        D = reader.Info
        Try
            'Limpiamos variables
            Call InicializaVariables()
            vRamo = constvRamo
            For PNumPag As Integer = 1 To NumeroPginas  ' recorremos todas las pginas
                Dim strategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy
                strategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                vtexto = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(reader, PNumPag, strategy) ' capturamos todas las lneas d ela pagina
                If PNumPag = 1 Then
                    ' The anchor contains a zero-width space (U+200B) between the two groups. It
                    ' matches only text extracted with that invisible character in place, which is
                    ' why ChrW builds it.
                    vBuscar = "415" & ChrW(&H200B) & " 1515"
                    vPoliza = fDevuelveLinea(vtexto, vBuscar, 0, 1)
                    vFecIni = fDevuelveLinea(vtexto, vBuscar, 0, 3)
                    vFecFin = Left(fDevuelveLinea(vtexto, vBuscar, 0, 4), 10)
                    ' Right drops the first seven characters: ABC123 RAZON (12 characters) leaves
                    ' RAZON. A line shorter than seven characters makes the length negative, and
                    ' Right throws.
                    vRazon = fDevuelveLinea(vtexto, vBuscar, 0, 5) : vCliente = Right(vRazon, vRazon.Length - 7) & " " & fDevuelveLinea(vtexto, vBuscar, 0, 6)

                    vMoneda = IIf(vtexto.IndexOf("S/") > -1, "SOL", "DOL")

                    vPrima = KUTICHIY(0, posfin, vtexto, "S/ ", Chr(10))
                    vLIQ = SOAT_NombreArchivoSPLIT(vNomArchAbr)
                    vLIQ = "SOAT-" & vPoliza
                    ' The plate is the first six characters of the same line whose tail became the
                    ' client, so ABC123 RAZON gives PLACA:ABC123.
                    VObs = "PLACA:" & Left(fDevuelveLinea(vtexto, vBuscar, 0, 5), 6)
                    ' This passes the shared field posini, so it depends on InicializaVariables
                    ' and the preceding helper calls having run in this order.
                    VObs = VObs & "//" & fDevuelvePalabraATRAS(vtexto, posini, "S/", Chr(10)).ToUpper
                    ' vBuscar no longer holds the anchor after this line, so any fDevuelveLinea
                    ' call that needs the anchor must come before it.
                    vBuscar = fDevuelvePalabraATRAS(vtexto, posini + 3, "/", Chr(10)).ToUpper
                    ' This drops the last three characters. A value shorter than three makes Left
                    ' throw, and the file is skipped with the error passed on.
                    VObs = VObs & "//" & Left(vBuscar, vBuscar.Length - 3)
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    Call LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra, vSumaasegurada, VObs, "0", "0")
                    Call LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExtension, vRamo, xCia)
                    Exit For
                End If
            Next
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Reads the Positiva layout. Unlike the others, it takes the premium from the value after
    ''' Importe de and strips S/. from it, so posfin is not involved and SOAT_NombreArchivoSPLIT is
    ''' never called.
    ''' </summary>
    Public Sub POSITIVA_SOAT_RENOVACION(vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As iTextSharp.text.pdf.PdfReader = New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim NumeroPginas As Integer = reader.NumberOfPages ' determinamos el nmero de pginas del pdf
        Dim vtexto As String
        Dim vNROPOLIZA As String
        Dim vEncontrado As Boolean = False
        Dim vBuscar As String = "" : Dim vObservaciones As String = "" : Dim vRaizPoliza As String = ""
        Dim vRetornoInsert, vNumeroInt As Integer
        vNumeroInt = 0
        Dim vExtension As String = Path.GetExtension(vFilename)
        Dim vNomArchAbr As String = Path.GetFileNameWithoutExtension(vFilename).ToUpper
        vExtension = vExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")


        Dim D As New Dictionary(Of String, String)
        D = reader.Info
        Try
            'Limpiamos variables
            Call InicializaVariables()
            vRamo = constvRamo
            For PNumPag As Integer = 1 To NumeroPginas  ' recorremos todas las pginas
                Dim strategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy
                strategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                vtexto = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(reader, PNumPag, strategy) ' capturamos todas las lneas d ela pagina
                If PNumPag = 1 Then
                    vRaizPoliza = fDevuelveLinea(vtexto, "Nº Póliza", 0, 1)
                    ' This removes every " - 0" in the value, so 1234567 - 0 becomes 1234567.
                    vPoliza = vRaizPoliza.Replace(" - 0", "")
                    vCliente = fDevuelveLinea(vtexto, "de serie", 0, 2)
                    vFecIni = fDevuelveLinea(vtexto, "Desde", 0, 1)
                    vFecFin = fDevuelveLinea(vtexto, "Hasta", 0, 1)

                    vMoneda = IIf(vtexto.IndexOf("S/") > -1, "SOL", "DOL")

                    vPrima = fDevuelveLinea(vtexto, "Importe de", 0, 1)
                    ' Only the exact S/. prefix followed by a space is removed. A premium written
                    ' with S/ and no dot keeps its prefix.
                    vPrima = vPrima.Replace("S/. ", "")
                    vLIQ = "SOAT-" & vPoliza
                    VObs = "PLACA:" & fDevuelveLinea(vtexto, "Placa", 0, 1)
                    VObs = VObs & "//Categoría:" & fDevuelveLinea(vtexto, "Categoría", 0, 1)
                    ' Categoría and Uso share the same anchor and differ only in the last
                    ' argument, 1 versus 3.
                    VObs = VObs & "//Uso:" & fDevuelveLinea(vtexto, "Categoría", 0, 3)
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    Call LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra, vSumaasegurada, VObs, "0", "0")
                    Call LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExtension, vRamo, xCia)
                    Exit For
                End If
            Next
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Reads the first Rimac layout. The policy comes from the value found after VIGENCIA DE LA,
    ''' the client from CARGA/TRANSPORTE, and the start date from the policial anchor.
    ''' </summary>
    Public Sub RIMAC_SOAT_RENOVACION(vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As iTextSharp.text.pdf.PdfReader = New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim NumeroPginas As Integer = reader.NumberOfPages ' determinamos el nmero de pginas del pdf
        Dim vtexto As String
        Dim vNROPOLIZA As String
        Dim vEncontrado As Boolean = False
        Dim vBuscar As String = "" : Dim vObservaciones As String = "" : Dim vRaizPoliza As String = ""
        Dim vRetornoInsert, vNumeroInt As Integer
        vNumeroInt = 0
        Dim vExtension As String = Path.GetExtension(vFilename)
        Dim vNomArchAbr As String = Path.GetFileNameWithoutExtension(vFilename).ToUpper
        vExtension = vExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")


        Dim D As New Dictionary(Of String, String)
        D = reader.Info
        Try
            'Limpiamos variables
            Call InicializaVariables()
            vRamo = constvRamo
            For PNumPag As Integer = 1 To NumeroPginas  ' recorremos todas las pginas
                Dim strategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy
                strategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                vtexto = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(reader, PNumPag, strategy) ' capturamos todas las lneas d ela pagina
                If PNumPag = 1 Then
                    vRaizPoliza = fDevuelveLinea(vtexto, "VIGENCIA DE LA ", 0, 1)
                    ' Converting to Double and back drops leading zeros, so 000123456789 becomes
                    ' 123456789. Twelve digits fit a Double exactly. Non-numeric text makes CDbl
                    ' throw InvalidCastException, which closes the reader and is rethrown.
                    vPoliza = CDbl(Left(vRaizPoliza, 12)).ToString
                    vCliente = fDevuelveLinea(vtexto, "CARGA/TRANSPORTE", 0, 1) '(DESCRIP. COMPLEMENTARIA)
                    vFecIni = fDevuelveLinea(vtexto, "policial", 0, 1)
                    vFecFin = fDevuelveLinea(vtexto, "Hasta", 0, 1)
                    vMoneda = IIf(vtexto.IndexOf("S/") > -1, "SOL", "DOL")

                    ' This layout writes the currency as S/. with a dot, so the marker differs
                    ' from the S/ plus space used by the other readers.
                    vPrima = KUTICHIY(0, posfin, vtexto, "S/. ", Chr(10))
                    vLIQ = SOAT_NombreArchivoSPLIT(vNomArchAbr)
                    vLIQ = "SOAT-" & vPoliza
                    VObs = "PLACA:" & fDevuelveLinea(vtexto, "Placa", 0, 1)
                    VObs = VObs & "//Categoría:" & fDevuelveLinea(vtexto, "Categoría", 0, 1)
                    VObs = VObs & "//Uso:" & fDevuelveLinea(vtexto, "Categoría", 0, 3)
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    Call LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra, vSumaasegurada, VObs, "0", "0")
                    Call LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExtension, vRamo, xCia)
                    Exit For
                End If
            Next
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Second Rimac layout. The policy is handled as in RIMAC_SOAT_RENOVACION, but the client comes
    ''' from the Placa anchor, the dates from Desde and Hasta, and the plate is searched for rather
    ''' than read at a fixed offset.
    ''' </summary>
    Public Sub RIMAC_SOAT_RENOVACION_JasperReportsLibrary(vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As iTextSharp.text.pdf.PdfReader = New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim NumeroPginas As Integer = reader.NumberOfPages ' determinamos el nmero de pginas del pdf
        Dim vtexto As String
        Dim vNROPOLIZA As String
        Dim vEncontrado As Boolean = False
        Dim vBuscar As String = "" : Dim vObservaciones As String = "" : Dim vRaizPoliza As String = ""
        Dim vRetornoInsert, vNumeroInt As Integer
        vNumeroInt = 0
        Dim vExtension As String = Path.GetExtension(vFilename)
        Dim vNomArchAbr As String = Path.GetFileNameWithoutExtension(vFilename).ToUpper
        vExtension = vExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")


        Dim D As New Dictionary(Of String, String)
        D = reader.Info
        Try
            'Limpiamos variables
            Call InicializaVariables()
            vRamo = constvRamo
            For PNumPag As Integer = 1 To NumeroPginas  ' recorremos todas las pginas
                Dim strategy As iTextSharp.text.pdf.parser.ITextExtractionStrategy
                strategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                vtexto = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(reader, PNumPag, strategy) ' capturamos todas las lneas d ela pagina
                If PNumPag = 1 Then
                    vRaizPoliza = fDevuelveLinea(vtexto, "VIGENCIA DE LA ", 0, 1)
                    vPoliza = CDbl(Left(vRaizPoliza, 12)).ToString
                    vCliente = fDevuelveLinea(vtexto, "Placa", 0, 1)
                    vFecIni = fDevuelveLinea(vtexto, "Desde", 0, 1)
                    vFecFin = fDevuelveLinea(vtexto, "Hasta", 0, 1)

                    vMoneda = IIf(vtexto.IndexOf("S/") > -1, "SOL", "DOL")

                    vPrima = KUTICHIY(0, posfin, vtexto, "S/. ", Chr(10))
                    vLIQ = SOAT_NombreArchivoSPLIT(vNomArchAbr)
                    vLIQ = "SOAT-" & vPoliza
                    ' This tries offsets 1 to 5 from Placa and stops at the first value that is
                    ' six characters long and ends in three digits, such as ABC123. If none
                    ' matches, the offset-5 value is kept. The Exit For here leaves only this
                    ' inner loop, not the page loop.
                    For j As Integer = 1 To 5
                        vObservaciones = fDevuelveLinea(vtexto, "Placa", 0, j)
                        If vObservaciones.Length = 6 Then If IsNumeric(Right(vObservaciones, 3)) Then Exit For
                    Next
                    VObs = "PLACA:" & vObservaciones
                    VObs = VObs & "//Categoría:" & fDevuelveLinea(vtexto, "Categoría", 0, 1)
                    VObs = VObs & "//Uso:" & fDevuelveLinea(vtexto, "Categoría", 0, 3)
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    Call LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra, vSumaasegurada, VObs, "0", "0")
                    Call LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExtension, vRamo, xCia)
                    Exit For
                End If
            Next
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try

    End Sub

End Module
