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

    ''' <summary>Writes the PDF (creator PDFCreator) in a new folder, classifies and reads it; returns
    ''' its class and its one SP row.</summary>
    Private Function LeerUnaFila(archivo As String, ParamArray paginas() As String) As String
        Dim carpeta = CarpetaNueva(), ruta = carpeta & archivo
        CrearPdf(ruta, "PDFCreator 2.5", paginas)
        Dim e = Assert.Single(ClasificarYLeer(carpeta))
        Assert.Equal(0, Procedimientos.cMtz_SP)
        Return e.Substring(0, e.IndexOf("#,#")) & "=" & Campos(Procedimientos.vMtz_SP(0), ruta)
    End Function

    ''' <summary>RIMAC SCTR adjustments: a negative one whose settlement is on its second page (health
    ''' and pension), and a positive health one in dollars, whose page has "US$" and no "S/".</summary>
    <Fact>
    Public Sub RimacSctrAjustes()
        Dim salud = Function(moneda As String) "LIQUIDACION NRO : 7701701 AJUSTE" & vbLf & "VIGENCIA DEL CONTRATO : AL" & vbLf & "a" & vbLf & "b" & vbLf &
            "c" & vbLf & "01/03/2025" & vbLf & "d" & vbLf & "MINERA DEL SUR S.A.C." & vbLf & "9201701" & vbLf & "MONEDA " & moneda & vbLf &
            "31/03/2025 FIN" & vbLf & "TASA : 1.5" & vbLf & "x" & vbLf & "120.50" & vbLf & "RIMAC EPS - SCTR SALUD"
        Dim fila = "9201701|01/03/2025|31/03/2025|120.50||7701701|{0}|NO|PDF|MINERA DEL SUR S.A.C.|{1}|SALUD|RIMAC EPS|N|0|0|0|01/01/1900|0||0|0"

        Assert.Equal("RIMAC EPS/SALUD/AJUSTE NEGATIVO/RIMAC_EPS_SCTR_SALUD_AJUSTENEG_PDFCreator=" & String.Format(fila, "SOL", "AJUSTE NEGATIVO"),
                     LeerUnaFila("AN_9201701.pdf", "RIMAC EPS - SCTR SALUD" & vbLf & "DETALLE DE ASEGURADOS", salud("S/")))
        Assert.Equal("RIMAC/PENSION/AJUSTE NEGATIVO/RIMAC__SCTR_PENSION_AJUSTENEG_PDFCreator=9201801|01/03/2025|31/03/2025|80.00||7701801|SOL|SI|PDF|MINERA DEL SUR S.A.C.|AJUSTE NEGATIVO|PENSION|RIMAC|N|0|0|0|01/01/1900|0||0|0",
                     LeerUnaFila("AN_9201801.pdf", "RIMAC SEGUROS - SCTR PENSION" & vbLf & "DETALLE DE ASEGURADOS",
                                 "RIMAC SEGUROS - SCTR PENSION" & vbLf & "LIQUIDACION NRO : 7701801 AJUSTE" & vbLf & "Nº CONTRATO : 01/03/2025 31/03/2025" & vbLf &
                                 "a" & vbLf & "MINERA DEL SUR S.A.C." & vbLf & "9201801" & vbLf & "TOTAL ( - ) S/ 80.00" & vbLf & "fin"))
        Assert.Equal("RIMAC EPS/SALUD/AJUSTE POSITIVO/RIMAC_EPS_SCTR_SALUD_AJUSTEPOS_PDFCreator=" & String.Format(fila, "DOL", "AJUSTE POSITIVO"),
                     LeerUnaFila("AP_9201701.pdf", salud("US$")))
    End Sub

    ''' <summary>A PACIFICO pension inclusion: every page is a row, and on a settlement page the line
    ''' under the second "POLIZA N°" may hold the policy alone.</summary>
    <Fact>
    Public Sub PacificoPensionInclusion()
        Dim carpeta = CarpetaNueva(), ruta = carpeta & "I_9201901.pdf"
        CrearPdf(ruta, "Oracle Reports",
                 "PACIFICO SEGUROS - SCTR PENSIONES" & vbLf & "DOCUMENTO DE AJUSTE DE PRIMAS" & vbLf & "LIQUIDACION DE PRIMA Nº: 7701901" & vbLf &
                 "Vigencia 01/03/2025 al 31/03/2025" & vbLf & "POLIZA : 9201901" & vbLf & "MONEDA SOLES" & vbLf & "Contratante" & vbLf & "a" & vbLf & "b" & vbLf &
                 "MINERA DEL SUR S.A.C." & vbLf & "TOTAL  A COBRAR :" & vbLf & "TOTAL  A COBRAR :" & vbLf & "c" & vbLf & "d" & vbLf & "e" & vbLf & "200.00" & vbLf & "fin",
                 "LIQUIDACION  DE  PRIMA      Nº 7701902 DEL" & vbLf & "Vigencia  : a" & vbLf & "Vigencia  : 01/03/2025 al 31/03/2025" & vbLf &
                 "POLIZA N° POLIZA N°" & vbLf & "9201901" & vbLf & "MONEDA S/" & vbLf & "Asegurado Asegurado" & vbLf & "a" & vbLf &
                 "MINERA DEL SUR S.A.C.MINERA DEL SUR S.A.C." & vbLf & "PRIMA COMERCIAL" & vbLf & "50.00" & vbLf & "fin")

        Assert.StartsWith("PACIFICO/PENSION/INCLUSION/PACIFICO_SCTR_PENSION_INCLUSION#,#", Assert.Single(ClasificarYLeer(carpeta)))
        Assert.Equal(1, Procedimientos.cMtz_SP)
        Assert.Equal("9201901|01/03/2025|31/03/2025|50.00||7701902|SOL|SI|PDF|MINERA DEL SUR S.A.C.|INCLUSION|PENSION|PACIFICO|N|0|0|0|01/01/1900|0||0|0",
                     Campos(Procedimientos.vMtz_SP(1), ruta))
    End Sub

End Class
