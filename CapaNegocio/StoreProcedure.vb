''' <summary>
''' What the program records against the policies: renewals, inclusions/exclusions and adjustments
''' (table movimiento, each with its settlement and remittance letter), new numbers, and attachments
''' (table adjunto). Each returns "OK" or the reason it could not.
''' </summary>
Public Class StoreProcedure

    Private ReadOnly registro As New Poliza

    Private Const Movimiento As String = "INSERT INTO movimiento (poliza, tipo, liquidacion, fecha_desde, fecha_hasta, prima, prima_total, moneda, " &
        "tiene_emision, ramo, financiado, inicial, nro_cupon, importe_primera_letra, fecha_vencimiento, suma_asegurada, observacion, interes, " &
        "prima_poliza, usuario) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13, @p14, @p15, @p16, @p17, " &
        "@p18, @p19) RETURNING carta_remesa"

    ''' <summary>Records the renewal of a registered policy and moves its validity to the new dates;
    ''' mensaje comes back with the remittance letter given to it ("" when not recorded).</summary>
    Public Function RenovacionPoliza(poliza As String, fechaDesde As Date, fechaHasta As Date, prima As Double, liquidacion As String,
                                     moneda As String, tieneEmision As String, ramo As String, usuario As String, financiado As String,
                                     inicial As Double, nroCupon As String, importePrimeraLetra As Double, fechaVencimiento As Date,
                                     sumaAsegurada As Double, observacion As String, interes As Double, ByRef mensaje As String,
                                     primaPoliza As Double) As String
        Dim resultado = Registrar(mensaje, poliza, "RENOVACION", liquidacion, fechaDesde, fechaHasta, prima, Nothing, moneda, tieneEmision,
                                  ramo, financiado, inicial, nroCupon, importePrimeraLetra, CapaNegocio.Poliza.Fecha(fechaVencimiento), sumaAsegurada,
                                  observacion, interes, primaPoliza, usuario)
        If resultado = "OK" Then
            Datos.Ejecutar("UPDATE poliza SET fecha_desde = @p1, fecha_hasta = @p2 WHERE poliza = @p0", poliza, fechaDesde, fechaHasta)
        End If
        Return resultado
    End Function

    ''' <summary>Records an inclusion or exclusion (tipo) of a registered policy; mensaje comes back with
    ''' the remittance letter.</summary>
    Public Function EndosoPoliza(poliza As String, tipo As String, prima As Double, primaTotal As Double, liquidacion As String,
                                 moneda As String, tieneEmision As String, ramo As String, usuario As String, observacion As String,
                                 ByRef mensaje As String) As String
        Return Registrar(mensaje, poliza, tipo, liquidacion, Nothing, Nothing, prima, primaTotal, moneda, tieneEmision, ramo,
                         Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, observacion, Nothing, Nothing, usuario)
    End Function

    ''' <summary>Records a positive or negative adjustment (tipo) of a registered policy; mensaje comes
    ''' back with the remittance letter.</summary>
    Public Function AjustePoliza(poliza As String, tipo As String, prima As Double, liquidacion As String, moneda As String,
                                 tieneEmision As String, ramo As String, usuario As String, ByRef mensaje As String) As String
        Return Registrar(mensaje, poliza, tipo, liquidacion, Nothing, Nothing, prima, Nothing, moneda, tieneEmision, ramo,
                         Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, usuario)
    End Function

    ''' <summary>Inserts a movement (its values in the order of the columns of Movimiento: policy, type,
    ''' settlement, ...) unless the policy is unknown or already has that settlement; carta gets its
    ''' remittance letter.</summary>
    Private Function Registrar(ByRef carta As String, ParamArray valores() As Object) As String
        Dim poliza As String = valores(0), liquidacion As String = valores(2)
        carta = ""
        If registro.ExistePoliza(poliza) = "NO" Then Return "No existe la póliza " & poliza
        If Datos.Escalar("SELECT 1 FROM movimiento WHERE poliza = @p0 AND liquidacion = @p1", poliza, liquidacion) IsNot Nothing Then
            Return "Existe el número de liquidación " & liquidacion & " en la póliza " & poliza
        End If
        carta = CStr(Datos.Escalar(Movimiento, valores))
        Return "OK"
    End Function

    ''' <summary>Gives a registered policy its new number (its movements and attachments follow).</summary>
    Public Function Renumera(polizaAnterior As String, polizaNueva As String) As String
        If registro.ExistePoliza(polizaAnterior) = "NO" Then Return "No existe la póliza " & polizaAnterior
        Return Renombrar(polizaAnterior, polizaNueva)
    End Function

    ''' <summary>Gives the company's SOAT policy of the plate its new number.</summary>
    Public Function RenumeraSOAT(placa As String, cia As String, poliza As String) As String
        Dim anterior = CStr(Datos.Escalar("SELECT poliza FROM poliza WHERE placa = @p0 AND cia = @p1 AND ramo = 'SOAT' " &
                                          "ORDER BY poliza = @p2 DESC, fecha_hasta DESC NULLS LAST LIMIT 1", placa, cia, poliza))
        If anterior = "" Then Return "No existe póliza SOAT de " & cia & " para la placa " & placa
        Return Renombrar(anterior, poliza)
    End Function

    Private Function Renombrar(anterior As String, nueva As String) As String
        If anterior = nueva Then Return "OK"
        If registro.ExistePoliza(nueva) = "SI" Then Return "Ya existe la póliza " & nueva
        Datos.Ejecutar("UPDATE poliza SET poliza = @p1 WHERE poliza = @p0", anterior, nueva)
        Return "OK"
    End Function

    ''' <summary>Stores the file (full path) as an attachment of the policy, with its code (settlement)
    ''' and description; mensaje comes in holding the file's extension and goes back with the new
    ''' attachment's id.</summary>
    Public Function IncluirAdjunto(poliza As String, codigo As String, descripcion As String, archivo As String, ByRef mensaje As String,
                                   ambiente As String, usuario As String) As String
        Return Adjuntar(mensaje, poliza, codigo, descripcion, Nothing, archivo, ambiente, usuario)
    End Function

    ''' <summary>Stores a letter of the broker as an attachment of the policy, with its classification.</summary>
    Public Function IncluirAdjuntoCarta(poliza As String, codigo As String, clasificacion As String, archivo As String, ByRef mensaje As String) As String
        Return Adjuntar(mensaje, poliza, codigo, Nothing, clasificacion, archivo, Nothing, Nothing)
    End Function

    Private Function Adjuntar(ByRef id As String, poliza As String, codigo As String, descripcion As String, clasificacion As String,
                              archivo As String, ambiente As String, usuario As String) As String
        id = ""
        If registro.ExistePoliza(poliza) = "NO" Then Return "No existe la póliza " & poliza
        If Not IO.File.Exists(archivo) Then Return "No existe el archivo " & archivo
        If ValidarRepetidoAdjunto(poliza, archivo).Rows.Count > 0 Then Return "El archivo " & IO.Path.GetFileName(archivo) & " ya está adjunto a la póliza " & poliza
        id = CStr(Datos.Escalar("INSERT INTO adjunto (poliza, codigo, descripcion, clasificacion, narchivo, ruta, adjunto, ambiente, usuario) " &
                                "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8) RETURNING id", poliza, codigo, descripcion, clasificacion,
                                IO.Path.GetFileName(archivo), archivo, IO.File.ReadAllBytes(archivo), ambiente, usuario))
        Return "OK"
    End Function

    ''' <summary>The attachments of the policy stored from that file path (without their bytes).</summary>
    Public Function ValidarRepetidoAdjunto(poliza As String, ruta As String) As DataTable
        Return Datos.Tabla("SELECT id, poliza, codigo, narchivo, ruta, fecha FROM adjunto WHERE poliza = @p0 AND ruta = @p1", poliza, ruta)
    End Function

End Class
