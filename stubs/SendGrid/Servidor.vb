' Stand-in for SendGrid's SMTP relay (smtp.sendgrid.net, port 587), which the program's
' Correo.EnviarCorreo / EnviarCorreoAlterno use and which cannot be reached here.
' A plain SMTP server on loopback port 587: EHLO/HELO, STARTTLS (self-signed certificate for
' localhost), AUTH LOGIN and AUTH PLAIN (any user and password), MAIL, RCPT, DATA, RSET, NOOP
' and QUIT. It delivers nothing: each message it is given is kept, as sent, in a folder, one
' .eml file per message, with the envelope kept as "X-Envelope-From:" and "X-Envelope-To:"
' header lines put in front of it.
' Arguments: folder, PKCS12 file of the certificate, its password.
' Run: mono SendGridStandIn.exe /path/.mail/ cert.p12 password
Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Linq
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Threading

Module Servidor
    Const Puerto As Integer = 587

    Private vCarpeta As String
    Private vCertificado As X509Certificate2
    Private vContador As Integer = 0

    Function Main(args As String()) As Integer
        If args.Length < 3 Then
            Console.Error.WriteLine("Uso: SendGridStandIn.exe <carpeta> <certificado.p12> <clave>")
            Return 2
        End If
        vCarpeta = Path.GetFullPath(args(0))
        Directory.CreateDirectory(vCarpeta)
        vCertificado = New X509Certificate2(args(1), args(2))

        Dim oyentes As New List(Of TcpListener)
        oyentes.Add(New TcpListener(IPAddress.Loopback, Puerto))
        If Socket.OSSupportsIPv6 Then oyentes.Add(New TcpListener(IPAddress.IPv6Loopback, Puerto))
        Dim hilos As New List(Of Thread)
        For Each oyente In oyentes
            Try
                oyente.Start()
            Catch ex As SocketException
                If oyente.LocalEndpoint.AddressFamily = AddressFamily.InterNetworkV6 Then Continue For
                Throw
            End Try
            Dim o = oyente
            Dim hilo As New Thread(Sub() Escuchar(o))
            hilo.Start()
            hilos.Add(hilo)
        Next
        Console.WriteLine("SendGrid stand-in: puerto " & Puerto & ", mensajes en " & vCarpeta)
        For Each hilo In hilos
            hilo.Join()
        Next
        Return 0
    End Function

    ' Accepts clients one after another; each one is served on its own thread.
    Private Sub Escuchar(oyente As TcpListener)
        Do
            Dim cliente = oyente.AcceptTcpClient()
            Dim hilo As New Thread(Sub() Atender(cliente))
            hilo.IsBackground = True
            hilo.Start()
        Loop
    End Sub

    Private Sub Atender(cliente As TcpClient)
        Try
            Using cliente
                Dim sesion As New Sesion(cliente.GetStream())
                sesion.Conversar()
            End Using
        Catch ex As Exception
            Console.Error.WriteLine("SendGrid stand-in: " & ex.GetBaseException().Message)
        End Try
    End Sub

    ' One SMTP conversation.
    Private Class Sesion
        Private flujo As Stream
        Private ReadOnly buffer(8191) As Byte
        Private inicio As Integer = 0
        Private fin As Integer = 0
        Private cifrado As Boolean = False
        Private usuario As String = Nothing
        Private remitente As String = Nothing
        Private ReadOnly destinatarios As New List(Of String)

        Sub New(s As Stream)
            flujo = s
        End Sub

        Sub Conversar()
            Responder("220 localhost ESMTP SendGrid stand-in")
            Do
                Dim linea = LeerLinea()
                If linea Is Nothing Then Exit Do
                Dim texto = Encoding.ASCII.GetString(linea)
                Dim verbo = texto.Split(" "c)(0).ToUpperInvariant()
                Dim resto = If(texto.Length > verbo.Length, texto.Substring(verbo.Length + 1).Trim(), "")
                Select Case verbo
                    Case "EHLO"
                        Dim lineas As New List(Of String) From {"localhost", "8BITMIME", "SIZE 31457280"}
                        If Not cifrado Then lineas.Add("STARTTLS")
                        lineas.Add("AUTH LOGIN PLAIN")
                        For i = 0 To lineas.Count - 2
                            Responder("250-" & lineas(i))
                        Next
                        Responder("250 " & lineas(lineas.Count - 1))
                    Case "HELO"
                        Responder("250 localhost")
                    Case "STARTTLS"
                        If cifrado Then
                            Responder("503 5.5.1 TLS already active")
                        Else
                            Responder("220 2.0.0 Ready to start TLS")
                            ' Mono's SmtpClient offers TLS 1.0 at most (a server on 1.2 alone refused it), so 1.0 stays.
                            Dim ssl As New SslStream(flujo, False)
                            ssl.AuthenticateAsServer(vCertificado, False, System.Security.Authentication.SslProtocols.Tls Or System.Security.Authentication.SslProtocols.Tls11 Or System.Security.Authentication.SslProtocols.Tls12, False)
                            flujo = ssl
                            cifrado = True
                            inicio = 0 : fin = 0
                            Reiniciar()
                            usuario = Nothing
                        End If
                    Case "AUTH"
                        Autenticar(resto)
                    Case "MAIL"
                        If usuario Is Nothing Then
                            Responder("530 5.7.0 Authentication required")
                        ElseIf Not resto.ToUpperInvariant().StartsWith("FROM:") Then
                            Responder("501 5.5.4 Syntax: MAIL FROM:<address>")
                        Else
                            Reiniciar()
                            remitente = Direccion(resto.Substring(5))
                            Responder("250 2.1.0 Sender OK")
                        End If
                    Case "RCPT"
                        If remitente Is Nothing Then
                            Responder("503 5.5.1 Need MAIL first")
                        ElseIf Not resto.ToUpperInvariant().StartsWith("TO:") Then
                            Responder("501 5.5.4 Syntax: RCPT TO:<address>")
                        Else
                            destinatarios.Add(Direccion(resto.Substring(3)))
                            Responder("250 2.1.5 Recipient OK")
                        End If
                    Case "DATA"
                        If destinatarios.Count = 0 Then
                            Responder("503 5.5.1 Need RCPT first")
                        Else
                            Responder("354 End data with <CR><LF>.<CR><LF>")
                            Dim archivo = Guardar()
                            If archivo Is Nothing Then Exit Do
                            Reiniciar()
                            Responder("250 2.0.0 Ok: queued as " & Path.GetFileNameWithoutExtension(archivo))
                        End If
                    Case "RSET"
                        Reiniciar()
                        Responder("250 2.0.0 OK")
                    Case "NOOP"
                        Responder("250 2.0.0 OK")
                    Case "QUIT"
                        Responder("221 2.0.0 Bye")
                        Exit Do
                    Case Else
                        Responder("502 5.5.2 Command not recognized")
                End Select
            Loop
            flujo.Close()
        End Sub

        ' AUTH LOGIN [user] and AUTH PLAIN [credentials]; any user and password pass.
        Private Sub Autenticar(argumentos As String)
            Dim partes = argumentos.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            Dim mecanismo = If(partes.Length > 0, partes(0).ToUpperInvariant(), "")
            Dim inicial = If(partes.Length > 1, partes(1), Nothing)
            Try
                Select Case mecanismo
                    Case "LOGIN"
                        If inicial Is Nothing Then
                            Responder("334 VXNlcm5hbWU6")
                            inicial = Encoding.ASCII.GetString(LeerLinea())
                        End If
                        Dim nombre = Encoding.UTF8.GetString(Convert.FromBase64String(inicial))
                        Responder("334 UGFzc3dvcmQ6")
                        Convert.FromBase64String(Encoding.ASCII.GetString(LeerLinea()))
                        ' The password is only decoded to confirm it is valid Base64 and is then
                        ' dropped, and any user name is kept. SendGrid's relay instead rejects a
                        ' login unless the user name is apikey and the password is a valid API
                        ' key.
                        usuario = nombre
                    Case "PLAIN"
                        If inicial Is Nothing Then
                            Responder("334 ")
                            inicial = Encoding.ASCII.GetString(LeerLinea())
                        End If
                        ' authzid NUL authcid NUL password
                        Dim campos = Encoding.UTF8.GetString(Convert.FromBase64String(inicial)).Split(ChrW(0))
                        If campos.Length <> 3 Then
                            Responder("501 5.5.2 Bad PLAIN credentials")
                            Exit Sub
                        End If
                        ' As with LOGIN, any authentication identity and password are accepted
                        ' here, whereas SendGrid checks them.
                        usuario = campos(1)
                    Case Else
                        Responder("504 5.5.4 Unrecognized authentication type")
                        Exit Sub
                End Select
                Responder("235 2.7.0 Authentication successful")
            Catch ex As FormatException
                Responder("501 5.5.2 Cannot decode response")
            End Try
        End Sub

        ' Reads the message up to the lone "." line, undoes the dot-stuffing and keeps it in
        ' the folder behind the envelope lines. Returns the file, or Nothing if the client left.
        Private Function Guardar() As String
            Dim mensaje As New MemoryStream()
            Dim cabecera = "X-Envelope-From: <" & remitente & ">" & vbCrLf &
                           "X-Envelope-To: " & String.Join(", ", destinatarios.Select(Function(d) "<" & d & ">")) & vbCrLf
            Dim bytes = Encoding.UTF8.GetBytes(cabecera)
            mensaje.Write(bytes, 0, bytes.Length)
            Do
                Dim linea = LeerLinea()
                If linea Is Nothing Then Return Nothing
                If linea.Length = 1 AndAlso linea(0) = AscW("."c) Then Exit Do
                Dim desde = If(linea.Length > 0 AndAlso linea(0) = AscW("."c), 1, 0)
                mensaje.Write(linea, desde, linea.Length - desde)
                mensaje.WriteByte(13) : mensaje.WriteByte(10)
            Loop
            Dim numero = Interlocked.Increment(vContador)
            Dim nombre = Date.Now.ToString("yyyyMMdd-HHmmss-fff") & "-" & numero.ToString("D4")
            Dim temporal = Path.Combine(vCarpeta, nombre & ".tmp")
            Dim archivo = Path.Combine(vCarpeta, nombre & ".eml")
            File.WriteAllBytes(temporal, mensaje.ToArray())
            File.Move(temporal, archivo)
            Console.WriteLine("SendGrid stand-in: " & archivo & " de " & remitente & " para " & String.Join(", ", destinatarios))
            Return archivo
        End Function

        ' "<a@b> SIZE=..." or "a@b" gives a@b.
        Private Shared Function Direccion(texto As String) As String
            texto = texto.Trim()
            If texto.StartsWith("<") Then
                Dim cierre = texto.IndexOf(">"c)
                Return If(cierre > 0, texto.Substring(1, cierre - 1), texto.Substring(1))
            End If
            Return texto.Split(" "c)(0)
        End Function

        Private Sub Reiniciar()
            remitente = Nothing
            destinatarios.Clear()
        End Sub

        Private Sub Responder(texto As String)
            Dim bytes = Encoding.ASCII.GetBytes(texto & vbCrLf)
            flujo.Write(bytes, 0, bytes.Length)
            flujo.Flush()
        End Sub

        ' One line without its CR LF (a bare LF also ends it); Nothing when the client closed.
        Private Function LeerLinea() As Byte()
            Dim linea As New MemoryStream()
            Do
                If inicio = fin Then
                    fin = flujo.Read(buffer, 0, buffer.Length)
                    inicio = 0
                    If fin <= 0 Then
                        fin = 0
                        Return If(linea.Length > 0, linea.ToArray(), Nothing)
                    End If
                End If
                Dim b = buffer(inicio)
                inicio += 1
                If b = 10 Then
                    Dim datos = linea.ToArray()
                    If datos.Length > 0 AndAlso datos(datos.Length - 1) = 13 Then Array.Resize(datos, datos.Length - 1)
                    Return datos
                End If
                linea.WriteByte(b)
            Loop
        End Function
    End Class
End Module
