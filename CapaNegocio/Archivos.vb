Public Class Archivos
    Public Function ArchivosPolizas(archivos As String) As DataTable
        Throw New NotImplementedException()
    End Function
End Class
