Imports System.IO
Imports iTextSharp.text.pdf
Imports iTextSharp.text.pdf.parser
Imports System.Text.RegularExpressions
Imports System.Runtime.InteropServices
Imports CapaNegocio

''' <summary>
''' Public module state and helpers: callers append "#,#"-separated records to the vMtz_ arrays
''' through the LlenaMatriz_ routines, and the move, mail and validation routines read or use those
''' records later.
''' </summary>
Module Procedimientos

    '* Declaracion de Matriz
    Public vMatriz(400) As String
    Public vMatrizANX(400) As String
    '* Declaracion de Contador
    Public cMtz_SP As Integer 'Matriz de SP
    ''' <summary>
    ''' Each counter is increased before its slot is written, so it holds the index of the last
    ''' record stored in the matching vMtz_ array.
    ''' </summary>
    Public cMtz_IA As Integer 'Matriz de IA
    Public cMtz_IAERROR As Integer 'Matriz de IAERROR
    Public cMtz_SPMail As Integer 'Matriz de SP-MAIL
    Public cMtz_IAMail As Integer 'Matriz de IA-MAIL
    Public cMtz_Moverfiles As Integer 'Matriz de MoverFiles

    '* Declaracion de vMatrices
    Public vMtz_SP(400) As String
    ''' <summary>
    ''' A declared bound of 400 gives 401 slots (0 to 400), and each filled slot is one record whose
    ''' fields are joined with the literal "#,#".
    ''' </summary>
    Public vMtz_IA(400) As String
    Public vMtz_IAERROR(400) As String
    Public vMtz_SPMail(400) As String
    Public vMtz_IAMail(400) As String
    ''' <summary>
    ''' MoverArchivosPELRETRA reads this array and splits each entry into two fields: the full
    ''' source path and the document type.
    ''' </summary>
    Public vMtz_MoverFiles(600) As String


    '* Procedimiento para llenar matriz de IAERROR
    Sub LlenaMatriz_IAERROR(xPoliza As String, xLIQ As String, xTipoDocumento As String, xFilename As String, xTipoError As String)
        ' Because the counter is raised first, the first call after the counter starts at zero
        ' writes slot 1, not slot 0.
        cMtz_IAERROR = cMtz_IAERROR + 1
        ' The "#,##,#" piece puts an empty field between the file name and the error type, so a
        ' split on "#,#" gives six fields: the error type is at index 5 and index 4 is blank.
        vMtz_IAERROR(cMtz_IAERROR) = xPoliza & "#,#" & xLIQ & "#,#" & xTipoDocumento & "#,#" & xFilename & "#,##,#" & xTipoError
    End Sub

    '* Buscar una poliza y un liq en una matriz retorna true if or false not
    Public Function buscaPolizaLiquidacion_Matriz(Matriz As String(), bPoliza As String, bLiq As String) As Boolean
        ' Starts at False and becomes True on any hit; the loop keeps going after a match, so a
        ' later entry cannot reset it.
        buscaPolizaLiquidacion_Matriz = False
        For Each str As String In Matriz
            ' The arrays are filled from the low slots upward, so the first Nothing slot is taken
            ' as the end of the data and later slots are not read.
            If IsNothing(str) = True Then Exit For
            ' This is a substring test on the whole record, not a field-by-field compare. A policy
            ' "12" matches a record holding "5123", and the two values may be found in different
            ' fields.
            If str.IndexOf(bPoliza) > -1 And str.IndexOf(bLiq) > -1 Then buscaPolizaLiquidacion_Matriz = True
        Next
    End Function

    '* Procedimiento para llenar una Liquidacion
    Sub LlenaLiquidaciones(xPoliza As String, xFecIni As String, xFecFin As String, xPrima As String, xPrimaTOTAL As String, xLIQ As String, xMoneda As String, xTieneEmision As String, xFilename As String, xCliente As String, xTipoDocumento As String, xRamo As String, xCia As String, Optional XFinanciado As String = "N", Optional Xinicial As String = "0", Optional Xncupon As String = "0", Optional Ximporteprimeraletra As String = "0", Optional Xfechavencimiento As String = "01/01/1900", Optional XSumaAsegurada As String = "0", Optional XObs As String = "", Optional XInteres As String = "0", Optional xPrimaPoliza As String = "0")
        ' A date that does not parse becomes the "01/01/1900" marker, which ValidaVariables later
        ' reports as an empty date.
        xFecIni = IIf(IsDate(xFecIni) = True, xFecIni, "01/01/1900")
        xFecFin = IIf(IsDate(xFecFin) = True, xFecFin, "01/01/1900")

        Dim oLiq As New cLiquidacion
        ' Coupon "1" starts a new installment series, so the shared Liquidaciones list is emptied
        ' before the first coupon is added. Coupons 2, 3 and so on then build up the same list.
        If Xncupon = "1" Then Liquidaciones.Clear() ' Limpia Lista
        ' For the VEHICULOS line of business the currency is forced to "DOL", whatever was passed
        ' in.
        If xRamo = "VEHICULOS" Then xMoneda = "DOL"

        oLiq.NroPoliza = xPoliza
        oLiq.FecIni = xFecIni
        oLiq.FecFin = xFecFin
        oLiq.Prima = xPrima
        oLiq.LIQ = xLIQ
        oLiq.Moneda = xMoneda
        oLiq.TieneEmision = xTieneEmision
        oLiq.FileName = xFilename
        oLiq.Cliente = xCliente
        oLiq.TipoDocuento = xTipoDocumento
        oLiq.Ramo = xRamo
        oLiq.CIA = xCia
        oLiq.Financiado = XFinanciado
        oLiq.Inicial = Xinicial
        oLiq.NroCupon = Xncupon
        oLiq.Importeprimeraletra = Ximporteprimeraletra
        oLiq.FechaVencimiento = Xfechavencimiento
        oLiq.SumaAsegurada = XSumaAsegurada
        oLiq.OBS = XObs
        oLiq.Interes = XInteres
        oLiq.PrimaTotal = xPrimaTOTAL

        ' The list is later read by LlenaMatriz_SP_de_Liquidacion, which turns each stored coupon
        ' into one SP record.
        Liquidaciones.Add(oLiq)

    End Sub
    '* Procedimiento para llenar matriz de SP
    Sub LlenaMatriz_SP(xPoliza As String, xFecIni As String, xFecFin As String, xPrima As String, xPrimaTOTAL As String, xLIQ As String, xMoneda As String, xTieneEmision As String, xFilename As String, xCliente As String, xTipoDocumento As String, xRamo As String, xCia As String, Optional XFinanciado As String = "N", Optional Xinicial As String = "0", Optional Xncupon As String = "0", Optional Ximporteprimeraletra As String = "0", Optional Xfechavencimiento As String = "01/01/1900", Optional XSumaAsegurada As String = "0", Optional XObs As String = "", Optional XInteres As String = "0", Optional xPrimaPoliza As String = "0")
        xFecIni = IIf(IsDate(xFecIni) = True, xFecIni, "01/01/1900")
        xFecFin = IIf(IsDate(xFecFin) = True, xFecFin, "01/01/1900")

        If xRamo = "VEHICULOS" Then xMoneda = "DOL"

        cMtz_SP = cMtz_SP + 1
        vMtz_SP(cMtz_SP) = xPoliza & "#,#" _
                        & xFecIni & "#,#" _
                        & xFecFin & "#,#" _
                        & xPrima & "#,#" _
                        & xPrimaTOTAL & "#,#" _
                        & xLIQ & "#,#" _
                        & xMoneda & "#,#" _
                        & xTieneEmision & "#,#" _
                        & xFilename & "#,#" _
                        & xCliente & "#,#" _
                        & xTipoDocumento & "#,#" _
                        & xRamo & "#,#" _
                        & xCia & "#,#" _
                        & XFinanciado & "#,#" _
                        & Xinicial & "#,#" _
                        & Xncupon & "#,#" _
                        & Ximporteprimeraletra & "#,#" _
                        & Xfechavencimiento & "#,#" _
                        & XSumaAsegurada & "#,#" _
                        & XObs & "#,#" _
                        & XInteres & "#,#" _
                        & xPrimaPoliza
    End Sub
    '* Procedimiento para llenar matriz de SP de Liquidacion sobre la misma moneda del pdf sin emision
    Sub LlenaMatriz_SP_de_Liquidacion(xPoliza As String, xFecIni As String, xFecFin As String, xPrima As String, xPrimaTOTAL As String, xLIQ As String, xMoneda As String, xTieneEmision As String, xFilename As String, xCliente As String, xTipoDocumento As String, xRamo As String, xCia As String, Optional XFinanciado As String = "N", Optional Xinicial As String = "0", Optional Xncupon As String = "0", Optional Ximporteprimeraletra As String = "0", Optional Xfechavencimiento As String = "01/01/1900", Optional XSumaAsegurada As String = "0", Optional XObs As String = "", Optional XInteres As String = "0", Optional xPrimaPoliza As String = "0")
        xFecIni = IIf(IsDate(xFecIni) = True, xFecIni, "01/01/1900")
        xFecFin = IIf(IsDate(xFecFin) = True, xFecFin, "01/01/1900")

        ' Writes one SP record per coupon stored by LlenaLiquidaciones; an empty list writes
        ' nothing.
        For Each ocupon As cLiquidacion In Liquidaciones
            ' Premium, LIQ, coupon number and due date come from each coupon, and the header
            ' values come from the arguments. Issuance is forced to "NO", financing to "N", and
            ' the initial, first-installment and interest fields to "0".
            LlenaMatriz_SP(xPoliza,
                           xFecIni,
                           xFecFin,
                           ocupon.Prima,
                           xPrimaTOTAL,
                           ocupon.LIQ,
                           xMoneda,
                           "NO",
                           xFilename,
                           xCliente,
                           xTipoDocumento,
                           xRamo,
                           xCia,
                           "N",
                           "0",
                           ocupon.NroCupon,
                           "0",
                           ocupon.FechaVencimiento,
                           XSumaAsegurada.Trim,
                           XObs,
                           "0",
                           xPrimaPoliza)
        Next
    End Sub
    '* Procedimiento para llenar matriz de IA
    Sub LlenaMatriz_IA(xPoliza As String, xLIQ As String, xTipoDocumento As String, xLIQTotal As String, xFilename As String, xExtensionFile As String, xRamo As String, xCia As String)
        ' The eight fields are stored in the order policy, LIQ, doc type, LIQ total, file,
        ' extension, line of business and CIA.
        cMtz_IA = cMtz_IA + 1
        vMtz_IA(cMtz_IA) = xPoliza & "#,#" _
                           & xLIQ & "#,#" _
                           & xTipoDocumento & "#,#" _
                           & xLIQTotal & "#,#" _
                           & xFilename & "#,#" _
                           & xExtensionFile & "#,#" _
                           & xRamo & "#,#" _
                           & xCia

    End Sub
    ''' <summary>
    ''' Stores one mail line per settlement coupon with the fields CIA, line of business, client,
    ''' policy, coupon, LIQ, remittance letter and message.
    ''' </summary>
    Sub LlenaMatriz_SPMAIL(xCia As String, xRamo As String, xCliente As String, xPoliza As String, xCupon As String, xLIQ As String, xCartaRemesa As String, xMensaje As String)
        cMtz_SPMail = cMtz_SPMail + 1
        vMtz_SPMail(cMtz_SPMail) = xCia & "#,#" _
            & xRamo & "#,#" _
            & xCliente & "#,#" _
            & xPoliza & "#,#" _
            & xCupon & "#,#" _
            & xLIQ & "#,#" _
            & xCartaRemesa & "#,#" _
            & xMensaje
    End Sub
    ''' <summary>
    ''' Stores one mail line per attachment with the fields CIA, policy, doc type, LIQ and message.
    ''' </summary>
    Sub LlenaMatriz_IAMAIL(xCia As String, xPoliza As String, xTipoDocumento As String, xLIQ As String, xMensaje As String)
        cMtz_IAMail = cMtz_IAMail + 1
        vMtz_IAMail(cMtz_IAMail) = xCia & "#,#" _
            & xPoliza & "#,#" _
            & xTipoDocumento & "#,#" _
            & xLIQ & "#,#" _
            & xMensaje
    End Sub
    '* Procedimiento para llenar matriz de MoverFiles
    Sub LlenaMatriz_Moverfiles(xFilename As String, xTipoDocumento As String)
        ' Each call adds one pending move; the document type later decides whether the file goes
        ' to the LIQ or the ANX folder.
        cMtz_Moverfiles = cMtz_Moverfiles + 1
        vMtz_MoverFiles(cMtz_Moverfiles) = xFilename & "#,#" _
                           & xTipoDocumento
    End Sub

    ''' <summary>
    ''' Opens the workbook in an Excel instance, reads the first sheet and fills the ByRef outputs
    ''' only while vPoliza is still empty, so values a caller has already set are kept.
    ''' </summary>
    Sub AnalizaEXCEL(filename As String, ByRef vPoliza As String, ByRef vLIQ As String, ByRef vTipoDoc As String, ByRef vExtension As String, ByRef vRamo As String, ByRef VCia As String)
        On Error GoTo L0
        Dim xlApp = New Microsoft.Office.Interop.Excel.Application
        Dim xlBook As Microsoft.Office.Interop.Excel.Workbook = xlApp.Workbooks.Open(filename)
        Dim xlSheet1 As Microsoft.Office.Interop.Excel.Worksheet = xlBook.Worksheets(1)

        xlApp.ScreenUpdating = False

        ' _LISTA_AFILIADOS
        If vPoliza.Length = 0 And xlSheet1.Cells(1, 4).value = "nro_poliza" Then
            ' Layout with the header "nro_poliza" in D1: the policy is read from D2, and the
            ' company, line of business and document type are fixed values.
            VCia = "RIMAC EPS" : vRamo = "EPS" : vTipoDoc = "LISTA CONTROL AFILIADOS"
            'buscar numero de poliza en la columna D fila 2
            vPoliza = xlSheet1.Cells(2, 4).value
            ' The LIQ value is the file's creation month and year, written as the month
            ' abbreviation of the current culture, a space and a four-digit year, all in upper
            ' case.
            vLIQ = Format(System.IO.File.GetCreationTime(filename), "MMM yyyy").ToUpper
            vExtension = System.IO.Path.GetExtension(filename)
            ' ".xlsx" becomes "XLSX".
            vExtension = vExtension.Replace(".", "").ToUpper
        End If

        ' _LISTA_AFILIADOS_PRIMERO NO ANEXADO
        If vPoliza.Length = 0 And xlSheet1.Cells(1, 1).value = "apellidos_nombres_concat" Then
            ' The second layout, with "apellidos_nombres_concat" in A1, takes the policy from
            ' column X (24) of row 2. It is tested only when the first layout left vPoliza empty,
            ' so at most one of the two blocks fills the outputs.
            VCia = "RIMAC EPS" : vRamo = "EPS" : vTipoDoc = "LISTA CONTROL AFILIADOS"
            'buscar numero de poliza en la columna X fila 2
            vPoliza = xlSheet1.Cells(2, 24).value
            vLIQ = Format(System.IO.File.GetCreationTime(filename), "MMM yyyy").ToUpper
            vExtension = System.IO.Path.GetExtension(filename)
            vExtension = vExtension.Replace(".", "").ToUpper
        End If

        'cerrar excel
        xlBook.Close()
        ' Excel is quit and each COM reference is released here, so the hidden Excel process does
        ' not stay running after the call.
        xlApp.Quit()
        ReleaseComObject(xlApp)
        ReleaseComObject(xlBook)
        ReleaseComObject(xlSheet1)
        Exit Sub
' The error path also closes the workbook when it was opened, quits Excel and releases the same
' references. A failure can still leave all the outputs unset.
L0:         If xlBook IsNot Nothing Then xlBook.Close()
        xlApp.Quit()
        ReleaseComObject(xlApp)
        ReleaseComObject(xlBook)
        ReleaseComObject(xlSheet1)
    End Sub

    ''' <summary>
    ''' Any exception from the release is swallowed, so cleanup never interrupts the caller.
    ''' </summary>
    Private Sub ReleaseComObject(ByVal obj As Object)
        Try
            If Not obj Is Nothing Then
                Marshal.ReleaseComObject(obj)
                obj = Nothing
            End If
        Catch ex As Exception
            obj = Nothing
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Moves every file queued with LlenaMatriz_Moverfiles into a LIQ or ANX subfolder of
    ''' vDirectorio and writes one audit row for each file moved.
    ''' </summary>
    Sub MoverArchivosPELRETRA(vDirectorio As String)
        Dim cAudit As New Audit

        ' The folder name is appended directly, so vDirectorio must already end with a path
        ' separator.
        Dim vDirLIQ As String = vDirectorio & "LIQ"
        Dim vDirANX As String = vDirectorio & "ANX"

        Dim fileOrigen As String = "", fileDestino As String = "", filename As String = "", vTipoDocumento As String = ""
        Try
            If cMtz_Moverfiles = -1 Then Exit Sub
            'Creamos los directorios si es q no existe
            If Not Directory.Exists(vDirLIQ) Then Directory.CreateDirectory(vDirLIQ)
            If Not Directory.Exists(vDirANX) Then Directory.CreateDirectory(vDirANX)
            ' Reads slots 0 through cMtz_Moverfiles.
            For I As Integer = 0 To cMtz_Moverfiles
                Try

                    ' Field 0 is the source path and field 1 is the document type, as written by
                    ' LlenaMatriz_Moverfiles.
                    Dim vSplit As String() = Regex.Split(vMtz_MoverFiles(I), "#,#")
                    fileOrigen = vSplit(0)
                    vTipoDocumento = vSplit(1)
                    filename = Path.GetFileName(fileOrigen)

                    ' The compare is done in upper case, so "liq" and "Renovacion" also go to the
                    ' LIQ folder. Every other type goes to ANX.
                    Select Case vTipoDocumento.ToUpper
                        Case "LIQ", "RENOVACION"
                            fileDestino = vDirLIQ & "\" & filename
                        Case Else
                            fileDestino = vDirANX & "\" & filename
                    End Select
                    ' A missing source file is skipped with no audit row, so a record that is
                    ' processed twice is audited only once.
                    If File.Exists(fileOrigen) = True Then
                        'mover archivos
                        FileCopy(fileOrigen, fileDestino)
                        ' The copy comes before the delete, so the source is removed only after
                        ' the copy has finished without an exception.
                        File.Delete(fileOrigen)
                        'Audit
                        cAudit.InsertarAuditoria_Archivo(filename, "OK", vUSUARIO_SACS.ToUpper)
                    End If
                Catch ex As Exception
                    ' A failure on one record is written to standard error and the loop moves on
                    ' to the next record.
                    Console.Error.WriteLine(vMtz_MoverFiles(I) & ": " & ex.Message)
                End Try
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' When the folder holds any files whose upper-case path does not contain ".INI", this sends
    ''' one notice listing them and then moves those files into a CUARENTENA subfolder.
    ''' </summary>
    Sub MoverArchivosCUARENTENA(vDirOrigen As String)
        Dim cAudit As New Audit
        Dim oParametro As New Parametro

        Dim vDirCUARENTENA As String = vDirOrigen & "CUARENTENA"

        Dim fileOrigen As String = "", fileDestino As String = "", filename As String = "", vTipoDocumento As String = "", vAsunto As String = "", vCorreoDestino As String = "", vCorreoSecundario As String = "", vCuerpo As String = ""
        Dim vCont As Integer = 0, vFileOri As String = "", vFileDes As String = "", vPara As String = ""

        Dim vListadoArchivos As String = ""
        Dim vCarta As String = ""

        Try

            ' A single directory listing drives the mail list, the HTML table and the move loop,
            ' so all three work from the same set of files.
            Dim fileEntries() As String = Directory.GetFiles(vDirOrigen, "*.*")

            'Listado de Archivos
            For Each fileName In fileEntries
                ' Files whose upper-case path contains ".INI" are left out of the list and the
                ' count. With no other files the method exits before any mail is built.
                If fExistWord(fileName.ToUpper, ".INI") = False Then
                    vListadoArchivos = vListadoArchivos & fileName & ","
                    vCont = vCont + 1
                End If
            Next
            If vCont = 0 Then
                Exit Sub
            End If
            ' Removes the trailing comma. For example, "a,b," becomes "a,b".
            vListadoArchivos = Microsoft.VisualBasic.Left(vListadoArchivos, vListadoArchivos.Length - 1)

            ''Armar CARTA
            vCarta = oParametro.DevuelveValor("001000")

            'titulo
            vCuerpo = vCuerpo & "Estimado equipo de sistemas, por favor revisar estos archivos para ser clasificados en el PELRETRA. <br><br>"

            ' The table is built as HTML because the text replaces the [#CUERPO#] placeholder in
            ' the template read from parameter "001000".
            vCuerpo = vCuerpo & "<table style='width:70% ; border:1'> " &
                                    "<tr style='background-color: #ff5e56; font-weight: bold'> " &
                                    "<th><font color='#ffffff'>Nor.</font></th> " &
                                    "<th><font color='#ffffff'>Archivo</font></th>" &
                                    "</tr>"
            vCont = 0
            ' Rows are numbered from 1 in the order of fileEntries.
            For Each fileName In fileEntries
                vCont = vCont + 1
                vCuerpo = vCuerpo & "<tr>" & "<td>" & vCont.ToString & "</td>" & "<td>" & Path.GetFileName(fileName) & "</td>" & "<td>"
            Next
            vCuerpo = vCuerpo & "</table> <br><br> "
            'firma
            vCuerpo = vCuerpo & "Quedamos de vuestra atención,<br><br>"
            vCuerpo = vCuerpo & "Ejecutivo de Cuentas<br><br> </div>"
            'carta
            vCarta = vCarta.Replace("[#TITULO#]", "")
            ' The title placeholder is cleared and the body placeholder takes the table built
            ' above.
            vCarta = vCarta.Replace("[#CUERPO#]", vCuerpo)

            '* Correo Responsable del Usuario
            Select Case vUSUARIO_SACS.ToUpper
                ' The recipient and the copy address depend on the current user's upper-case code.
                ' An unknown user falls back to the support address with no secondary recipient.
                Case "ADMIN", "ADM"
                    vCorreoDestino = "soporte@empresa.example"
                    vCorreoSecundario = "supervisor@empresa.example"
                Case "USUARIO1" : vCorreoDestino = "usuario1@empresa.example" : vCorreoSecundario = "supervisor@empresa.example"
                Case "USUARIO2" : vCorreoDestino = "usuario2@empresa.example" : vCorreoSecundario = "supervisor@empresa.example"
                Case "USUARIO3" : vCorreoDestino = "usuario3@empresa.example" : vCorreoSecundario = "usuario2@empresa.example"
                Case "USUARIO4" : vCorreoDestino = "usuario4@empresa.example" : vCorreoSecundario = "usuario2@empresa.example"
                Case "USUARIO5" : vCorreoDestino = "rhumanos@empresa.example" : vCorreoSecundario = "usuario2@empresa.example"
                Case "USUARIO6" : vCorreoDestino = "usuario6@empresa.example" : vCorreoSecundario = "usuario2@empresa.example"
                Case "USUARIO7" : vCorreoDestino = "rgenerales@empresa.example" : vCorreoSecundario = "usuario1@empresa.example"
                Case "USUARIO8" : vCorreoDestino = "usuario8@empresa.example" : vCorreoSecundario = "usuario1@empresa.example"
                Case Else
                    vCorreoDestino = "soporte@empresa.example"
                    vCorreoSecundario = ""
            End Select

            Dim DateAndTime As Date
            DateAndTime = Date.Now
            ' The subject holds today's date as dd/MM/yyyy and also the full current timestamp.
            vAsunto = "PELRETRA CUARENTENA / " & Format(Date.Today, "dd/MM/yyyy") & " / Revisar archivos / " & DateAndTime.ToString

            ' The mail is sent before any file is moved, so the path list passed as the last
            ' argument still points at the original folder.
            EnviarCorreo("SENDGRID", vCorreoDestino, "", vCarta, vAsunto, "soporte@empresa.example", vCorreoSecundario, "", vListadoArchivos)

            'Creamos los directorios si es q no existe
            If Not Directory.Exists(vDirCUARENTENA) Then Directory.CreateDirectory(vDirCUARENTENA)

            Dim fobj = fileEntries.First()
            vCont = 0

            'una por una
            For Each fileName In fileEntries
                vCont = vCont + 1
                vFileOri = fileName
                vFileDes = vDirCUARENTENA & "\" & Path.GetFileName(fileName)
                ' This uses the same ".INI" test as the listing, so only the files named in the
                ' mail are moved.
                If fExistWord(vFileDes.ToUpper, ".INI") = False Then
                    ' An earlier file with the same name in CUARENTENA is deleted first, so the
                    ' newest file replaces it.
                    If File.Exists(vFileDes) = True Then File.Delete(vFileDes)
                    FileCopy(vFileOri, vFileDes)
                    Kill(vFileOri)
                End If
                'Audit
                cAudit.InsertarAuditoria_Archivo(Path.GetFileName(fileName), "ERROR", vUSUARIO_SACS.ToUpper)
            Next


        Catch ex As Exception
            ' Any failure is shown in a message box; files already moved stay in CUARENTENA.
            MsgBox("Error: " & ex.Message)
        End Try
    End Sub


    '* Funcion para validar la valiables
    Function ValidaVariables(vpoliza As String,
                             vCIA As String,
                             vRamo As String,
                             vMoneda As String,
                             vTieneEmision As String,
                             vLIQ As String,
                             vPrima As Double,
                             vFecIni As Date,
                             vFecFin As Date, VObs As String) As String
        '* Validar que las variables no esten vacias
        Dim vCadena As String = ""
        ' Each empty field adds its own label followed by a space. For example, an empty policy
        ' and an empty currency give "Poliza: Vacia Moneda: Vacia ".
        vCadena = vCadena & IIf(vpoliza = "", "Poliza: Vacia ", "")
        vCadena = vCadena & IIf(vCIA = "", "CIA: Vacia ", "")
        vCadena = vCadena & IIf(vRamo = "", "Ramo: Vacia ", "")
        vCadena = vCadena & IIf(vMoneda = "", "Moneda: Vacia ", "")
        vCadena = vCadena & IIf(vTieneEmision = "", "TieneEmision: Vacia ", "")
        vCadena = vCadena & IIf(vLIQ = "", "NroLiquidacion: Vacia ", "")
        ' A date equal to the "01/01/1900" marker set by the LlenaMatriz_ routines is reported as
        ' missing.
        vCadena = vCadena & IIf(vFecIni = "01/01/1900", "Fecinicial: Vacia ", "")
        vCadena = vCadena & IIf(vFecFin = "01/01/1900", "FecFinal: Vacia ", "")

        ' A policy containing "//" is a composite value, and only the part before the first "//"
        ' is checked.
        If vpoliza.IndexOf("//") > -1 Then
            Dim aNumeroPoliza() As String = Regex.Split(vpoliza, "//")
            ' For example, "//ABC" splits into "" and "ABC", so the leading policy part is treated
            ' as missing.
            If aNumeroPoliza(0) = "" Then
                Select Case vRamo
                    ' For vehicles the message names the plate text that KUTICHIY returns for VObs
                    ' with the markers "PLACA:" and "//".
                    Case "VEHICULOS" : vCadena = vCadena & "La placa " & KUTICHIY(0, 0, VObs, "PLACA:", "//") & " no tiene pòliza anexa"
                    Case Else : vCadena = vCadena & "Poliza Vehículo: Vacia"
                End Select
            End If
        End If

        ' Callers get "OK" only when nothing was added; otherwise they get the full list of
        ' problems.
        ValidaVariables = IIf(vCadena = "", "OK", vCadena)
    End Function

    '* Funcion para validar la valiables - Anexos (xPoliza, xLIQ, xFilenameAs)
    Function ValidaVariablesIA(xPoliza As String,
                             xLIQ As String,
                             xFilenameAs As String) As String
        '* Validar que las variables no esten vacias
        Dim vCadena As String = ""

        ' Each empty value adds its label, in the same way as ValidaVariables.
        vCadena = vCadena & IIf(xPoliza = "", "Poliza: Vacia ", "")
        vCadena = vCadena & IIf(xLIQ = "", "Código: Vacio ", "")
        vCadena = vCadena & IIf(xFilenameAs = "", "Archivo: Vacia ", "")

        ' Returns "OK" when all three values are present.
        ValidaVariablesIA = IIf(vCadena = "", "OK", vCadena)
    End Function

    '* Funcion para poner el tiempo en Minuto, Segundo y milisegundo
    Public Function sTiempo(dInicio As Date, dFin As Date) As String
        ' This is only the millisecond part of the span, from 0 to 999, not the total.
        Dim milisegundo As String = dFin.Subtract(dInicio).Milliseconds.ToString
        Dim sMinut As String = DateDiff(DateInterval.Minute, dInicio, dFin)
        Dim sSeg As String = DateDiff(DateInterval.Second, dInicio, dFin)
        ' Output is minutes:seconds and then the milliseconds, with the minutes wrapping at 60.
        ' For example, 125 seconds and 300 ms give "02:05 300".
        sTiempo = Format((DateDiff("s", dInicio, dFin) \ 60) Mod 60, "00") & ":" & Format(DateDiff("s", dInicio, dFin) Mod 60, "00") & " " & milisegundo
    End Function

    '* Buscar posicion en el Texto ENTER desde un rango de veces
    Public Function fPaseEnter(vTexto As String, posini As Integer, Veces As Integer) As Integer
        ' Veces = 0 returns posini unchanged.
        Dim xIndxOf As Integer = posini
        For i As Integer = 1 To Veces
            ' Each pass jumps to just after the next line feed. For "a\nb\nc" with posini 0 and
            ' Veces 2, the first LF (index 1) gives 2 and the next (index 3) gives 4, which points
            ' at "c". When no LF is left, IndexOf returns -1, so the position becomes 0.
            xIndxOf = vTexto.IndexOf(vbLf, xIndxOf) + 1
        Next
        fPaseEnter = xIndxOf
    End Function

    '* Obtener una Linea
    Public Function fDevuelveLinea(vTexto As String, ByVal TextoBuscar As String, posini As Integer, Enters As Integer) As String
        Dim xIndxOf, FinLinea As Integer

        Try
            ' The start position comes from PosicionCadena called with posini and the search text.
            xIndxOf = PosicionCadena(posini, vTexto, TextoBuscar)
            ' Enters = 0 returns the rest of the line where the match was found; 1 returns the
            ' next line, and so on.
            xIndxOf = fPaseEnter(vTexto, xIndxOf, Enters)

            ' The last line has no closing LF, so the end of the text is used instead.
            FinLinea = vTexto.IndexOf(vbLf, xIndxOf)
            If FinLinea < 0 Then FinLinea = vTexto.Length
            fDevuelveLinea = vTexto.Substring(xIndxOf, FinLinea - xIndxOf).Trim
        Catch ex As Exception
            ' Any out-of-range position is reported as "ERR" instead of an exception.
            fDevuelveLinea = "ERR"
        End Try
    End Function


    '* Funcion para buscar un Valor segun posicion
    Public Function fDevuelveValorDoble(vTexto As String, TextoBuscar As String, Lineas As Integer) As String

        Try
            Dim vValor As String = ""
            Dim vini As Integer = 0

            ' The +1 starts the search one character after the first match. When the text is
            ' missing, IndexOf gives -1, so the search starts at 0.
            vini = vTexto.IndexOf(TextoBuscar) + 1

            fDevuelveValorDoble = fDevuelveLinea(vTexto, TextoBuscar, vini, Lineas).Trim
            ' Keeps only the first space-separated token. For example, the line "1,234.50 USD"
            ' gives "1,234.50".
            fDevuelveValorDoble = fDevuelveValorDoble.Split(" "c)(0).Trim

        Catch ex As Exception
            fDevuelveValorDoble = "ERR"
        End Try
    End Function

    '* Funcion para buscar un Valor segun posicion Anterior
    Public Function fDevuelvePalabraATRAS(vTexto As String, ByRef posini As Integer, ByVal TextoAdelante As String, ByVal TextoAtras As String) As String
        Dim Fini, FFin As Integer

        ' FFin is the start of TextoAdelante at or after posini, and the returned value ends just
        ' before it.
        FFin = vTexto.IndexOf(TextoAdelante, posini)

        ' Scans back one character at a time, so TextoAtras works only as a single character. If
        ' no match is found, Fini stays 0.
        For i As Integer = FFin To 1 Step -1
            If vTexto.Substring(i, 1) = TextoAtras Then
                Fini = i : Exit For
            End If
        Next

        ' posini is moved forward through ByRef so that repeated calls continue past this match.
        ' For "Prima: 150USD", "USD" and " ", the result is "150" and posini becomes 10.
        posini = FFin
        fDevuelvePalabraATRAS = vTexto.Substring(Fini, FFin - Fini).Trim
    End Function

    '* Funcion para contar palabras que se encuentran en una carta de credito
    Public Function fContarPalabras(texto As String, textobuscar As String) As Integer
        ' textobuscar is used as a regular expression pattern, so characters such as "." or "("
        ' are special, and the count is of non-overlapping matches.
        Dim matcol As Text.RegularExpressions.MatchCollection = Regex.Matches(texto, textobuscar)
        fContarPalabras = matcol.Count
    End Function

    '* Funcion para de devuelve Nro de Cupon
    Public Function fDevuelveNroCupon(texto As String) As String
        ' Returns the text before the first "/". For example, "3/12" gives "3", and text with no
        ' slash is returned unchanged.
        fDevuelveNroCupon = IIf(texto.IndexOf("/") = -1, texto, Left(texto, texto.IndexOf("/")))
    End Function

    '* Funcion para buscar palabra existe en el texto
    Function fExistWord(ByVal texto As String, ByVal buscar As String) As Boolean
        ' The search is case-sensitive, which is why callers upper-case both the text and the
        ' searched word.
        fExistWord = IIf(texto.IndexOf(buscar) = -1, False, True)
    End Function
End Module
