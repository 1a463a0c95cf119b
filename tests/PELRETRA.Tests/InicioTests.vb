Public Class InicioTests

    <Fact>
    Public Sub SinKoriIniElUsuarioNoEstaActivo()
        Dim ini = Path.Combine(My.Application.Info.DirectoryPath, "KORI.INI")
        Assert.False(File.Exists(ini))
        Assert.False(PELRETRA.crypto.UsuarioActivo())
    End Sub

    <Fact>
    Public Sub ConfiguracionLeida()
        Assert.Equal(1L, Convert.ToInt64(Sql("SELECT count(*) FROM parametro WHERE codigo = @p0", "001000")))
    End Sub

End Class
