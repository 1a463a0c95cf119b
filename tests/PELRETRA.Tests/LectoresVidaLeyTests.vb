Imports PELRETRA

''' <summary>Vida Ley, Vida Ley obreros and asistencia médica documents classified by the rules of
''' 20_reglas_rh.sql, read by their routine and recorded through GrabarMatriz_SP.</summary>
Public Class LectoresVidaLeyTests

    ''' <summary>A policy number (and RUC) of this test alone, registered under that company and line.</summary>
    Private Function NuevaPoliza(cia As String, ramo As String, Optional ruc As String = Nothing) As String
        ' Builds a 12-character number, "R3" plus ten uppercase hex digits, so each test registers
        ' a policy that no earlier run or other test can already hold.
        Dim poliza = "R3" & Guid.NewGuid().ToString("N").Substring(0, 10).ToUpper()
        Sql("INSERT INTO poliza (poliza, cia, ramo, ruc) VALUES (@p0, @p1, @p2, @p3)", poliza, cia, ramo, ruc)
        Return poliza
    End Function

    ''' <summary>
    ''' Rows in the SP and IA matrices are joined with "#,#", as the full row checked in PdfTests
    ''' shows, so splitting on it gives fields by index.
    ''' </summary>
    Private Function Campos(fila As String) As String()
        Return Split(fila, "#,#")
    End Function

    ''' <summary>Records the SP rows as ADMIN and returns the movement's type, settlement and premium.</summary>
    Private Function Grabar(poliza As String) As String
        ' Joins type, settlement and premium with "/" so one string comparison checks all three
        ' columns of the recorded movement.
        GrabarComoAdmin()
        Return CStr(Sql("SELECT tipo || '/' || liquidacion || '/' || prima FROM movimiento WHERE poliza = @p0", poliza))
    End Function

    <Fact>
    Public Sub ProtectaInclusionTomaLaPolizaDelRucDelRegistro()
        ' "20" plus nine digits gives an 11-digit RUC; Random.Next excludes its upper bound, so
        ' the digits run from 100000000 to 999999998.
        Dim ruc = "20" & New Random().Next(100000000, 999999999).ToString()
        Dim poliza = NuevaPoliza("PROTECTA", "VIDA LEY EMPLEADOS", ruc)
        Dim carpeta = CarpetaNueva()
        ' The text has two RUCs: the fixed one after "RUC:" and the random one alone on its line.
        ' "SEGURO VIDA LEY : Póliza" has no number, so field 0 can only equal poliza if the reader
        ' looks the policy up by the registered RUC.
        CrearPdf(carpeta & "I_PROTECTA.pdf", "PDF Generator", "PROTECTA SECURITY" & vbLf &
                 "FACTURA ELECTRONICA" & vbLf &
                 "RUC: 20517207331" & vbLf &
                 "F001-00012345" & vbLf &
                 "Cliente EMPRESA DEMO SAC" & vbLf &
                 "Dirección : AV. LOS PINOS 123" & vbLf &
                 ruc & vbLf &
                 "SEGURO VIDA LEY : Póliza" & vbLf &
                 "Prima Del 01-02-2025 al 01-03-2025 mensual" & vbLf &
                 "Operaciones Gravadas: 250.00 SOLES")
        Dim cla = ClasificarYLeer(carpeta)
        Assert.StartsWith("PROTECTA/VIDA LEY/INCLUSION/PROTECTA_VIDALEY_INCLUSION#,#", cla.Single())
        ' The count stays 0 while row 0 holds the data.
        Assert.Equal(0, cMtz_SP)
        ' Fields 0 to 7 are policy, from, to, premium, an empty second amount, document number,
        ' currency and a flag. Here "01-02-2025" becomes "01/02/2025", "250.00 SOLES" splits into
        ' "250.00" and "SOL", and the flag is "NO". Field 8 is skipped because it holds the file
        ' path.
        Assert.Equal({poliza, "01/02/2025", "01/03/2025", "250.00", "", "F001-00012345", "SOL", "NO"}, Campos(vMtz_SP(0)).Take(8))
        ' Fields 9 to 12 are client, movement type, line and company, in that order.
        Assert.Equal({"EMPRESA DEMO SAC", "INCLUSION", "VIDA LEY", "PROTECTA"}, Campos(vMtz_SP(0)).Skip(9).Take(4))
        ' The IA row repeats the settlement number around the "LIQ" marker.
        Assert.Equal({poliza, "F001-00012345", "LIQ", "F001-00012345"}, Campos(vMtz_IA(0)).Take(4))
        Assert.Equal("INCLUSION/F001-00012345/250.00", Grabar(poliza))
    End Sub

    ''' <summary>A Vida Ley credit note holds "Cliente" as the pension one does: the pension rule must not
    ''' take it, and a pension credit note must still reach its own reader.</summary>
    <Fact>
    Public Sub ProtectaNotaDeCreditoVaAlLectorDeSuRamo()
        Dim carpeta = CarpetaNueva()
        ' Two-digit years such as "01/02/25" must come out as 2025. "S/ 150.00 177.00" fills both
        ' amount fields. The policy number comes before the "Póliza" label.
        CrearPdf(carpeta & "E_PROTECTA.pdf", Nothing, "PROTECTA SECURITY - SEGURO VIDA LEY" & vbLf &
                 "NOTA DE CRÉDITO ELECTRÓNICA" & vbLf & "RUC: 20517207331" & vbLf & "FC01-00004567" & vbLf &
                 "Cliente EMPRESA DEMO SAC" & vbLf & "Vigencia Del 01/02/25 al 01/03/25" & vbLf &
                 "7300123 : Póliza" & vbLf & "Representación impresa autorizada por SUNAT" & vbLf & "S/ 150.00 177.00" & vbLf & "Lima")
        Dim cla = ClasificarYLeer(carpeta)
        ' The credit note is classified as EXCLUSION, and its flag field below is "SI", not "NO".
        Assert.StartsWith("PROTECTA/VIDA LEY/EXCLUSION/PROTECTA_VIDALEY_EXCLUSION#,#", cla.Single())
        Assert.Equal(0, cMtz_SP)
        Assert.Equal({"7300123", "01/02/2025", "01/03/2025", "150.00", "177.00", "FC01-00004567", "SOL", "SI"}, Campos(vMtz_SP(0)).Take(8))
        Assert.Equal({"EMPRESA DEMO SAC", "EXCLUSION", "VIDA LEY", "PROTECTA"}, Campos(vMtz_SP(0)).Skip(9).Take(4))

        ' A new folder keeps the first document out of the second classification. This text has
        ' "SCTR - Pensiones" and no "VIDA LEY", so it must reach the pension reader.
        carpeta = CarpetaNueva()
        CrearPdf(carpeta & "E_PROTECTA.pdf", Nothing, "PROTECTA SECURITY" & vbLf &
                 "NOTA DE CRÉDITO ELECTRÓNICA" & vbLf & "RUC: 20517207331" & vbLf & "FC01-00004568" & vbLf &
                 "Cliente MINERA DEL SUR SAC" & vbLf & "Vigencia Del 01/02/25 al 01/03/25" & vbLf &
                 "SCTR - Pensiones" & vbLf & "7400123 MENSUAL" & vbLf & "Representación impresa autorizada por SUNAT" & vbLf & "S/ 80.00 94.40" & vbLf & "Lima")
        cla = ClasificarYLeer(carpeta)
        Assert.StartsWith("PROTECTA/PENSION/EXCLUSION/PROTECTA_SCTR_PENSION_EXCLUSION#,#", cla.Single())
        Assert.Equal(0, cMtz_SP)
        ' The indexed Where keeps only field 0 (policy) and field 5 (document number).
        Assert.Equal({"7400123", "FC01-00004568"}, Campos(vMtz_SP(0)).Where(Function(c, i) i = 0 Or i = 5))
    End Sub

    <Fact>
    Public Sub RimacObrerosRenovacionVaAlLectorDeObrerosYConservaSuRamo()
        Dim poliza = NuevaPoliza("RIMAC", "VIDA LEY OBREROS")
        Dim carpeta = CarpetaNueva()
        ' The policy comes from the "Póliza No." line, and the "LiquidacionNro." value becomes the
        ' document number.
        CrearPdf(carpeta & "R_RIMAC.pdf", "PDF Generator", "RIMAC SEGUROS - SEGURO VIDA LEY OBREROS" & vbLf &
                 "LiquidacionNro. 4500123 Fecha de emisión 15/01/2025" & vbLf &
                 "Contratante: CONSTRUCTORA ANDES SAC" & vbLf &
                 "Póliza No. " & poliza & vbLf &
                 "Vigencia de Póliza:  Desde 01/02/2025    Hasta    01/02/2026    12:00 horas" & vbLf &
                 "Prima Comercial:  1200.50" & vbLf & "Lima, 15 de enero de 2025")
        Dim cla = ClasificarYLeer(carpeta)
        ' The line stays VIDA LEY OBREROS in the key, not plain VIDA LEY.
        Assert.StartsWith("RIMAC/VIDA LEY OBREROS/RENOVACION/RIMAC_VIDALEY_OBRERO_RENOVACION#,#", cla.Single())
        Assert.Equal(0, cMtz_SP)
        Assert.Equal({poliza, "01/02/2025", "01/02/2026", "1200.50", "", "4500123", "SOL", "NO"}, Campos(vMtz_SP(0)).Take(8))
        Assert.Equal({"CONSTRUCTORA ANDES SAC", "RENOVACION", "VIDA LEY OBREROS", "RIMAC"}, Campos(vMtz_SP(0)).Skip(9).Take(4))
        Assert.Equal({poliza, "4500123", "LIQ", "4500123"}, Campos(vMtz_IA(0)).Take(4))
        Assert.Equal("RENOVACION/4500123/1200.50", Grabar(poliza))
        ' Recording also moves the policy's fecha_hasta to the "Hasta" date of the document,
        ' 01/02/2026.
        Assert.Equal(New Date(2026, 2, 1), Sql("SELECT fecha_hasta FROM poliza WHERE poliza = @p0", poliza))
    End Sub

    <Fact>
    Public Sub RimacAsistenciaMedicaInclusionJasper()
        Dim poliza = NuevaPoliza("RIMAC", "ASISTENCIA MEDICA")
        Dim carpeta = CarpetaNueva()
        ' The JasperReports creator selects the _JASPER rule. The contract number sits on the line
        ' after "N° CONTRATO:", not on the label's line.
        CrearPdf(carpeta & "I_RIMAC.pdf", "JasperReports Library version 6.20.0", "RIMAC SEGUROS - ASISTENCIA MEDICA" & vbLf &
                 "LIQUIDACION NRO : 7788001 EMITIDA" & vbLf &
                 "N° CONTRATO:" & vbLf &
                 poliza & vbLf &
                 "CONTRATANTE : COLEGIO SAN MARCOS SAC" & vbLf &
                 "VIGENCIA : 01/03/2025 AL 01/03/2026" & vbLf &
                 "PRIMA TOTAL: S/ 845.30" & vbLf & "Lima, 15 de febrero de 2025")
        Dim cla = ClasificarYLeer(carpeta)
        Assert.StartsWith("RIMAC/ASISTENCIA MEDICA/INCLUSION/RIMAC_ASIS_MEDICA_INCLUSION_JASPER#,#", cla.Single())
        Assert.Equal(0, cMtz_SP)
        Assert.Equal({poliza, "01/03/2025", "01/03/2026", "845.30", "", "7788001", "SOL", "NO"}, Campos(vMtz_SP(0)).Take(8))
        ' Fields 13 to 17 hold the same "N", "0", "0", "0", "01/01/1900" defaults that appear in
        ' the CRECER row in PdfTests.
        Assert.Equal({"COLEGIO SAN MARCOS SAC", "INCLUSION", "ASISTENCIA MEDICA", "RIMAC", "N", "0", "0", "0", "01/01/1900"},
                     Campos(vMtz_SP(0)).Skip(9).Take(9))
        Assert.Equal({poliza, "7788001", "LIQ", "7788001"}, Campos(vMtz_IA(0)).Take(4))
        Assert.Equal("INCLUSION/7788001/845.30", Grabar(poliza))
    End Sub

End Class
