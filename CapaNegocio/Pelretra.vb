Public Class Pelretra
    Public Function Pelretra_Clasificacion(texto As String, app As String) As String
        Throw New NotImplementedException()
    End Function
    Public Function Pelretra_Clasificacion_PorTipo(texto As String, app As String, tipo As String) As String
        Throw New NotImplementedException()
    End Function
End Class
