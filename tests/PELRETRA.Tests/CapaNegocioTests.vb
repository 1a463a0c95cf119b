Imports PELRETRA

''' <summary>The business layer over the database, reached through the program's own steps.</summary>
Public Class CapaNegocioTests

    ''' <summary>Registers a new policy of its own number and returns that number.</summary>
    Private Function NuevaPoliza(Optional ramo As String = "VIDA LEY EMPLEADOS", Optional placa As String = Nothing) As String
        ' "CN" plus 12 hex characters gives each test a policy of its own in the shared database,
        ' so counts filtered by policy see only that test's rows.
        Dim poliza = "CN" & Guid.NewGuid().ToString("N").Substring(0, 12)
        ' The 2024-01-01 to 2025-01-01 term is the baseline: renewals must replace it, and
        ' inclusions and adjustments must leave it unchanged.
        Sql("INSERT INTO poliza (poliza, cia, ramo, placa, fecha_desde, fecha_hasta) VALUES (@p0, 'RIMAC', @p1, @p2, '2024-01-01', '2025-01-01')", poliza, ramo, placa)
        Return poliza
    End Function

    ''' <summary>A row as a reader leaves it in vMtz_SP.</summary>
    Private Sub Fila(poliza As String, liq As String, Optional tipo As String = "RENOVACION", Optional ramo As String = "VIDA LEY",
                     Optional moneda As String = "SOL", Optional obs As String = "")
        ' The file name in the path ("R_" plus the settlement) is what appears at the head of
        ' error messages, e.g. "R_L1.pdf / Moneda: Vacia ".
        LlenaMatriz_SP(poliza, "01/02/2025", "01/02/2026", "150.50", "180", liq, moneda, "NO", "/bandeja/R_" & liq & ".pdf", "CLIENTE",
                       tipo, ramo, "RIMAC", XObs:=obs)
    End Sub

    Private Function Reporte(i As Integer) As String()
        ' The tests read field 3 (policy), field 6 (carta remesa) and field 7 (status) of a report
        ' row.
        Return Split(vMtz_SPMail(i), "#,#")
    End Function

    Private Function Movimientos(poliza As String) As Long
        Return Sql("SELECT count(*) FROM movimiento WHERE poliza = @p0", poliza)
    End Function

    <Fact>
    Public Sub RenovacionGrabadaConCartaRemesaYNuevaVigencia()
        Dim p = NuevaPoliza()
        PELRETRA.General.VaciarMatrices()
        Fila(p, "L1")
        General.GrabarMatriz_SP()
        ' A counter of 0 means exactly one report row was written.
        Assert.Equal(0, cMtz_SPMail)
        Assert.Equal("OK", Reporte(0)(7))
        ' The carta remesa shown in the report must be the one stored with the renewal movement.
        Assert.Equal(Sql("SELECT carta_remesa FROM movimiento WHERE poliza = @p0 AND tipo = 'RENOVACION' AND liquidacion = 'L1'", p), Reporte(0)(6))
        ' A renewal replaces the policy's term with the row's dates.
        Assert.Equal(CDate("01/02/2025"), Sql("SELECT fecha_desde FROM poliza WHERE poliza = @p0", p))
        Assert.Equal(CDate("01/02/2026"), Sql("SELECT fecha_hasta FROM poliza WHERE poliza = @p0", p))
    End Sub

    <Fact>
    Public Sub LiquidacionRepetidaSeInformaSinPasarAErrores()
        Dim p = NuevaPoliza()
        PELRETRA.General.VaciarMatrices()
        Fila(p, "L1")
        Fila(p, "L1")
        General.GrabarMatriz_SP()
        ' The second row with the same settlement gets a message and no carta remesa, is not sent
        ' to the error matrix, and leaves a single movement.
        Assert.StartsWith("Existe el número de liquidación", Reporte(1)(7))
        Assert.Equal("", Reporte(1)(6))
        Assert.Equal(-1, cMtz_IAERROR)
        Assert.Equal(1L, Movimientos(p))
    End Sub

    <Fact>
    Public Sub InclusionYAjusteGrabadosSinMoverLaVigencia()
        Dim p = NuevaPoliza()
        PELRETRA.General.VaciarMatrices()
        Fila(p, "I1", "INCLUSION")
        Fila(p, "A1", "AJUSTE NEGATIVO")
        General.GrabarMatriz_SP()
        Assert.Equal("OK", Reporte(0)(7))
        Assert.Equal("OK", Reporte(1)(7))
        ' string_agg ordered by id shows that both movements were stored, in row order.
        Assert.Equal("INCLUSION,AJUSTE NEGATIVO", Sql("SELECT string_agg(tipo, ',' ORDER BY id) FROM movimiento WHERE poliza = @p0", p))
        ' The start date is still the one NuevaPoliza set.
        Assert.Equal(#1/1/2024#, Sql("SELECT fecha_desde FROM poliza WHERE poliza = @p0", p))
    End Sub

    <Fact>
    Public Sub PolizaAnteriorSeRenumeraAntesDeRenovar()
        Dim p = NuevaPoliza(), nueva = p & "N"
        PELRETRA.General.VaciarMatrices()
        ' The "old//new" form renumbers the policy before renewing it: the report shows the new
        ' number, and the old one no longer exists.
        Fila(p & "//" & nueva, "L1")
        General.GrabarMatriz_SP()
        Assert.Equal(nueva, Reporte(0)(3))
        Assert.Equal("OK", Reporte(0)(7))
        Assert.Equal(0L, Sql("SELECT count(*) FROM poliza WHERE poliza = @p0", p))
        Assert.Equal(1L, Movimientos(nueva))
    End Sub

    <Fact>
    Public Sub RenumerarAUnNumeroOcupadoSeReportaYSuAdjuntoNoSeSube()
        Dim p = NuevaPoliza(), ocupada = NuevaPoliza()
        Dim archivo = CarpetaNueva() & "R_L1.pdf"
        File.WriteAllBytes(archivo, New Byte() {1, 2, 3})
        PELRETRA.General.VaciarMatrices()
        ' The target number is taken, so the renumbering is refused. The attachment row names the
        ' same "old//new" policy.
        Fila(p & "//" & ocupada, "L1")
        LlenaMatriz_IA(p & "//" & ocupada, "L1", "LIQ", "L1", archivo, "PDF", "VIDA LEY", "RIMAC")
        General.GrabarMatriz_SP()
        Assert.Equal("R_L1.pdf / SACS: Ya existe la póliza " & ocupada, Reporte(0)(7))
        ' Unlike a repeated settlement, this refusal adds one entry to the error matrix.
        Assert.Equal(0, cMtz_IAERROR)
        Assert.Equal(0L, Movimientos(ocupada))
        General.GrabarMatriz_IA()
        Assert.Equal(0L, Sql("SELECT count(*) FROM adjunto WHERE poliza = @p0", ocupada))
        ' No attachment is stored and no attachment mail row is made, yet the file is still queued
        ' to be moved as LIQ.
        Assert.Equal(-1, cMtz_IAMail)
        Assert.Equal(archivo & "#,#LIQ", vMtz_MoverFiles(0))
    End Sub

    <Fact>
    Public Sub SoatDeLaPlacaTomaElNumeroNuevo()
        ' A random 6-character plate keeps the lookup by plate from meeting other tests' policies.
        Dim placa = Guid.NewGuid().ToString("N").Substring(0, 6)
        Dim p = NuevaPoliza("SOAT", placa), nueva = p & "S"
        PELRETRA.General.VaciarMatrices()
        ' The row carries the plate in its observation as "PLACA:<plate>//". The policy registered
        ' under that plate is expected to take the new number.
        Fila(nueva, "L1", ramo:="SOAT", obs:="PLACA:" & placa & "//")
        General.GrabarMatriz_SP()
        Assert.Equal("OK", Reporte(0)(7))
        Assert.Equal(nueva, Sql("SELECT poliza FROM poliza WHERE placa = @p0", placa))
        Assert.Equal(1L, Movimientos(nueva))
    End Sub

    <Fact>
    Public Sub FilaInvalidaSeReportaYNoSeGraba()
        Dim p = NuevaPoliza()
        PELRETRA.General.VaciarMatrices()
        ' An empty currency gives a validation message (trailing space included), and nothing is
        ' recorded.
        Fila(p, "L1", moneda:="")
        General.GrabarMatriz_SP()
        Assert.Equal("R_L1.pdf / Moneda: Vacia ", Reporte(0)(7))
        Assert.Equal(0L, Movimientos(p))
    End Sub

    <Fact>
    Public Sub AdjuntoGuardadoYEncoladoUnaSolaVez()
        Dim p = NuevaPoliza()
        Dim archivo = CarpetaNueva() & "P_" & p & ".pdf"
        File.WriteAllBytes(archivo, New Byte() {7, 8, 9})
        PELRETRA.General.VaciarMatrices()
        LlenaMatriz_IA(p, "L1", "LIQ", "L1", archivo, "PDF", "VIDA LEY", "RIMAC")
        General.GrabarMatriz_IA()
        ' The file's bytes are stored exactly as they were written.
        Assert.Equal(New Byte() {7, 8, 9}, Sql("SELECT adjunto FROM adjunto WHERE poliza = @p0", p))
        Assert.Equal("OK", Split(vMtz_IAMail(0), "#,#")(4))
        Assert.Equal(archivo & "#,#LIQ", vMtz_MoverFiles(0))
        ' The same file again is refused and stays where it is.
        cMtz_IAMail = -1 : cMtz_Moverfiles = -1
        General.GrabarMatriz_IA()
        Assert.Contains("ya está adjunto", vMtz_IAMail(0))
        ' A refused file is not queued to be moved.
        Assert.Equal(-1, cMtz_Moverfiles)
    End Sub

    <Fact>
    Public Sub CartaDeMilavanGuardadaConSuClasificacion()
        Dim p = NuevaPoliza()
        Dim archivo = CarpetaNueva() & "C_" & p & ".pdf"
        File.WriteAllBytes(archivo, New Byte() {1})
        PELRETRA.General.VaciarMatrices()
        ' For this MILAVAN letter the fourth argument, "COBRANZA", is expected in the attachment's
        ' clasificacion column.
        LlenaMatriz_IA(p, "C1", "CARTA", "COBRANZA", archivo, "PDF", "CORREO", "MILAVAN")
        General.GrabarMatriz_IA()
        Assert.Equal("COBRANZA", Sql("SELECT clasificacion FROM adjunto WHERE poliza = @p0", p))
    End Sub

    <Fact>
    Public Sub ArchivosMovidosALiqYAnxConAuditoria()
        ' GUID file names keep audit rows from other runs out of the count.
        Dim carpeta = CarpetaNueva(), liq = Guid.NewGuid().ToString("N") & ".pdf", anx = Guid.NewGuid().ToString("N") & ".pdf"
        File.WriteAllText(carpeta & liq, "l") : File.WriteAllText(carpeta & anx, "a")
        PELRETRA.General.VaciarMatrices()
        LlenaMatriz_Moverfiles(carpeta & liq, "LIQ")
        LlenaMatriz_Moverfiles(carpeta & anx, "CONDICIONES")
        crypto.vUSUARIO_SACS = "oper01"
        ' A file queued as "LIQ" is expected in LIQ/ and one queued as "CONDICIONES" in ANX/. The
        ' audit query looks for "OPER01" though the user was set as "oper01".
        MoverArchivosPELRETRA(carpeta)
        Assert.True(File.Exists(carpeta & "LIQ/" & liq))
        Assert.True(File.Exists(carpeta & "ANX/" & anx))
        Assert.False(File.Exists(carpeta & liq))
        Assert.Equal(2L, Sql("SELECT count(*) FROM auditoria_archivo WHERE archivo IN (@p0, @p1) AND estado = 'OK' AND usuario = 'OPER01'", liq, anx))
    End Sub

    <Fact>
    Public Sub LasBanderasDeRamoLleganAMailFacturacion()
        ' All flags are cleared first, so the asserted values can only come from this run.
        Sql("UPDATE mail_facturacion SET pendiente = false, valor = ''")
        PELRETRA.General.VaciarMatrices()
        LlenaMatriz_SPMAIL("RIMAC", "TREC", "CLIENTE", "1", "0", "L1", "501", "OK")
        LlenaMatriz_SPMAIL("RIMAC", "TREC", "CLIENTE", "2", "0", "L2", "502", "OK")
        ' The two TREC rows are expected to flag the CARTERA UNO entry with their codes joined in
        ' row order ("501,502"), to flag TREC itself, and to leave TRANSPORTE NACIONAL unflagged.
        General.AsignarRamos_paraMail("TREC")
        crypto.vUSUARIO_SACS = "OPER01"
        General.ActivaMailFacturacionXUsuario()
        Assert.Equal("501,502", Sql("SELECT valor FROM mail_facturacion WHERE ramo = 'CARTERA UNO' AND pendiente"))
        Assert.Equal(True, Sql("SELECT pendiente FROM mail_facturacion WHERE ramo = 'TREC'"))
        Assert.Equal(False, Sql("SELECT pendiente FROM mail_facturacion WHERE ramo = 'TRANSPORTE NACIONAL'"))
    End Sub

    <Fact>
    Public Sub AdjuntosGuardadosSeEscribenEnLaCarpetaDeEscaneo()
        ' "T" plus the policy gives each run its own folder name.
        Dim p = NuevaPoliza(), nombre = p & ".pdf", carpeta = "T" & p
        Sql("INSERT INTO adjunto (poliza, narchivo, ruta, adjunto) VALUES (@p0, @p1, @p1, @p2)", p, nombre, New Byte() {5, 6})
        Dim anterior = Environment.CurrentDirectory
        Try
            ' Under Mono "c:\scaneadoentrada\..." is a folder "c:/scaneadoentrada/..." of the current
            ' one for files, while CreateDirectory makes one folder with backslashes in its name.
            Environment.CurrentDirectory = CarpetaNueva()
            ' Made with forward slashes so that it is the nested folder where, as described above,
            ' the file writes land.
            Directory.CreateDirectory("c:/scaneadoentrada/" & carpeta)
            Dim rutas = PELRETRA.Correo.ArhivosAdjuntos(nombre, carpeta)
            ' The returned path keeps the backslashes, while the bytes are read back through the
            ' slash path.
            Assert.Equal("c:\scaneadoentrada\" & carpeta & "\" & nombre, rutas)
            Assert.Equal(New Byte() {5, 6}, File.ReadAllBytes("c:/scaneadoentrada/" & carpeta & "/" & nombre))
        Finally
            ' Restores the directory so later tests resolve relative paths as before, even when an
            ' assert fails.
            Environment.CurrentDirectory = anterior
        End Try
    End Sub

    <Fact>
    Public Sub RevisionTemporalDeArchivoConsultaLaBase()
        ' There is no assert: the test passes if the check runs against the database without
        ' throwing.
        General.Revisiontemporalarchivo()
    End Sub

    <Fact>
    Public Sub SoloUnUsuarioActivoPasa()
        ' ON CONFLICT DO NOTHING lets the test run again on a database that already has the user.
        Sql("INSERT INTO usuario (usuario, activo) VALUES ('CN_INACTIVO', false) ON CONFLICT DO NOTHING")
        Dim audit As New CapaNegocio.Audit
        Assert.True(audit.UsuarioActivo("admin"))
        Assert.False(audit.UsuarioActivo("CN_INACTIVO"))
        ' A user with no row at all is treated the same as an inactive one.
        Assert.False(audit.UsuarioActivo("CN_NADIE"))
    End Sub

End Class
