Module Servidor
    Sub Main()
    End Sub
End Module
