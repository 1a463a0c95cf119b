Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>The mails the program sends through SendGrid; here they reach the stand-in
''' (stubs/SendGrid), which keeps each one as an .eml file in the folder PELRETRA_MAIL_DIR.</summary>
Public Class CorreoTests

    ''' <summary>Runs the action and returns the one message the stand-in kept meanwhile.</summary>
    Private Shared Function CorreoEnviado(accion As Action) As String
        ' The mail folder comes from the environment, and the test stops here when it is missing,
        ' before any mail is attempted.
        Dim carpeta = Environment.GetEnvironmentVariable("PELRETRA_MAIL_DIR")
        Assert.False(String.IsNullOrEmpty(carpeta), "PELRETRA_MAIL_DIR no está definida")
        ' Without the stand-in the sender would show a MsgBox: fail here instead.
        Using sonda As New Net.Sockets.TcpClient()
            ' The probe only opens and closes a connection to port 587; Connect throws when
            ' nothing listens there, and no mail exchange takes place.
            sonda.Connect("localhost", 587)
        End Using
        ' Files already in the folder from earlier tests are taken first, so Except leaves only
        ' the mails written while the action ran, and Assert.Single then demands exactly one of
        ' them.
        Dim antes = Directory.GetFiles(carpeta, "*.eml")
        accion()
        Dim nuevos = Directory.GetFiles(carpeta, "*.eml").Except(antes).ToArray()
        Assert.Single(nuevos)
        Return File.ReadAllText(nuevos(0))
    End Function

    ''' <summary>The value of a header line of the message (the first one of that name).</summary>
    Private Shared Function Cabecera(eml As String, nombre As String) As String
        ' Multiline lets ^ match at the start of every line, so the first line beginning with the
        ' name and ": " wins, case aside; the capture stops at the line end, and with no match the
        ' group value is the empty string.
        Return Regex.Match(eml, "^" & nombre & ": ([^\r\n]*)", RegexOptions.Multiline Or RegexOptions.IgnoreCase).Groups(1).Value
    End Function

    ''' <summary>The text of a one-part message, its base64 undone.</summary>
    Private Shared Function Cuerpo(eml As String) As String
        ' The body starts after the first blank line, and the + 4 skips its CR LF CR LF.
        Dim texto = eml.Substring(eml.IndexOf(vbCrLf & vbCrLf) + 4)
        ' Any other encoding, or no such header at all (an empty value), returns the body as it
        ' stands; only base64 is decoded, and its bytes are read as UTF-8.
        If Cabecera(eml, "Content-Transfer-Encoding").ToLower() <> "base64" Then Return texto
        Return Encoding.UTF8.GetString(Convert.FromBase64String(texto))
    End Function

    <Fact>
    Public Sub ResumenDeLaCorrida()
        ' The matrices are emptied first, so rows left by other tests do not reach the summary the
        ' asserts below describe.
        PELRETRA.General.VaciarMatrices()
        ' The user set here decides the sender and the copy list that are checked below.
        PELRETRA.crypto.vUSUARIO_SACS = "OPER04"
        ' The SP rows go in with RIMAC before PACIFICO, so PACIFICO coming first in the body shows
        ' that the rows were sorted.
        Procedimientos.LlenaMatriz_SPMAIL("RIMAC", "VEHICULOS", "CLIENTE B", "P-2", "7", "LIQ-2", "CR-2", "Renovada")
        Procedimientos.LlenaMatriz_SPMAIL("PACIFICO", "SALUD", "CLIENTE A", "P-1", "3", "LIQ-1", "CR-1", "Renovada")
        ' The IA rows go in as RIMAC then MAPFRE, and the body is expected to keep that order.
        Procedimientos.LlenaMatriz_IAMAIL("RIMAC", "P-9", "ANEXO", "A-9", "Adjuntado")
        Procedimientos.LlenaMatriz_IAMAIL("MAPFRE", "P-8", "ENDOSO", "A-8", "Adjuntado")
        ' Going back 75 seconds makes the elapsed time in the subject start with 01:1, as long as
        ' sending takes under five seconds.
        Dim inicio = Date.Now.AddSeconds(-75)

        Dim eml = CorreoEnviado(Sub() General.EnvioCorreo(inicio))

        ' OPER04 writes to itself, with the reviewer and OPER03 in copy.
        Assert.Equal("<oper04@empresa.example>", Cabecera(eml, "X-Envelope-From"))
        ' The envelope recipients are the To address followed by both Cc addresses, in that order.
        Assert.Equal("<oper04@empresa.example>, <revisor@empresa.example>, <oper03@empresa.example>", Cabecera(eml, "X-Envelope-To"))
        ' The header separates the copies with ", ", while the audit row below stores the same
        ' list with a bare comma.
        Assert.Equal("revisor@empresa.example, oper03@empresa.example", Cabecera(eml, "Cc"))
        Dim asunto = Cabecera(eml, "Subject")
        ' Joining inicio with & turns the date into text with the current culture, so the subject
        ' has to show the start time in that same form.
        Assert.StartsWith("PELRETRA / " & Format(Date.Today, "dd/MM/yyyy") & " / Revisar renovaciones / " & inicio & " - ", asunto)
        Assert.Contains(" --> Tiempo de Proceso:01:1", asunto)
        ' SP rows sorted, IA rows as they came, one cell a field.
        Dim html = Cuerpo(eml)
        ' The two rows are adjacent with nothing between them, so this single Contains checks both
        ' the sorting and the one-cell-per-field layout.
        Assert.Contains("<tr><td>PACIFICO</td><td>SALUD</td><td>CLIENTE A</td><td>P-1</td><td>3</td><td>LIQ-1</td><td>CR-1</td><td>Renovada</td></tr>" &
                        "<tr><td>RIMAC</td><td>VEHICULOS</td>", html)
        ' The MAPFRE row follows the RIMAC row here, which matches the order in which the IA rows
        ' were added.
        Assert.Contains("<tr><td>RIMAC</td><td>P-9</td><td>ANEXO</td><td>A-9</td><td>Adjuntado</td></tr>" &
                        "<tr><td>MAPFRE</td><td>P-8</td>", html)
        ' The audit row records the mail as sent.
        Assert.Equal(1L, Convert.ToInt64(Sql("SELECT count(*) FROM auditoria_correo WHERE emisor = @p0 AND destinatario = @p0 AND cc = @p1 AND asunto = @p2 AND mensaje = @p3",
                                             "oper04@empresa.example", "revisor@empresa.example,oper03@empresa.example", asunto, html)))
    End Sub

    <Fact>
    Public Sub CuarentenaAdjuntaYMueveLosArchivos()
        ' The user is set in lower case, yet the audit check below expects USUARIO3.
        PELRETRA.crypto.vUSUARIO_SACS = "usuario3"
        ' CarpetaNueva's result ends in a separator, since file names are appended to it directly.
        Dim carpeta = CarpetaNueva()
        ' Eight hex characters of a new GUID make the file names unique, so attachments and audit
        ' rows from earlier runs cannot match.
        Dim marca = Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim archivos = {marca & "-a.pdf", marca & "-b.xls"}
        For Each nombre In archivos
            File.WriteAllText(carpeta & nombre, "contenido " & nombre)
        Next
        ' KORI.INI sits beside the files, and the last assert requires that it is neither attached
        ' nor moved.
        File.WriteAllText(carpeta & "KORI.INI", "x")

        Dim eml = CorreoEnviado(Sub() Procedimientos.MoverArchivosCUARENTENA(carpeta))

        Assert.Equal("<usuario3@empresa.example>", Cabecera(eml, "X-Envelope-From"))
        ' The recipients do not depend on the user who sends the mail.
        Assert.Equal("<soporte@empresa.example>, <usuario2@empresa.example>", Cabecera(eml, "X-Envelope-To"))
        Assert.StartsWith("PELRETRA CUARENTENA / " & Format(Date.Today, "dd/MM/yyyy") & " / Revisar archivos / ", Cabecera(eml, "Subject"))
        ' Every file but the .INI goes attached and is moved to CUARENTENA.
        Assert.Equal(2, Regex.Matches(eml, "^content-disposition: attachment", RegexOptions.Multiline Or RegexOptions.IgnoreCase).Count)
        For Each nombre In archivos
            Assert.Contains("filename=" & nombre, eml)
            ' WriteAllText writes UTF-8 with no byte-order mark, so the attachment's base64 must
            ' equal the base64 of those exact bytes.
            Assert.Contains(Convert.ToBase64String(Encoding.UTF8.GetBytes("contenido " & nombre)), eml)
            Assert.False(File.Exists(carpeta & nombre))
            Assert.True(File.Exists(carpeta & "CUARENTENA/" & nombre))
            ' string_agg joins every ERROR row for the file, so a result of exactly USUARIO3 means
            ' one such row, recorded with the user in upper case.
            Assert.Equal("USUARIO3", Sql("SELECT string_agg(usuario, ',') FROM auditoria_archivo WHERE archivo = @p0 AND estado = 'ERROR'", nombre))
        Next
        Assert.True(File.Exists(carpeta & "KORI.INI"))
    End Sub

    <Fact>
    Public Sub CuarentenaSinArchivosNoEnviaCorreo()
        PELRETRA.crypto.vUSUARIO_SACS = "usuario3"
        Dim carpeta = CarpetaNueva()
        File.WriteAllText(carpeta & "KORI.INI", "x")
        ' Mails are counted here rather than compared by name, since any new file at all would
        ' fail the check.
        Dim correos = Environment.GetEnvironmentVariable("PELRETRA_MAIL_DIR")
        Dim antes = Directory.GetFiles(correos, "*.eml").Length

        Procedimientos.MoverArchivosCUARENTENA(carpeta)

        ' With only KORI.INI in the folder, no mail is written.
        Assert.Equal(antes, Directory.GetFiles(correos, "*.eml").Length)
        ' No CUARENTENA folder is created when nothing is to be moved.
        Assert.False(Directory.Exists(carpeta & "CUARENTENA"))
    End Sub

    <Fact>
    Public Sub CorreoAlternoLlega()
        ' A GUID in the subject ties the checks to this one mail.
        Dim asunto = "Alterno " & Guid.NewGuid().ToString("N")

        ' The empty strings fill the arguments this send does not use.
        Dim eml = CorreoEnviado(Sub() Correo.EnviarCorreoAlterno("SENDGRID", "usuario01@empresa.example", "", "<p>hola</p>", asunto, "destino@empresa.example", "", "", ""))

        Assert.Equal("<destino@empresa.example>", Cabecera(eml, "X-Envelope-To"))
        ' The call passes only the address, yet the From header is expected to carry a display
        ' name too.
        Assert.Equal("""Usuario Uno"" <usuario01@empresa.example>", Cabecera(eml, "From"))
        Assert.Equal(asunto, Cabecera(eml, "Subject"))
    End Sub

End Class
