''' <summary>
''' Classification of the PDFs of the inbox by the rules of table pelretra_regla.
''' </summary>
Public Class Pelretra

    ''' <summary>"CIA/RAMO/TIPO/LECTOR" of the first rule that fits the text and creator, else "//".</summary>
    Public Function Pelretra_Clasificacion(texto As String, app As String) As String
        Return Clasificar(texto, app, Datos.Tabla("SELECT cia, ramo, tipo, creador, palabras, lector FROM pelretra_regla ORDER BY creador = '', id"))
    End Function

    ''' <summary>The same, among the rules of one type only (RENOVACION, INCLUSION, ...).</summary>
    Public Function Pelretra_Clasificacion_PorTipo(texto As String, app As String, tipo As String) As String
        Return Clasificar(texto, app, Datos.Tabla("SELECT cia, ramo, tipo, creador, palabras, lector FROM pelretra_regla WHERE tipo = @p0 ORDER BY creador = '', id", tipo))
    End Function

    ''' <summary>A rule fits when its creator text stands in the creator (an empty one fits any) and
    ''' each of its words, separated by "|", stands in the text.</summary>
    Private Function Clasificar(texto As String, app As String, reglas As DataTable) As String
        For Each regla As DataRow In reglas.Rows
            If app.IndexOf(regla("creador")) = -1 Then Continue For
            Dim encaja As Boolean = True
            For Each palabra As String In regla("palabras").ToString().Split("|"c)
                If texto.IndexOf(palabra) = -1 Then encaja = False : Exit For
            Next
            If encaja Then Return regla("cia") & "/" & regla("ramo") & "/" & regla("tipo") & "/" & regla("lector")
        Next
        Return "//"
    End Function

End Class
