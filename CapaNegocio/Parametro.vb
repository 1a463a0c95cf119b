''' <summary>
''' Settings kept in the database (table parametro) and the billing mails due (table mail_facturacion).
''' </summary>
Public Class Parametro

    ''' <summary>The value of a setting ("001000" HTML letter, "008000" mail service key); "" when there is none.</summary>
    Public Function DevuelveValor(codigo As String) As String
        Return If(CStr(Datos.Escalar("SELECT valor FROM parametro WHERE codigo = @p0", codigo)), "")
    End Function

    ''' <summary>Marks the billing mail of a line of business as due, with the value given ("CARTERA UNO"
    ''' gets the remittance letters of the run, the lines get "").</summary>
    Public Sub ActualizaParametroMailFacturacion(ramo As String, valor As String)
        Datos.Ejecutar("INSERT INTO mail_facturacion (ramo, pendiente, valor, fecha) VALUES (@p0, true, @p1, now()) " &
                       "ON CONFLICT (ramo) DO UPDATE SET pendiente = true, valor = excluded.valor, fecha = excluded.fecha", ramo, valor)
    End Sub

End Class
