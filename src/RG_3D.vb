' Reads a policy PDF with iTextSharp one page at a time, looks for marker phrases in each page's
' text and copies values (policy, client, currency, dates, premium, sum insured, notes) into
' module-level fields. The values are then passed to LlenaMatriz_SP and LlenaMatriz_IA. Each
' routine calls InicializaVariables first, fills the fields from earlier pages, and writes its
' rows when a closing marker page is reached, then stops reading. If that marker never appears,
' nothing is written. All state lives in shared module fields, so two overlapping calls would
' overwrite each other's values.
Imports System.IO
Imports iTextSharp.text.pdf
Imports iTextSharp.text.pdf.parser
Module RG_3D
    Dim vPoliza As String
    ''' <summary>
    ''' Copied into vRamo by each routine after the reset, because InicializaVariables blanks vRamo.
    ''' </summary>
    Dim constvRamo As String = "3 D"
    Dim vFecIni As String
    Dim vFecFin As String
    Dim vFecFinXX As String = ""
    Dim vPFecIni As Date
    Dim vPFecFin As Date
    Dim vPrima As String
    Dim vPrimaTOTAL As String
    Dim vPPrima As Double
    Dim vSumaasegurada As String
    Dim vInteres As String
    Dim vLIQ As String, VPLIQ As String
    Dim vMoneda As String
    Dim vCliente As String
    Dim vRamo As String
    Dim vPFilename As String
    Dim vPExtension As String
    Dim vPTipoDoc As String
    Dim vCaracter As String = ""
    Dim VObs As String
    Dim vTieneEmision As String
    Dim vVariasPaginas As String
    Dim VCia As String
    ''' <summary>
    ''' posfin is passed to every General.KUTICHIY call and is set back to 1 for each new document.
    ''' </summary>
    Dim posini As Integer = 1, posfin As Integer = 1
    Dim VFinanciado As String, Vinicial As String, Vncupon As String, Vimporteprimeraletra As String, Vfechavencimientoprimeraletra As String

    ''' <summary>
    ''' Resets the fields a new document fills in. "01/01/1900" is the same placeholder the routines
    ''' use for dates that fail IsDate. The financing fields default to "N" and "0".
    ''' </summary>
    Sub InicializaVariables()
        vPoliza = ""
        vCliente = ""
        vRamo = ""
        vMoneda = ""
        vTieneEmision = ""
        vLIQ = ""
        vPrima = ""
        vPrimaTOTAL = ""
        vSumaasegurada = ""
        vInteres = ""
        vFecIni = ""
        vFecFin = ""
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
    ''' Handles a renewal document whose header page, certificate page and premium summary page are
    ''' each found by their own marker text.
    ''' </summary>
    Sub RIMAC_3D_RENOVACION(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)

        ' The reader is opened outside the Try, so an unreadable or missing file raises to the
        ' caller.
        Dim readerPDF As PdfReader = New PdfReader(vFilename)
        Dim intNumeroPaginas As Integer = readerPDF.NumberOfPages
        Dim strPage As String
        Dim tempFecha As String
        Dim vEncontro As String = ""
        Dim vPaso As Boolean = True
        Dim vExtension = Path.GetExtension(vFilename) : vExtension = vExtension.Replace(".", "").ToUpper
        ' "SI" when the PDF has more than one page, otherwise "NO".
        vVariasPaginas = IIf(readerPDF.NumberOfPages > 1, "SI", "NO")

        Dim keyValuesInfo As New Dictionary(Of String, String)
        keyValuesInfo = readerPDF.Info

        Try
            ' Runs before vRamo is set, since the reset clears vRamo.
            InicializaVariables()
            vRamo = constvRamo
            For i As Integer = 1 To intNumeroPaginas
                Dim textoPagina As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                strPage = PdfTextExtractor.GetTextFromPage(readerPDF, i, textoPagina)
                ' If this marker appears on several pages, the values from the last such page read
                ' before the summary page are kept.
                If strPage.IndexOf("POLIZA DE DESHONESTIDAD DESAPARICION Y DESTRUCCION") > -1 Then
                    vPoliza = General.KUTICHIY(0, posfin, strPage, "1505 - ", vbLf)
                    vCliente = fDevuelveLinea(strPage, "ASEGURADO", 0, 1)
                    ' Any "US$" anywhere on the page gives "DOL", so a page without it is taken as
                    ' "SOL".
                    vMoneda = IIf(strPage.IndexOf("US$") > -1, "DOL", "SOL")
                    vEncontro = fDevuelveLinea(strPage, "VIGENCIA", 0, 1)
                    ' Both dates are cut from the same VIGENCIA text held in vEncontro.
                    vFecIni = General.KUTICHIY(0, posfin, vEncontro, "Del ", " ")
                    vFecFin = General.KUTICHIY(0, posfin, vEncontro, "al ", " ")
                    ' Text that isn't a date, such as a cut that ran into a word, becomes the
                    ' "01/01/1900" placeholder.
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    ' The search label itself contains "US$", so only a premium printed after that
                    ' exact label is captured.
                    vPrima = General.KUTICHIY(0, posfin, strPage, "Prima Neta de Depósito: US$ ", vbLf)
                End If
                If strPage.IndexOf("Certificado Nro. 1") > -1 Then
                    VObs = fDevuelveLinea(strPage, "LOCAL 001 :", 0, 1)
                    vSumaasegurada = fDevuelveLinea(strPage, "I Sección", 0, 1)
                    ' Removes the currency sign and spaces so only the amount remains.
                    vSumaasegurada = vSumaasegurada.Replace("US$", "").Trim
                End If

                ' The summary page ends the scan. Fields from pages not yet read keep their reset
                ' values, so the header must come before this page.
                If strPage.IndexOf("Consolidado de Primas") > -1 Then
                    vLIQ = General.KUTICHIY(0, posfin, strPage, "1 LQ ", " ")
                    ' The literal "N", "0", "0", "0", "01/01/1900" arguments repeat the financing
                    ' defaults from InicializaVariables.
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", vSumaasegurada, VObs, "0", "0")
                    ' The same vLIQ value is passed in two positions, with "LIQ" as the kind.
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExtension, vRamo, xCia)
                    Exit For
                End If
            Next
            readerPDF.Close()
        Catch ex As Exception
            ' Errors are passed on to the caller after closing the reader; rows already added stay, only
            ' missing rows.
            readerPDF.Close()
            ' The bare Throw keeps the original exception and its stack trace for the caller.
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Handles a renewal endorsement. The renewal number on the endorsement page serves as vLIQ,
    ''' and rows are written from the insured-goods page.
    ''' </summary>
    Sub POSITIVA_3D_RENOVACION(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)

        Dim readerPDF As PdfReader = New PdfReader(vFilename)
        Dim intNumeroPaginas As Integer = readerPDF.NumberOfPages
        Dim strPage As String
        Dim tempFecha As String
        Dim vEncontro As String = ""
        Dim vPaso As Boolean = True
        Dim vExtension = Path.GetExtension(vFilename) : vExtension = vExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(readerPDF.NumberOfPages > 1, "SI", "NO")

        Dim keyValuesInfo As New Dictionary(Of String, String)
        keyValuesInfo = readerPDF.Info

        Try
            InicializaVariables()
            vRamo = constvRamo
            For i As Integer = 1 To intNumeroPaginas
                Dim textoPagina As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                strPage = PdfTextExtractor.GetTextFromPage(readerPDF, i, textoPagina)
                If strPage.IndexOf("ENDOSO DE RENOVACIÓN") > -1 Then

                    vPoliza = General.KUTICHIY(0, posfin, strPage, "iza N° ", vbLf)

                    vCliente = General.KUTICHIY(0, posfin, strPage, "o Razón Social: ", vbLf)
                    vMoneda = IIf(strPage.IndexOf("US$") > -1, "DOL", "SOL")
                    ' Unlike the first routine, the number is taken from the endorsement page
                    ' itself rather than from a summary page.
                    vLIQ = General.KUTICHIY(0, posfin, strPage, "RENOVACIÓN Nº ", vbLf)
                    vFecIni = General.KUTICHIY(0, posfin, strPage, "Inicio: ", " ")
                    vFecFin = General.KUTICHIY(0, posfin, strPage, "Término: ", " ")
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")
                    vPrima = General.KUTICHIY(0, posfin, strPage, "Comercial US$ ", vbLf)
                    ' The label is added back in front of the cut text so the note reads as a
                    ' labelled location.
                    VObs = "Ubicación de riesgo:" & General.KUTICHIY(0, posfin, strPage, "Ubicación de riesgo: ", vbLf)

                End If
                ' This page both supplies the sum insured and writes the rows, so policy fields
                ' must already have been read from an earlier or the same page.
                If strPage.IndexOf("Bienes Asegurados") > -1 Then

                    vSumaasegurada = fDevuelveLinea(strPage, "Valor Declarado", 0, 1)
                    ' When fDevuelveLinea returns "ERR", the amount after the "Convenio I US$"
                    ' label is used instead. IIf evaluates both branches, so KUTICHIY runs even
                    ' when it isn't needed.
                    vSumaasegurada = IIf(vSumaasegurada = "ERR", General.KUTICHIY(0, posfin, strPage, "Convenio I US$   ", " "), vSumaasegurada)
                    vSumaasegurada = vSumaasegurada.Replace("US$", "").Trim

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", vSumaasegurada, VObs, "0", "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, vExtension, vRamo, xCia)
                    Exit For
                End If
            Next
            readerPDF.Close()
        Catch ex As Exception
            readerPDF.Close()
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Handles a modification endorsement. Only the policy number is read, and only LlenaMatriz_IA
    ''' is called, with the caller's vTipodoc as the kind.
    ''' </summary>
    Sub POSITIVA_3D_ENDOSO(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)

        Dim readerPDF As PdfReader = New PdfReader(vFilename)
        Dim intNumeroPaginas As Integer = readerPDF.NumberOfPages
        Dim strPage As String
        Dim tempFecha As String
        Dim vExtension = Path.GetExtension(vFilename) : vExtension = vExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(readerPDF.NumberOfPages > 1, "SI", "NO")

        Dim keyValuesInfo As New Dictionary(Of String, String)
        keyValuesInfo = readerPDF.Info

        Try
            InicializaVariables()
            For i As Integer = 1 To intNumeroPaginas
                Dim textoPagina As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                strPage = PdfTextExtractor.GetTextFromPage(readerPDF, i, textoPagina)
                ' Set on every page inside the loop, which gives the same result as setting it
                ' once after the reset.
                vRamo = constvRamo
                If strPage.IndexOf("ENDOSO DE MODIFIC") > -1 Then
                    vPoliza = General.KUTICHIY(0, posfin, strPage, "Póliza N° ", vbLf)
                    ' No separate number is read here, so the policy number stands in both vLIQ
                    ' positions.
                    vLIQ = vPoliza
                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExtension, vRamo, xCia)
                    Exit For
                End If
            Next
            readerPDF.Close()
        Catch ex As Exception
            readerPDF.Close()
            Throw
        End Try
    End Sub
End Module
