' Reads insurer PDF documents for the life-insurance line named in constvRamo, with one public
' procedure per insurer and document kind. Each procedure opens the file with iTextSharp's
' PdfReader and pulls plain page text through SimpleTextExtractionStrategy. It then cuts values
' out of that text by searching for fixed labels, and passes them to LlenaMatriz_SP,
' LlenaMatriz_IA or both. Every procedure works through the same module-level fields, which
' InicializaVariables resets, so calls must not overlap. On any exception the reader is closed and
' the exception is rethrown unchanged.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.pdf.parser

Imports Microsoft
Imports Microsoft.VisualBasic
Imports System.Windows.Forms

Imports System.Text.RegularExpressions
Imports CapaNegocio


Partial Module RH_VIDALEY
    ''' <summary>
    ''' Every procedure copies this into vRamo before extracting; only the two AJUSTEPOSITIVO
    ''' procedures may replace it afterwards, using the ramo looked up for the policy.
    ''' </summary>
    Const constvRamo As String = "VIDA LEY"

    ''' <summary>
    ''' Module-level extraction state shared by all procedures; whatever a previous call left here
    ''' survives until InicializaVariables runs again.
    ''' </summary>
    Dim vPoliza As String
    Dim vFecIni As String
    Dim vFecFin As String
    Dim vPFecIni As Date
    Dim vPFecFin As Date
    Dim vPrima As String
    ''' <summary>
    ''' Only CHUBB_VIDALEY_EXCLUSION fills this; the other procedures pass the empty string left by
    ''' InicializaVariables.
    ''' </summary>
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
    ''' <summary>
    ''' Set to "SI" or "NO" by each procedure from the page count; InicializaVariables does not
    ''' reset it.
    ''' </summary>
    Dim vVariasPaginas As String
    Dim VCia As String

    ''' <summary>
    ''' posini and posfin are cursors into the current page text; the RIMAC procedures overwrite
    ''' them at each label lookup, and several calls pass posfin's current value on to KUTICHIY.
    ''' </summary>
    Dim posini, posfin As Integer, vFecFinXX As String = "", vCaracter As String = ""
    ''' <summary>
    ''' Clears the text fields to empty strings and puts both cursors back to 1; it must run before
    ''' a document's values are collected, or fields that a procedure never sets keep the previous
    ''' document's values.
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
    ''' Reads page 1 for policy, client, dates and premium, then on page 2 reads the LIQ value and
    ''' writes both records before leaving the loop; a one-page file ends the loop without writing
    ''' anything, and pages after 2 are never read.
    ''' </summary>
    Public Sub CHUBB_VIDALEY_RENOVACION(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)

        ' The reader is opened outside the Try, so an unreadable or missing file raises to the
        ' caller.
        Dim pdfDoc As New PdfReader(vFilename)
        Dim pages As Integer
        Dim currentpage As String
        Dim vFecIniVig, vFecFinVig As String
        Dim cadena As String = "", vExtension As String
        ' Path.GetExtension gives ".pdf" for "x.pdf", which becomes "PDF" after the dot is removed
        ' and the text upper-cased; a name with no extension yields an empty string.
        vExtension = Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        pages = pdfDoc.NumberOfPages
        vVariasPaginas = IIf(pdfDoc.NumberOfPages > 1, "SI", "NO")
        Dim info As New Dictionary(Of String, String)

        info = pdfDoc.Info

        Try

            InicializaVariables()

            ' A new extraction strategy is created for each page, so text from an earlier page is
            ' never carried into the next one.
            For i As Int32 = 1 To pages
                Dim objetivo As ITextExtractionStrategy = New SimpleTextExtractionStrategy
                currentpage = PdfTextExtractor.GetTextFromPage(pdfDoc, i, objetivo)  'Extraemos todo el texto incluido el ODT

                vRamo = constvRamo
                If i = 1 Then
                    vMoneda = "SOL"
                    vPoliza = KUTICHIY(0, posfin, currentpage, "VIDA LEY ", " ")
                    vCliente = fDevuelveLinea(currentpage, "VIDA LEY", 0, 1)
                    ' The date line must be at least 21 characters long, or the Substring calls
                    ' below throw. In a layout like "dd/mm/yyyy dd/mm/yyyy", positions 0–9 hold
                    ' the start date, position 10 the separator and positions 11–20 the end date.
                    cadena = fDevuelveLinea(currentpage, "VIDA LEY", 0, 5)
                    vFecIni = cadena.Substring(0, 10).Trim()
                    vFecFin = cadena.Substring(11, 10).Trim()
                  
                    ' The premium text is normalised in two steps: "S/ 350,00" loses the currency
                    ' mark and the surrounding spaces to give "350,00", and then commas become
                    ' points to give "350.00".
                    vPrima = fDevuelveLinea(currentpage, "ASEGURADO:", 0, 2)

                    vPrima = vPrima.Replace("S/", "").Trim
                    vPrima = vPrima.Replace(",", ".")
                End If

                ' Page 2 is reached only after page 1 has filled the fields above, so the write
                ' below depends on this page order.
                If i = 2 Then
                    vLIQ = fDevuelveLinea(currentpage, "Convenio de Pago", 0, 1)


                    ' Passes the extracted values followed by fixed defaults; the "NO" and "N"
                    ' flags and the zero and placeholder arguments are the same in every procedure
                    ' of this module.
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, _
                            vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")

                    ' The LIQ value is passed twice, and "LIQ" is given as the third argument in
                    ' every procedure here except CHUBB_VIDALEY_CONVENIO.
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExtension, vRamo, xCia)
                    Exit For
                End If

            Next
            ' The reader is closed on both the success path and the error path, because nothing
            ' else in the procedure releases it.
            pdfDoc.Close()
        Catch ex As Exception
            pdfDoc.Close()
            Throw
        End Try


    End Sub
    ''' <summary>
    ''' Repeats the steps of CHUBB_VIDALEY_RENOVACION line for line, so it has the same page order,
    ''' failure behaviour and written records.
    ''' </summary>
    Public Sub CHUBB_VIDALEY_RENOVACION_DocPath(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)

        Dim pdfDoc As New PdfReader(vFilename)
        Dim pages As Integer
        Dim currentpage As String
        Dim vFecIniVig, vFecFinVig As String
        Dim cadena As String = "", vExtension As String
        vExtension = Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        pages = pdfDoc.NumberOfPages
        vVariasPaginas = IIf(pdfDoc.NumberOfPages > 1, "SI", "NO")
        Dim info As New Dictionary(Of String, String)

        info = pdfDoc.Info

        Try

            InicializaVariables()

            For i As Int32 = 1 To pages
                Dim objetivo As ITextExtractionStrategy = New SimpleTextExtractionStrategy
                currentpage = PdfTextExtractor.GetTextFromPage(pdfDoc, i, objetivo)  'Extraemos todo el texto incluido el ODT

                vRamo = constvRamo
                If i = 1 Then
                    vMoneda = "SOL"
                    vPoliza = KUTICHIY(0, posfin, currentpage, "VIDA LEY ", " ")
                    vCliente = fDevuelveLinea(currentpage, "VIDA LEY", 0, 1)
                    cadena = fDevuelveLinea(currentpage, "VIDA LEY", 0, 5)
                    vFecIni = cadena.Substring(0, 10).Trim()
                    vFecFin = cadena.Substring(11, 10).Trim()

                    vPrima = fDevuelveLinea(currentpage, "ASEGURADO:", 0, 2)

                    vPrima = vPrima.Replace("S/", "").Trim
                    vPrima = vPrima.Replace(",", ".")
                End If

                If i = 2 Then
                    vLIQ = fDevuelveLinea(currentpage, "Convenio de Pago", 0, 1)


                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, _
                            vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")

                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExtension, vRamo, xCia)
                    Exit For
                End If

            Next
            pdfDoc.Close()
        Catch ex As Exception
            pdfDoc.Close()
            Throw
        End Try


    End Sub
    ''' <summary>
    ''' Reads page 2 before page 1, because the client name found on page 2 becomes the search label
    ''' used for the dates on page 1.
    ''' </summary>
    Public Sub CHUBB_VIDALEY_INCLUSION(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)

        Dim pdfDoc As New PdfReader(vFilename)
        Dim pages As Integer, vLineaTMP As String
        Dim currentpage As String
        Dim vFecIniVig, vFecFinVig As String
        Dim cadena As String = "", vExtension As String
        vExtension = Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        pages = pdfDoc.NumberOfPages
        vVariasPaginas = IIf(pdfDoc.NumberOfPages > 1, "SI", "NO")
        Dim info As New Dictionary(Of String, String)

        info = pdfDoc.Info


        Try

            InicializaVariables()

            vRamo = constvRamo

            Dim objetivo As ITextExtractionStrategy = New SimpleTextExtractionStrategy
            currentpage = PdfTextExtractor.GetTextFromPage(pdfDoc, 2, objetivo)  'Extraemos todo el texto incluido el ODT
            ' The client is the text between "Contratante : " and the next line feed. posfin still
            ' holds 1 from InicializaVariables when it is passed here.
            vCliente = KUTICHIY(0, posfin, currentpage, "Contratante : ", vbLf)


            vLIQ = fDevuelveLinea(currentpage, "Convenio de Pago", 0, 1)
            ' The amounts line is split on single spaces, so runs of spaces produce empty entries
            ' that still count toward the indexes used below.
            vLineaTMP = fDevuelveLinea(currentpage, "Comercial Vcto", 0, 3)

            Dim arreglo() As String = System.Text.RegularExpressions.Regex.Split(vLineaTMP, " ")
            ' Uses the third token as the premium. For "a b 120.00CR" that token is "120.00CR",
            ' and removing "CR" leaves "120.00". A line with fewer than three tokens throws here.
            vPrima = arreglo(2)
            vPrima = vPrima.Replace("CR", "")

            Dim objetivo1 As ITextExtractionStrategy = New SimpleTextExtractionStrategy
            ' Page 1 text replaces page 2's text in currentpage from this point on, so all later
            ' lookups search page 1.
            currentpage = PdfTextExtractor.GetTextFromPage(pdfDoc, 1, objetivo1)  'Extraemos todo el texto incluido el ODT
            vPoliza = KUTICHIY(0, posfin, currentpage, "VIDA LEY ", " ")

            ' The client name taken from page 2 is the search label here; if that name does not
            ' appear on page 1, the date line comes from wherever fDevuelveLinea falls back to.
            vLineaTMP = fDevuelveLinea(currentpage, vCliente, 0, 4)


            ' Left and Right take the first and last ten characters without throwing on shorter
            ' text. Values that IsDate rejects are then replaced by the fallback date literal.
            vFecIni = Left(vLineaTMP, 10)
            vFecFin = Right(vLineaTMP, 10)

            vMoneda = "SOL"

            vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
            vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")


            LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, _
                            vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")

            LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExtension, vRamo, xCia)

            pdfDoc.Close()
        Catch ex As Exception
            pdfDoc.Close()
            Throw
        End Try



    End Sub
    ''' <summary>
    ''' Works like CHUBB_VIDALEY_INCLUSION except that it reads two amounts from the split line; the
    ''' total is filled only here.
    ''' </summary>
    Public Sub CHUBB_VIDALEY_EXCLUSION(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)

        Dim pdfDoc As New PdfReader(vFilename)
        Dim pages As Integer, vLineaTMP As String
        Dim currentpage As String
        Dim vFecIniVig, vFecFinVig As String
        Dim cadena As String = "", vExtension As String
        vExtension = Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        pages = pdfDoc.NumberOfPages
        vVariasPaginas = IIf(pdfDoc.NumberOfPages > 1, "SI", "NO")
        Dim info As New Dictionary(Of String, String)

        info = pdfDoc.Info


        Try

            InicializaVariables()

            vRamo = constvRamo

            Dim objetivo As ITextExtractionStrategy = New SimpleTextExtractionStrategy
            currentpage = PdfTextExtractor.GetTextFromPage(pdfDoc, 2, objetivo)  'Extraemos todo el texto incluido el ODT
            vCliente = KUTICHIY(0, posfin, currentpage, "Contratante : ", vbLf)


            vLIQ = fDevuelveLinea(currentpage, "Convenio de Pago", 0, 1)
            vLineaTMP = fDevuelveLinea(currentpage, "Comercial Vcto", 0, 3)

            Dim arreglo() As String = System.Text.RegularExpressions.Regex.Split(vLineaTMP, " ")
            ' Index 1 is the premium and index 4 the total. For "a b c d e" these are "b" and "e".
            ' A line with fewer than five tokens raises IndexOutOfRangeException, which the Catch
            ' turns into a close and rethrow.
            vPrima = arreglo(1)
            vPrimaTOTAL = arreglo(4)
            vPrima = vPrima.Replace("CR", "")
            vPrimaTOTAL = vPrimaTOTAL.Replace("CR", "")

            Dim objetivo1 As ITextExtractionStrategy = New SimpleTextExtractionStrategy
            currentpage = PdfTextExtractor.GetTextFromPage(pdfDoc, 1, objetivo1)  'Extraemos todo el texto incluido el ODT
            vPoliza = KUTICHIY(0, posfin, currentpage, "VIDA LEY ", " ")

            vLineaTMP = fDevuelveLinea(currentpage, vCliente, 0, 4)


            vFecIni = Left(vLineaTMP, 10)
            vFecFin = Right(vLineaTMP, 10)

            vMoneda = "SOL"

            vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
            vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")


            LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, _
                            vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")

            LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExtension, vRamo, xCia)

            pdfDoc.Close()
        Catch ex As Exception
            pdfDoc.Close()
            Throw
        End Try



    End Sub
    ''' <summary>
    ''' Writes only the LlenaMatriz_IA record, taken from the first page that contains "Convenio de
    ''' Pago"; if no page has that text, nothing is written at all.
    ''' </summary>
    Public Sub CHUBB_VIDALEY_CONVENIO(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)

        Dim pdfDoc As New PdfReader(vFilename)
        Dim pages As Integer, vLineaTMP As String = ""
        Dim currentpage As String
        Dim vFecIniVig, vFecFinVig As String
        Dim cadena As String = "", vExtension As String
        vExtension = Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        pages = pdfDoc.NumberOfPages
        vVariasPaginas = IIf(pdfDoc.NumberOfPages > 1, "SI", "NO")
        Dim info As New Dictionary(Of String, String)

        info = pdfDoc.Info


        Try


            For i As Int32 = 1 To pages
                Dim objetivo As ITextExtractionStrategy = New SimpleTextExtractionStrategy
                currentpage = PdfTextExtractor.GetTextFromPage(pdfDoc, i, objetivo)  'Extraemos todo el texto incluido el ODT

                ' The reset runs on every page here, so the values written come only from the
                ' matching page.
                InicializaVariables()
                vRamo = constvRamo
                If currentpage.IndexOf("Convenio de Pago") > -1 Then
                    ' In the line found for "Comercial Vcto", the second space-separated token is
                    ' used both as the policy and as the LIQ value; for "x 12345 y" both become
                    ' "12345".
                    vLineaTMP = fDevuelveLinea(currentpage, "Comercial Vcto", 0, 1)
                    Dim arreglo() As String = System.Text.RegularExpressions.Regex.Split(vLineaTMP, " ")
                    vPoliza = arreglo(1)
                    vLIQ = vPoliza


                    ' Unlike the other procedures, the caller's vTipodoc is passed in the position
                    ' where the others pass "LIQ".
                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExtension, vRamo, xCia)
                    Exit For
                End If


            Next
            pdfDoc.Close()
        Catch ex As Exception
            pdfDoc.Close()
            Throw
        End Try


    End Sub

    ''' <summary>
    ''' Calls LlenaMatriz_SP once for every page that contains "LiquidacionNro.", so a document with
    ''' several such pages produces several records.
    ''' </summary>
    Public Sub RIMAC_VIDALEY_RENOVACION(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)

        Dim pdfDoc As New PdfReader(vFilename)
        Dim pages As Integer
        Dim currentpage As String
        Dim vFecIniVig, vFecFinVig As String
        Dim cadena As String = "", vExtension As String
        vExtension = Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        pages = pdfDoc.NumberOfPages
        vVariasPaginas = IIf(pdfDoc.NumberOfPages > 1, "SI", "NO")
        Dim info As New Dictionary(Of String, String)

        info = pdfDoc.Info

        Try

            InicializaVariables()

            For i As Int32 = 1 To pages
                Dim objetivo As ITextExtractionStrategy = New SimpleTextExtractionStrategy
                currentpage = PdfTextExtractor.GetTextFromPage(pdfDoc, i, objetivo)  'Extraemos todo el texto incluido el ODT

                vRamo = constvRamo
                If currentpage.IndexOf("LiquidacionNro.") > -1 Then


                    ' Each label lookup takes the text from posini up to the next line feed. If no
                    ' line feed follows, IndexOf returns -1 and the negative Substring length
                    ' throws.
                    posini = PosicionCadena(0, currentpage, "Contratante: ")
                    posfin = currentpage.IndexOf(vbLf, posini)
                    vCliente = currentpage.Substring(posini, posfin - posini).Trim()

                    posini = PosicionCadena(0, currentpage, "Vigencia de Póliza:  Desde ")
                    ' Both dates are fixed 14-character slices with inner spaces removed. The
                    ' end-date slice starts 23 characters after the start-date slice, so the page
                    ' text must reach at least posini + 37 characters.
                    vFecIni = currentpage.Substring(posini, 14).Trim()
                    vFecIni = vFecIni.Replace(" ", "")
                    posini = posini + 23
                    vFecFin = currentpage.Substring(posini, 14).Trim()
                    vFecFin = vFecFin.Replace(" ", "")

                    vMoneda = "SOL"

                    ' The LIQ value ends at the first space after its label rather than at the end
                    ' of the line.
                    posini = PosicionCadena(0, currentpage, "LiquidacionNro. ")
                    posfin = currentpage.IndexOf(" ", posini)
                    vLIQ = currentpage.Substring(posini, posfin - posini).Trim()

                    posini = PosicionCadena(0, currentpage, "Póliza No. ")
                    posfin = currentpage.IndexOf(vbLf, posini)
                    vPoliza = currentpage.Substring(posini, posfin - posini).Trim()


                    posini = PosicionCadena(0, currentpage, "Prima Comercial:  ")
                    posfin = currentpage.IndexOf(vbLf, posini)
                    vPrima = currentpage.Substring(posini, posfin - posini).Trim()


                    ' IsDate decides acceptance, so a slice that is not a valid date is stored as
                    ' the fallback date literal rather than raising an error.
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, _
                                        vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")

                End If


            Next

            ' Written once after the loop, using the values of the last page that carried the
            ' marker.
            LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExtension, vRamo, xCia)
            pdfDoc.Close()
        Catch ex As Exception
            pdfDoc.Close()
            Throw
        End Try


    End Sub
    ''' <summary>
    ''' Accepts either liquidation label, looks up the policy's ramo, and writes both records for
    ''' the first matching page only.
    ''' </summary>
    Public Sub RIMAC_VIDALEY_AJUSTEPOSITIVO(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)

        Dim pdfDoc As New PdfReader(vFilename)
        Dim pages As Integer
        Dim currentpage As String
        Dim vFecIniVig, vFecFinVig As String
        Dim cadena As String = "", vExtension As String
        ' The Poliza object from CapaNegocio is used only to fetch the ramo text for the extracted
        ' policy number.
        Dim vLibranzayDev As New Poliza
        vExtension = Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        pages = pdfDoc.NumberOfPages
        vVariasPaginas = IIf(pdfDoc.NumberOfPages > 1, "SI", "NO")
        Dim info As New Dictionary(Of String, String)

        info = pdfDoc.Info

        Try

            For i As Int32 = 1 To pages
                Dim objetivo As ITextExtractionStrategy = New SimpleTextExtractionStrategy
                currentpage = PdfTextExtractor.GetTextFromPage(pdfDoc, i, objetivo)  'Extraemos todo el texto incluido el ODT

                InicializaVariables()

                vRamo = constvRamo
                ' Or evaluates both IndexOf calls; a page passes if either label appears anywhere
                ' in it.
                If currentpage.IndexOf("LiquidacionNro") > -1 Or currentpage.IndexOf("Liquidación de Prima") > -1 Then


                    posini = PosicionCadena(0, currentpage, "Contratante: ")
                    posfin = currentpage.IndexOf(vbLf, posini)
                    vCliente = currentpage.Substring(posini, posfin - posini).Trim()

                    posini = PosicionCadena(0, currentpage, "Vigencia de Póliza:  Desde ")
                    vFecIni = currentpage.Substring(posini, 14).Trim()
                    vFecIni = vFecIni.Replace(" ", "")
                    posini = posini + 23
                    vFecFin = currentpage.Substring(posini, 14).Trim()
                    vFecFin = vFecFin.Replace(" ", "")

                    vMoneda = "SOL"
                    ' posfin still holds the line-feed index found after the client name when it
                    ' is passed here. If the first label's lookup yields the literal "ERR", the
                    ' second label, ending at a line feed, is tried instead.
                    vLIQ = KUTICHIY(0, posfin, currentpage, "LiquidacionNro. ", " ")
                    If vLIQ = "ERR" Then
                        vLIQ = KUTICHIY(0, posfin, currentpage, "Liquidación de Prima:   ", vbLf)
                    End If

                    posini = PosicionCadena(0, currentpage, "Póliza No. ")
                    posfin = currentpage.IndexOf(vbLf, posini)
                    vPoliza = currentpage.Substring(posini, posfin - posini).Trim()

                    Dim vRR As String = vLibranzayDev.DevuelvePolizaRAMO(vPoliza)
                    ' Only "VIDA LEY OBREROS" keeps its own ramo; "VIDA LEY EMPLEADOS" and any
                    ' other result, including an empty one, map to "VIDA LEY".
                    Select Case vRR
                        Case "VIDA LEY EMPLEADOS"
                            vRamo = "VIDA LEY"
                        Case "VIDA LEY OBREROS"
                            vRamo = "VIDA LEY OBREROS"
                        Case Else
                            vRamo = "VIDA LEY"
                    End Select

                    posini = PosicionCadena(0, currentpage, "Prima Comercial:  ")
                    posfin = currentpage.IndexOf(vbLf, posini)
                    vPrima = currentpage.Substring(posini, posfin - posini).Trim()

                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, _
                                        vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExtension, vRamo, xCia)
                    ' The loop stops after the first matching page, so later liquidation pages in
                    ' the same file are ignored.
                    Exit For
                End If


            Next


            pdfDoc.Close()
        Catch ex As Exception
            pdfDoc.Close()
            Throw
        End Try


    End Sub
    ''' <summary>
    ''' Examines only the last page and writes nothing when "Liquidación de Prima" is absent there;
    ''' the reader is still closed in that case.
    ''' </summary>
    Public Sub RIMAC_VIDALEYOBREROS_AJUSTEPOSITIVO(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)

        Dim pdfDoc As New PdfReader(vFilename)
        Dim pages As Integer
        Dim currentpage As String
        Dim vFecIniVig, vFecFinVig As String
        Dim cadena As String = "", vExtension As String
        Dim vLibranzayDev As New Poliza
        vExtension = Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        pages = pdfDoc.NumberOfPages
        vVariasPaginas = IIf(pdfDoc.NumberOfPages > 1, "SI", "NO")
        Dim info As New Dictionary(Of String, String)

        info = pdfDoc.Info

        Try

            Dim objetivo As ITextExtractionStrategy = New SimpleTextExtractionStrategy
            ' Passing pages as the page number selects the final page; in a one-page file this is
            ' page 1.
            currentpage = PdfTextExtractor.GetTextFromPage(pdfDoc, pages, objetivo)  'Extraemos todo el texto incluido el ODT

            InicializaVariables()

            vRamo = constvRamo
            If currentpage.IndexOf("Liquidación de Prima") > -1 Then


                posini = PosicionCadena(0, currentpage, "Contratante: ")
                posfin = currentpage.IndexOf(vbLf, posini)
                vCliente = currentpage.Substring(posini, posfin - posini).Trim()

                posini = PosicionCadena(0, currentpage, "Vigencia de Póliza:  Desde ")
                vFecIni = currentpage.Substring(posini, 14).Trim()
                vFecIni = vFecIni.Replace(" ", "")
                posini = posini + 23
                vFecFin = currentpage.Substring(posini, 14).Trim()
                vFecFin = vFecFin.Replace(" ", "")

                vMoneda = "SOL"
                ' The label here has no trailing spaces, so the value is trimmed to remove
                ' whatever spacing follows the colon.
                vLIQ = KUTICHIY(0, posfin, currentpage, "Liquidación de Prima:", vbLf).Trim


                posini = PosicionCadena(0, currentpage, "Póliza No. ")
                posfin = currentpage.IndexOf(vbLf, posini)
                vPoliza = currentpage.Substring(posini, posfin - posini).Trim()

                ' The ramo is mapped in the same way as in RIMAC_VIDALEY_AJUSTEPOSITIVO, so a
                ' policy whose looked-up ramo is not one of the two listed values is recorded
                ' under "VIDA LEY".
                Dim vRR As String = vLibranzayDev.DevuelvePolizaRAMO(vPoliza)
                Select Case vRR
                    Case "VIDA LEY EMPLEADOS"
                        vRamo = "VIDA LEY"
                    Case "VIDA LEY OBREROS"
                        vRamo = "VIDA LEY OBREROS"
                    Case Else
                        vRamo = "VIDA LEY"
                End Select

                posini = PosicionCadena(0, currentpage, "Prima Comercial:  ")
                posfin = currentpage.IndexOf(vbLf, posini)
                vPrima = currentpage.Substring(posini, posfin - posini).Trim()

                vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, _
                                    vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExtension, vRamo, xCia)
            End If

            pdfDoc.Close()
        Catch ex As Exception
            pdfDoc.Close()
            Throw
        End Try


    End Sub

End Module
