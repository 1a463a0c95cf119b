Public Class StoreProcedure
    Public Function RenovacionPoliza(poliza As String, fechaDesde As Date, fechaHasta As Date, prima As Double, liquidacion As String,
                                     moneda As String, tieneEmision As String, ramo As String, usuario As String, financiado As String,
                                     inicial As Double, nroCupon As String, importePrimeraLetra As Double, fechaVencimiento As Date,
                                     sumaAsegurada As Double, observacion As String, interes As Double, ByRef mensaje As String,
                                     primaPoliza As Double) As String
        Throw New NotImplementedException()
    End Function
    Public Function EndosoPoliza(poliza As String, tipo As String, prima As Double, primaTotal As Double, liquidacion As String,
                                 moneda As String, tieneEmision As String, ramo As String, usuario As String, observacion As String,
                                 ByRef mensaje As String) As String
        Throw New NotImplementedException()
    End Function
    Public Function AjustePoliza(poliza As String, tipo As String, prima As Double, liquidacion As String, moneda As String,
                                 tieneEmision As String, ramo As String, usuario As String, ByRef mensaje As String) As String
        Throw New NotImplementedException()
    End Function
    Public Function Renumera(polizaAnterior As String, polizaNueva As String) As String
        Throw New NotImplementedException()
    End Function
    Public Function RenumeraSOAT(placa As String, cia As String, poliza As String) As String
        Throw New NotImplementedException()
    End Function
    Public Function IncluirAdjunto(poliza As String, codigo As String, descripcion As String, archivo As String, ByRef mensaje As String,
                                   ambiente As String, usuario As String) As String
        Throw New NotImplementedException()
    End Function
    Public Function IncluirAdjuntoCarta(poliza As String, codigo As String, clasificacion As String, archivo As String, ByRef mensaje As String) As String
        Throw New NotImplementedException()
    End Function
    Public Function ValidarRepetidoAdjunto(poliza As String, ruta As String) As DataTable
        Throw New NotImplementedException()
    End Function
End Class
