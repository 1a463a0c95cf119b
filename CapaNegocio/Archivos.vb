''' <summary>
''' The files stored as attachments of the policies.
''' </summary>
Public Class Archivos

    ''' <summary>The stored attachments named in archivos (file names separated by commas), one row a
    ''' name (the latest stored), with columns narchivo and adjunto (the bytes).</summary>
    Public Function ArchivosPolizas(archivos As String) As DataTable
        Dim nombres = Array.ConvertAll(archivos.Split(","c), Function(n) n.Trim())
        Return Datos.Tabla("SELECT DISTINCT ON (narchivo) narchivo, adjunto FROM adjunto WHERE narchivo = ANY(@p0) " &
                           "ORDER BY narchivo, id DESC", New Object() {nombres})
    End Function

End Class
