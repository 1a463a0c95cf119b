Imports CapaNegocio

Module Correo
    ''' <summary>
    ''' Supplies ArchivosPolizas, the rows that ArhivosAdjuntos writes out as files on disk.
    ''' </summary>
    Dim ObjArchivo As New CapaNegocio.Archivos
    ''' <summary>
    ''' Both send methods share this one SMTP client. Each call overwrites its credentials, but
    ''' Host, Port and EnableSsl are set only for GMAIL and SENDGRID, so any other server value
    ''' reuses the settings the previous call left.
    ''' </summary>
    Private envios As New Net.Mail.SmtpClient

    ''' <summary>
    ''' Builds an HTML message, sends it through the shared client and records it through Audit, but
    ''' only after Send returns. Any exception, whether from an address, an attachment file or the
    ''' server, is shown in a message box and not rethrown, so callers cannot tell a failed send
    ''' from a successful one.
    ''' </summary>
    Public Sub EnviarCorreo(ServidorCorreo As String, emisor As String, password As String, mensaje As String, asunto As String, destinatario As String, cc As String, Bcc As String, ruta As String)
        Dim conexion As New Parametro
        Dim auditar As New Audit

        Dim automail As New Net.Mail.MailMessage
        Dim primeraSeparacion As String()
        Dim nombre_from As String
        Try
            automail.To.Clear()
            automail.Body = mensaje
            automail.Subject = asunto
            automail.IsBodyHtml = True
            ' MailAddressCollection.Add accepts several addresses separated by commas, so one
            ' string can carry a whole recipient list.
            If destinatario.Length > 0 Then automail.To.Add(Trim(destinatario))
            If cc.Trim.Length > 0 Then automail.CC.Add(Trim(cc))
            If Bcc.Trim.Length > 0 Then automail.Bcc.Add(Trim(Bcc))
            ' Maps each known sender address to a display name. Any other address gets an empty
            ' display name and shows as the bare address.
            Select Case emisor
                Case "usuario01@empresa.example"
                    nombre_from = "Usuario Uno"
                Case "rgenerales@empresa.example"
                    nombre_from = "Usuario Dos"
                Case "rhumanos@empresa.example"
                    nombre_from = "Usuario Tres"
                Case "usuario04@empresa.example"
                    nombre_from = "Usuario Cuatro"
                Case "usuario05@empresa.example"
                    nombre_from = "Usuario Cinco"
                Case "usuario06@empresa.example"
                    nombre_from = "Usuario Seis"
                Case "cobranzas@empresa.example"
                    nombre_from = "Cobranzas Milavan"
                Case "usuario07@empresa.example"
                    nombre_from = "Usuario Siete"
                Case "usuario08@empresa.example"
                    nombre_from = "Usuario Ocho"
                Case "usuario09@empresa.example"
                    nombre_from = "Usuario Nueve"
                Case "usuario10@empresa.example"
                    nombre_from = "Usuario Diez"
                Case "usuario11@empresa.example"
                    nombre_from = "Usuario Once"
                Case "soporte@empresa.example"
                    nombre_from = "Sistemas Milavan"
                Case Else
                    nombre_from = ""
            End Select

            automail.From = New Net.Mail.MailAddress(emisor, nombre_from)
            ' For SENDGRID, the password argument is replaced by the value Parametro returns for
            ' 008000. For other servers, the caller's password is kept.
            password = IIf(ServidorCorreo = "SENDGRID", conexion.DevuelveValor("008000"), password)
            envios.Credentials = New System.Net.NetworkCredential("apikey", password)
            Select Case ServidorCorreo
                Case "GMAIL"
                    envios.Host = "smtp.gmail.com"
                    envios.Port = 587
                    envios.EnableSsl = True
                Case "SENDGRID"
                    envios.Host = System.Configuration.ConfigurationManager.AppSettings("SENDGRID")
                    envios.Port = 587
                    envios.EnableSsl = True
            End Select
            ' ruta uses the comma-joined form that ArhivosAdjuntos returns, so
            ' "c:\x\a.pdf,c:\x\b.pdf" yields two attachments. A path that itself contains a comma
            ' is split into pieces.
            If ruta.Length > 0 Then
                primeraSeparacion = ruta.Split(CChar(","))
                For Each x As String In primeraSeparacion
                    automail.Attachments.Add(New Net.Mail.Attachment(x))
                Next
            End If
            envios.Send(automail)
            ' Reached only after a successful Send, so a failed send leaves no audit record.
            auditar.InsertarAuditoria(emisor, destinatario, cc, asunto, mensaje)
        Catch ex As Exception
            MsgBox(ex.Message, , "Mensajeria Milavan: ")
        Finally
            ' Disposing the message also releases the attachment files it opened. This matters
            ' because ArhivosAdjuntos may rewrite those same paths on a later call.
            automail.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as EnviarCorreo, but with a shorter sender-to-name list, its own credentials and
    ''' no audit record after sending.
    ''' </summary>
    Public Sub EnviarCorreoAlterno(ServidorCorreo As String, emisor As String, password As String, mensaje As String, asunto As String, destinatario As String, cc As String, Bcc As String, ruta As String)
        Dim parametro As New Parametro
        Dim auditar As New Audit

        Dim automail As New Net.Mail.MailMessage
        Dim primeraSeparacion As String()
        Dim nombre_from As String
        Try
            automail.To.Clear()
            automail.Body = mensaje
            automail.Subject = asunto
            automail.IsBodyHtml = True
            If destinatario.Length > 0 Then automail.To.Add(Trim(destinatario))
            If cc.Trim.Length > 0 Then automail.CC.Add(Trim(cc))
            If Bcc.Trim.Length > 0 Then automail.Bcc.Add(Trim(Bcc))
            Select Case emisor
                Case "usuario01@empresa.example"
                    nombre_from = "Usuario Uno"
                Case "cobranzas@empresa.example"
                    nombre_from = "Cobranzas Milavan"
                Case "usuario12@correo.example"
                    nombre_from = "Usuario Doce"
                Case Else
                    nombre_from = ""
            End Select

            automail.From = New Net.Mail.MailAddress(emisor, nombre_from)

            ' Reassigned only after From is built, so the message still shows the real sender.
            ' SENDGRID logs in with the user name apikey and GMAIL with the sender address.
            emisor = IIf(ServidorCorreo = "SENDGRID", "apikey", emisor)
            password = "<SENDGRID_API_KEY>"
            envios.Credentials = New System.Net.NetworkCredential(emisor, password)

            Select Case ServidorCorreo
                Case "GMAIL"
                    envios.Host = "smtp.gmail.com"
                    envios.Port = 587
                    envios.EnableSsl = True
                Case "SENDGRID"
                    envios.Host = System.Configuration.ConfigurationManager.AppSettings("SENDGRID")
                    envios.Port = 587
                    envios.EnableSsl = True
            End Select

            If ruta.Length > 0 Then
                primeraSeparacion = ruta.Split(CChar(","))
                For Each x As String In primeraSeparacion
                    automail.Attachments.Add(New Net.Mail.Attachment(x))
                Next
            End If

            envios.Send(automail)
        Catch ex As Exception
            MsgBox(ex.Message, , "Mensajeria Milavan: ")
        Finally
            automail.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Writes each stored file that ArchivosPolizas returns for Archivos into
    ''' c:\scaneadoentrada\Carpeta, replacing any file of the same name. Returns the full paths
    ''' joined by commas, the form EnviarCorreo expects for ruta.
    ''' </summary>
    Public Function ArhivosAdjuntos(Archivos As String, Carpeta As String) As String

        Dim dtar As DataTable
        Dim adjunto() As Byte
        Dim strarchivo As String = ""

        Dim CarpetaScaneo As String = "c:\scaneadoentrada\" + Carpeta
        If System.IO.Directory.Exists("c:\scaneadoentrada") = False Then
            Call System.IO.Directory.CreateDirectory("c:\scaneadoentrada")
        End If
        If System.IO.Directory.Exists(CarpetaScaneo) = False Then
            Call System.IO.Directory.CreateDirectory(CarpetaScaneo)
        End If
        dtar = ObjArchivo.ArchivosPolizas(Archivos)
        For Each f As DataRow In dtar.Rows
            ' Each row supplies the file bytes in adjunto and the file name in narchivo.
            adjunto = f("adjunto")
            System.IO.File.WriteAllBytes(CarpetaScaneo + "\" + f("narchivo"), adjunto)
            strarchivo = strarchivo + CarpetaScaneo + "\" + f("narchivo") + ","
        Next
        ' With no rows, strarchivo stays empty and the method returns "". Otherwise the trailing
        ' comma is cut, so rows a.pdf and b.pdf with Carpeta X give
        ' c:\scaneadoentrada\X\a.pdf,c:\scaneadoentrada\X\b.pdf.
        If strarchivo.Length = 0 Then Return ""
        Return (Left(strarchivo, strarchivo.Length - 1))
    End Function


End Module
