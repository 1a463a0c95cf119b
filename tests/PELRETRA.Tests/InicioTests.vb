''' <summary>
''' Checks that, with no KORI.INI in the application folder, UsuarioActivo reports no active user.
''' </summary>
Public Class InicioTests

    <Fact>
    Public Sub SinKoriIniElUsuarioNoEstaActivo()
        Dim ini = Path.Combine(My.Application.Info.DirectoryPath, "KORI.INI")
        Assert.False(File.Exists(ini))
        Assert.False(PELRETRA.crypto.UsuarioActivo())
    End Sub

End Class
