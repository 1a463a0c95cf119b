Public Class Audit
    Public Function UsuarioActivo(usuario As String) As Boolean
        Throw New NotImplementedException()
    End Function
    Public Sub InsertarAuditoria_Archivo(archivo As String, estado As String, usuario As String)
        Throw New NotImplementedException()
    End Sub
    Public Sub InsertarAuditoria(emisor As String, destinatario As String, cc As String, asunto As String, mensaje As String)
        Throw New NotImplementedException()
    End Sub
End Class
