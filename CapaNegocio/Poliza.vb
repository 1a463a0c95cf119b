''' <summary>
''' The policy register (table poliza): look-ups by plate, RUC and number, and its validity.
''' </summary>
Public Class Poliza

    ''' <summary>The policy of that line (poliza.ramo, e.g. "VEHICULOS") that covers the plate, the
    ''' latest valid first; "" when none.</summary>
    Public Function DevuelvePolizadePLACA(placa As String, ramo As String) As String
        Return If(CStr(Datos.Escalar("SELECT poliza FROM poliza WHERE placa = @p0 AND ramo = @p1 " &
                                  "ORDER BY fecha_hasta DESC NULLS LAST, poliza LIMIT 1", placa, ramo)), "")
    End Function

    ''' <summary>The policy of that line (e.g. "SALUD", "VIDA LEY EMPLEADOS") of the client's RUC, the
    ''' latest valid first; "" when none.</summary>
    Public Function DevuelvePolizadeRUC(ruc As String, ramo As String) As String
        Return If(CStr(Datos.Escalar("SELECT poliza FROM poliza WHERE ruc = @p0 AND ramo = @p1 " &
                                  "ORDER BY fecha_hasta DESC NULLS LAST, poliza LIMIT 1", ruc, ramo)), "")
    End Function

    ''' <summary>"SI" when the policy is registered, else "NO".</summary>
    Public Function ExistePoliza(poliza As String) As String
        Return If(Datos.Escalar("SELECT 1 FROM poliza WHERE poliza = @p0", poliza) Is Nothing, "NO", "SI")
    End Function

    ''' <summary>The line of the policy as registered (e.g. "VIDA LEY EMPLEADOS"); "" when unknown.</summary>
    Public Function DevuelvePolizaRAMO(poliza As String) As String
        Return If(CStr(Datos.Escalar("SELECT ramo FROM poliza WHERE poliza = @p0", poliza)), "")
    End Function

    ''' <summary>Sets the policy's validity to the dates read (text such as "dd/MM/yyyy", read with the
    ''' program's culture, as CDate does); a date that is not one, or 01/01/1900, is left as it was.</summary>
    Public Sub ModificaFechaVigencia(poliza As String, fechaDesde As String, fechaHasta As String)
        Datos.Ejecutar("UPDATE poliza SET fecha_desde = coalesce(@p1::date, fecha_desde), fecha_hasta = coalesce(@p2::date, fecha_hasta) " &
                       "WHERE poliza = @p0", poliza, Fecha(fechaDesde), Fecha(fechaHasta))
    End Sub

    ''' <summary>The date held (a Date, or text CDate reads), or Nothing when there is none: not a date,
    ''' or 01/01/1900, which the program writes for "no date".</summary>
    Friend Shared Function Fecha(valor As Object) As Object
        If Not IsDate(valor) Then Return Nothing
        Dim dia As Date = CDate(valor)
        Return If(dia = #1/1/1900#, Nothing, CObj(dia))
    End Function

End Class
