' Reads Vida Ley premium documents from PDF files with iTextSharp and turns each recognised page
' into a record, with one routine per document layout. Each routine opens a PdfReader, extracts
' plain text from the pages and checks for a marker phrase that identifies its layout. It then
' cuts out the policy number, liquidation number, client, validity dates, premium and currency by
' finding fixed labels and line breaks. These values are kept in module-level fields of RH_VIDALEY
' that all routines share, so InicializaVariables must run before a new record is filled. Results
' go to LlenaMatriz_SP and then LlenaMatriz_IA, and any failure closes the reader and rethrows to
' the caller.
Imports System
Imports System.IO
Imports system.Text
Imports System.Data.SqlClient
Imports iTextSharp
Imports iTextSharp.text.pdf
Imports iTextSharp.text.pdf.parser
Imports CapaNegocio
Imports System.Text.RegularExpressions
Partial Module RH_VIDALEY
    'Code Snippets RRHH's

    '------------------------------------------------
    Sub PACIFICO_VIDALEY_INCLUSION_NINGUNO(vFilename As String, vTipodoc As String, xCia As String)
        '---------------------------------------------
        Dim _Reader As New PdfReader(vFilename)
        ' Handles liquidation documents that can follow four text layouts. Unlike most routines
        ' here, it keeps scanning every page and writes one record for each page that has the
        ' liquidation heading. The reader is created before the Try, so a file that cannot be
        ' opened throws without reaching either Close call.
        Dim _Pagina As Integer = _Reader.NumberOfPages
        Dim _Texto As String
        Dim i As Integer
        Dim x As String = ""
        Dim vMatriz() As String
        Dim vtipoarch As String = IO.Path.GetExtension(vFilename)
        ' The extension is stored in upper case without the dot, e.g. "C:\docs\liq.pdf" gives
        ' "PDF", and is passed to LlenaMatriz_IA as the file type.
        vtipoarch = vtipoarch.Replace(".", "").ToUpper

        ' vVariasPaginas is a module-level flag set to "SI" when the file has more than one page
        ' and to "NO" otherwise.
        vVariasPaginas = IIf(_Reader.NumberOfPages > 1, "SI", "NO")
        '**** POSICIONA EL CONTENIDO DE LA INFORMACION
        Dim vInfo As New Dictionary(Of String, String)
        '----------------------------------------------------
        vInfo = _Reader.Info
        '---
        Try

            '---------------------------------------------
            'LEE LINEA x LINEA(PAGINA X PAGINA)
            For i = 1 To _Pagina
                '---
                Dim estrategia As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                ' A new SimpleTextExtractionStrategy is built for each page because the strategy
                ' collects text as it is fed; reusing one would carry earlier pages' text into
                ' later ones.
                _Texto = PdfTextExtractor.GetTextFromPage(_Reader, i, estrategia)
                '--------------------------------
                'INICIALIZA VARIABLES
                InicializaVariables()
                ' Fields are reset inside the loop, so values from an earlier matching page cannot
                ' leak into the next page's record. vRamo is set after the reset so that it
                ' survives.
                vRamo = "VIDA LEY"
                ' The heading is accepted with either two spaces or one between its words.
                If _Texto.IndexOf("LIQUIDACION  DE  PRIMA") > -1 Or _Texto.IndexOf("LIQUIDACION DE PRIMA") > -1 Then
                    '---------------------------------------------

                    '**** LIQUIDACION 

                    posini = _Texto.IndexOf("Nº") + 3
                    ' posini is the index of "Nº" plus 3, which skips the two-character label and
                    ' one more character; the liquidation number runs from there to the end of
                    ' that line. If "Nº" is missing, posini becomes 2. If there is no later line
                    ' feed, posfin is -1 and Substring throws.
                    posfin = _Texto.IndexOf(vbLf, posini)
                    vLIQ = _Texto.Substring(posini, posfin - posini).Trim

                    'MONEDA
                    vMoneda = IIf(_Texto.IndexOf("SOLES") > -1, "SOL", "DOL")


                    '**** POLIZA 

                    If _Texto.IndexOf("Vigencia  : al") > -1 Then
                        'VIGENCIA
                        posini = General.PosicionCadena(posini:=0, text:=_Texto, cadena:="Vigencia  : al")
                        ' In layout one, the start date is the 10 characters right after "Vigencia
                        ' : al" as found by PosicionCadena. For the end date, the code jumps 12
                        ' characters on, finds the next slash and steps back 2, so a "dd/mm/yyyy"
                        ' value is read from its day.
                        vFecIni = _Texto.Substring(posini, 10).Trim
                        posini = posini + 12
                        posini = _Texto.IndexOf("/", posini) - 2
                        vFecFin = _Texto.Substring(posini, 10).Trim

                        'POLIZA 
                        posini = _Texto.IndexOf("POLIZA :") + 5
                        ' The first IndexOf plus 5 only moves past the first "POLIZA :", so this
                        ' search finds the second one. The number starts one character after the
                        ' position fPaseEnter gives for count 2 and ends at the next space.
                        posini = _Texto.IndexOf("POLIZA :", posini)
                        posini = fPaseEnter(_Texto, posini, 2) + 1
                        posfin = _Texto.IndexOf(" ", posini)
                        vPoliza = _Texto.Substring(posini, posfin - posini).Trim


                        ' The client name is whatever follows ": Asegurado " up to the line feed.
                        posini = PosicionCadena(posini:=0, text:=_Texto, cadena:=": Asegurado ")
                        posfin = _Texto.IndexOf(vbLf, posini)
                        vCliente = _Texto.Substring(posini, posfin - posini).Trim


                        'PRIMA
                        posini = _Texto.IndexOf("Fecha Emision")
                        ' The premium is the whole line at the position fPaseEnter returns for
                        ' count 3 from "Fecha Emision".
                        posini = fPaseEnter(_Texto, posini, 3)
                        posfin = _Texto.IndexOf(vbLf, posini)
                        vPrima = _Texto.Substring(posini, posfin - posini).Trim
                    ElseIf _Texto.IndexOf("Vigencia:") > -1 Then
                        '**** POLIZA

                        x = fDevuelveLinea(_Texto, "LIQUIDACION DE PRIMA", 0, 1)


                        Dim vPos As Integer = 0
                        ' In layout two, both dates come from the line that fDevuelveLinea returns
                        ' one step after "LIQUIDACION DE PRIMA". The start date is cut with
                        ' KUTICHIY between "Vigencia:" and a space, and the end date is everything
                        ' after "al ".
                        vFecIni = General.KUTICHIY(vPos, posfin, x, "Vigencia:", " ")


                        posini = x.IndexOf("al ") + 3
                        vFecFin = x.Substring(posini, x.Length - posini).Trim


                        ' Splitting on "/" and swapping the first two parts gives day/month/year,
                        ' e.g. "03/15/2024" becomes "15/03/2024". A value with fewer than two
                        ' slashes has fewer than three parts, so the index access throws.
                        vMatriz = System.Text.RegularExpressions.Regex.Split(vFecIni, "/")

                        'ARMAMOS LA FECHA CON EL FORMATO DE DMA
                        vFecIni = vMatriz(1) & "/" & vMatriz(0) & "/" & vMatriz(2)


                        vMatriz = System.Text.RegularExpressions.Regex.Split(vFecFin, "/")

                        'ARMAMOS LA FECHA CON EL FORMATO DE DMA
                        vFecFin = vMatriz(1) & "/" & vMatriz(0) & "/" & vMatriz(2)

                        ' Each KUTICHIY lookup in this branch gets vPos freshly set to 0 rather
                        ' than whatever an earlier call left in it.
                        vPos = 0
                        vPoliza = General.KUTICHIY(vPos, posfin, _Texto, "POLIZA N°: ", vbLf)

                        vPos = 0
                        vCliente = General.KUTICHIY(vPos, posfin, _Texto, "Asegurado ", vbLf)

                        ' Adding 5 moves just past the first ": Fecha Emision", so the second
                        ' IndexOf finds the next one. The premium is the first space-delimited
                        ' token on the line after that.
                        posini = _Texto.IndexOf(": Fecha Emision") + 5
                        posini = _Texto.IndexOf(": Fecha Emision", posini) + 5
                        posini = _Texto.IndexOf(vbLf, posini) + 1
                        x = _Texto.Substring(posini, _Texto.Length - posini).Trim
                        ' If the remaining text has no space, IndexOf returns -1 and Substring(0,
                        ' -1) throws, which sends control to the Catch.
                        vPrima = x.Substring(0, x.IndexOf(" ")).Trim
                        '---------------------------------------------

                    ElseIf _Texto.IndexOf("Vigencia  :") > -1 Then
                        '---------------------------------------------
                        '**** POLIZA

                        x = fDevuelveLinea(_Texto, "DOCUMENTO DE AJUSTE DE PRIMAS", 0, 1)

                        ' In layout three, the line after "DOCUMENTO DE AJUSTE DE PRIMAS" holds
                        ' both dates. The end date is its first 10 characters and the start date
                        ' is the 10 characters from offset 14, so four characters separate the
                        ' two.
                        vFecIni = x.Substring(14, 10)
                        vFecFin = Strings.Left(x, 10)

                        ' The policy is the first space-delimited token of the line five steps
                        ' after the same heading.
                        x = fDevuelveLinea(_Texto, "DOCUMENTO DE AJUSTE DE PRIMAS", 0, 5)
                        vPoliza = x.Substring(0, x.IndexOf(" "))


                        Dim vPos As Integer = 0
                        vCliente = General.KUTICHIY(vPos, posfin, _Texto, "Asegurado ", vbLf)


                        '**** PRIMA
                        posini = _Texto.IndexOf("Fecha Emision") + 5
                        ' fDevuelveLinea gets the index of "Fecha Emision" plus 5 as its third
                        ' argument, instead of the 0 used elsewhere. The premium is the first
                        ' token of the line two steps on.
                        x = fDevuelveLinea(_Texto, "Fecha Emision", posini, 2)
                        vPrima = x.Substring(0, x.IndexOf(" ")).Trim

                        '---------------------------------------------

                    ElseIf _Texto.IndexOf("Vigencia : ") > -1 Then
                        '---------------------------------------------
                        '**** POLIZA

                        Dim vPos As Integer = 0

                        ' In layout four, the text after "Vigencia : " up to the line end holds
                        ' both dates, taken as its first and last 10 characters. For example,
                        ' "01/02/2024 - 01/02/2025" gives a start of "01/02/2024" and an end of
                        ' "01/02/2025".
                        x = General.KUTICHIY(vPos, posfin, _Texto, "Vigencia : ", vbLf)

                        vFecIni = x.Substring(0, 10)
                        vFecFin = Strings.Right(x, 10)


                        vPos = 0
                        vPoliza = General.KUTICHIY(vPos, posfin, _Texto, "POLIZA N° ", vbLf)

                        vPos = 0
                        vCliente = General.KUTICHIY(vPos, posfin, _Texto, "Contratante : ", vbLf)

                        '**** PRIMA
                        vPos = 0
                        ' Here the premium is the text after "PRIMA COMERCIAL : " up to the line
                        ' end, without cutting at a space.
                        vPrima = General.KUTICHIY(vPos, posfin, _Texto, "PRIMA COMERCIAL : ", vbLf)
                    End If
                    'VALIDANDO FECHA
                    vFecIni = General.ValidandoFECHA(vFecIni)
                    ' Both dates go through General.ValidandoFECHA whichever layout produced them.
                    ' A page with the heading but none of the four Vigencia labels still reaches
                    ' this point and the writes below, with the other fields as
                    ' InicializaVariables left them. The record uses "LIQ" as its
                    ' additional-information type and fixed literal defaults for the trailing
                    ' LlenaMatriz_SP arguments.
                    vFecFin = General.ValidandoFECHA(vFecFin)

                    'ENVIAR A LA RUTINA
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")

                    'GRABA INFORMACION ADICIONAL
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vtipoarch, vRamo, xCia)
                    ''---------------------------------------------
                End If
            Next i
            ' Close appears both here and in the Catch and there is no Finally, so any new way of
            ' leaving the Try must also close the reader.
            _Reader.Close()
        Catch ex As Exception
            _Reader.Close()
            ' A bare Throw rethrows the original exception, with its stack trace, after the reader
            ' has been released.
            Throw
        End Try
        '---
    End Sub

    ''' <summary>
    ''' Reads an endorsement document from page 1 only and writes just the LlenaMatriz_IA entry,
    ''' with vTipodoc rather than "LIQ" as its type; no LlenaMatriz_SP record is written.
    ''' </summary>
    Sub PACIFICO_VIDALEY_ENDOSO(vFilename As String, vTipodoc As String, xCia As String)
        '---------------------------------------------
        Dim _Reader As New PdfReader(vFilename)
        Dim _Pagina As Integer = _Reader.NumberOfPages
        Dim _Texto As String
        Dim i As Integer
        Dim vtipoarch As String = IO.Path.GetExtension(vFilename)
        vtipoarch = vtipoarch.Replace(".", "").ToUpper
        vVariasPaginas = IIf(_Reader.NumberOfPages > 1, "SI", "NO")
        '**** POSICIONA EL CONTENIDO DE LA INFORMACION
        Dim vInfo As New Dictionary(Of String, String)
        '----------------------------------------------------
        vInfo = _Reader.Info
        '---
        Try
            '---------------------------------------------
            'LEE LINEA x LINEA(PAGINA X PAGINA)
            For i = 1 To _Pagina
                ' Only page 1 is examined, because the loop exits before extracting page 2.
                If i > 1 Then Exit For
                '---
                Dim estrategia As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                _Texto = PdfTextExtractor.GetTextFromPage(_Reader, i, estrategia)
                '--------------------------------
                'INICIALIZA VARIABLES
                InicializaVariables()
                vRamo = "VIDA LEY"

                ' "COBERTURAS BASICAS" marks the endorsement layout, and a page without it
                ' produces nothing.
                If _Texto.IndexOf("COBERTURAS BASICAS") > -1 Then

                    'POLIZA
                    posini = _Texto.IndexOf("CORREDOR")
                    ' The policy is the line at the position fPaseEnter returns for count 2 from
                    ' "CORREDOR". When that line holds only a colon, the policy is taken from the
                    ' line fDevuelveLinea returns seven steps after "CORREDOR".
                    posini = fPaseEnter(_Texto, posini, 2)
                    posfin = _Texto.IndexOf(vbLf, posini)
                    vPoliza = _Texto.Substring(posini, posfin - posini).Trim
                    If vPoliza.Trim() = ":" Then vPoliza = fDevuelveLinea(_Texto, "CORREDOR", 0, 7)

                    '**** LIQUIDACION 
                    posini = General.PosicionCadena(posini:=0, text:=_Texto, cadena:="ENDOSO")
                    ' The endorsement number is the rest of the line after "ENDOSO" as found by
                    ' PosicionCadena, and it is stored in vLIQ.
                    posfin = _Texto.IndexOf(vbLf, posini)
                    vLIQ = _Texto.Substring(posini, posfin - posini).Trim
                    'GRABA INFORMACION ADICIONAL
                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vtipoarch, vRamo, xCia)
                    '---------------------------------------------
                End If
            Next i
            _Reader.Close()
        Catch ex As Exception
            _Reader.Close()
            Throw
        End Try
        '---
    End Sub

    ''' <summary>
    ''' Reads a "PROFORMA DE COBERTURA" renewal and stops at the first page that has it, so a file
    ''' yields at most one record. It handles three layouts: "NÚMERO DE PROFORMA" with "Póliza Nro.
    ''' : ", "NÚMERO DE PROFORMA" with "Póliza N°: ", and an unaccented layout. InicializaVariables
    ''' runs once before the loop, which is enough because the loop ends after the first record.
    ''' </summary>
    Sub POSITIVA__VIDALEY_RENOVACION(vFilename As String, vTipodoc As String, xCia As String)
        '------------INICIO
        '-------
        Dim _Reader As New PdfReader(vFilename)
        Dim _Pagina As Integer = _Reader.NumberOfPages
        Dim _Texto As String
        Dim i As Integer
        Dim vtipoarch As String = IO.Path.GetExtension(vFilename)
        vtipoarch = vtipoarch.Replace(".", "").ToUpper
        vVariasPaginas = IIf(_Reader.NumberOfPages > 1, "SI", "NO")
        '**** POSICIONA EL CONTENIDO DE LA INFORMACION
        Dim vInfo As New Dictionary(Of String, String)
        '----------------------------------------------------
        vInfo = _Reader.Info
        '---
        Try
            '---------------------------------------------
            'INICIALIZA VARIABLES
            InicializaVariables()
            'LEE LINEA x LINEA(PAGINA X PAGINA)
            For i = 1 To _Pagina
                '---
                Dim estrategia As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                _Texto = PdfTextExtractor.GetTextFromPage(_Reader, i, estrategia)
                '--------------------------------

                If _Texto.IndexOf("PROFORMA DE COBERTURA") > -1 Then
                    vRamo = "VIDA LEY"
                    If _Texto.IndexOf("NÚMERO DE PROFORMA") > -1 Then
                        '     "Proforma(Incl) - Positiva Vida Ley  - Formato02"
                        '----------------------------------------------------------

                        vPrima = fDevuelveLinea(_Texto, "Importes", 0, 1)
                        ' The line after "Importes" has "S/ " and "Vida Ley" removed. If what
                        ' remains is numeric, it is divided by 1.18 and rounded to two decimals,
                        ' e.g. "236" becomes "200"; otherwise it is kept as text.
                        vPrima = vPrima.Replace("S/ ", "")
                        vPrima = vPrima.Replace("Vida Ley", "")
                        If IsNumeric(vPrima) Then vPrima = Math.Round(vPrima / 1.18, 2).ToString

                        'LIQUIDACION
                        Dim vPos As Integer = 0
                        ' The liquidation number is the proforma number, cut between its label and
                        ' the next space.
                        vLIQ = General.KUTICHIY(vPos, posfin, _Texto, "NÚMERO DE PROFORMA : ", " ")
                        '---
                        'POLIZA
                        If _Texto.IndexOf("Póliza Nro. : ") > -1 Then
                            vPos = 0
                            vPoliza = General.KUTICHIY(vPos, posfin, _Texto, "Póliza Nro. : ", " ")


                            'VIGENCIA
                            vPos = 0
                            vFecIni = General.KUTICHIY(vPos, posfin, _Texto, "Vigencia Desde : ", " ")

                            ' The "Hasta :" lookup is given the posfin from the start-date lookup
                            ' as its starting position, instead of 0.
                            posini = posfin

                            vFecFin = General.KUTICHIY(posini, posfin, _Texto, "Hasta :", vbLf)

                            ' The client comes from the "Contratante : " line when that exact
                            ' label exists; otherwise it is taken from three steps after
                            ' "Contratante".
                            If _Texto.IndexOf("Contratante : ") > -1 Then
                                'CLIENTE
                                vPos = 0
                                vCliente = General.KUTICHIY(vPos, posfin, _Texto, "Contratante : ", vbLf)
                            Else
                                vCliente = fDevuelveLinea(_Texto, "Contratante", 0, 3)
                            End If
                        Else


                            'POLIZA
                            vPos = 0
                            vPoliza = General.KUTICHIY(vPos, posfin, _Texto, "Póliza N°: ", vbLf)


                            'VIGENCIA
                            vFecIni = fDevuelveLinea(_Texto, "Certificado:", 0, 1)
                            ' The start date is tried in three places: one line after
                            ' "Certificado:", nine after "Dirección", then three after
                            ' "Certificado:". The last try is kept even if it is not a date, and
                            ' the default below then replaces it.
                            If Not IsDate(vFecIni) Then
                                vFecIni = fDevuelveLinea(_Texto, "Dirección", 0, 9)
                                If Not IsDate(vFecIni) Then
                                    vFecIni = fDevuelveLinea(_Texto, "Certificado:", 0, 3)
                                End If
                            End If
                            ' The end date is the line after ": VIDA LEY" with any colons removed.
                            vFecFin = fDevuelveLinea(_Texto, ": VIDA LEY", 0, 1)
                            vFecFin = vFecFin.Replace(":", "").Trim
                            'CLIENTE
                            vCliente = fDevuelveLinea(_Texto, "Endosatario", 0, 1)
                            ' When the line after "Endosatario" is a bare colon, the client is
                            ' taken two steps after "VIDA LEY".
                            If vCliente.Trim() = ":" Then vCliente = fDevuelveLinea(_Texto, "VIDA LEY", 0, 2)
                            '----------------------------------------------------------
                        End If

                    Else

                        'PRIMA
                        posini = _Texto.IndexOf("Prima Total")
                        ' In the unaccented layout, the premium is the line at fPaseEnter count 2
                        ' from "Prima Total" with "S/" removed. Unlike the first layout, it is not
                        ' divided by 1.18.
                        posini = fPaseEnter(_Texto, posini, 2)
                        posfin = _Texto.IndexOf(vbLf, posini)
                        vPrima = _Texto.Substring(posini, posfin - posini).Trim
                        vPrima = vPrima.Replace("S/", "").Trim

                        'LIQUIDACION
                        Dim vPos As Integer = 0
                        ' This layout's labels are unaccented and spaced differently ("NUMERO DE
                        ' PROFORMA : ", "Poliza Nro. : ", "Vigencia Desde: "), so each string must
                        ' match the page exactly.
                        vLIQ = General.KUTICHIY(vPos, posfin, _Texto, "NUMERO DE PROFORMA : ", " ")
                        '---
                        'POLIZA
                        vPos = 0
                        vPoliza = General.KUTICHIY(vPos, posfin, _Texto, "Poliza Nro. : ", " ")


                        'VIGENCIA
                        vPos = 0
                        vFecIni = General.KUTICHIY(vPos, posfin, _Texto, "Vigencia Desde: ", " ")

                        posini = posfin

                        vFecFin = General.KUTICHIY(posini, posfin, _Texto, "Hasta :", vbLf)

                        'CLIENTE
                        vPos = 0
                        vCliente = General.KUTICHIY(vPos, posfin, _Texto, "Contratante : ", vbLf)

                    End If
                    ' The currency is "SOL" when "S/" appears anywhere on the page, and "DOL"
                    ' otherwise.
                    vMoneda = IIf(_Texto.IndexOf("S/") > -1, "SOL", "DOL")

                    'VALIDANDO FECHA
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    ' Any date that IsDate rejects, including an empty one, is replaced by
                    ' "01/01/1900" before the record is written.
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    'ENVIAR A LA RUTINA
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")

                    'GRABA INFORMACION ADICIONAL
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vtipoarch, vRamo, xCia)

                    ' Exit For makes the first matching page the only one recorded.
                    Exit For
                End If
            Next i
            _Reader.Close()
        Catch ex As Exception
            _Reader.Close()
            Throw
        End Try
        '---
    End Sub
    ''' <summary>
    ''' Reads a proforma renewal that uses "Operación:" and "Póliza N° : " labels. Like the other
    ''' proforma routines, it records the first page containing "PROFORMA DE COBERTURA" and stops.
    ''' </summary>
    Sub POSITIVA_VIDALEY_RENOVACION_NINGUNO(vFilename As String, vTipodoc As String, xCia As String)
        '------------INICIO
        '-------
        Dim _Reader As New PdfReader(vFilename)
        Dim _Pagina As Integer = _Reader.NumberOfPages
        Dim _Texto As String
        Dim i As Integer
        Dim vtipoarch As String = IO.Path.GetExtension(vFilename)
        vtipoarch = vtipoarch.Replace(".", "").ToUpper
        vVariasPaginas = IIf(_Reader.NumberOfPages > 1, "SI", "NO")
        '**** POSICIONA EL CONTENIDO DE LA INFORMACION
        Dim vInfo As New Dictionary(Of String, String)
        '----------------------------------------------------
        vInfo = _Reader.Info
        '---
        Try
            '---------------------------------------------
            'INICIALIZA VARIABLES
            InicializaVariables()
            'LEE LINEA x LINEA(PAGINA X PAGINA)
            For i = 1 To _Pagina
                '---
                Dim estrategia As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                _Texto = PdfTextExtractor.GetTextFromPage(_Reader, i, estrategia)
                '--------------------------------

                vRamo = "VIDA LEY"
                ' The liquidation number is the line that fDevuelveLinea returns one step after
                ' "Operación:".
                If _Texto.IndexOf("PROFORMA DE COBERTURA") > -1 Then
                    '----------------------------------------------------------
                    'LIQUIDACION
                    vLIQ = fDevuelveLinea(_Texto, "Operación:", 0, 1)


                    'POLIZA
                    Dim vPos As Integer = 0
                    ' The policy lookup ends at a slash rather than at a space or line break.
                    vPoliza = General.KUTICHIY(vPos, posfin, _Texto, "Póliza N° : ", "/")


                    'CLIENTE
                    vPos = 0
                    vCliente = General.KUTICHIY(vPos, posfin, _Texto, "Contratante : ", vbLf)


                    'VIGENCIA
                    vPos = 0
                    vFecIni = General.KUTICHIY(vPos, posfin, _Texto, "Vigencia Desde : ", " ")

                    vPos = 0
                    ' The "Hasta" label is matched with its exact run of spaces, so a layout with
                    ' different padding will not match.
                    vFecFin = General.KUTICHIY(vPos, posfin, _Texto, "Hasta         : ", vbLf)

                    vPos = 0
                    ' The premium is the text after " S/ " up to the line end.
                    vPrima = General.KUTICHIY(vPos, posfin, _Texto, " S/ ", vbLf)


                    'MONEDA
                    vMoneda = IIf(_Texto.IndexOf("S/") > -1, "SOL", "DOL")

                    'VALIDANDO FECHA
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    'ENVIAR A LA RUTINA
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")

                    'GRABA INFORMACION ADICIONAL
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vtipoarch, vRamo, xCia)
                    Exit For
                End If
            Next i
            _Reader.Close()
        Catch ex As Exception
            _Reader.Close()
            Throw
        End Try
        '---
    End Sub
    'POSITIVA_VIDALEY_RENOVACION_JasperReportsT01
    Sub POSITIVA_VIDALEY_RENOVACION_JasperReportsT01(vFilename As String, vTipodoc As String, xCia As String)
        '------------INICIO

        '-------
        Dim _Reader As New PdfReader(vFilename)
        ' Reads an electronic-invoice layout, marked by "Factura Electrónica", and records the
        ' first page that has that phrase.
        Dim _Pagina As Integer = _Reader.NumberOfPages
        Dim _Texto As String
        Dim i As Integer
        Dim vtipoarch As String = IO.Path.GetExtension(vFilename)
        vtipoarch = vtipoarch.Replace(".", "").ToUpper
        vVariasPaginas = IIf(_Reader.NumberOfPages > 1, "SI", "NO")
        '**** POSICIONA EL CONTENIDO DE LA INFORMACION
        Dim vInfo As New Dictionary(Of String, String)
        '----------------------------------------------------
        vInfo = _Reader.Info
        '---
        Try
            '---------------------------------------------
            'INICIALIZA VARIABLES
            InicializaVariables()
            'LEE LINEA x LINEA(PAGINA X PAGINA)
            For i = 1 To _Pagina
                '---
                Dim estrategia As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                _Texto = PdfTextExtractor.GetTextFromPage(_Reader, i, estrategia)
                '--------------------------------
                _Texto = "MARCADOR" & vbLf & _Texto
                ' The page text now starts with a "MARCADOR" line, so the page's original first
                ' line can be fetched as the line after that label. All its spaces are then
                ' removed to form the liquidation number, e.g. "F001 - 123" becomes "F001-123".
                vRamo = "VIDA LEY"
                If _Texto.IndexOf("Factura Electrónica") > -1 Then
                    'Proforma(Incl) - Positiva Vida Ley  - Formato02
                    '----------------------------------------------------------

                    'LIQUIDACION
                    vLIQ = fDevuelveLinea(_Texto, "MARCADOR", 0, 1)
                    vLIQ = vLIQ.Replace(" ", "")

                    'POLIZA
                    Dim vPos As Integer = 0
                    ' The policy is the rest of the line after "POLIZA ".
                    vPoliza = General.KUTICHIY(vPos, posfin, _Texto, "POLIZA ", vbLf)


                    'CLIENTE
                    vCliente = fDevuelveLinea(_Texto, "CONTRATANTE", 0, 2)


                    'VIGENCIA
                    vPos = 0
                    ' The start date follows "INICIO VIGENCIA : ", and the end date is the first
                    ' 10 characters of the line after that label.
                    vFecIni = General.KUTICHIY(vPos, posfin, _Texto, "INICIO VIGENCIA : ", vbLf)

                    vFecFin = fDevuelveLinea(_Texto, "INICIO VIGENCIA", 0, 1)
                    vFecFin = Strings.Left(vFecFin, 10)

                    'PRIMA
                    vPrima = fDevuelveLinea(_Texto, "IMPORTE TOTAL", 0, 1)
                    'MONEDA
                    vMoneda = IIf(_Texto.IndexOf("S/") > -1, "SOL", "DOL")

                    'VALIDANDO FECHA
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    ' The premium is the whole line after "IMPORTE TOTAL" and is not reformatted.
                    ' Dates IsDate rejects become "01/01/1900".
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    'ENVIAR A LA RUTINA
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")

                    'GRABA INFORMACION ADICIONAL
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vtipoarch, vRamo, xCia)
                    Exit For
                End If
            Next i
            _Reader.Close()
        Catch ex As Exception
            _Reader.Close()
            Throw
        End Try
        '---
    End Sub
    ''' <summary>
    ''' Reads the inclusion proforma layout using PosicionCadena and Substring offsets instead of
    ''' KUTICHIY. It records the first page with "PROFORMA DE COBERTURA" and stops.
    ''' </summary>
    Sub POSITIVA__VIDALEY_INCLUSION(vFilename As String, vTipodoc As String, xCia As String)
        '-------
        Dim _Reader As New PdfReader(vFilename)
        Dim _Pagina As Integer = _Reader.NumberOfPages
        Dim _Texto As String
        Dim i As Integer
        Dim vtipoarch As String = IO.Path.GetExtension(vFilename)
        vtipoarch = vtipoarch.Replace(".", "").ToUpper
        vVariasPaginas = IIf(_Reader.NumberOfPages > 1, "SI", "NO")
        '**** POSICIONA EL CONTENIDO DE LA INFORMACION
        Dim vInfo As New Dictionary(Of String, String)
        '----------------------------------------------------
        vInfo = _Reader.Info
        '---
        Try
            '---------------------------------------------
            'INICIALIZA VARIABLES
            InicializaVariables()
            'LEE LINEA x LINEA(PAGINA X PAGINA)
            For i = 1 To _Pagina
                '---
                Dim estrategia As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                _Texto = PdfTextExtractor.GetTextFromPage(_Reader, i, estrategia)
                '--------------------------------

                If _Texto.IndexOf("PROFORMA DE COBERTURA") > -1 Then
                    '     "Proforma(Incl) - Positiva Vida Ley  - Formato02"
                    '----------------------------------------------------------
                    vRamo = "VIDA LEY"
                    'LIQUIDACION
                    posini = General.PosicionCadena(posini:=0, text:=_Texto, cadena:="NÚMERO DE PROFORMA : ")
                    ' Each field runs from the end of its label to the next space or line feed. A
                    ' missing delimiter gives posfin -1 and Substring throws, which the Catch
                    ' handles by closing the reader and rethrowing.
                    posfin = _Texto.IndexOf(" ", posini)
                    vLIQ = _Texto.Substring(posini, posfin - posini).Trim
                    'POLIZA
                    posini = General.PosicionCadena(posini:=0, text:=_Texto, cadena:="Póliza Nro. : ")
                    posfin = _Texto.IndexOf(" ", posini)
                    vPoliza = _Texto.Substring(posini, posfin - posini).Trim
                    'VIGENCIA
                    posini = General.PosicionCadena(posini:=0, text:=_Texto, cadena:="Vigencia Desde : ")
                    ' Both dates are fixed 10-character cuts. The end date starts 19 characters
                    ' after the start date's first character, which leaves 9 characters between
                    ' the two.
                    vFecIni = _Texto.Substring(posini, 10).Trim
                    posini = posini + 19
                    vFecFin = _Texto.Substring(posini, 10).Trim
                    'MONEDA
                    vMoneda = IIf(_Texto.IndexOf("S/") > -1, "SOL", "DOL")
                    'CLIENTE
                    posini = General.PosicionCadena(posini:=0, text:=_Texto, cadena:="Contratante : ")
                    posfin = _Texto.IndexOf(vbLf, posini)
                    vCliente = _Texto.Substring(posini, posfin - posini).Trim
                    'PRIMA
                    posini = General.PosicionCadena(posini:=0, text:=_Texto, cadena:="Vida Ley S/ ")
                    ' The premium follows "Vida Ley S/ " up to the line end.
                    posfin = _Texto.IndexOf(vbLf, posini)
                    vPrima = _Texto.Substring(posini, posfin - posini).Trim

                    'VALIDANDO FECHA
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    'ENVIAR A LA RUTINA
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")

                    'GRABA INFORMACION ADICIONAL
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vtipoarch, vRamo, xCia)
                    Exit For
                End If
            Next i
            _Reader.Close()
        Catch ex As Exception
            _Reader.Close()
            Throw
        End Try
        '---
    End Sub
    ''' <summary>
    ''' Reads the inclusion proforma layout that labels the policy "Póliza N°: " and finds the dates
    ''' and client relative to a plan-name line and "VIDA LEY D.L.". It records the first matching
    ''' page and stops.
    ''' </summary>
    Sub POSITIVA__VIDALEY_INCLUSION_MS2010(vFilename As String, vTipodoc As String, xCia As String)
        '-------
        Dim _Reader As New PdfReader(vFilename)
        Dim _Pagina As Integer = _Reader.NumberOfPages
        Dim _Texto As String
        Dim i As Integer
        Dim vtipoarch As String = IO.Path.GetExtension(vFilename)
        vtipoarch = vtipoarch.Replace(".", "").ToUpper
        vVariasPaginas = IIf(_Reader.NumberOfPages > 1, "SI", "NO")
        '**** POSICIONA EL CONTENIDO DE LA INFORMACION
        Dim vInfo As New Dictionary(Of String, String)
        '----------------------------------------------------
        vInfo = _Reader.Info
        '---
        Try
            '---------------------------------------------
            'INICIALIZA VARIABLES
            InicializaVariables()
            'LEE LINEA x LINEA(PAGINA X PAGINA)
            For i = 1 To _Pagina
                '---
                Dim estrategia As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                _Texto = PdfTextExtractor.GetTextFromPage(_Reader, i, estrategia)
                '--------------------------------

                If _Texto.IndexOf("PROFORMA DE COBERTURA") > -1 Then
                    '     "Proforma(Incl) - Positiva Vida Ley  - Formato02"
                    '----------------------------------------------------------
                    vRamo = "VIDA LEY"
                    'LIQUIDACION
                    Dim vPos As Integer = 0
                    vLIQ = General.KUTICHIY(vPos, posfin, _Texto, "NÚMERO DE PROFORMA : ", " ")

                    vPos = 0
                    vPoliza = General.KUTICHIY(vPos, posfin, _Texto, "Póliza N°: ", vbLf)

                    'VIGENCIA
                    If _Texto.IndexOf("22 - Corporativos") > -1 Then
                        ' The start date is found two fPaseEnter steps after whichever plan label
                        ' the page contains, "22 - Corporativos" or "23 - Premium/Empresarial".
                        posini = _Texto.IndexOf("22 - Corporativos")
                    ElseIf _Texto.IndexOf("23 - Premium/Empresarial") > -1 Then
                        posini = _Texto.IndexOf("23 - Premium/Empresarial")
                    End If
                    posini = fPaseEnter(_Texto, posini, 2)
                    posfin = _Texto.IndexOf(vbLf, posini)
                    vFecIni = _Texto.Substring(posini, posfin - posini).Trim

                    ' "VIDA LEY D.L." anchors two fields: the end date one step on, with colons
                    ' removed, and the client two steps on.
                    posini = _Texto.IndexOf("VIDA LEY D.L.")
                    posini = fPaseEnter(_Texto, posini, 1)
                    posfin = _Texto.IndexOf(vbLf, posini)
                    vFecFin = _Texto.Substring(posini, posfin - posini).Trim
                    vFecFin = vFecFin.Replace(":", "").Trim

                    'MONEDA
                    vMoneda = IIf(_Texto.IndexOf("S/") > -1, "SOL", "DOL")

                    'CLIENTE
                    posini = _Texto.IndexOf("VIDA LEY D.L.")
                    posini = fPaseEnter(_Texto, posini, 2)
                    posfin = _Texto.IndexOf(vbLf, posini)
                    vCliente = _Texto.Substring(posini, posfin - posini).Trim
                    'PRIMA
                    posini = _Texto.IndexOf("Importes")
                    ' The premium is the line after "Importes" with "S/" removed, used as printed
                    ' with no 1.18 division.
                    posini = fPaseEnter(_Texto, posini, 1)
                    posfin = _Texto.IndexOf(vbLf, posini)
                    vPrima = _Texto.Substring(posini, posfin - posini).Trim
                    vPrima = vPrima.Replace("S/", "").Trim

                    'VALIDANDO FECHA
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    'ENVIAR A LA RUTINA
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")

                    'GRABA INFORMACION ADICIONAL
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vtipoarch, vRamo, xCia)
                    ' Exit For makes the first matching page the only one recorded.
                    Exit For
                End If
            Next i
            _Reader.Close()
        Catch ex As Exception
            _Reader.Close()
            Throw
        End Try
        '---
    End Sub
End Module
