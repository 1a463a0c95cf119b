Public Class Parametro
    Public Function DevuelveValor(codigo As String) As String
        Throw New NotImplementedException()
    End Function
    Public Sub ActualizaParametroMailFacturacion(ramo As String, valor As String)
        Throw New NotImplementedException()
    End Sub
End Class
