Imports System.Reflection

''' <summary>Classification (General.CLASIFICAR over table pelretra_regla) and a whole run.</summary>
Public Class ClasificacionTests

    ' A renewal of MAPFRE_EPS_EPS_RENOVACION: settlement under "IGV Valor Total", premium from the
    ' second character of the second line below "Total General", the policy in the rest of the page.
    Private Shared Function RenovacionMapfreEps(poliza As String) As String
        Return "PRE FACTURA - SALUD REGULAR" & vbLf & "Moneda: SOLES" & vbLf & "Contratante: EMPRESA DE PRUEBA SAC" & vbLf &
               "Vigencia de Cobertura: 01/01/2024 al 31/12/2024" & vbLf & "IGV Valor Total" & vbLf & "8800123 270.00 1770.00" & vbLf &
               "Total General" & vbLf & "Prima neta" & vbLf & "S1500.00 soles" & vbLf & poliza
    End Function

    <Fact>
    Public Sub ClasificarSegunPrefijoYCreador()
        Dim carpeta = CarpetaNueva()
        CrearPdf(carpeta & "liquidacion.pdf", Nothing, RenovacionMapfreEps("9100001"))
        CrearPdf(carpeta & "R_liquidacion.pdf", Nothing, RenovacionMapfreEps("9100001"))
        ' Neither this file nor the unprefixed one is expected among the kept entries; only the R_
        ' file and one C_ file are.
        CrearPdf(carpeta & "X.pdf", Nothing, RenovacionMapfreEps("9100001"))
        CrearPdf(carpeta & "C_9100001_1.pdf", "Mozilla/5.0 (X11; Linux x86_64)", "CLI-9100001-1")
        ' The same C_ prefix with this creator is expected to be dropped, while the
        ' Mozilla-created one is kept as a MILAVAN letter.
        CrearPdf(carpeta & "C_9100001_2.pdf", "PDFCreator 2.4.0", "CLI-9100001-2")

        Dim cla = ClasificarYLeer(carpeta)

        Assert.Equal(2, cla.Length)
        ' Entries have the form "CIA/RAMO/TIPO/LECTOR#,#creator#,#file", so the company, line,
        ' type and reader are checked together through the prefix.
        Assert.Single(cla, Function(e) e.StartsWith("MAPFRE EPS/EPS/RENOVACION/MAPFRE_EPS_EPS_RENOVACION#,#") And e.EndsWith("R_liquidacion.pdf"))
        Assert.Single(cla, Function(e) e.StartsWith("MILAVAN/CORREO/CARTA#,#Mozilla") And e.EndsWith("C_9100001_1.pdf"))
    End Sub

    <Fact>
    Public Sub CadaReglaTieneLectorYCadaLectorSuRegla()
        Dim programa = GetType(PELRETRA.General).Assembly
        Dim publicos = BindingFlags.Public Or BindingFlags.Static
        Dim lectores = CapaNegocio.Datos.Tabla("SELECT DISTINCT lector FROM pelretra_regla").AsEnumerable().Select(Function(r) r.Field(Of String)(0)).ToList()

        ' A rule's reader must be a public shared method of exactly that name with three
        ' parameters, found in any type of the program's assembly.
        Dim sinRutina = lectores.Where(Function(l) Not programa.GetTypes().Any(Function(t) t.GetMethods(publicos).Any(Function(m) m.Name = l And m.GetParameters().Length = 3)))
        Assert.True(Not sinRutina.Any(), "rules naming no reader: " & String.Join(", ", sinRutina))

        ' Methods named here may have the reader signature without any rule naming them.
        Dim omitidos = {"MODELO", "MILAVAN_CORREO_CARTA", "MILAVAN_XML"}
        ' A reader is recognised by a Sub (return type Void) whose parameters are named vFilename,
        ' vTipodoc and xCia in that order.
        Dim rutinas = From t In programa.GetTypes() From m In t.GetMethods(publicos)
                      Where m.ReturnType Is GetType(Void) AndAlso
                            m.GetParameters().Select(Function(p) p.Name).SequenceEqual({"vFilename", "vTipodoc", "xCia"}) AndAlso
                            Not omitidos.Contains(m.Name)
                      Select m.Name
        Dim sinRegla = rutinas.Except(lectores).ToList()
        Assert.True(sinRegla.Count = 0, "readers without a rule: " & String.Join(", ", sinRegla))
    End Sub

    <Fact>
    Public Sub NingunaReglaQuedaTapadaPorOtra()
        ' A text holding just a rule's words, from a creator holding just its creator text, must
        ' reach that rule's reader: an earlier rule whose words and creator fit too would hide it.
        Dim reglas = CapaNegocio.Datos.Tabla("SELECT tipo, creador, palabras, lector FROM pelretra_regla").AsEnumerable().Select(Function(r) r.ItemArray.Cast(Of String)().ToArray())
        Dim clasificador As New CapaNegocio.Pelretra
        ' Each rule's words become text with "|" turned into line breaks, and an empty creator
        ' becomes "Desconocido". The result must end with "/" plus the rule's own reader, e.g.
        ' words "A|B" are tried as "A" vbLf "B".
        Dim tapadas = reglas.Where(Function(r) Not clasificador.Pelretra_Clasificacion_PorTipo(r(2).Replace("|", vbLf), If(r(1) = "", "Desconocido", r(1)), r(0)).EndsWith("/" & r(3))).Select(Function(r) r(3) & " (" & r(2) & ")").ToList()
        Assert.True(tapadas.Count = 0, "rules hidden by an earlier one: " & String.Join("; ", tapadas))
    End Sub

    <Fact>
    Public Sub RecorridoCompleto()
        ' The run writes a mail into this folder, and the last assert looks for it there.
        Dim buzon = Environment.GetEnvironmentVariable("PELRETRA_MAIL_DIR")
        Assert.False(String.IsNullOrEmpty(buzon), "the mail stand-in is not running (PELRETRA_MAIL_DIR)")
        Dim inicio = Date.Now
        ' Ticks mod 10^7 is the sub-second part of the clock (10^7 ticks per second), padded to 7
        ' digits so each run gets fresh 81/82/83 policy numbers.
        Dim base = (Date.Now.Ticks Mod 10000000).ToString("0000000")
        Dim polRenovacion = "81" & base, polConstancia = "82" & base, polXml = "83" & base
        Sql("INSERT INTO poliza (poliza, cia, ramo) VALUES (@p0, 'MAPFRE EPS', 'EPS'), (@p1, 'MAPFRE', 'PENSION'), (@p2, 'MILAVAN', 'VARIOS')", polRenovacion, polConstancia, polXml)

        Dim carpeta = CarpetaNueva()
        CrearPdf(carpeta & "R_" & polRenovacion & ".pdf", Nothing, RenovacionMapfreEps(polRenovacion))
        ' The policy follows "No. " here, and the creator is "Generador 1.0".
        CrearPdf(carpeta & "constancia.pdf", "Generador 1.0", "CONSTANCIA DE ASEGURAMIENTO" & vbLf & "SCTR Pensiones No. " & polConstancia & ", vigente" & vbLf &
                 "www.mapfreperu.com" & vbLf & "LIQ-2024-01" & vbLf & "Lima")
        ' This text matches no rule, so the file is expected in CUARENTENA with an ERROR audit
        ' row.
        CrearPdf(carpeta & "desconocido.pdf", Nothing, "NADA QUE CLASIFICAR")
        ' An XML file named "P_<policy>_x.xml" is expected to be attached and then moved to ANX.
        File.WriteAllText(carpeta & "P_" & polXml & "_x.xml", "<factura/>")
        PELRETRA.General.vDirectorioPDF = carpeta
        PELRETRA.crypto.vUSUARIO_SACS = "ADMIN"

        PELRETRA.General.PrincipalPELRETRA()

        ' The renewal is expected with the settlement taken from the line under "IGV Valor Total".
        Assert.Equal("8800123", Sql("SELECT liquidacion FROM movimiento WHERE poliza = @p0 AND tipo = 'RENOVACION'", polRenovacion))
        Assert.Equal(3L, Convert.ToInt64(Sql("SELECT count(DISTINCT poliza) FROM adjunto WHERE poliza IN (@p0, @p1, @p2)", polRenovacion, polConstancia, polXml)))
        Assert.True(File.Exists(Path.Combine(carpeta, "LIQ", "R_" & polRenovacion & ".pdf")))
        Assert.True(File.Exists(Path.Combine(carpeta, "ANX", "constancia.pdf")))
        Assert.True(File.Exists(Path.Combine(carpeta, "ANX", "P_" & polXml & "_x.xml")))
        Assert.True(File.Exists(Path.Combine(carpeta, "CUARENTENA", "desconocido.pdf")))
        Assert.Equal("ERROR", Sql("SELECT estado FROM auditoria_archivo WHERE archivo = 'desconocido.pdf' ORDER BY id DESC LIMIT 1"))
        ' One second of slack allows for the coarse granularity of file timestamps against
        ' Date.Now.
        Assert.Contains(New DirectoryInfo(buzon).GetFiles(), Function(f) f.LastWriteTime >= inicio.AddSeconds(-1) AndAlso File.ReadAllText(f.FullName).Contains("Revisar renovaciones"))
    End Sub

End Class
