''' <summary>Documents of the SCTR and EPS readers of POSITIVA, PROTECTA, SANITAS, RIMAC and RIMAC EPS (CiaRamoTipo.*.vb), classified by
''' their rules (11_reglas_sctr_eps.sql) and read by their routines.</summary>
Public Class LectoresSctrEpsTests

    ''' <summary>A PROTECTA billing notice named R_: PROTECTA_SCTR_PENSION_RENOVACION reads the settlement
    ''' after "AC-SCTR-" and the premium after "PRIMA TOTAL"; GrabarMatriz_SP records the renewal.</summary>
    <Fact>
    Public Sub ProtectaPensionRenovacion()
        Sql("DELETE FROM movimiento WHERE poliza = '7202501'")
        Sql("DELETE FROM poliza WHERE poliza = '7202501'")
        Sql("INSERT INTO poliza (poliza, cia, ramo) VALUES ('7202501', 'PROTECTA', 'PENSION')")
        Dim carpeta = CarpetaNueva(), ruta = carpeta & "R_7202501.pdf"
        CrearPdf(ruta, Nothing, "AVISO DE COBRANZA" & vbLf & "PROTECTA SECURITY - SCTR PENSION" & vbLf &
                 "Contrato: 7202501 Moneda: SOLES" & vbLf & "Vigencia: Desde 01/03/2025 hasta 01/03/2026" & vbLf &
                 "Liquidacion: AC-SCTR-0098765" & vbLf & "Usuario: MINERA DEL SUR S.A.C." & vbLf &
                 "PRIMA TOTAL 2,450.80" & vbLf & "Vencimiento: 15/03/2025")

        Assert.StartsWith("PROTECTA/PENSION/RENOVACION/PROTECTA_SCTR_PENSION_RENOVACION#,#", Assert.Single(ClasificarYLeer(carpeta)))
        Assert.Equal("7202501|01/03/2025|01/03/2026|2,450.80||0098765|SOL|SI|PDF|MINERA DEL SUR S.A.C.|RENOVACION|PENSION|PROTECTA|N|0|0|0|01/01/1900|0||0|0",
                     Campos(Procedimientos.vMtz_SP(0), ruta))
        Assert.Equal("7202501|0098765|LIQ|0098765|PDF|PDF|PENSION|PROTECTA", Campos(Procedimientos.vMtz_IA(0), ruta))

        GrabarComoAdmin()
        Assert.Equal(2450.8D, CDec(Sql("SELECT prima FROM movimiento WHERE poliza = '7202501' AND tipo = 'RENOVACION' AND liquidacion = '0098765'")))
        Assert.Equal(New Date(2025, 3, 1), CDate(Sql("SELECT fecha_desde FROM poliza WHERE poliza = '7202501'")))
    End Sub

    ''' <summary>A POSITIVA health constancia (no prefix, no "Póliza"): POSITIVA_SCTR_SALUD_CONSTANCIA
    ''' indexes it under the contract, with the month and year of the validity as its number.</summary>
    <Fact>
    Public Sub PositivaSaludConstancia()
        Dim carpeta = CarpetaNueva(), ruta = carpeta & "CONSTANCIA 8800601.pdf"
        CrearPdf(ruta, Nothing, "CONSTANCIA DE COBERTURA SCTR SALUD" & vbLf & "LA POSITIVA SEGUROS" & vbLf &
                 "Empresa: MINERA DEL SUR S.A.C." & vbLf & "Contrato: 8800601" & vbLf & "VIGENCIA: 01/03/2025 AL 01/03/2026" & vbLf & "Lima")

        Assert.StartsWith("POSITIVA/SALUD/CONSTANCIA/POSITIVA_SCTR_SALUD_CONSTANCIA#,#", Assert.Single(ClasificarYLeer(carpeta)))
        Assert.Equal(-1, Procedimientos.cMtz_SP)
        Assert.Equal("8800601|MAR 2025|CONSTANCIA|MAR 2025|PDF|PDF|SALUD|POSITIVA", Campos(Procedimientos.vMtz_IA(0), ruta))
    End Sub

    ''' <summary>A RIMAC health renewal (JasperReports): the settlement follows "LIQUIDACION DE PRIMA N°"
    ''' after a space, and the client is the next line.</summary>
    <Fact>
    Public Sub RimacSaludRenovacionJasper()
        Dim carpeta = CarpetaNueva(), ruta = carpeta & "R_9201401.pdf"
        CrearPdf(ruta, "JasperReports Library version 6.5.1", "RIMAC SEGUROS - SCTR SALUD" & vbLf & "POLIZA N° 9201401" & vbLf &
                 "RENOVACION - LIQUIDACION DE PRIMA N° 7701401" & vbLf & "MINERA DEL SUR S.A.C." & vbLf & "Vencimiento" & vbLf &
                 "01/03/2025 al 01/03/2026" & vbLf & "SEDE LIMA" & vbLf & "Prima Comercial Total" & vbLf & "Afectos" & vbLf &
                 "Inafectos" & vbLf & "1,000.00" & vbLf & "fin")

        Assert.StartsWith("RIMAC/SALUD/RENOVACION/RIMAC_SCTR_SALUD_RENOVACION_JASPER#,#", Assert.Single(ClasificarYLeer(carpeta)))
        Assert.Equal("9201401|01/03/2025|01/03/2026|1,000.00||7701401|SOL|NO|PDF|MINERA DEL SUR S.A.C.|RENOVACION|SALUD|RIMAC|N|0|0|0|01/01/1900|0||0|0",
                     Campos(Procedimientos.vMtz_SP(0), ruta))
    End Sub

    ''' <summary>A RIMAC EPS inclusion: the validity reads "VIGENCIA : start A end", so the end date
    ''' starts 13 characters after the start date.</summary>
    <Fact>
    Public Sub RimacEpsInclusion()
        Dim carpeta = CarpetaNueva(), ruta = carpeta & "I_9201501.pdf"
        CrearPdf(ruta, Nothing, "RIMAC EPS" & vbLf & "LIQUIDACION NRO 7701501" & vbLf & "Nº CONTRATO CONTRATANTE" & vbLf & "a" & vbLf & "b" & vbLf &
                 "c" & vbLf & "9201501" & vbLf & "MINERA DEL SUR S.A.C." & vbLf & "VIGENCIA : 01/03/2025 A 31/03/2025" & vbLf & "Pag. 1" & vbLf &
                 "7701501 INCLUSION" & vbLf & "INGRESO DE SOLICITUD" & vbLf & "x" & vbLf & "y" & vbLf & "350.00" & vbLf & "fin")

        Assert.StartsWith("RIMAC EPS/EPS/INCLUSION/RIMAC_EPS_EPS_INCLUSION#,#", Assert.Single(ClasificarYLeer(carpeta)))
        Assert.Equal("9201501|01/03/2025|31/03/2025|350.00||7701501|DOL|NO|PDF|MINERA DEL SUR S.A.C.|INCLUSION|EPS|RIMAC EPS|N|0|0|0|01/01/1900|0||0|0",
                     Campos(Procedimientos.vMtz_SP(0), ruta))
    End Sub

End Class
