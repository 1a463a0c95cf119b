''' <summary>
''' Users of the program and the audit trail of the files it moves and the mails it sends.
''' </summary>
Public Class Audit

    ''' <summary>True when the user exists and is active (the name's case does not matter).</summary>
    Public Function UsuarioActivo(usuario As String) As Boolean
        Return CBool(If(Datos.Escalar("SELECT activo FROM usuario WHERE upper(usuario) = upper(@p0)", usuario), False))
    End Function

    ''' <summary>Records what became of a file of the inbox ("OK" filed, "ERROR" quarantined), with the time.</summary>
    Public Sub InsertarAuditoria_Archivo(archivo As String, estado As String, usuario As String)
        Datos.Ejecutar("INSERT INTO auditoria_archivo (archivo, estado, usuario) VALUES (@p0, @p1, @p2)", archivo, estado, usuario)
    End Sub

    ''' <summary>Records a mail sent, with the time.</summary>
    Public Sub InsertarAuditoria(emisor As String, destinatario As String, cc As String, asunto As String, mensaje As String)
        Datos.Ejecutar("INSERT INTO auditoria_correo (emisor, destinatario, cc, asunto, mensaje) VALUES (@p0, @p1, @p2, @p3, @p4)",
                       emisor, destinatario, cc, asunto, mensaje)
    End Sub

End Class
