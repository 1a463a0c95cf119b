''' <summary>
''' Encrypts and decrypts strings with TripleDES under one fixed key and IV, with the ciphertext
''' carried as Base64 text. UsuarioActivo uses the decryption to identify the current user: it reads
''' KORI.INI from the application folder, decrypts its contents into vUSUARIO_SACS and asks Audit
''' whether that user is active. Without the file, UsuarioActivo returns False.
''' </summary>
Module crypto
    Public vUSUARIO_SACS As String

    Public Function Encriptar(ByVal Input As String) As String
        ' ASCII gives one byte per character, so this yields the 8-byte IV that TripleDES
        ' requires. Desencriptar must use the same key and IV bytes.
        Dim IV = System.Text.ASCIIEncoding.ASCII.GetBytes("b1o3ts2a")
        ' Please secure your key which is Base64String
        Dim Key = System.Convert.FromBase64String("<CLAVE_TRIPLEDES_BASE64>")
        Dim ClearBytes = System.Text.UTF8Encoding.UTF8.GetBytes(Input)

        Dim tdes As New System.Security.Cryptography.TripleDESCryptoServiceProvider
        tdes.Key = Key
        tdes.IV = IV

        ' The default CBC mode with PKCS7 padding rounds up to whole 8-byte blocks, so a 5-byte
        ' input becomes 8 bytes and 12 Base64 characters.
        Return Convert.ToBase64String(tdes.CreateEncryptor().TransformFinalBlock(ClearBytes, 0, ClearBytes.Length))
    End Function
    Public Function Desencriptar(ByVal Input As String) As String
        Dim IV = System.Text.ASCIIEncoding.ASCII.GetBytes("b1o3ts2a")
        '  Please secure your key which is Base64String
        Dim Key = System.Convert.FromBase64String("<CLAVE_TRIPLEDES_BASE64>")
        ' Input must be Base64 produced by Encriptar; other text throws here or in the decryptor.
        Dim EncryptedBytes = System.Convert.FromBase64String(Input)

        Dim tdes As New System.Security.Cryptography.TripleDESCryptoServiceProvider
        tdes.Key = Key
        tdes.IV = IV

        Dim objBytes = tdes.CreateDecryptor().TransformFinalBlock(EncryptedBytes, 0, EncryptedBytes.Length)

        Return System.Text.UTF8Encoding.UTF8.GetString(objBytes)
    End Function

    Public Function UsuarioActivo() As Boolean
        Dim auditar As New CapaNegocio.Audit
        Dim Ubica_App As String = My.Application.Info.DirectoryPath
        Dim cadena As String = ""
        UsuarioActivo = True
        If System.IO.File.Exists(Ubica_App + "\KORI.INI") Then
            Dim objReader As New System.IO.StreamReader(Ubica_App + "\KORI.INI")
            Try
                Do While objReader.Peek() <> -1
                    ' Lines are joined without separators, so ciphertext wrapped over several
                    ' lines is rebuilt as one Base64 string.
                    cadena = cadena + objReader.ReadLine()
                    If String.IsNullOrEmpty(cadena) Then

                    Else

                    End If
                Loop
                objReader.Close()
                ' Stored in the public module field, so the user name stays available after this
                ' call.
                vUSUARIO_SACS = Desencriptar(cadena)
                UsuarioActivo = auditar.UsuarioActivo(vUSUARIO_SACS)
            Catch ex As Exception
                MsgBox("Se presento un problema al leer el archivo: " + ex.Message, MsgBoxStyle.Critical, "PELRETRA")

            End Try
        Else
            UsuarioActivo = False
        End If
    End Function

End Module
