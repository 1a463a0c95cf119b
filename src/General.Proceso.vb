' Moves a batch of PDF and XML documents from a folder into the back-office system and reports the
' outcome by mail. CLASIFICAR reads each file, gets its text and creator through ExtraeTXT_PDF,
' and fills MatrizCLA with "class#,#creator#,#path" rows. GrabarMatriz_SP and GrabarMatriz_IA walk
' the SP and IA matrices and call stored procedures for renewals, endorsements, adjustments and
' attachments, recording each item's result in the mail matrices. EnvioCorreo renders those mail
' matrices as HTML tables and sends them, and ActivaMailFacturacionXUsuario updates billing-mail
' parameters from the MAil_* flags. The matrix counters hold the index of the last filled slot,
' and -1 means the matrix is empty.
Imports System.IO
Imports System.Text.RegularExpressions
Imports iTextSharp.text.pdf
Imports iTextSharp.text.pdf.parser

Partial Module General

    ''' <summary>
    ''' Writes billing-mail parameters through CapaNegocio.Parametro. Only the OPER01 user sets
    ''' "CARTERA UNO", to the value CopiaCartaRemesa returns, and for every other user that key is
    ''' left untouched. Each MAil_* flag is then tested on its own, so several lines can be updated
    ''' in one call. A flag equal to 1 stores an empty value under its line name, and any other flag
    ''' value leaves that key as it was.
    ''' </summary>
    Public Sub ActivaMailFacturacionXUsuario()
        Dim vFacturacion As String
        Dim nEmision As New CapaNegocio.Parametro

        Select Case vUSUARIO_SACS

            Case "OPER01"

                ' CopiaCartaRemesa runs first, and its return value is what gets stored under
                ' "CARTERA UNO".
                vFacturacion = CopiaCartaRemesa()
                nEmision.ActualizaParametroMailFacturacion("CARTERA UNO", vFacturacion)

        End Select

        If MAil_EPS = 1 Then
            nEmision.ActualizaParametroMailFacturacion("EPS", "")
        End If
        If MAil_SCTR = 1 Then
            nEmision.ActualizaParametroMailFacturacion("SCTR", "")
        End If
        If MAil_VIDALEY = 1 Then
            nEmision.ActualizaParametroMailFacturacion("VIDALEY", "")
        End If
        If MAil_ASISTENCIAMEDICA = 1 Then
            nEmision.ActualizaParametroMailFacturacion("ASISTENCIAMEDICA", "")
        End If
        If MAil_RG_VEHICULAR = 1 Then
            nEmision.ActualizaParametroMailFacturacion("VEHICULOS", "")
        End If
        If MAil_RG_3D = 1 Then
            nEmision.ActualizaParametroMailFacturacion("3 D", "")
        End If
        If MAil_RG_CASCOS = 1 Then
            nEmision.ActualizaParametroMailFacturacion("CASCOS", "")
        End If
        If MAil_RG_DANOS_PATRIMONIALES = 1 Then
            nEmision.ActualizaParametroMailFacturacion("DAÑOS PATRIMONIALES", "")
        End If
        If MAil_RG_DESHONESTIDAD = 1 Then
            nEmision.ActualizaParametroMailFacturacion("DESHONESTIDAD", "")
        End If
        If MAil_RG_DOMICILIARIO = 1 Then
            nEmision.ActualizaParametroMailFacturacion("DOMICILIARIO", "")
        End If
        If MAil_RG_MULTIRIESGO_NEGOCIOS = 1 Then
            nEmision.ActualizaParametroMailFacturacion("MULTIRIESGO NEGOCIOS", "")
        End If
        If MAil_RG_RESPONSABILIDAD_CIVIL = 1 Then
            nEmision.ActualizaParametroMailFacturacion("RESPONSABILIDAD CIVIL", "")
        End If
        If MAil_RG_ROBO = 1 Then
            nEmision.ActualizaParametroMailFacturacion("ROBO", "")
        End If
        If MAil_RG_SOAT = 1 Then
            nEmision.ActualizaParametroMailFacturacion("SOAT", "")
        End If
        If MAil_RG_TODO_RIESGO_CONTRATISTAS_CAR = 1 Then
            nEmision.ActualizaParametroMailFacturacion("TODO RIESGO (CAR)", "")
        End If
        If MAil_RG_TODO_RIESGO_CONTRATISTAS_TREC = 1 Then
            nEmision.ActualizaParametroMailFacturacion("TREC", "")
        End If
        If MAil_RG_TRANSPORTE_EXPORTACION = 1 Then
            nEmision.ActualizaParametroMailFacturacion("TRANSPORTE EXPORTACION", "")
        End If
        If MAil_RG_TRANSPORTE_IMPORTACION = 1 Then
            nEmision.ActualizaParametroMailFacturacion("TRANSPORTE IMPORTACION", "")
        End If
        If MAil_RG_TRANSPORTE_NACIONAL = 1 Then
            nEmision.ActualizaParametroMailFacturacion("TRANSPORTE NACIONAL", "")
        End If


    End Sub

    ''' <summary>
    ''' Scans vDirectorioPDF and appends one MatrizCLA row per accepted file, using ContadorCLA as
    ''' the index of the last row written. A file whose extension, compared in upper case, is
    ''' neither .PDF nor .XML is ignored, because the outer Select has no Case Else.
    ''' </summary>
    Public Sub CLASIFICAR(vDirectorioPDF As String)
        Dim vExt As String = ""
        Dim vNomfile As String = ""
        Dim TIPODOC As String = ""
        Dim APP As String = ""
        Dim vClasifica As String = ""
        Dim vIdentificador As String = ""
        Dim vPosicion As Integer = 0
        Dim nBot As New CapaNegocio.Pelretra

        ' Reset to -1 so the first accepted file lands at index 0. After the loop, ContadorCLA is
        ' the last row index, or -1 when no file was accepted.
        ContadorCLA = -1
        For Each strFile As String In My.Computer.FileSystem.GetFiles(vDirectorioPDF)
            '*** Evita el ingreso de archivos de tipo excel, word, txt, etc.
            vExt = IO.Path.GetExtension(strFile)
            vNomfile = System.IO.Path.GetFileNameWithoutExtension(strFile)

            ' "//" is the unclassified sentinel: if no branch below replaces it, the PDF is not
            ' recorded. A "C_" file whose creator does not contain "Mozilla" keeps the sentinel
            ' and is dropped.
            vClasifica = "//"

            Select Case vExt.ToUpper
                Case ".PDF"
                    APP = ""
                    ' APP is passed ByRef and comes back as the PDF's Creator, or "NINGUNO" when
                    ' that entry is missing or blank. If the PDF cannot be opened, TIPODOC is
                    ' empty, APP stays "" and a message box is shown.
                    TIPODOC = ExtraeTXT_PDF(strFile, APP)
                    ' With an underscore, the identifier is everything up to and including the
                    ' first one. "AP_1234" gives "AP_", while "POLIZA_9" gives "POLIZA_" and falls
                    ' to the general classifier. Without an underscore, it is the first two
                    ' characters, or the whole name when it is shorter.
                    If vNomfile.IndexOf("_") > -1 Then
                        vPosicion = vNomfile.IndexOf("_") + 1
                        vIdentificador = vNomfile.Substring(0, vPosicion)
                    Else
                        vIdentificador = vNomfile.Substring(0, Math.Min(2, vNomfile.Length)).ToUpper
                    End If


                    ' Comparing in upper case lets "ap_1234" match "AP_" too. The prefix only
                    ' chooses which lookup runs, and the result is checked against the file name
                    ' again below.
                    Select Case vIdentificador.ToUpper
                        Case "R_"
                            ' The third argument tells the lookup which movement type to look for,
                            ' but its result is still filtered below. An R_ file that comes back
                            ' as INCLUSION is dropped, while one that comes back as an unrelated
                            ' type is kept.
                            vClasifica = nBot.Pelretra_Clasificacion_PorTipo(TIPODOC, APP, "RENOVACION")
                        Case "I_"
                            vClasifica = nBot.Pelretra_Clasificacion_PorTipo(TIPODOC, APP, "INCLUSION")
                        Case "E_"
                            vClasifica = nBot.Pelretra_Clasificacion_PorTipo(TIPODOC, APP, "EXCLUSION")
                        Case "AP_"
                            vClasifica = nBot.Pelretra_Clasificacion_PorTipo(TIPODOC, APP, "AJUSTE POSITIVO")
                        Case "AN_"
                            vClasifica = nBot.Pelretra_Clasificacion_PorTipo(TIPODOC, APP, "AJUSTE NEGATIVO")
                        Case "C_"
                            ' This is the only prefix that skips the database lookup, so its class
                            ' is fixed and TIPODOC is not used.
                            If APP.IndexOf("Mozilla") > -1 Then vClasifica = "MILAVAN/CORREO/CARTA"
                        Case Else
                            vClasifica = nBot.Pelretra_Clasificacion(TIPODOC, APP)
                    End Select

                    If vClasifica <> "//" Then

                        ' Arr(2) is read below, so every classification that reaches this point
                        ' must have at least three "/" segments, as in "MILAVAN/CORREO/CARTA".
                        Dim Arr() As String = Regex.Split(vClasifica, "/")

                        ' Arr(2) is the third "/" segment of the classification. Renewals,
                        ' inclusions, exclusions and adjustments are kept only when the file name
                        ' has the matching prefix, so an unprefixed file classified as RENOVACION
                        ' is dropped. Any other type, e.g. "MILAVAN/CORREO/CARTA" giving "CARTA",
                        ' is kept whatever the name.
                        Select Case Arr(2)
                            Case "RENOVACION"
                                If vNomfile.ToUpper.StartsWith("R_") Then
                                    ContadorCLA += 1
                                    ' Each row joins the classification, the creator and the full
                                    ' file path with "#,#". Every accepted case below uses this
                                    ' same layout.
                                    MatrizCLA(ContadorCLA) = vClasifica & "#,#" & APP & "#,#" & strFile
                                End If
                            Case "INCLUSION"
                                If vNomfile.ToUpper.StartsWith("I_") Then
                                    ContadorCLA += 1
                                    MatrizCLA(ContadorCLA) = vClasifica & "#,#" & APP & "#,#" & strFile
                                End If
                            Case "EXCLUSION"
                                If vNomfile.ToUpper.StartsWith("E_") Then
                                    ContadorCLA += 1
                                    MatrizCLA(ContadorCLA) = vClasifica & "#,#" & APP & "#,#" & strFile
                                End If
                            Case "AJUSTE POSITIVO"
                                If vNomfile.ToUpper.StartsWith("AP_") Then
                                    ContadorCLA += 1
                                    MatrizCLA(ContadorCLA) = vClasifica & "#,#" & APP & "#,#" & strFile
                                End If
                            Case "AJUSTE NEGATIVO"
                                If vNomfile.ToUpper.StartsWith("AN_") Then
                                    ContadorCLA += 1
                                    MatrizCLA(ContadorCLA) = vClasifica & "#,#" & APP & "#,#" & strFile
                                End If
                            Case Else
                                ContadorCLA += 1
                                MatrizCLA(ContadorCLA) = vClasifica & "#,#" & APP & "#,#" & strFile

                        End Select

                    End If


                ' XML files are not read. They always get creator "Microsoft" and class
                ' "MILAVAN/FACTURACION/XML", and they are always recorded.
                Case ".XML"
                    APP = "Microsoft"
                    vClasifica = "MILAVAN/FACTURACION/XML"
                    ContadorCLA += 1
                    MatrizCLA(ContadorCLA) = vClasifica & "#,#" & APP & "#,#" & strFile
            End Select

        Next
    End Sub

    ''' <summary>
    ''' Builds an HTML report from the SP and IA mail matrices and sends it through
    ''' Correo.EnviarCorreo with the "SENDGRID" option. HoraInicio is the batch start, and the end
    ''' is Date.Now at the time this runs. Both times, plus the elapsed time from
    ''' Procedimientos.sTiempo, go into the subject that is sent, while the HTML title uses the
    ''' shorter subject without times.
    ''' </summary>
    Public Sub EnvioCorreo(HoraInicio As Date)
        Dim dataMail As New DataTable
        Dim dataAutoriza As New DataTable
        Dim nEmision As New CapaNegocio.Parametro
        Dim correoDe As String
        Dim correoPara As String
        Dim correoCC As String
        Dim asunto As String
        Dim correoHTML As String
        Dim cuerpo As String

        Dim i, j As Integer
        Dim vPara As String = ""

        correoHTML = nEmision.DevuelveValor("001000")
        ' The title is replaced first and the body last, after all table rows are built, so text
        ' placed in the title cannot be touched by the body replacement.
        correoHTML = "<HTML><BODY BGCOLOR='FFFFFF'> [#TITULO#] [#CUERPO#] </BODY></HTML>"

        asunto = "PELRETRA / " & Format(Date.Today, "dd/MM/yyyy") & " / Revisar renovaciones"

        '---------------------------
        '---   Enviar Mensaje   ----
        '---------------------------
        correoHTML = correoHTML.Replace("[#TITULO#]", asunto)

        Dim vmensaje As String = ""

        cuerpo = "Estimado Colaborador: <br>Por favor revisar la siguiente renovaciones ó anexos adheridas al SACS desde el PELRETRA:<br> "
        Dim vmatris As String = ""
        ' A count of -1 means there are no SP rows, and then this table and its header are left
        ' out entirely.
        If cMtz_SPMail >= 0 Then
            ' VB array bounds are upper indexes, so this array has cMtz_SPMail + 1 slots, the same
            ' number Array.Copy takes from vMtz_SPMail. Sorting the copy leaves the shared matrix
            ' in its original order.
            Dim SacsMatriz(cMtz_SPMail) As String

            Array.Copy(vMtz_SPMail, SacsMatriz, cMtz_SPMail + 1)
            ' Array.Sort compares whole row strings, so rows group by their first "#,#" field and
            ' then by what follows it.
            Array.Sort(SacsMatriz)

            cuerpo = cuerpo & "<table style='width:70% ; border:1'> " & _
                             "<tr style='background-color: #ff5e56; font-weight: bold'> " & _
                             "<th><font color='#ffffff'>Compañia</font></th> " & _
                             "<th><font color='#ffffff'>Ramo</font></th> " & _
                             "<th><font color='#ffffff'>Cliente</font></th>" & _
                             "<th><font color='#ffffff'>Poliza</font></th>" & _
                             "<th><font color='#ffffff'>Nro.Cupón</font></th>" & _
                             "<th><font color='#ffffff'>Liquidación</font></th>" & _
                             "<th><font color='#ffffff'>Carta Remesa</font></th>" & _
                             "<th><font color='#ffffff'>Mensaje</font></th></tr>"

            vmatris = ""
            For j = 0 To cMtz_SPMail
                vmatris = vmatris & "<tr>"
                ' Each "#,#" field becomes one cell, so the number of cells follows the row's own
                ' field count, not the eight headers above.
                Dim Arr() As String = Regex.Split(SacsMatriz(j), "#,#")


                For Each item As String In Arr
                    vmatris = vmatris & "<td>" & item & "</td>"
                Next
                vmatris = vmatris & "</tr>"
            Next

            cuerpo = cuerpo & vmatris
            cuerpo = cuerpo & "</table> <br> <br>"
        End If

        ' The IA table is built the same way, but straight from vMtz_IAMail and unsorted, so its
        ' rows keep the order in which they were added.
        If cMtz_IAMail >= 0 Then
            cuerpo = cuerpo & "<table style='width:70% ; border:1'> " & _
                             "<tr style='background-color: #ff5e56; font-weight: bold'> " & _
                             "<th><font color='#ffffff'>Compañia</font></th> " & _
                             "<th><font color='#ffffff'>Poliza</font></th>" & _
                             "<th><font color='#ffffff'>Tipo Doc</font></th>" & _
                             "<th><font color='#ffffff'>Nro</font></th>" & _
                             "<th><font color='#ffffff'>Mensaje</font></th></tr>"

            vmatris = ""
            For j = 0 To cMtz_IAMail
                vmatris = vmatris & "<tr>"
                Dim Arr() As String = Regex.Split(vMtz_IAMail(j), "#,#")


                For Each item As String In Arr
                    vmatris = vmatris & "<td>" & item & "</td>"
                Next
                vmatris = vmatris & "</tr>"
            Next

            cuerpo = cuerpo & vmatris
            cuerpo = cuerpo & "</table> <br> <br>"
        End If

        cuerpo = cuerpo & "Atentamente,<br><br>"
        cuerpo = cuerpo & "Sistemas TI" & "<br> <br>"
        correoHTML = correoHTML.Replace("[#CUERPO#]", cuerpo)
        '---------------------------
        '---------------------------
        If vAMBIENTE = "PRODUCCION" Then
            Select Case vUSUARIO_SACS.ToUpper
                Case "ADMIN", "ADM"
                    correoDe = "soporte@empresa.example"
                    correoPara = "revisor@empresa.example"
                Case "OPER02"
                    correoDe = "oper02@empresa.example"
                    correoPara = "revisor@empresa.example"
                Case "OPER03"
                    correoDe = "oper03@empresa.example"
                    correoPara = "revisor@empresa.example"
                Case "OPER04"
                    correoDe = "oper04@empresa.example"
                    ' Multiple To recipients are passed as one comma-separated string.
                    correoPara = "revisor@empresa.example,oper03@empresa.example"
                Case "OPER05"
                    correoDe = "oper05@empresa.example"
                    correoPara = "revisor@empresa.example,oper03@empresa.example"
                Case "OPER06"
                    correoDe = "oper06@empresa.example"
                    correoPara = "revisor@empresa.example,oper03@empresa.example"
                Case "OPER07"
                    correoDe = "rhumanos@empresa.example"
                    correoPara = "revisor@empresa.example,oper03@empresa.example"
                Case "OPER01"
                    correoDe = "oper01@empresa.example"
                    correoPara = "revisor@empresa.example,oper03@empresa.example"
                Case "OPER08"
                    correoDe = "rgenerales@empresa.example"
                    correoPara = "revisor@empresa.example,oper02@empresa.example"
                Case "OPER09"
                    correoDe = "rgenerales@empresa.example"
                    correoPara = "revisor@empresa.example,oper02@empresa.example"
                Case "OPER10"
                    correoDe = "oper10@empresa.example"
                    correoPara = "revisor@empresa.example,oper02@empresa.example"
                Case "OPER11"
                    correoDe = "oper11@empresa.example"
                    correoPara = "revisor@empresa.example"
                Case Else
                    correoDe = "soporte@empresa.example"
                    correoPara = ""
            End Select
        Else
            correoDe = "soporte@empresa.example"
            correoPara = ""
        End If

        ' No copy recipients are set for any user.
        correoCC = ""

        Dim fechaFin As Date = Date.Now
        Dim DifTiempo As New TimeSpan
        Dim vTiempo As String = ""
        Dim n As Double = 0

        vTiempo = Procedimientos.sTiempo(HoraInicio, fechaFin)
        ' The subject sent here adds the start time, the end time and the elapsed seconds to
        ' asunto.
        Correo.EnviarCorreo("SENDGRID", correoDe, "", correoHTML, asunto & " / " & HoraInicio & " - " & fechaFin & " --> Tiempo de Proceso:" & vTiempo & " seg. ", correoDe, correoPara, correoCC, "")
    End Sub

    ''' <summary>
    ''' Writes a .txt file beside each PDF in vDir containing the extracted text of all its pages.
    ''' It uses the single-argument ExtraeTXT_PDF, so apostrophes are kept and no creator is read.
    ''' Other extensions, including the .txt files this creates, are skipped.
    ''' </summary>
    Public Sub PasarArchivoTEXTO(vDir As String)
        Dim vExt As String = ""
        Dim vNomfile As String = ""
        Dim vArchivo As String = ""
        Dim fs As StreamWriter

        For Each strFile As String In My.Computer.FileSystem.GetFiles(vDir)
            vExt = IO.Path.GetExtension(strFile)
            vNomfile = System.IO.Path.GetFileNameWithoutExtension(strFile)
            Select Case vExt.ToUpper
                Case ".PDF"
                    vArchivo = vDir & "\" & vNomfile & ".txt"
                    ' File.AppendText would add to an existing file, so an earlier .txt with the
                    ' same name is deleted first to get a fresh copy.
                    If File.Exists(vArchivo) Then File.Delete(vArchivo)

                    fs = File.AppendText(vArchivo)
                    ' If extraction fails, the text is "", so an empty .txt is still written after
                    ' the error box is shown.
                    fs.Write(ExtraeTXT_PDF(strFile))
                    fs.Flush()
                    fs.Close()
                Case Else
                    Continue For
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Returns the text of every page, each wrapped between an INI PAG.n and a FIN PAG.n marker
    ''' line, with pages numbered from 1 as iText requires. On any exception it returns "" and shows
    ''' the exception's Source in a message box.
    ''' </summary>
    Private Function ExtraeTXT_PDF(filename As String) As String

        Try
            Dim pdfReader As New PdfReader(filename)
            Dim numberOfPages As Integer = pdfReader.NumberOfPages 'Total Number of pages in PDF
            Dim Result As String = ""
            Dim metaData As New Dictionary(Of String, String)()

            metaData = pdfReader.Info

            'Read Text in All Pages
            For page As Integer = 1 To numberOfPages
                ' A new strategy is created for each page because SimpleTextExtractionStrategy
                ' accumulates what it reads; reusing one would carry text from earlier pages into
                ' later ones.
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()

                Result += "**********************    INI PAG." & page.ToString & "    ****************************" & ControlChars.NewLine
                Result += PdfTextExtractor.GetTextFromPage(pdfReader, page, strategy)
                Result += ControlChars.NewLine & "**********************    FIN PAG." & page.ToString & "    ****************************" & ControlChars.NewLine
            Next

            pdfReader.Close()
            Return Result

        Catch excError As System.Exception
            ExtraeTXT_PDF = ""
            MsgBox(excError.Source, MsgBoxStyle.Critical, "PELRETRA")
        End Try

    End Function

    ''' <summary>
    ''' Does the same page-by-page extraction as the overload above, but also returns the PDF
    ''' creator through APP and strips single quotes from the result. APP is written only after the
    ''' file opens; if PdfReader fails, APP keeps the caller's value and the result is "".
    ''' </summary>
    Public Function ExtraeTXT_PDF(filename As String, ByRef APP As String) As String
        Dim pdfReader As PdfReader = Nothing

        Try
            pdfReader = New PdfReader(filename)
            Dim numberOfPages As Integer = pdfReader.NumberOfPages 'Total Number of pages in PDF
            Dim Result As String = ""
            Dim metaData As New Dictionary(Of String, String)()

            metaData = pdfReader.Info

            ' Info is the PDF document-information dictionary. A missing Creator and a
            ' whitespace-only one both become "NINGUNO", so a file that opens never returns an
            ' empty creator.
            If metaData.ContainsKey("Creator") Then
                APP = metaData("Creator")
                If APP.Trim.Length = 0 Then APP = "NINGUNO"
            Else
                APP = "NINGUNO"
            End If

            'Read Text in All Pages
            For page As Integer = 1 To numberOfPages
                Dim strategy As ITextExtractionStrategy = New SimpleTextExtractionStrategy()

                Result += "**********************    INI PAG." & page.ToString & "    ****************************" & ControlChars.NewLine
                Result += PdfTextExtractor.GetTextFromPage(pdfReader, page, strategy)
                Result += ControlChars.NewLine & "**********************    FIN PAG." & page.ToString & "    ****************************" & ControlChars.NewLine
            Next

            ' Every apostrophe is removed, so "it's" comes back as "its". This is the one way this
            ' overload's text differs from the other's.
            Result = Result.Replace("'", "")
            ExtraeTXT_PDF = Result
            pdfReader.Close()
            Return ExtraeTXT_PDF

        Catch excError As System.Exception
            ' The reader is closed here as well, because the exception may come after the file was
            ' opened.
            If pdfReader IsNot Nothing Then pdfReader.Close()
            ExtraeTXT_PDF = ""
            MsgBox(excError.Source, MsgBoxStyle.Critical, "PELRETRA")
        End Try

    End Function

    ''' <summary>
    ''' Sends each SP matrix row, from 0 to cMtz_SP, to the stored-procedure layer according to its
    ''' classification. Whatever the outcome, it records one mail row per item through
    ''' LlenaMatriz_SPMAIL. AsignaVariablesSP fills all locals ByRef from row j, and ValidaVariables
    ''' must return "OK" before anything is written. The final message is "OK", a validation message
    ''' prefixed with the file name, or a procedure error prefixed with the file name and " / SACS:
    ''' ".
    ''' </summary>
    Public Sub GrabarMatriz_SP()
        Dim vMensaje As String = ""
        Dim nSp As New CapaNegocio.StoreProcedure
        Dim vpoliza As String = ""
        Dim vCia As String = ""
        Dim vRamo As String = ""
        Dim vMoneda As String = ""
        Dim vTieneEmision As String = ""
        Dim vLIQ As String = ""
        Dim vfecha_desde As Date
        Dim vfecha_hasta As Date
        Dim vPrima As Double
        Dim vPrimaTOTAL As Double
        Dim vPrimaPoliza As Double
        Dim vArchivo_PDF As String = ""
        Dim vclasificacion As String = ""
        Dim vCliente As String = ""
        Dim vFinanciado As String = ""
        Dim vInicial As Double
        Dim vnumeroCupon As String = ""
        Dim vImportePrimeraLetra As Double
        Dim vFechaVencimiento As Date
        Dim vSumaAsegurada As Double
        Dim vInteres As Double
        Dim vObs As String = ""
        Dim vtipoSOAT As String = ""
        Dim vMensajesSacs As String = ""

        ' -1 means the SP matrix is empty, so there is nothing to write.
        If cMtz_SP = -1 Then Exit Sub


        For j As Integer = 0 To cMtz_SP
            Call AsignaVariablesSP(j, vpoliza, vfecha_desde, vfecha_hasta, vPrima, vPrimaTOTAL, vLIQ, vMoneda, vTieneEmision, _
                                   vArchivo_PDF, vCliente, vclasificacion, vRamo, vCia, vFinanciado, vInicial, _
                                   vnumeroCupon, vImportePrimeraLetra, vFechaVencimiento, vSumaAsegurada, vObs, vInteres, vPrimaPoliza)

            vMensaje = ValidaVariables(vpoliza, vCia, vRamo, vMoneda, vTieneEmision, vLIQ, vPrima, vfecha_desde, vfecha_hasta, vObs)

            If vMensaje = "OK" Then

                Select Case vclasificacion
                    Case "RENOVACION"

                        If vRamo = "SOAT" Then

                            Dim antA As Integer = 0
                            Dim antB As Integer = 0
                            ' For SOAT, the value KUTICHIY returns for the markers "PLACA:" and
                            ' "//" in vObs is passed to RenumeraSOAT. The policy string is not
                            ' split.
                            vtipoSOAT = KUTICHIY(antA, antB, vObs, "PLACA:", "//")

                            vMensaje = nSp.RenumeraSOAT(vtipoSOAT, vCia, vpoliza)

                            ' A failed renumbering jumps past the renewal, so the renewal is not
                            ' attempted and AsignarRamos_paraMail is not called for this item.
                            If vMensaje <> "OK" Then GoTo SalirD1

                        Else
                            Dim Arr() As String
                            ' Non-SOAT policies may carry "old//new", and the part after "//"
                            ' becomes the policy that is renewed. For example, "123//456" calls
                            ' Renumera("123", "456") and then renews 456, while "//456" and
                            ' "456//456" skip the renumbering and only renew 456.
                            If vpoliza.IndexOf("//") > -1 Then
                                Arr = Regex.Split(vpoliza, "//")
                                vpoliza = Arr(1)

                                If Arr(0).Length > 0 And Arr(0).Trim <> Arr(1).Trim Then
                                    vMensaje = nSp.Renumera(Arr(0), vpoliza)
                                    If vMensaje <> "OK" Then GoTo SalirD1
                                End If
                            End If
                        End If

                        ' Runs for SOAT and non-SOAT renewals alike, once any renumbering has
                        ' returned "OK".
                        vMensaje = nSp.RenovacionPoliza(vpoliza, vfecha_desde, vfecha_hasta, vPrima, vLIQ, vMoneda, vTieneEmision, _
                                                        vRamo, vUSUARIO_SACS, vFinanciado, vInicial, vnumeroCupon, _
                                                        vImportePrimeraLetra, vFechaVencimiento, vSumaAsegurada, vObs, _
                                                        vInteres, vMensajesSacs, vPrimaPoliza)

                    ' Inclusions and exclusions share one procedure, which learns which of the two
                    ' it is from vclasificacion. This is the only call that also receives the
                    ' total premium, vPrimaTOTAL.
                    Case "INCLUSION", "EXCLUSION"

                        vMensaje = nSp.EndosoPoliza(vpoliza, vclasificacion, vPrima, vPrimaTOTAL, vLIQ, vMoneda, vTieneEmision, vRamo,
                                                    vUSUARIO_SACS, vObs, vMensajesSacs)
                    Case "AJUSTE POSITIVO", "AJUSTE NEGATIVO"
                        vMensaje = nSp.AjustePoliza(vpoliza, vclasificacion, vPrima, vLIQ, vMoneda, vTieneEmision, _
                                                    vRamo, vUSUARIO_SACS, vMensajesSacs)
                End Select
                ' Reached even when the procedure above failed. It is also reached for a
                ' classification that matches no case, where vMensaje is still "OK" from
                ' validation.
                Call AsignarRamos_paraMail(vRamo)

' Target of the GoTo jumps taken when a renumbering fails.
SalirD1:
                If vMensaje <> "OK" Then
                    ' When fExistWord matches "Existe el número de liquidación", the error is not
                    ' passed to LlenaMatriz_IAERROR, and the mail row gets the message without the
                    ' file-name prefix.
                    If Not (fExistWord(vMensaje, "Existe el número de liquidación")) Then
                        Call LlenaMatriz_IAERROR(vpoliza, vLIQ, vclasificacion, vArchivo_PDF, vMensaje)
                        vMensaje = IO.Path.GetFileName(vArchivo_PDF) & " / SACS: " & vMensaje
                    End If
                End If
            Else
                vMensaje = IO.Path.GetFileName(vArchivo_PDF) & " / " & vMensaje
            End If

            ' Every item, valid or not, gets a mail row, so the report lists all the items
            ' processed.
            Call LlenaMatriz_SPMAIL(vCia, vRamo, vCliente, vpoliza, vnumeroCupon, vLIQ, vMensajesSacs, vMensaje)
        Next

        Exit Sub

    End Sub

    ''' <summary>
    ''' Uploads each IA matrix row, from 0 to cMtz_IA, as an attachment. Rows for which
    ''' AdjuntosconError does not return "OK" are neither uploaded nor mailed, but they are still
    ''' handed to LlenaMatriz_Moverfiles. For the other rows, a successful upload also goes to
    ''' LlenaMatriz_Moverfiles, while a failed upload or a failed validation produces only a mail
    ''' row, with the file name prefixed.
    ''' </summary>
    Public Sub GrabarMatriz_IA()
        Dim vMensaje As String = ""
        Dim nSp As New CapaNegocio.StoreProcedure
        Dim vpoliza As String = ""
        Dim vRamo As String = ""
        Dim vArchivo_Rigido As String = ""
        Dim vClasificacion As String = ""
        Dim vTipoDocumento As String = ""
        Dim vLIQ As String = ""
        Dim vMensajeSacs As String = ""
        Dim vCia As String = ""
        Dim Arr() As String


        If cMtz_IA = -1 Then Exit Sub

        For j As Integer = 0 To cMtz_IA
            Call AsignaVariablesIA(j, vpoliza, vLIQ, vClasificacion, vArchivo_Rigido, vMensajeSacs, vTipoDocumento, vRamo, vCia)

            ' Only the part after "//" is kept as the policy. Unlike renewals, no renumbering is
            ' done here.
            If vpoliza.IndexOf("//") > -1 Then
                Arr = Regex.Split(vpoliza, "//")
                vpoliza = Arr(1)
            End If

            ' Validation runs before the AdjuntosconError check, but its result only matters when
            ' that check returns "OK".
            vMensaje = ValidaVariablesIA(vpoliza, vLIQ, vArchivo_Rigido)

            If AdjuntosconError(vpoliza, vLIQ) = "OK" Then

                If vMensaje = "OK" Then

                    ' "MILAVAN" items go through the letter upload. Everything else is described
                    ' as "TipoDocumento: Clasificacion".
                    If vCia = "MILAVAN" Then
                        vMensaje = nSp.IncluirAdjuntoCarta(vpoliza, vLIQ, vClasificacion, vArchivo_Rigido, vMensajeSacs)
                    Else
                        vMensaje = nSp.IncluirAdjunto(vpoliza, vLIQ, vTipoDocumento & ": " & vClasificacion, vArchivo_Rigido, vMensajeSacs, vAMBIENTE, vUSUARIO_SACS)
                    End If


                    If vMensaje = "OK" Then
                        Call AsignarRamos_paraMail(vRamo)
                        ' LlenaMatriz_Moverfiles is called only after a successful upload, so a
                        ' file whose upload failed is not passed to it here.
                        Call LlenaMatriz_Moverfiles(vArchivo_Rigido, vTipoDocumento)
                    Else
                        vMensaje = IO.Path.GetFileName(vArchivo_Rigido) & " / SACS: " & vMensaje
                    End If

                Else
                    vMensaje = IO.Path.GetFileName(vArchivo_Rigido) & " / " & vMensaje
                End If


                ' Each row that passes the AdjuntosconError check gets exactly one mail row,
                ' whether it succeeded or failed.
                Call LlenaMatriz_IAMAIL(vCia, vpoliza, vTipoDocumento, vLIQ, vMensaje)
            Else
                Call LlenaMatriz_Moverfiles(vArchivo_Rigido, vTipoDocumento)
            End If

        Next

        Exit Sub

    End Sub

End Module
