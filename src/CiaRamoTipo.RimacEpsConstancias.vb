' Reads insurer PDFs with iTextSharp and turns each recognised document into a policy number and a
' settlement value (LIQ) for later recording. Each routine extracts page text, checks for a marker
' phrase, then cuts fields out of the text by index arithmetic, keeping positions in the module's
' shared posini/posfin and results in shared fields such as vPoliza, vLIQ and vRamo.
' InicializaVariables runs before fields are filled, so values from an earlier page or file do not
' leak into the next record. Matches are handed to LlenaMatriz_IA, and the renewal routine also
' writes one LlenaMatriz_SP row per page before a single combined LlenaMatriz_IA call. Where a
' reader is opened, it is closed on both the success and error paths, and errors are rethrown.
Imports System.IO
Imports PELRETRA.General
Imports iTextSharp.text.pdf
Imports iTextSharp.text.pdf.parser
Imports System.Text.RegularExpressions

Partial Module CiaRamoTipo
    Public Sub RIMAC_EPS_EPS_INFORME_HISTORICO(vFilename As String, vTipodoc As String, xCia As String)
        ' The reader is opened outside the Try, so a missing or unreadable file raises to the
        ' caller.
        Dim reader As New PdfReader(vFilename)
        Dim paginas As Integer = reader.NumberOfPages
        Dim vtextoPDF As String
        Dim vExtension As String = System.IO.Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        ' vVariasPaginas is shared module state and is set once per file from the total page
        ' count, even in routines that read only the first page.
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")
        Dim info As New Dictionary(Of String, String)
        info = reader.Info
        Dim descripcion = IO.Path.GetFileName(vFilename)

        'poliza,fecha_inicio,fecha_fin,prima_vigencia,prima_total,liq,moneda,multiple_pag,path_archivo,nombre_asegurado,tipo_doc,PROCESADO
        Try
            ' Every page is tested, so a report whose pages each carry the marker produces one
            ' record per page, each with the same policy.
            For i As Integer = 1 To paginas
                ' A new strategy is created for each page because SimpleTextExtractionStrategy
                ' accumulates text, and reusing one would run the earlier pages' text into this
                ' page.
                Dim t1 As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                vtextoPDF = PdfTextExtractor.GetTextFromPage(reader, i, t1)

                ' Reset per page, so a page without the marker leaves nothing behind from the
                ' previous match.
                InicializaVariables()
                vRamo = "EPS"

                If vtextoPDF.IndexOf("INFORME HISTORICO DE CONTROL DE AFILIADOS") > -1 Then
                    ' The first occurrence of the word is used, which is inside the marker unless
                    ' the word appears earlier on the page.
                    posini = vtextoPDF.IndexOf("AFILIADOS")
                    posini = vtextoPDF.IndexOf(vbLf, posini) + 1
                    posfin = vtextoPDF.IndexOf(vbLf, posini)
                    ' The policy is the last space-separated token on the line after the marker.
                    ' For example, if that line reads "CONTRATO 123456", vdat ends with "123456".
                    Dim vdat() As String = Regex.Split(vtextoPDF.Substring(posini, (posfin - posini)).Trim, " ")
                    vPoliza = vdat(vdat.Length - 1)

                    ' The offset of 9 is the length of "AFILIADOS", so LIQ is whatever follows
                    ' that word on the marker line itself, trimmed.
                    posini = vtextoPDF.IndexOf("AFILIADOS") + 9
                    posfin = vtextoPDF.IndexOf(vbLf, posini)
                    vLIQ = vtextoPDF.Substring(posini, (posfin - posini)).Trim

                    ' The settlement value is passed as both the second and fourth arguments.
                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExtension, vRamo, xCia)

                End If
            Next i
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub
    Public Sub RIMAC_EPS_EPS_FACTURA(vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As New PdfReader(vFilename)
        Dim paginas As Integer = reader.NumberOfPages
        Dim vtextoPDF As String
        Dim vExtension As String = System.IO.Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")
        Dim info As New Dictionary(Of String, String)
        info = reader.Info
        Dim descripcion = IO.Path.GetFileName(vFilename)

        'poliza,fecha_inicio,fecha_fin,prima_vigencia,prima_total,liq,moneda,multiple_pag,path_archivo,nombre_asegurado,tipo_doc,PROCESADO
        Try
            For i As Integer = 1 To paginas
                Dim t1 As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                vtextoPDF = PdfTextExtractor.GetTextFromPage(reader, i, t1)

                InicializaVariables()
                vRamo = "EPS"

                If vtextoPDF.IndexOf("FACTURA ELECTRONICA") > -1 Then
                    ' If "POLIZA :" is missing, IndexOf returns -1, and the next search from -1
                    ' throws ArgumentOutOfRangeException, which propagates to the caller.
                    posini = vtextoPDF.IndexOf("POLIZA :")
                    posini = vtextoPDF.IndexOf("-", posini) + 1
                    posfin = vtextoPDF.IndexOf(" ", posini)
                    ' The policy is the text after the first dash following "POLIZA :", up to the
                    ' next space. For example, "POLIZA : 01-98765 RAMO" gives "98765".
                    vPoliza = vtextoPDF.Substring(posini, (posfin - posini)).Trim

                    posini = vtextoPDF.IndexOf("DOCUMENTO :")
                    ' The offset of 3 skips "LQ" and the character after it. For example,
                    ' "DOCUMENTO : LQ-4455 FECHA" gives "4455".
                    posini = vtextoPDF.IndexOf("LQ", posini) + 3
                    ' A space must follow the number. Otherwise posfin is -1, the Substring length
                    ' is negative, and the call throws.
                    posfin = vtextoPDF.IndexOf(" ", posini)
                    vLIQ = vtextoPDF.Substring(posini, (posfin - posini)).Trim

                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExtension, vRamo, xCia)

                End If
            Next i
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub
    Public Sub RIMAC_EPS_EPS_FACTURAPRIMA(vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As New PdfReader(vFilename)
        Dim paginas As Integer = reader.NumberOfPages
        Dim vtextoPDF As String
        Dim vExtension As String = System.IO.Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")
        Dim info As New Dictionary(Of String, String)
        info = reader.Info
        Dim descripcion = IO.Path.GetFileName(vFilename)

        'poliza,fecha_inicio,fecha_fin,prima_vigencia,prima_total,liq,moneda,multiple_pag,path_archivo,nombre_asegurado,tipo_doc,PROCESADO
        Try
            For i As Integer = 1 To paginas
                Dim t1 As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                vtextoPDF = PdfTextExtractor.GetTextFromPage(reader, i, t1)

                InicializaVariables()
                vRamo = "EPS"

                ' The marker is only the word "FACTURA", so this also accepts pages that contain
                ' "FACTURA ELECTRONICA".
                If vtextoPDF.IndexOf("FACTURA") > -1 Then
                    posini = vtextoPDF.IndexOf("TRAMITE")
                    posini = vtextoPDF.IndexOf(vbLf, posini) + 1
                    posfin = vtextoPDF.IndexOf(vbLf, posini)
                    ' The policy is the whole line that follows the line containing "TRAMITE".
                    vPoliza = vtextoPDF.Substring(posini, (posfin - posini)).Trim

                    ' This takes the first "LQ" anywhere on the page rather than one near a label,
                    ' so an earlier "LQ" in other text would be taken instead.
                    posini = vtextoPDF.IndexOf("LQ") + 3
                    posfin = vtextoPDF.IndexOf(" ", posini)
                    vLIQ = vtextoPDF.Substring(posini, (posfin - posini)).Trim

                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExtension, vRamo, xCia)

                End If
            Next i
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub
    Public Sub RIMAC_EPS_EPS_CONST_EXCLUSION(vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As New PdfReader(vFilename)
        Dim paginas As Integer = reader.NumberOfPages
        Dim vtextoPDF As String
        Dim vExtension As String = System.IO.Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")
        Dim info As New Dictionary(Of String, String)
        info = reader.Info
        Dim descripcion = IO.Path.GetFileName(vFilename)
        Dim dato As String = ""
        'poliza,fecha_inicio,fecha_fin,prima_vigencia,prima_total,liq,moneda,multiple_pag,path_archivo,nombre_asegurado,tipo_doc,PROCESADO
        Try
            For i As Integer = 1 To paginas
                Dim t1 As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                vtextoPDF = PdfTextExtractor.GetTextFromPage(reader, i, t1)

                ' vRamo is not fixed here; it comes from the page text below.
                InicializaVariables()

                If vtextoPDF.IndexOf("CONSTANCIA DE ENDOSO") > -1 Then
                    posfin = vtextoPDF.IndexOf(vbLf, 0)
                    ' Only the first line of the page is used. A page with no line feed gives
                    ' posfin -1, and Substring throws.
                    dato = vtextoPDF.Substring(0, posfin).Trim

                    ' The first line is expected to read LIQ-POLICY-BRANCH. For example,
                    ' "123-456-EPS" gives vLIQ "123", vPoliza "456" and vRamo "EPS". Fewer than
                    ' three parts throw IndexOutOfRangeException. The parts are not trimmed, so
                    ' spaces around the dashes stay in the values.
                    Dim vdato() As String = Regex.Split(dato, "-")
                    vPoliza = vdato(1)
                    vLIQ = vdato(0)
                    vRamo = vdato(2)
                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExtension, vRamo, xCia)
                End If
            Next i
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub

    Public Sub RIMAC_EPS_EPS_INF_MOV_AFILIADO(vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As New PdfReader(vFilename)
        Dim paginas As Integer = reader.NumberOfPages
        Dim vtextoPDF As String
        Dim vExtension As String = System.IO.Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")
        Dim info As New Dictionary(Of String, String)
        info = reader.Info
        Dim descripcion = IO.Path.GetFileNameWithoutExtension(vFilename).ToUpper
        ' The values come from the upper-cased file name without its extension, split on
        ' underscores, not from the PDF text.
        Dim vDatos() As String = Regex.Split(descripcion, "_")

        'poliza,fecha_inicio,fecha_fin,prima_vigencia,prima_total,liq,moneda,multiple_pag,path_archivo,nombre_asegurado,tipo_doc,PROCESADO
        Try
            For i As Integer = 1 To paginas
                Dim t1 As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                vtextoPDF = PdfTextExtractor.GetTextFromPage(reader, i, t1)

                InicializaVariables()
                vRamo = "EPS"

                ' The marker has two spaces between INFORME and MOVIMIENTO, and it must match
                ' exactly.
                If vtextoPDF.IndexOf("INFORME  MOVIMIENTO RETROACTIVO DE AFILIADOS") > -1 Then
                    vPoliza = vDatos(1)
                    ' At least four underscore-separated segments are required. For example,
                    ' "INF_12345_X_678.pdf" gives vPoliza "12345" and vLIQ "678".
                    vLIQ = vDatos(3)

                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExtension, vRamo, xCia)
                    ' Because the fields come from the file name, one record per file is enough,
                    ' and the loop stops at the first matching page.
                    Exit For
                End If
            Next i
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The PDF is never opened. The policy comes only from the file name and also serves as the
    ''' settlement. Any error is passed on and no record is written.
    ''' </summary>
    Public Sub RIMAC_EPS_EPS_INF_MOV_AFILIADO_NINGUNO(vFilename As String, vTipodoc As String, xCia As String)
        Dim vExtension As String = System.IO.Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        Dim descripcion = IO.Path.GetFileName(vFilename)
        Try
            InicializaVariables()
            ' The branch is SALUD here, unlike EPS in the PDF-reading EPS routines.
            vRamo = "SALUD"
            vPoliza = NumeroPoliza_de_Archivo(vFilename, "")
            ' The same value fills both the policy and the settlement.
            vLIQ = vPoliza

            LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExtension, vRamo, xCia)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Sub RIMAC_EPS_EPS_INF_AFILIADO(vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As New PdfReader(vFilename)
        Dim paginas As Integer = reader.NumberOfPages
        Dim vtextoPDF As String
        Dim vExtension As String = System.IO.Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")
        Dim info As New Dictionary(Of String, String)
        info = reader.Info

        'poliza,fecha_inicio,fecha_fin,prima_vigencia,prima_total,liq,moneda,multiple_pag,path_archivo,nombre_asegurado,tipo_doc,PROCESADO
        Try
            Dim t1 As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
            ' Only page 1 is read; later pages are never checked.
            vtextoPDF = PdfTextExtractor.GetTextFromPage(reader, 1, t1)

            InicializaVariables()
            vRamo = "SALUD"

            If vtextoPDF.IndexOf("INFORME DE CONTROL DE AFILIADOS") > -1 Then
                posini = PosicionCadena(0, vtextoPDF, "INFORME DE CONTROL DE AFILIADOS")
                posfin = vtextoPDF.IndexOf(vbLf, posini)
                ' LIQ runs from the position PosicionCadena returns for the marker to the end of
                ' that line.
                vLIQ = vtextoPDF.Substring(posini, (posfin - posini)).Trim

                posini = PosicionCadena(0, vtextoPDF, "MONEDA NUEVOS SOLES") + 1
                posfin = vtextoPDF.IndexOf(" ", posini)
                ' The policy starts one character after the position PosicionCadena returns for
                ' "MONEDA NUEVOS SOLES" and ends at the next space.
                vPoliza = vtextoPDF.Substring(posini, (posfin - posini)).Trim

                LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExtension, vRamo, xCia)
            End If
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub
    Public Sub RIMAC_SCTR_SALUD_CONSTANCIA_PDFIUM(vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As New PdfReader(vFilename)
        Dim paginas As Integer = reader.NumberOfPages
        Dim vtextoPDF As String
        Dim vExtension As String = System.IO.Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")
        Dim info As New Dictionary(Of String, String)
        info = reader.Info

        Try
            For i As Integer = 1 To paginas
                ' The loop exits on its second pass, so only page 1 is examined while paginas
                ' still counts every page.
                If i > 1 Then Exit For
                Dim t1 As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                vtextoPDF = PdfTextExtractor.GetTextFromPage(reader, i, t1)

                InicializaVariables()
                vRamo = "SALUD"
                If vtextoPDF.IndexOf("CONSTANCIA") > -1 Then

                    posini = 0
                    posfin = vtextoPDF.IndexOf("-")
                    ' The text is expected to open with LIQ-POLICY-..., so LIQ runs from the start
                    ' of the text to the first dash. With no dash, posfin is -1 and Substring
                    ' throws.
                    vLIQ = vtextoPDF.Substring(posini, posfin - posini).Trim
                    posini = posfin + 1

                    posfin = vtextoPDF.IndexOf("-", posini)
                    ' The policy lies between the first and second dashes. For example, "778 -
                    ' 90011 - SCTR" gives LIQ "778" and policy "90011".
                    vPoliza = vtextoPDF.Substring(posini, (posfin - posini)).Trim

                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExtension, vRamo, xCia)
                End If
            Next i
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub
    Public Sub RIMAC_SCTR_SALUD_CONSTANCIA_JASPER(vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As New PdfReader(vFilename)
        Dim paginas As Integer = reader.NumberOfPages
        Dim vtextoPDF As String
        Dim vExtension As String = System.IO.Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")
        Dim info As New Dictionary(Of String, String)
        info = reader.Info

        Try
            For i As Integer = 1 To paginas
                If i > 1 Then Exit For
                Dim t1 As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                vtextoPDF = PdfTextExtractor.GetTextFromPage(reader, i, t1)

                InicializaVariables()
                vRamo = "SALUD"
                If vtextoPDF.IndexOf("CONSTANCIA") > -1 Then

                    ' The offset of 4 skips "SCTR". The first dash in the whole text must come
                    ' after it, or the length is negative and Substring throws. For example, "SCTR
                    ' 5566-77889-X" gives LIQ "5566" and policy "77889".
                    posini = vtextoPDF.IndexOf("SCTR") + 4
                    posfin = vtextoPDF.IndexOf("-")
                    vLIQ = vtextoPDF.Substring(posini, posfin - posini).Trim
                    posini = posfin + 1

                    posfin = vtextoPDF.IndexOf("-", posini)
                    vPoliza = vtextoPDF.Substring(posini, (posfin - posini)).Trim

                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExtension, vRamo, xCia)
                End If
            Next i
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub
    Public Sub RIMAC_SCTR_SALUD_CONSTANCIA_JASPERMANUAL(vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As New PdfReader(vFilename)
        Dim paginas As Integer = reader.NumberOfPages
        Dim vtextoPDF As String
        Dim vExtension As String = System.IO.Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")
        Dim info As New Dictionary(Of String, String)
        info = reader.Info

        Try
            ' Called once before the loop; this is enough because only one page is processed.
            InicializaVariables()
            For i As Integer = 1 To paginas
                If i > 1 Then Exit For
                Dim t1 As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                vtextoPDF = PdfTextExtractor.GetTextFromPage(reader, i, t1)

                vRamo = "SALUD"
                If vtextoPDF.IndexOf("CONSTANCIA") > -1 Then

                    Dim x As Integer = 0
                    ' The policy is read first because the settlement search below uses "-" plus
                    ' this policy as its end marker, so the two calls cannot be swapped.
                    vPoliza = KUTICHIY(x, posfin, vtextoPDF, "SCTR SALUD  N° ", vbLf)
                    x = 0
                    vLIQ = KUTICHIY(x, posfin, vtextoPDF, "SCTR-", "-" & vPoliza)

                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExtension, vRamo, xCia)
                End If
            Next i
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub
    Public Sub RIMAC_SCTR_PENSION_CONSTANCIA_PDFIUM(vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As New PdfReader(vFilename)
        Dim paginas As Integer = reader.NumberOfPages
        Dim vtextoPDF As String
        Dim vExtension As String = System.IO.Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")
        Dim info As New Dictionary(Of String, String)
        info = reader.Info

        Try
            For i As Integer = 1 To paginas
                If i > 1 Then Exit For
                Dim t1 As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                vtextoPDF = PdfTextExtractor.GetTextFromPage(reader, i, t1)

                InicializaVariables()
                ' Same layout as the SALUD PDFIUM routine; only the branch value differs.
                vRamo = "PENSION"
                If vtextoPDF.IndexOf("CONSTANCIA") > -1 Then

                    posini = 0
                    posfin = vtextoPDF.IndexOf("-")
                    vLIQ = vtextoPDF.Substring(posini, posfin - posini).Trim
                    posini = posfin + 1

                    posfin = vtextoPDF.IndexOf("-", posini)
                    vPoliza = vtextoPDF.Substring(posini, (posfin - posini)).Trim

                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExtension, vRamo, xCia)
                End If
            Next i
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub
    Public Sub RIMAC_SCTR_PENSION_CONSTANCIA_JASPER(vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As New PdfReader(vFilename)
        Dim paginas As Integer = reader.NumberOfPages
        Dim vtextoPDF As String
        Dim vExtension As String = System.IO.Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")
        Dim info As New Dictionary(Of String, String)
        info = reader.Info

        Try
            For i As Integer = 1 To paginas
                If i > 1 Then Exit For
                Dim t1 As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                vtextoPDF = PdfTextExtractor.GetTextFromPage(reader, i, t1)

                InicializaVariables()
                vRamo = "PENSION"
                If vtextoPDF.IndexOf("CONSTANCIA") > -1 Then

                    ' As in the SALUD JASPER routine, the first dash must follow "SCTR", otherwise
                    ' the negative length throws.
                    posini = vtextoPDF.IndexOf("SCTR") + 4
                    posfin = vtextoPDF.IndexOf("-")
                    vLIQ = vtextoPDF.Substring(posini, posfin - posini).Trim
                    posini = posfin + 1

                    posfin = vtextoPDF.IndexOf("-", posini)
                    vPoliza = vtextoPDF.Substring(posini, (posfin - posini)).Trim

                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExtension, vRamo, xCia)
                End If
            Next i
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub
    Public Sub RIMAC_SCTR_PENSION_CONSTANCIA_JASPERMANUAL(vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As New PdfReader(vFilename)
        Dim paginas As Integer = reader.NumberOfPages
        Dim vtextoPDF As String
        Dim vExtension As String = System.IO.Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")
        Dim info As New Dictionary(Of String, String)
        info = reader.Info

        Try
            InicializaVariables()
            For i As Integer = 1 To paginas
                If i > 1 Then Exit For
                Dim t1 As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                vtextoPDF = PdfTextExtractor.GetTextFromPage(reader, i, t1)

                vRamo = "PENSION"
                If vtextoPDF.IndexOf("CONSTANCIA") > -1 Then

                    Dim x As Integer = 0
                    ' The policy marker is just "N° ", so the first such occurrence on the page is
                    ' used, unlike the longer SCTR SALUD marker.
                    vPoliza = KUTICHIY(x, posfin, vtextoPDF, "N° ", vbLf)
                    x = 0
                    ' This depends on vPoliza from the line above, which ends the settlement
                    ' search.
                    vLIQ = KUTICHIY(x, posfin, vtextoPDF, "SCTR-", "-" & vPoliza)

                    LlenaMatriz_IA(vPoliza, vLIQ, vTipodoc, vLIQ, vFilename, vExtension, vRamo, xCia)
                End If
            Next i
            reader.Close()
        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub
    Public Sub RIMAC_SCTR_SALUD_RENOVACION_JASPER_VARIOS(vFilename As String, vTipodoc As String, xCia As String)
        Dim reader As New PdfReader(vFilename)
        Dim paginas As Integer = reader.NumberOfPages
        Dim vtextoPDF As String
        Dim i As Integer = 0
        ' pase starts True and is set False when a space is found on a settlement line. It is not
        ' reset between pages, so once False it stays False for later pages.
        Dim pase As Boolean = True
        ' varLiq collects the settlement of every matching page, each followed by "/", and
        ' varPoliza keeps the last policy seen. Both feed the single summary record after the
        ' loop.
        Dim varLiq As String = ""
        Dim varPoliza As String = ""
        Dim vExtension As String = System.IO.Path.GetExtension(vFilename)
        vExtension = vExtension.Replace(".", "").ToUpper
        vVariasPaginas = IIf(reader.NumberOfPages > 1, "SI", "NO")
        Dim info As New Dictionary(Of String, String)
        info = reader.Info

        Try
            For v As Integer = 1 To paginas
                Dim t1 As ITextExtractionStrategy = New SimpleTextExtractionStrategy()
                vtextoPDF = PdfTextExtractor.GetTextFromPage(reader, v, t1)

                InicializaVariables()
                vRamo = "SALUD"
                If vtextoPDF.IndexOf("RENOVACION - LIQUIDACION") > -1 Then
                    ' The currency is fixed rather than read from the page.
                    vMoneda = "SOL"

                    posini = vtextoPDF.IndexOf("N°") + 2
                    posfin = vtextoPDF.IndexOf(vbLf, posini)
                    ' The policy is the rest of the line after the first "N°" on the page.
                    vPoliza = vtextoPDF.Substring(posini, (posfin - posini)).Trim

                    ' Two layouts are handled: one with a "LIQUIDACION DE PRIMA N°" header and one
                    ' without, which is read from around "Moneda" and "Usuario :".
                    If vtextoPDF.IndexOf("LIQUIDACION DE PRIMA N°") > -1 Then
                        posini = vtextoPDF.IndexOf("Vencimiento")
                        posini = vtextoPDF.IndexOf(vbLf, posini) + 1
                        ' The dates are taken from the line after "Vencimiento". The start date is
                        ' 10 characters, and the end date begins 14 characters later, which allows
                        ' four separator characters. Substring throws if fewer than 10 characters
                        ' remain.
                        If IsDate(vtextoPDF.Substring(posini, 10).Trim) Then
                            vFecIni = vtextoPDF.Substring(posini, 10).Trim
                            posini = posini + 14
                            vFecFin = vtextoPDF.Substring(posini, 10).Trim
                        Else
                            posini = vtextoPDF.IndexOf("TRABAJADORES DEL CONTRATANTE")
                            ' If the line after "Vencimiento" is not a date, the dates are read at
                            ' the position fPaseEnter returns for the "TRABAJADORES DEL
                            ' CONTRATANTE" anchor with 3.
                            posini = fPaseEnter(vtextoPDF, posini, 3)
                            vFecIni = vtextoPDF.Substring(posini, 10).Trim
                            posini = posini + 14
                            vFecFin = vtextoPDF.Substring(posini, 10).Trim
                        End If

                        ' The offset of 23 is the length of "LIQUIDACION DE PRIMA N°", so posini
                        ' lands just after the header.
                        posini = vtextoPDF.IndexOf("LIQUIDACION DE PRIMA N°") + 23
                        posfin = vtextoPDF.IndexOf(vbLf, posini)
                        ' Scans the header line for the first space and, if one is found, moves
                        ' posfin to it, so LIQ ends at the space or at the line end.
                        For i = posini To posfin
                            If vtextoPDF.Substring(i, 1) = " " Then
                                posfin = i
                                pase = False
                                Exit For
                            End If
                        Next i
                        vLIQ = vtextoPDF.Substring(posini, (posfin - posini)).Trim
                        ' Either way the client comes from the next line. With no space, posfin
                        ' was the line feed, so posfin + 1 starts the next line. With a space, the
                        ' search for the line feed skips the rest of the LIQ line.
                        If pase = True Then
                            posini = posfin + 1
                        Else
                            posini = vtextoPDF.IndexOf(vbLf, posini) + 1
                        End If

                        posfin = vtextoPDF.IndexOf(vbLf, posini)
                        vCliente = vtextoPDF.Substring(posini, (posfin - posini)).Trim
                    Else
                        posini = vtextoPDF.IndexOf("Moneda")
                        ' Backs up two characters from the first "/" after "Moneda" to reach the
                        ' start of a dd/mm/yyyy date. The end date again starts 14 characters
                        ' after it.
                        posini = vtextoPDF.IndexOf("/", posini) - 2
                        vFecIni = vtextoPDF.Substring(posini, 10).Trim
                        posini = posini + 14
                        vFecFin = vtextoPDF.Substring(posini, 10).Trim

                        posini = vtextoPDF.IndexOf("Usuario :")
                        posini = vtextoPDF.IndexOf(vbLf, posini) + 1
                        posfin = vtextoPDF.IndexOf(vbLf, posini)
                        ' In this layout the settlement is the line right after "Usuario :".
                        vLIQ = vtextoPDF.Substring(posini, (posfin - posini)).Trim

                        posini = vtextoPDF.IndexOf(vbLf, posini) + 1
                        ' Two line feeds are skipped, so the client is two lines below the
                        ' settlement line.
                        posini = vtextoPDF.IndexOf(vbLf, posini) + 1
                        posfin = vtextoPDF.IndexOf(vbLf, posini)
                        vCliente = vtextoPDF.Substring(posini, (posfin - posini)).Trim

                    End If

                    posini = vtextoPDF.IndexOf("Usuario :")
                    ' Both layouts read the premium at the position fPaseEnter returns for the
                    ' "Usuario :" anchor with 6, up to the end of that line.
                    posini = fPaseEnter(vtextoPDF, posini, 6)
                    posfin = vtextoPDF.IndexOf(vbLf, posini)
                    vPrima = vtextoPDF.Substring(posini, (posfin - posini)).Trim

                    ' Any date IsDate rejects is written as 01/01/1900, so LlenaMatriz_SP always
                    ' receives a value that parses.
                    vFecIni = IIf(IsDate(vFecIni), vFecIni, "01/01/1900")
                    vFecFin = IIf(IsDate(vFecFin), vFecFin, "01/01/1900")

                    varLiq += vLIQ & "/"
                    varPoliza = vPoliza

                    ' One row is written per matching page. The multi-page argument is the literal
                    ' "NO" rather than vVariasPaginas.
                    LlenaMatriz_SP(vPoliza, vFecIni, vFecFin, vPrima, vPrimaTOTAL, vLIQ, vMoneda, "NO", vFilename, _
                               vCliente, vTipodoc, vRamo, xCia, "N", "0", "0", "0", "01/01/1900", "0", "", "0", "0")

                End If
            Next v
            reader.Close()
            ' The summary is written only if at least one page matched.
            If varPoliza <> "" Then
                ' Drops the trailing "/". For example, pages with LIQ "100" and "200" give
                ' "100/200/", which becomes "100/200", and vLIQ becomes "100".
                varLiq = varLiq.Substring(0, varLiq.Length - 1)

                If varLiq.IndexOf("/") > -1 Then
                    posini = varLiq.IndexOf("/")
                    vLIQ = varLiq.Substring(0, posini)
                Else
                    vLIQ = varLiq
                End If
                ' The document type is the literal "LIQ", not vTipodoc. The full joined list goes
                ' in the fourth argument, and vRamo still holds SALUD from the last matching page.
                LlenaMatriz_IA(varPoliza, vLIQ, "LIQ", varLiq, vFilename, vExtension, vRamo, xCia)
            End If

        Catch ex As Exception
            reader.Close()
            Throw
        End Try
    End Sub

End Module
