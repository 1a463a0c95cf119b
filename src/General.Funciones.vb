' Parses "#,#"-delimited record strings held in module-level arrays (vMtz_SP, vMtz_IA,
' vMtz_IAERROR, vMtz_SPMail) into ByRef variables, and supplies text and file-name helpers for a
' bulk-mail process. Each row-reading routine takes a row index and relies on fixed field
' positions, while the loops over the error and mail arrays treat the matching cMtz_ counters as
' the last valid index. KUTICHIY works with PosicionCadena to cut out text that sits between a
' marker and a delimiter. AsignarRamos_paraMail records which lines of business appear by setting
' module-level MAil_ flags.
Imports CapaNegocio
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Linq

Partial Module General
#Region "DECLARACION DE FUNCIONES"
    'PROCESO : Mail Masivo PELRETRA
    'DESCRIPCION: identifica los seguros a procesar

    Private Sub AsignaVariablesSP(ByVal fila As Integer,
                             ByRef vPoliza As String,
                             ByRef vPFecIni As Date,
                             ByRef vPFecFin As Date,
                             ByRef vPPrima As Double,
                             ByRef vPPrimaTOTAL As Double,
                             ByRef vLIQ As String,
                             ByRef vMoneda As String,
                             ByRef vTieneEmision As String,
                             ByRef vPFilename As String,
                             ByRef vCliente As String,
                             ByRef vPTipoDoc As String,
                             ByRef vRamo As String,
                             ByRef VCia As String,
                             ByRef VFinanciado As String,
                             ByRef Vinicial As Double,
                             ByRef Vncupon As String,
                             ByRef Vimporteprimeraletra As Double,
                             ByRef Vfechavencimientoprimeraletra As Date,
                             ByRef VSumaAsegurada As Double,
                             ByRef VObs As String,
                             ByRef VInteres As Double,
                             ByRef vPPrimaPoliza As Double)
        Dim vDatos() As String
        ' "#,#" contains no regex metacharacters, so the row is split on that exact sequence. For
        ' example, "P1#,#01/02/2020" gives ["P1","01/02/2020"]. Fields 0 through 21 are read, so
        ' the row needs at least 22 fields.
        vDatos = Regex.Split(vMtz_SP(fila), "#,#")
        vPoliza = vDatos(0) : vPFecIni = If(vDatos(1) = "", CDate("01/01/1900"), CDate(vDatos(1)))
        vPFecFin = If(vDatos(2) = "", CDate("01/01/1900"), CDate(vDatos(2)))
        ' Non-numeric premium text becomes 0. For example, "150.5" gives 150.5, and "" gives 0.
        If IsNumeric(vDatos(3)) Then vPPrima = CDbl(vDatos(3)) Else vPPrima = 0
        If IsNumeric(vDatos(4)) Then vPPrimaTOTAL = CDbl(vDatos(4)) Else vPPrimaTOTAL = 0
        vLIQ = vDatos(5) : vMoneda = vDatos(6) : vTieneEmision = vDatos(7)
        vPFilename = vDatos(8) : vCliente = vDatos(9)
        vPTipoDoc = vDatos(10)
        'PROCESO
        vRamo = vDatos(11) : VCia = vDatos(12)
        VFinanciado = vDatos(13) '02052019
        ' Fields 14 to 17 have no guard, so CDbl and CDate throw on empty or unconvertible text.
        Vinicial = CDbl(vDatos(14)) '02052019
        Vncupon = vDatos(15) '02052019
        Vimporteprimeraletra = CDbl(vDatos(16)) '02052019
        Vfechavencimientoprimeraletra = CDate(vDatos(17)) '02052019
        ' An empty field gives 0. Any other text is converted to Double when it is assigned.
        VSumaAsegurada = IIf(vDatos(18).Length = 0, 0, vDatos(18)) '30092019
        VObs = vDatos(19) '29042020
        ' The prefix is added only when the text is not blank. Blank text is kept as it is,
        ' untrimmed.
        If VObs.Trim.Length > 0 Then VObs = "PELRETRA " + VObs
        ' IIf returns 0 for non-numeric text. Otherwise the string is converted to Double when it
        ' is assigned.
        VInteres = IIf(IsNumeric(vDatos(20)), vDatos(20), 0) '30042020
        vPPrimaPoliza = IIf(IsNumeric(vDatos(21)), vDatos(21), 0)
    End Sub

    Private Sub AsignaVariablesIA(ByVal fila As Integer,
                                  ByRef vPoliza As String,
                                  ByRef vLIQ As String,
                                  ByRef VPLIQ As String,
                                  ByRef vPFilename As String,
                                  ByRef vPExtension As String,
                                  ByRef vPTipoDoc As String,
                                  ByRef vRamo As String,
                                  ByRef VCia As String)
        Dim vDatos() As String
        ' The field order differs from the argument order: field 2 goes to vPTipoDoc, and field 3
        ' goes to VPLIQ.
        vDatos = Regex.Split(vMtz_IA(fila), "#,#")
        vPoliza = vDatos(0)
        vLIQ = vDatos(1)
        vPTipoDoc = vDatos(2)
        VPLIQ = vDatos(3)
        vPFilename = vDatos(4) : vPExtension = vDatos(5)
        vRamo = vDatos(6) : VCia = vDatos(7)
    End Sub

    Private Function AdjuntosconError(ByVal xPoliza As String, ByVal xLiquidacion As String)
        Dim Resultado As String = "OK"
        Dim nRegistros As Integer = 0
        Dim nValores() As String
        Dim I As Integer
        ' The loop runs from 0 to cMtz_IAERROR inclusive. It returns "ERROR" at the first row
        ' whose first two fields both equal the policy and the liquidation, and "OK" if no row
        ' matches.
        For I = 0 To cMtz_IAERROR
            nValores = Regex.Split(vMtz_IAERROR(I), "#,#")
            If xPoliza = nValores(0) And xLiquidacion = nValores(1) Then
                Resultado = "ERROR"
                Exit For
            End If
        Next
        Return Resultado
    End Function
#End Region
#Region "FUNCIONES DE CADENAS"
    Public Function KUTICHIY(ByRef PosIni As Integer, ByRef PosFin As Integer, ByVal vTexto As String, ByVal Cadena As String, ByVal CaracterEncontrar As String) As String
        Try
            Dim Resultado As String
            ' PosIni moves to the index just past Cadena, and PosFin becomes the next
            ' CaracterEncontrar after it. Both are ByRef, so the caller can continue from PosFin.
            ' For example, with "Poliza: 123 |", marker "Poliza:", delimiter "|" and PosIni 0,
            ' PosIni becomes 7 and PosFin becomes 12, and the result is "123".
            PosIni = PosicionCadena(PosIni, vTexto, Cadena)
            PosFin = vTexto.IndexOf(CaracterEncontrar, PosIni)
            Resultado = vTexto.Substring(PosIni, PosFin - PosIni).Trim
            Resultado = IIf(Resultado.Length = 0, "ERR", Resultado)
            Return Resultado
        Catch ex As Exception
            ' A missing marker or delimiter gives a negative index, which makes Substring throw.
            ' That case, like a blank result, returns "ERR".
            KUTICHIY = "ERR"
        End Try
    End Function

    ''' <summary>
    ''' Removes everything up to and including the first "|", so "abc|def" becomes "def". Text
    ''' without a pipe is left unchanged. Any exception replaces the text with "ERR".
    ''' </summary>
    Public Sub QUITALEPARED(ByRef vTexto As String)
        Dim PosFin As Integer
        Try
            PosFin = 0
            PosFin = vTexto.IndexOf("|", 0)
            If PosFin > -1 Then vTexto = Right(vTexto, vTexto.Length - PosFin - 1)
        Catch ex As Exception
            vTexto = "ERR"
        End Try
    End Sub

    ''' <summary>
    ''' Returns the index just after the first match at or beyond PosIni, or -1 if there is no
    ''' match. For example, "abcdef" with "cd" from 0 gives 4.
    ''' </summary>
    Public Function PosicionCadena(ByVal PosIni As Integer, ByVal text As String, ByVal Cadena As String) As Integer
        PosicionCadena = 0
        PosicionCadena = text.IndexOf(Cadena, PosIni)
        If PosicionCadena > -1 Then PosicionCadena = PosicionCadena + Cadena.Length
    End Function

    ''' <summary>
    ''' Returns the index just before the first stop character chosen by Tipo. For example, "AB CD"
    ''' from 0 with "ESPACIO" stops at 2 and returns 1. With no stop character, or an unknown Tipo,
    ''' the loop ends at Length, so the result is Length - 1.
    ''' </summary>
    Public Function PosicionCaracter(ByVal PosIni As Integer, ByVal vTexto As String, ByVal Tipo As String) As Integer
        Dim I As Integer
        Dim vCaracter As String = ""
        For I = PosIni To vTexto.Length - 1
            vCaracter = vTexto.Substring(I, 1)
            Select Case Tipo
                Case "AMBOS"
                    If vCaracter = " " Or vCaracter = vbLf Then Exit For
                Case "ESPACIO"
                    If vCaracter = " " Then Exit For
                Case "SALTO"
                    If vCaracter = vbLf Then Exit For
            End Select
        Next
        Return I - 1
    End Function
    Public Function SinCEROS(ByVal Cadena As String) As String
        Dim Valor As String
        Valor = Cadena
        ' Numeric text is reformatted through Double, which drops leading zeros, so "00123"
        ' becomes "123". Non-numeric text is returned unchanged.
        If IsNumeric(Valor) Then Valor = CDbl(Valor).ToString
        Return Valor
    End Function
#End Region
#Region "OTRAS FUNCIONES"
    Public Function NumeroPoliza_de_Archivo(ByVal vFilename As String, Optional ByVal vValor As String = "") As String
        Dim xPoliza As String = ""
        Dim nNombreArchivo As String

        ' The name is upper-cased first, so "p_12345_x.pdf" becomes "P_12345_X" and the second
        ' underscore token "12345" is returned. Names without the "P_" prefix return vValor.
        nNombreArchivo = Path.GetFileNameWithoutExtension(vFilename).ToUpper
        If nNombreArchivo.StartsWith("P_", StringComparison.Ordinal) Then
            Dim nValor() As String = Regex.Split(nNombreArchivo, "_")
            If nValor.Length >= 2 Then
                xPoliza = nValor(1)
            Else
                xPoliza = vValor
            End If
        Else
            xPoliza = vValor
        End If
        Return xPoliza
    End Function
    Public Function ValidandoFECHA(ByVal vFecha As String) As String
        Dim nValor() As String = Regex.Split(vFecha, "/")
        Dim nFecha As String = ""
        ' Returns a readable date unchanged. Otherwise, if there are three slash-separated parts,
        ' it swaps the first two and tries again, and falls back to "01/01/1900". For example,
        ' under a month-first culture "25/12/2020" fails and "12/25/2020" is returned.
        If IsDate(vFecha) = True Then
            Return vFecha
        Else
            If nValor.Count = 3 Then
                nFecha = nValor(1) + "/" + nValor(0) + "/" + nValor(2)
                If IsDate(nFecha) = True Then
                    Return nFecha
                Else
                    Return "01/01/1900"
                End If
            Else
                Return "01/01/1900"
            End If

        End If

    End Function
    Public Function CopiaCartaRemesa()
        Dim xCartaRemesa As String = ""
        Dim I As Integer
        ' Joins field 6 of every vMtz_SPMail row, from 0 through cMtz_SPMail, with commas, then
        ' strips the trailing comma. For example, rows ending in R1 and R2 give "R1,R2".
        For I = 0 To cMtz_SPMail
            Dim vDatos() As String
            vDatos = Regex.Split(vMtz_SPMail(I), "#,#")
            xCartaRemesa = xCartaRemesa + vDatos(6) + ","
        Next
        If xCartaRemesa.Length > 0 Then xCartaRemesa = Left(xCartaRemesa, xCartaRemesa.Length - 1)
        Return xCartaRemesa
    End Function
    Public Sub AsignarRamos_paraMail(ByVal vRamo As String)
        ' Flags are only ever set to 1 here, never cleared, so they build up across calls. "SALUD"
        ' and "PENSION" share the SCTR flag, and unlisted values change nothing.
        Select Case vRamo
            Case "EPS"
                MAil_EPS = 1
            Case "SALUD", "PENSION"
                MAil_SCTR = 1
            Case "VIDA LEY OBREROS", "VIDA LEY"
                MAil_VIDALEY = 1
            Case "ASISTENCIA MEDICA"
                MAil_ASISTENCIAMEDICA = 1
            Case "VEHICULOS"
                MAil_RG_VEHICULAR = 1
            Case "3 D"
                MAil_RG_3D = 1
            Case "CASCOS"
                MAil_RG_CASCOS = 1
            Case "DAÑOS PATRIMONIALES"
                MAil_RG_DANOS_PATRIMONIALES = 1
            Case "DESHONESTIDAD"
                MAil_RG_DESHONESTIDAD = 1
            Case "DOMICILIARIO"
                MAil_RG_DOMICILIARIO = 1
            Case "MULTIRIESGO NEGOCIOS"
                MAil_RG_MULTIRIESGO_NEGOCIOS = 1
            Case "RESPONSABILIDAD CIVIL"
                MAil_RG_RESPONSABILIDAD_CIVIL = 1
            Case "ROBO"
                MAil_RG_ROBO = 1
            Case "SOAT"
                MAil_RG_SOAT = 1
            Case "TODO RIESGO (CAR)"
                MAil_RG_TODO_RIESGO_CONTRATISTAS_CAR = 1
            Case "TREC"
                MAil_RG_TODO_RIESGO_CONTRATISTAS_TREC = 1
        End Select
    End Sub

    Public Function SOAT_NombreArchivoSPLIT(ByVal vFilex As String)
        Dim xNombreArchivo As String
        Dim vRecibo() As String

        ' Two parts give the second and three parts give the third, so "A_B" gives "B" and "A_B_C"
        ' gives "C". Any other count, such as "ABC", gives "ERR".
        vRecibo = Regex.Split(vFilex, "_")
        xNombreArchivo = "ERR"
        If vRecibo.Length = 2 Then xNombreArchivo = vRecibo(1)
        If vRecibo.Length = 3 Then xNombreArchivo = vRecibo(2)
        Return xNombreArchivo

    End Function

#End Region
End Module
