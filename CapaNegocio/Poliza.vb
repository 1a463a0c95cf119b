Public Class Poliza
    Public Function DevuelvePolizadePLACA(placa As String, ramo As String) As String
        Throw New NotImplementedException()
    End Function
    Public Function DevuelvePolizadeRUC(ruc As String, ramo As String) As String
        Throw New NotImplementedException()
    End Function
    Public Function ExistePoliza(poliza As String) As String
        Throw New NotImplementedException()
    End Function
    Public Function DevuelvePolizaRAMO(poliza As String) As String
        Throw New NotImplementedException()
    End Function
    Public Sub ModificaFechaVigencia(poliza As String, fechaDesde As String, fechaHasta As String)
        Throw New NotImplementedException()
    End Sub
End Class
