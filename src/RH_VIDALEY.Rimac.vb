' Reads life-insurance PDF documents from one insurer with iTextSharp and turns labelled text on a
' page into policy, settlement and premium values. Each public Sub handles one document layout. It
' opens the file, extracts the text of one page or scans pages until a marker appears, and checks
' for a marker phrase. When the marker is found, it fills variables declared outside these Subs
' and hands them to LlenaMatriz_SP and/or LlenaMatriz_IA. Those shared variables (vVariasPaginas,
' posini, posfin, vPoliza, vLIQ and the rest) are overwritten by every call, so two calls running
' at once would corrupt each other's values.
Imports System.IO
Imports iTextSharp.text.pdf
Imports iTextSharp.text.pdf.parser

Partial Module RH_VIDALEY

    ''' <summary>
    ''' Handles the negative-adjustment layout and produces a record only when the text contains
    ''' "ObligacionNro.". It writes a premium row through LlenaMatriz_SP and an entry through
    ''' LlenaMatriz_IA, and the document type given to the latter is fixed as "LIQ" rather than
    ''' vTipodoc.
    ''' </summary>
    Public Sub RIMAC_VIDALEY_AJUSTENEGATIVO(vFilename As String, vTipodoc As String, xCia As String)
        Dim vTexto As String
        ' The reader is created outside the Try, so a missing or unreadable file raises to the
        ' caller. Every other failure below is passed on too.
        Dim objreader As New PdfReader(vFilename)
        Dim pages As Integer = objreader.NumberOfPages
        ' Extension without its dot, in upper case: "x.pdf" gives ".pdf" and then "PDF", and a
        ' name with no extension gives an empty string. The result goes to LlenaMatriz_IA.
        Dim sourceFile As String = Path.GetExtension(vFilename)
        sourceFile = sourceFile.Replace(".", "").ToUpper
        ' Shared flag set to "SI" for two or more pages and "NO" for a single page.
        vVariasPaginas = IIf(objreader.NumberOfPages > 1, "SI", "NO")
        Dim dic As New System.Collections.Generic.Dictionary(Of String, String)
        dic = objreader.Info
        Try
            Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
            ' pages equals NumberOfPages, so only the last page is read; a three-page file is
            ' parsed from page 3 alone.
            vTexto = PdfTextExtractor.GetTextFromPage(objreader, pages, strategy)
            InicializaVariables()
            vRamo = "VIDA LEY"
            ' Without this marker nothing is recorded and the Sub only closes the reader.
            If vTexto.IndexOf("ObligacionNro.") > -1 Then
                posini = PosicionCadena(0, vTexto, "Contratante: ")
                ' Each field runs from the position PosicionCadena returns to the next line feed
                ' and is then trimmed. If no line feed follows, IndexOf gives -1, the length goes
                ' negative and Substring throws, which the Catch rethrows.
                posfin = vTexto.IndexOf(vbLf, posini)
                vCliente = vTexto.Substring(posini, posfin - posini).Trim
                posini = PosicionCadena(0, vTexto, "Vigencia de Póliza:  Desde ")
                ' Dates are read from a fixed 14-character window and then stripped of every
                ' space, so text such as "dd/ mm/yyyy  " becomes "dd/mm/yyyy".
                vFecIni = vTexto.Substring(posini, 14).Trim
                vFecIni = vFecIni.Replace(" ", "")
                ' The end date is read a fixed 23 characters after the start date's position, so
                ' it comes out right only when the page keeps exactly that spacing.
                posini += 23
                vFecFin = vTexto.Substring(posini, 14).Trim
                vFecFin = vFecFin.Replace(" ", "")
                vMoneda = "SOL"
                posini = PosicionCadena(0, vTexto, "ObligacionNro. ")
                ' The settlement number ends at the next space, not at the end of the line.
                posfin = vTexto.IndexOf(" ", posini)
                vLIQ = vTexto.Substring(posini, posfin - posini).Trim
                posini = PosicionCadena(0, vTexto, "Póliza No. ")
                posfin = vTexto.IndexOf(vbLf, posini)
                vPoliza = vTexto.Substring(posini, posfin - posini).Trim
                posini = PosicionCadena(0, vTexto, "Prima Comercial:  ")
                posfin = vTexto.IndexOf(vbLf, posini)
                vPrima = vTexto.Substring(posini, posfin - posini).Trim

                ' IsDate follows the current culture, and a value it rejects is replaced by the
                ' fixed fallback date string before being stored.
                vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                ' vPrimaTOTAL is not read from the page in this Sub, so it goes out with whatever
                ' value it held after InicializaVariables. The trailing literals are the same for
                ' every row from this layout.
                LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                ' vLIQ is passed twice: once as the settlement and once in the fourth position.
                LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, sourceFile, vRamo, xCia)
            End If
            ' The reader is closed on both paths. The exception goes on to the caller, and a
            ' malformed page leaves no record unless the calls above already ran.
            objreader.Close()
        Catch ex As Exception
            objreader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Same last-page parsing as RIMAC_VIDALEY_AJUSTENEGATIVO, with one extra field, the total
    ''' premium including tax, which is then passed to LlenaMatriz_SP.
    ''' </summary>
    Public Sub RIMAC_VIDALEY_EXCLUSION(vFilename As String, vTipodoc As String, xCia As String)
        Dim vTexto As String
        Dim objreader As New PdfReader(vFilename)
        Dim pages As Integer = objreader.NumberOfPages
        Dim sourceFile As String = Path.GetExtension(vFilename)
        sourceFile = sourceFile.Replace(".", "").ToUpper
        vVariasPaginas = IIf(objreader.NumberOfPages > 1, "SI", "NO")
        Dim dic As New System.Collections.Generic.Dictionary(Of String, String)
        dic = objreader.Info
        Try
            Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
            vTexto = PdfTextExtractor.GetTextFromPage(objreader, pages, strategy)
            InicializaVariables()
            vRamo = "VIDA LEY"
            If vTexto.IndexOf("ObligacionNro.") > -1 Then
                posini = PosicionCadena(0, vTexto, "Contratante: ")
                posfin = vTexto.IndexOf(vbLf, posini)
                vCliente = vTexto.Substring(posini, posfin - posini).Trim
                posini = PosicionCadena(0, vTexto, "Vigencia de Póliza:  Desde ")
                vFecIni = vTexto.Substring(posini, 14).Trim
                vFecIni = vFecIni.Replace(" ", "")
                posini += 23
                vFecFin = vTexto.Substring(posini, 14).Trim
                vFecFin = vFecFin.Replace(" ", "")
                vMoneda = "SOL"
                posini = PosicionCadena(0, vTexto, "ObligacionNro. ")
                posfin = vTexto.IndexOf(" ", posini)
                vLIQ = vTexto.Substring(posini, posfin - posini).Trim
                posini = PosicionCadena(0, vTexto, "Póliza No. ")
                posfin = vTexto.IndexOf(vbLf, posini)
                vPoliza = vTexto.Substring(posini, posfin - posini).Trim
                posini = PosicionCadena(0, vTexto, "Prima Comercial:  ")
                posfin = vTexto.IndexOf(vbLf, posini)
                vPrima = vTexto.Substring(posini, posfin - posini).Trim
                posini = PosicionCadena(0, vTexto, "(Incluyen IGV):")
                ' The total runs from after "(Incluyen IGV):" to one character before the next
                ' "Sol", which drops the separator before the currency word. Without a later
                ' "Sol", the end becomes -2 and Substring throws.
                posfin = vTexto.IndexOf("Sol", posini) - 1
                vPrimaTOTAL = vTexto.Substring(posini, posfin - posini).Trim

                vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")
                LlenaMatriz_IA(vPoliza, vLIQ, "LIQ", vLIQ, vFilename, sourceFile, vRamo, xCia)
            End If
            objreader.Close()
        Catch ex As Exception
            objreader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Parses an endorsement certificate from page 1 only, using two independent marker tests. A
    ''' page that passes both produces two LlenaMatriz_IA entries, and the second test also accepts
    ''' a "VIDA LEY N° " policy label.
    ''' </summary>
    Public Sub RIMAC_VIDALEY_CONSTANCIAENDOSO_PDCREATOR(vFilename As String, vTipodoc As String, xCia As String)
        Dim vTexto As String
        Dim objreader As New PdfReader(vFilename)
        Dim pages As Integer = objreader.NumberOfPages
        Dim sourceFile As String = Path.GetExtension(vFilename)
        sourceFile = sourceFile.Replace(".", "").ToUpper
        vVariasPaginas = IIf(objreader.NumberOfPages > 1, "SI", "NO")
        Dim dic As New System.Collections.Generic.Dictionary(Of String, String)
        dic = objreader.Info
        Try

            For i As Integer = 1 To pages
                ' The loop exits on its second pass, so only the first page is ever parsed even
                ' though it is declared to run to pages.
                If i > 1 Then Exit For
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                vTexto = PdfTextExtractor.GetTextFromPage(objreader, i, strategy)
                InicializaVariables()
                vRamo = "VIDA LEY"
                ' Matches any heading starting "CONSTANCIA DE E" or "CONSTANCIA DE I". Because Or
                ' does not short-circuit, both IndexOf searches always run.
                If vTexto.IndexOf("CONSTANCIA DE E") > -1 Or vTexto.IndexOf("CONSTANCIA DE I") > -1 Then
                    vPoliza = KUTICHIY(0, posfin, vTexto, "POLIZA                 :", vbLf)
                    ' A result of "ERR" means the previous label gave nothing, so the next label
                    ' is tried. IIf evaluates both arguments, so the fallback KUTICHIY call runs
                    ' even when the first one succeeded.
                    vPoliza = IIf(vPoliza = "ERR", KUTICHIY(0, posfin, vTexto, "4315|", vbLf), vPoliza)
                    vPoliza = IIf(vPoliza = "ERR", KUTICHIY(0, posfin, vTexto, "4322|", vbLf), vPoliza)
                    ' Removes a "4315|" prefix left in the value; a "4322|" prefix stays as found.
                    vPoliza = vPoliza.Replace("4315|", "")
                    vLIQ = KUTICHIY(0, posfin, vTexto, "TRAMITE             : ", vbLf)
                    ' When there is no TRAMITE line, the policy number doubles as the settlement
                    ' number.
                    vLIQ = IIf(vLIQ = "ERR", vPoliza, vLIQ)
                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, sourceFile, vRamo, xCia)
                End If

                ' This test needs both the word and the exclusion sentence. A page whose heading
                ' already matched above is therefore recorded again when it also contains that
                ' sentence.
                If vTexto.IndexOf("CONSTANCIA") > -1 And vTexto.IndexOf("personal que se encuentra excluido de la cobertura") > -1 Then
                    vPoliza = KUTICHIY(0, posfin, vTexto, "POLIZA                 :", vbLf)
                    vPoliza = IIf(vPoliza = "ERR", KUTICHIY(0, posfin, vTexto, "4315|", vbLf), vPoliza)
                    vPoliza = IIf(vPoliza = "ERR", KUTICHIY(0, posfin, vTexto, "4322|", vbLf), vPoliza)
                    ' This extra fallback label is used only in this branch.
                    vPoliza = IIf(vPoliza = "ERR", KUTICHIY(0, posfin, vTexto, "VIDA LEY N° ", vbLf), vPoliza)
                    vPoliza = vPoliza.Replace("4315|", "")
                    vLIQ = KUTICHIY(0, posfin, vTexto, "TRAMITE             : ", vbLf)
                    vLIQ = IIf(vLIQ = "ERR", vPoliza, vLIQ)
                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, sourceFile, vRamo, xCia)
                End If

            Next

            objreader.Close()
        Catch ex As Exception
            objreader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Records page 1 when it contains "CONSTANCIA DE ENDOSO". It takes the policy after "4315|"
    ''' and reuses it as the settlement number.
    ''' </summary>
    Public Sub RIMAC_VIDALEY_CONSTANCIAEXCLUSION_PDCREATOR(vFilename As String, vTipodoc As String, xCia As String)
        Dim vTexto As String
        Dim objreader As New PdfReader(vFilename)
        Dim pages As Integer = objreader.NumberOfPages
        Dim sourceFile As String = Path.GetExtension(vFilename)
        sourceFile = sourceFile.Replace(".", "").ToUpper
        vVariasPaginas = IIf(objreader.NumberOfPages > 1, "SI", "NO")
        Dim dic As New System.Collections.Generic.Dictionary(Of String, String)
        dic = objreader.Info
        Try

            For i As Integer = 1 To pages
                If i > 1 Then Exit For
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                vTexto = PdfTextExtractor.GetTextFromPage(objreader, i, strategy)
                InicializaVariables()
                vRamo = "VIDA LEY"
                If vTexto.IndexOf("CONSTANCIA DE ENDOSO") > -1 Then
                    ' There is no "ERR" fallback here, so an "ERR" result is recorded as both the
                    ' policy and the settlement number.
                    vPoliza = KUTICHIY(0, posfin, vTexto, "4315|", vbLf)
                    vLIQ = vPoliza
                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, sourceFile, vRamo, xCia)
                End If
            Next

            objreader.Close()
        Catch ex As Exception
            objreader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as RIMAC_VIDALEY_CONSTANCIAEXCLUSION_PDCREATOR, but the trigger is "CONSTANCIA DE
    ''' AJUSTE".
    ''' </summary>
    Public Sub RIMAC_VIDALEY_CONSTANCIAAJUSTE_PDCREATOR(vFilename As String, vTipodoc As String, xCia As String)
        Dim vTexto As String
        Dim objreader As New PdfReader(vFilename)
        Dim pages As Integer = objreader.NumberOfPages
        Dim sourceFile As String = Path.GetExtension(vFilename)
        sourceFile = sourceFile.Replace(".", "").ToUpper
        vVariasPaginas = IIf(objreader.NumberOfPages > 1, "SI", "NO")
        Dim dic As New System.Collections.Generic.Dictionary(Of String, String)
        dic = objreader.Info
        Try

            For i As Integer = 1 To pages
                If i > 1 Then Exit For
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                vTexto = PdfTextExtractor.GetTextFromPage(objreader, i, strategy)
                InicializaVariables()
                vRamo = "VIDA LEY"
                If vTexto.IndexOf("CONSTANCIA DE AJUSTE") > -1 Then
                    vPoliza = KUTICHIY(0, posfin, vTexto, "4315|", vbLf)
                    vLIQ = vPoliza
                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, sourceFile, vRamo, xCia)
                End If
            Next

            objreader.Close()
        Catch ex As Exception
            objreader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the other certificate Subs, this one scans pages in order and records only the first
    ''' page containing "CONSTANCI", which matches both "CONSTANCIA" and "CONSTANCIAS". Pages before
    ''' that one are extracted and then discarded.
    ''' </summary>
    Public Sub RIMAC_VIDALEY_CONSTANCIA(vFilename As String, vTipodoc As String, xCia As String)
        Dim vTexto As String
        Dim objreader As New PdfReader(vFilename)
        Dim pages As Integer = objreader.NumberOfPages
        Dim sourceFile As String = Path.GetExtension(vFilename)
        sourceFile = sourceFile.Replace(".", "").ToUpper
        vVariasPaginas = IIf(objreader.NumberOfPages > 1, "SI", "NO")
        Dim dic As New System.Collections.Generic.Dictionary(Of String, String)
        dic = objreader.Info
        Try

            For i As Integer = 1 To pages
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                vTexto = PdfTextExtractor.GetTextFromPage(objreader, i, strategy)
                InicializaVariables()
                vRamo = "VIDA LEY"
                If vTexto.IndexOf("CONSTANCI") > -1 Then
                    ' The two-space label is tried first because "EndosoAut " is a prefix of it
                    ' and would match as well.
                    If vTexto.IndexOf("EndosoAut  ") > -1 Then
                        vLIQ = KUTICHIY(0, posfin, vTexto, "EndosoAut  ", vbLf)
                    Else
                        vLIQ = KUTICHIY(0, posfin, vTexto, "EndosoAut ", vbLf)
                    End If
                    vPoliza = KUTICHIY(0, posfin, vTexto, "VIDA LEY N°", vbLf)
                    ' "CAPA N°" is the fallback policy label when "VIDA LEY N°" gives "ERR".
                    vPoliza = IIf(vPoliza = "ERR", KUTICHIY(0, posfin, vTexto, "CAPA N°", vbLf), vPoliza)
                    vPoliza = vPoliza.Trim
                    QUITALEPARED(vPoliza)
                    ' The fallback copies vPoliza as it stands after the Trim and the QUITALEPARED
                    ' call.
                    vLIQ = IIf(vLIQ = "ERR", vPoliza, vLIQ)
                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, sourceFile, vRamo, xCia)
                    ' Stops after the first matching page, so each file yields at most one entry.
                    Exit For
                End If
            Next

            objreader.Close()
        Catch ex As Exception
            objreader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reads page 1 and, when "CONSTANCIA DE ENDOSO" appears, takes the TRAMITE and POLIZA values
    ''' by their position in the text.
    ''' </summary>
    Public Sub RIMAC_VIDALEY_CONSTANCIAENDOSO_WORD(vFilename As String, vTipodoc As String, xCia As String)
        Dim vTexto As String
        Dim objreader As New PdfReader(vFilename)
        Dim pages As Integer = objreader.NumberOfPages
        Dim sourceFile As String = Path.GetExtension(vFilename)
        sourceFile = sourceFile.Replace(".", "").ToUpper
        vVariasPaginas = IIf(objreader.NumberOfPages > 1, "SI", "NO")
        Dim dic As New System.Collections.Generic.Dictionary(Of String, String)
        dic = objreader.Info
        Try
            For i As Integer = 1 To pages
                If i > 1 Then Exit For
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                vTexto = PdfTextExtractor.GetTextFromPage(objreader, i, strategy)
                InicializaVariables()
                vRamo = "VIDA LEY"
                If vTexto.IndexOf("CONSTANCIA DE ENDOSO") > -1 Then
                    posini = PosicionCadena(0, vTexto, "TRAMITE   ")
                    ' The value starts after the first ":" that follows the label. If there is
                    ' none, IndexOf gives -1, posini becomes 0, and the value is read from the
                    ' start of the text.
                    posini = vTexto.IndexOf(":", posini) + 1
                    posfin = vTexto.IndexOf(vbLf, posini)
                    vLIQ = vTexto.Substring(posini, posfin - posini).Trim
                    posini = PosicionCadena(0, vTexto, "POLIZA  ")
                    ' The policy starts after the first "|" that follows "POLIZA  ", so any text
                    ' before the bar is skipped.
                    posini = vTexto.IndexOf("|", posini) + 1
                    posfin = vTexto.IndexOf(vbLf, posini)
                    vPoliza = vTexto.Substring(posini, posfin - posini).Trim
                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, sourceFile, vRamo, xCia)
                End If
            Next

            objreader.Close()
        Catch ex As Exception
            objreader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Variant of RIMAC_VIDALEY_CONSTANCIAENDOSO_WORD that looks for "TRAMITE" with no fixed
    ''' spacing and then finds the ":" through PosicionCadena, starting from that position.
    ''' </summary>
    Public Sub RIMAC_VIDALEY_CONSTANCIAENDOSO_WORD2013(vFilename As String, vTipodoc As String, xCia As String)
        Dim vTexto As String
        Dim objreader As New PdfReader(vFilename)
        Dim pages As Integer = objreader.NumberOfPages
        Dim sourceFile As String = Path.GetExtension(vFilename)
        sourceFile = sourceFile.Replace(".", "").ToUpper
        vVariasPaginas = IIf(objreader.NumberOfPages > 1, "SI", "NO")
        Dim dic As New System.Collections.Generic.Dictionary(Of String, String)
        dic = objreader.Info
        Try
            For i As Integer = 1 To pages
                If i > 1 Then Exit For
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                vTexto = PdfTextExtractor.GetTextFromPage(objreader, i, strategy)
                InicializaVariables()
                vRamo = "VIDA LEY"
                If vTexto.IndexOf("CONSTANCIA DE ENDOSO") > -1 Then
                    posini = PosicionCadena(0, vTexto, "TRAMITE")
                    posini = PosicionCadena(posini, vTexto, ":")
                    posfin = vTexto.IndexOf(vbLf, posini)
                    vLIQ = vTexto.Substring(posini, posfin - posini).Trim
                    ' The policy is looked up through KUTICHIY using only the "|" marker, not
                    ' anchored to a POLIZA label.
                    vPoliza = KUTICHIY(0, posfin, vTexto, "|", vbLf)
                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, sourceFile, vRamo, xCia)
                End If
            Next

            objreader.Close()
        Catch ex As Exception
            objreader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reads page 1 and, when any "CONSTANCIA" appears, takes the policy after "VIDA LEY N° ", or
    ''' after "CAPA N° " on "ERR", and uses it as the settlement number too.
    ''' </summary>
    Public Sub RIMAC_VIDALEY_CONSTANCIAENDOSO_APACHE(vFilename As String, vTipodoc As String, xCia As String)
        Dim vTexto As String
        Dim objreader As New PdfReader(vFilename)
        Dim pages As Integer = objreader.NumberOfPages
        Dim sourceFile As String = Path.GetExtension(vFilename)
        sourceFile = sourceFile.Replace(".", "").ToUpper
        vVariasPaginas = IIf(objreader.NumberOfPages > 1, "SI", "NO")
        Dim dic As New System.Collections.Generic.Dictionary(Of String, String)
        dic = objreader.Info
        Try

            For i As Integer = 1 To pages
                If i > 1 Then Exit For
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                vTexto = PdfTextExtractor.GetTextFromPage(objreader, i, strategy)
                InicializaVariables()
                vRamo = "VIDA LEY"
                If vTexto.IndexOf("CONSTANCIA") > -1 Then
                    vPoliza = KUTICHIY(0, posfin, vTexto, "VIDA LEY N° ", vbLf)
                    vPoliza = IIf(vPoliza = "ERR", KUTICHIY(0, posfin, vTexto, "CAPA N° ", vbLf), vPoliza)
                    vLIQ = vPoliza
                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, sourceFile, vRamo, xCia)
                    ' Ends the loop after recording; the i > 1 check would end it on the next pass
                    ' anyway.
                    Exit For
                End If
            Next
            objreader.Close()
        Catch ex As Exception
            objreader.Close()
            Throw
        End Try
    End Sub
End Module
