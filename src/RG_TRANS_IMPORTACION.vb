''' <summary>
''' Reads a transport-import policy PDF page by page with iTextSharp and copies the values that
''' follow fixed Spanish labels into module-level fields: policy, client, premium, settlement
''' number, dates and remarks. It then passes those fields to LlenaMatriz_SP and LlenaMatriz_IA.
''' Each of the two routines handles one insurer's layout and calls InicializaVariables first, so no
''' value from an earlier document carries over. The fields are shared by both routines, so a second
''' parse running at the same time would overwrite the first one's values. Registrations go out with
''' currency DOL and branch TRANSPORTE IMPORTACION.
''' </summary>
Module RG_TRANS_IMPORTACION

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
    Dim constvRamo As String = "TRANSPORTE IMPORTACION"

    Dim vFecFinXX As String = ""
    Dim vCaracter As String = ""
    ''' <summary>
    ''' Puts every per-document field back to its starting value: text empty, amounts and counts
    ''' "0", financing "N", first-installment due date "01/01/1900" and both search positions 1.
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

    Sub POSITIVA_TRANS_IMP_INCLUSION(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)

        Dim ALLTEXT As String = ""
        Dim oReader As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim numberOfPages As Integer = oReader.NumberOfPages
        Dim sText As String
        Dim sText2 As String = ""
        Dim extension As String = IO.Path.GetExtension(vFilename)
        extension = extension.Replace(".", "").ToUpper()
        ' Set before InicializaVariables, which does not touch it, so it survives the reset.
        vVariasPaginas = IIf(oReader.NumberOfPages > 1, "SI", "NO")

        Dim info As New Dictionary(Of String, String)
        info = oReader.Info
        Try

            InicializaVariables()

            For pagina As Integer = 1 To numberOfPages
                Dim currentText As iTextSharp.text.pdf.parser.ITextExtractionStrategy = New iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy()
                sText = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(oReader, pagina, currentText)
                vRamo = constvRamo

                ' The loop does not stop after a match, so every page with this heading makes its
                ' own registration. Each such page overwrites the fields the previous one set.
                If sText.IndexOf("PROFORMA DE COBERTURA") > -1 Then

                    ' z is set back to 0 before each lookup, so each call gets the same first
                    ' argument rather than a value an earlier call may have left.
                    Dim z As Integer = 0
                    vLIQ = KUTICHIY(z, posfin, sText, "recepción. Nro. ", vbLf)

                    z = 0
                    vCliente = KUTICHIY(z, posfin, sText, "Asegurado: ", vbLf)

                    vMoneda = "DOL"

                    z = 0
                    vPrima = KUTICHIY(z, posfin, sText, "Prima Neta : ", vbLf)


                    z = 0
                    vPoliza = KUTICHIY(z, posfin, sText, "Póliza: ", " ")

                    z = 0
                    vFecIni = KUTICHIY(z, posfin, sText, "Fecha de Salida : ", " ")

                    ' The document gives a single departure date, and it serves as both start and
                    ' end of cover.
                    vFecFin = vFecIni

                    z = 0
                    VObs = KUTICHIY(z, posfin, sText, "Descripción MT : ", vbLf)

                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra, vSumaasegurada, VObs, vInteres, "0")
                    LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, extension, vRamo, xCia)

                End If

            Next
            oReader.Close()


        Catch ex As Exception
            ' Any exception ends the parse after closing the reader. Registrations already made
            ' are not undone here, and the exception goes on to the caller.
            oReader.Close()
            Throw
        End Try

    End Sub

    Sub MAPFRE_TRANS_IMP_INCLUSION(ByVal vFilename As String, ByVal vTipodoc As String, ByVal xCia As String)

        Dim ALLTEXT As String = ""
        Dim oReader As New iTextSharp.text.pdf.PdfReader(vFilename)
        Dim numberOfPages As Integer = oReader.NumberOfPages
        Dim sText As String
        Dim miline As String = ""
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

                ' Policy, client and start date come only from page 1, from lines at fixed offsets
                ' after their labels. The start date is the first ten characters of its line,
                ' enough for a dd/mm/yyyy value.
                If pagina = 1 Then
                    vPoliza = fDevuelveLinea(sText, "(DECLAR)", 0, 4)
                    vCliente = fDevuelveLinea(sText, "DATOS DEL", 0, 3)
                    vMoneda = "DOL"
                    miline = fDevuelveLinea(sText, "Aplicacion", 0, 4)
                    vFecIni = Left(miline, 10)
                    vFecFin = vFecIni
                    VObs = ""
                End If

                ' Regex.Split on " " cuts at every single space, so the indexes hold only when
                ' items are separated by one space. For example, "123 USD 45.00" gives settlement
                ' 123 and premium 45.00. Fewer than three pieces raises IndexOutOfRangeException.
                ' Exit For stops after the first matching page, so at most one registration is
                ' made.
                If sText.IndexOf("Es grato informarle(s)") > -1 Then
                    miline = fDevuelveLinea(sText, "FECHA DE", 0, 6)
                    Dim words() = System.Text.RegularExpressions.Regex.Split(miline, " ")

                    vPrima = words(2)
                    vLIQ = words(0)


                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "SI", vFilename, vCliente, vTipodoc, vRamo, xCia, VFinanciado, Vinicial, Vncupon, Vimporteprimeraletra, Vfechavencimientoprimeraletra, vSumaasegurada, VObs, vInteres, "0")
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
