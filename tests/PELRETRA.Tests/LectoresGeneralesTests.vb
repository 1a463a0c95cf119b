''' <summary>One document a file of the personal readers RH_ACCPERSON and RH_VIDAENGRUPO and of the
''' general-lines readers RG_*: classified by its rule, read by its routine and, when its name
''' carries a type prefix, recorded through General.GrabarMatriz_SP.</summary>
Public Class LectoresGeneralesTests

    ''' <summary>
    ''' Path of the PDF that Leer wrote last; the tests pass it to Campos along with a matrix row,
    ''' so Campos has to run after Leer in the same test.
    ''' </summary>
    Private ruta As String

    ''' <summary>Writes the PDF in a new folder, classifies and reads it; returns its one entry.</summary>
    Private Function Leer(archivo As String, creador As String, ParamArray paginas() As String) As String
        ' A new folder holds only this PDF, so ClasificarYLeer returns a single entry and
        ' Assert.Single hands it back.
        Dim carpeta = CarpetaNueva()
        ruta = carpeta & archivo
        ' The creator sets the suffix of the expected class: "HP Exstream Version 9.5" gives names
        ' ending in _HPExstream, and Nothing gives the plain name.
        CrearPdf(ruta, creador, paginas)
        Return Assert.Single(ClasificarYLeer(carpeta))
    End Function

    ''' <summary>A fresh policy row (and no movements) for each number; the first gets the values.</summary>
    Private Sub Poliza(cia As String, ramo As String, placa As String, ParamArray numeros() As String)
        ' Every number loses its movements and then its policy row, so results from earlier runs
        ' cannot satisfy the asserts.
        For Each numero In numeros
            Sql("DELETE FROM movimiento WHERE poliza = @p0", numero)
            Sql("DELETE FROM poliza WHERE poliza = @p0", numero)
        Next
        ' Only the first number is inserted again; with "4400300", "4400301" only 4400300 holds
        ' the plate, and 4400301 does not exist until the renumbering creates it.
        Sql("INSERT INTO poliza (poliza, cia, ramo, placa) VALUES (@p0, @p1, @p2, @p3)", numeros(0), cia, ramo, placa)
    End Sub

    ''' <summary>Records the SP rows; returns the premium recorded for that policy and settlement.</summary>
    Private Function Grabar(poliza As String, liquidacion As String) As Decimal
        ' All SP rows are recorded first, and then the premium of the one policy and settlement is
        ' read back.
        GrabarComoAdmin()
        ' The Object that Sql returns is converted to Decimal on return, so "118.00" recorded in a
        ' row comes back as 118D.
        Return Sql("SELECT prima FROM movimiento WHERE poliza = @p0 AND liquidacion = @p1", poliza, liquidacion)
    End Function

    <Fact>
    Public Sub AccidentesPersonalesPacificoRenovacion()
        ' The policy row exists before the read, because Grabar records a renewal against it.
        Poliza("PACIFICO", "ACCIDENTE PERSONAL", Nothing, "4400101")
        Dim e = Leer("R_4400101.pdf", "HP Exstream Version 9.5",
            "PACIFICO COMPAÑIA DE SEGUROS" & vbLf & "ACCIDENTES PERSONALES" & vbLf & "AVISO DE COBRANZA N° 7700101" & vbLf &
            "Cliente : EMPRESA UNO SAC" & vbLf & "Vigencia : 03/01/2024 al 03/01/2025" & vbLf & "Póliza : 4400101" & vbLf &
            "Moneda : Soles" & vbLf & "Prima Comercial + IGV" & vbLf & "118.00" & vbLf & "fin")
        ' The entry begins with company/line/type/routine, and "#,#" ends the class part.
        Assert.StartsWith("PACIFICO/ACCIDENTE PERSONAL/RENOVACION/PACIFICO_ACCPERSON_RENOVACION_HPExstream#,#", e)
        ' The premium keeps its printed text (118.00), "Soles" becomes SOL, and the fields after
        ' PACIFICO are the fixed values N|0|0|0|01/01/1900 seen in most rows.
        Assert.Equal("4400101|03/01/2024|03/01/2025|118.00||7700101|SOL|NO|PDF|EMPRESA UNO SAC|RENOVACION|ACCIDENTE PERSONAL|PACIFICO|N|0|0|0|01/01/1900|0||0|0", Campos(Procedimientos.vMtz_SP(0), ruta))
        Assert.Equal(118D, Grabar("4400101", "7700101"))
    End Sub

    <Fact>
    Public Sub VidaEnGrupoRimacRenovacion()
        Poliza("RIMAC", "VIDA EN GRUPO", Nothing, "4400201")
        ' With no creator the expected class below carries no _HPExstream suffix.
        Dim e = Leer("R_4400201.pdf", Nothing,
            "RIMAC SEGUROS - Vida Grupo" & vbLf & "LiquidacionNro. 7700201 del 03/01/2024" & vbLf & "Contratante: EMPRESA DOS SAC" & vbLf &
            "Vigencia de Póliza:  Desde 03 / 01 / 2024  Hasta  03 / 01 / 2025" & vbLf & "Póliza No. 4400201" & vbLf &
            "Prima Comercial (Incluyen IGV):    250.00 Soles" & vbLf & "fin")
        Assert.StartsWith("RIMAC/VIDA EN GRUPO/RENOVACION/RIMAC_VIDAENGRUPO_RENOVACION#,#", e)
        ' The validity "03 / 01 / 2024" is printed with spaces, but both dates are expected
        ' without them, as 03/01/2024.
        Assert.Equal("4400201|03/01/2024|03/01/2025|250.00||7700201|SOL|NO|PDF|EMPRESA DOS SAC|RENOVACION|VIDA EN GRUPO|RIMAC|N|0|0|0|01/01/1900|0||0|0", Campos(Procedimientos.vMtz_SP(0), ruta))
        ' A renewal also produces an IA row, of kind LIQ: policy, settlement, LIQ, settlement,
        ' PDF, PDF, line, company.
        Assert.Equal("4400201|7700201|LIQ|7700201|PDF|PDF|VIDA EN GRUPO|RIMAC", Campos(Procedimientos.vMtz_IA(0), ruta))
        Assert.Equal(250D, Grabar("4400201", "7700201"))
    End Sub

    ''' <summary>The plate finds the policy of the last term, which is renumbered to the new one.</summary>
    <Fact>
    Public Sub VehiculoPacificoRenovacionRenumeraLaPolizaDeLaPlaca()
        ' The plate belongs to 4400300, the last term's policy, while the document names 4400301.
        Poliza("PACIFICO", "VEHICULOS", "ABC123", "4400300", "4400301")
        Dim e = Leer("R_4400301.pdf", "HP Exstream Version 9.5",
            "PACIFICO SEGUROS" & vbLf & "AVISO DE COBRANZA N° 7700301" & vbLf & "Cliente : EMPRESA TRES SAC" & vbLf &
            "Vigencia       : 03/01/2024 al 03/01/2025" & vbLf & "Póliza :  4400301" & vbLf & "Moneda : Dólares" & vbLf &
            "Prima Comercial 500.00" & vbLf & "Intereses 0.00" & vbLf & "Plan de pago : CONTADO" & vbLf & "fin",
            "Características del Vehículo Asegurado" & vbLf & "Marca TOYOTA" & vbLf & "Modelo YARIS" & vbLf & "Placa ABC123 Año 2020" & vbLf & "fin")
        Assert.StartsWith("PACIFICO/VEHICULOS/RENOVACION/PACIFICO_VEHICULO_RENOVACION_HPExstream#,#", e)
        ' The first field "4400300//4400301" pairs the old and new numbers; Dólares gives DOL; the
        ' detail is make/model/plate/payment plan taken from both pages; and field 20 is the
        ' "Intereses" amount.
        Assert.Equal("4400300//4400301|03/01/2024|03/01/2025|500.00||7700301|DOL|SI|PDF|EMPRESA TRES SAC|RENOVACION|VEHICULOS|PACIFICO|N|0|0|0|01/01/1900||TOYOTA/YARIS/ABC123/CONTADO|0.00|0", Campos(Procedimientos.vMtz_SP(0), ruta))
        Assert.Equal(500D, Grabar("4400301", "7700301"))
        ' Once recorded, no row is left under the old number; Sql returns Nothing when there is no
        ' row.
        Assert.Null(Sql("SELECT poliza FROM poliza WHERE poliza = @p0", "4400300"))
    End Sub

    ''' <summary>A SOAT renewal renumbers the company's SOAT of that plate (StoreProcedure.RenumeraSOAT).</summary>
    <Fact>
    Public Sub SoatMapfreRenovacionRenumeraPorPlaca()
        Poliza("MAPFRE", "SOAT", "XYZ789", "4400400", "4400401")
        Dim e = Leer("R_4400401.pdf", Nothing,
            "MAPFRE PERU - CERTIFICADO SOAT" & vbLf & "Nº Póliza / Policy No" & vbLf & "4400401" & vbLf & "Placa" & vbLf & "XYZ789" & vbLf &
            "EMPRESA CUATRO SAC" & vbLf & "Desde Desde" & vbLf & "03/01/2024 12:00" & vbLf & "Hasta Hasta" & vbLf & "03/01/2025 12:00" & vbLf &
            "Categoría / Uso" & vbLf & "M1 PARTICULAR" & vbLf & "S/ 95.00" & vbLf & "fin")
        Assert.StartsWith("MAPFRE/SOAT/RENOVACION/MAPFRE_SOAT_RENOVACION#,#", e)
        ' The certificate has no settlement number, so "SOAT-" plus the policy stands in that
        ' place; "S/" gives SOL, and the detail joins plate and category with "//".
        Assert.Equal("4400401|03/01/2024|03/01/2025|95.00||SOAT-4400401|SOL|NO|PDF|EMPRESA CUATRO SAC|RENOVACION|SOAT|MAPFRE|N|0|0|0|01/01/1900|0|PLACA:XYZ789//Categoría:M1 PARTICULAR|0|0", Campos(Procedimientos.vMtz_SP(0), ruta))
        Assert.Equal(95D, Grabar("4400401", "SOAT-4400401"))
        ' The old SOAT number is gone after recording, as in the vehicle case.
        Assert.Null(Sql("SELECT poliza FROM poliza WHERE poliza = @p0", "4400400"))
    End Sub

    <Fact>
    Public Sub TresDRimacRenovacion()
        Poliza("RIMAC", "3 D", Nothing, "4400501")
        Dim e = Leer("R_4400501.pdf", Nothing,
            "RIMAC SEGUROS" & vbLf & "POLIZA DE DESHONESTIDAD DESAPARICION Y DESTRUCCION" & vbLf & "Póliza 1505 - 4400501" & vbLf &
            "ASEGURADO" & vbLf & "EMPRESA CINCO SAC" & vbLf & "VIGENCIA" & vbLf & "Del 03/01/2024 al 03/01/2025 a las 12:00" & vbLf &
            "Prima Neta de Depósito: US$ 300.00" & vbLf & "fin",
            "Consolidado de Primas" & vbLf & "1 LQ 7700501 03/01/2024" & vbLf & "fin")
        Assert.StartsWith("RIMAC/3 D/RENOVACION/RIMAC_3D_RENOVACION#,#", e)
        ' The policy is the part after "1505 - ", US$ gives DOL, and the settlement comes from the
        ' "LQ" line on the second page.
        Assert.Equal("4400501|03/01/2024|03/01/2025|300.00||7700501|DOL|NO|PDF|EMPRESA CINCO SAC|RENOVACION|3 D|RIMAC|N|0|0|0|01/01/1900|||0|0", Campos(Procedimientos.vMtz_SP(0), ruta))
        Assert.Equal(300D, Grabar("4400501", "7700501"))
    End Sub

    <Fact>
    Public Sub CarPositivaRenovacion()
        Poliza("POSITIVA", "TODO RIESGO (CAR)", Nothing, "4400601")
        Dim e = Leer("R_4400601.pdf", Nothing,
            "LA POSITIVA SEGUROS" & vbLf & "PÓLIZA DE SEGURO DE CAR" & vbLf & "Póliza N° 4400601" & vbLf & "Razón Social: EMPRESA SEIS SAC" & vbLf &
            "Vigencia-Inicio: 03/01/2024 12:00 Término: 03/01/2025 12:00" & vbLf & "Ubicación de Riesgo" & vbLf & "Dirección: AV. LIMA 123" & vbLf &
            "Suma Asegurada : S/ 100000.00" & vbLf & "Prima Comercial S/ 800.00" & vbLf & "Proforma Nro.  7700601 emitida" & vbLf & "fin")
        Assert.StartsWith("POSITIVA/TODO RIESGO (CAR)/RENOVACION/POSITIVA_CAR_RENOVACION#,#", e)
        ' The insured amount is expected as "100000", without the decimals the premium keeps, and
        ' the detail is the address after "Dirección:".
        Assert.Equal("4400601|03/01/2024|03/01/2025|800.00||7700601|SOL|NO|PDF|EMPRESA SEIS SAC|RENOVACION|TODO RIESGO (CAR)|POSITIVA|N|0|0|0|01/01/1900|100000|AV. LIMA 123|0|0", Campos(Procedimientos.vMtz_SP(0), ruta))
        Assert.Equal(800D, Grabar("4400601", "7700601"))
    End Sub

    <Fact>
    Public Sub CascosPacificoRenovacion()
        Poliza("PACIFICO", "CASCOS", Nothing, "4400701")
        Dim e = Leer("R_4400701.pdf", Nothing,
            "PACIFICO SEGUROS" & vbLf & "AVISO DE COBRANZA N° 7700701" & vbLf & "Importe S/. 900.00" & vbLf & "fin",
            "CONVENIO  DE  PAGO  DE  PRIMAS" & vbLf & "Póliza N° 4400701" & vbLf & "Con vigencia del 03/01/2024 al 03/01/2025 inclusive" & vbLf & "fin",
            "CAPITAL SOCIAL SUSCRITO Y PAGADO" & vbLf & "PRIMA COMERCIAL 900.00" & vbLf & "VIGENCIA" & vbLf & "EMPRESA SIETE SAC" & vbLf & "fin",
            "SECCION: CASCOS NO PESQUEROS" & vbLf & "COBERTURA GLOBAL" & vbLf & "1" & vbLf & "2" & vbLf & "3" & vbLf & "4" & vbLf & "5" & vbLf & "150000.00" & vbLf & "fin")
        Assert.StartsWith("PACIFICO/CASCOS/RENOVACION/PACIFICO_CASCOS_RENOVACION#,#", e)
        ' The pages hold no hull registration, flag or year, and each part of the detail is
        ' expected as its label followed by ERR.
        Assert.Equal("4400701|03/01/2024|03/01/2025|900.00||7700701|SOL|NO|PDF|EMPRESA SIETE SAC|RENOVACION|CASCOS|PACIFICO|N|0|0|0|01/01/1900|150000.00|MATRICULAERR/BANDERAERR/AÑO FABRICACIONERR|0|0", Campos(Procedimientos.vMtz_SP(0), ruta))
        Assert.Equal(900D, Grabar("4400701", "7700701"))
    End Sub

    ''' <summary>An endorsement (no type prefix) is only indexed, under the policy as its number.</summary>
    <Fact>
    Public Sub DanoPatrimonialPositivaEndoso()
        ' No Poliza call is needed, because an endorsement is only indexed and never recorded as a
        ' movement.
        Dim e = Leer("ENDOSO_4400801.pdf", Nothing,
            "LA POSITIVA SEGUROS - DAÑO PATRIMONIAL" & vbLf & "ENDOSO DE DERECHOS" & vbLf & "PÓLIZA N°: 4400801" & vbLf & "fin")
        Assert.StartsWith("POSITIVA/DAÑOS PATRIMONIALES/ENDOSO/POSITIVA_DAÑOPATRIMONIAL_ENDOSO#,#", e)
        ' cMtz_SP holds the last used index, so -1 means the SP matrix has no row, where 0 would
        ' mean one.
        Assert.Equal(-1, Procedimientos.cMtz_SP)
        Assert.Equal("4400801|4400801|ENDOSO|4400801|PDF|PDF|DAÑOS PATRIMONIALES|POSITIVA", Campos(Procedimientos.vMtz_IA(0), ruta))
    End Sub

    <Fact>
    Public Sub DeshonestidadMapfreRenovacion()
        Poliza("MAPFRE", "DESHONESTIDAD", Nothing, "4400901")
        Dim e = Leer("R_4400901.pdf", Nothing,
            "MAPFRE PERU - DESHONESTIDAD" & vbLf & "CAPITAL  SOCIAL S/ 1000" & vbLf & "DATOS DEL CONTRATANTE Y ASEGURADO" & vbLf & "1" & vbLf & "2" & vbLf &
            "EMPRESA NUEVE SAC" & vbLf & "Direccion:" & vbLf & "4400901" & vbLf & "03/01/2024 12:00 Hrs. 03/01/2025 12:00 Hrs." & vbLf &
            "Prima Comercial 400.00" & vbLf & "fin",
            "NRO. CUOTA" & vbLf & "1" & vbLf & "2" & vbLf & "3" & vbLf & "4" & vbLf & "5" & vbLf & "6" & vbLf & "7700901 01 400.00 03/01/2024" & vbLf & "fin",
            "SUMA ASEGURADA" & vbLf & "Cobertura general 50000.00" & vbLf & "fin")
        Assert.StartsWith("MAPFRE/DESHONESTIDAD/RENOVACION/MAPFRE_DESHONESTIDAD_RENOVACION#,#", e)
        ' The settlement is the first word of the instalment line, and the amount and detail come
        ' from the "SUMA ASEGURADA" page.
        Assert.Equal("4400901|03/01/2024|03/01/2025|400.00||7700901|SOL|NO|PDF|EMPRESA NUEVE SAC|RENOVACION|DESHONESTIDAD|MAPFRE|N|0|0|0|01/01/1900|50000.00|Cobertura general|0|0", Campos(Procedimientos.vMtz_SP(0), ruta))
        Assert.Equal(400D, Grabar("4400901", "7700901"))
    End Sub

    ''' <summary>A payment agreement of the home line: the policy after "Hogar N° ", up to the comma.</summary>
    <Fact>
    Public Sub DomiciliarioPacificoConvenio()
        Dim e = Leer("CONVENIO_4401001.pdf", "HP Exstream Version 9.5",
            "PACIFICO SEGUROS" & vbLf & "CONVENIO DE PAGO DE PRIMAS" & vbLf & "Fecha : 03/01/2024" & vbLf & "Seguro Hogar N° 4401001, Lima" & vbLf & "fin")
        Assert.StartsWith("PACIFICO/DOMICILIARIO/CONVENIO/PACIFICO_DOMICILIARIO_CONVENIO_HPExstream#,#", e)
        ' The policy stops at the comma, so ", Lima" is not part of it.
        Assert.Equal("4401001|4401001|CONVENIO|4401001|PDF|PDF|DOMICILIARIO|PACIFICO", Campos(Procedimientos.vMtz_IA(0), ruta))
    End Sub

    ''' <summary>A home renewal whose particulars carry none of the insured-amount labels records 0 as the amount.</summary>
    <Fact>
    Public Sub DomiciliarioPositivaRenovacionSinSumaAsegurada()
        Poliza("POSITIVA", "DOMICILIARIO", Nothing, "4401201")
        Dim e = Leer("R_4401201.pdf", Nothing,
            "LA POSITIVA SEGUROS - DOMICILIARIO" & vbLf & "ENDOSO DE RENOVACIÓN Nº 7701201" & vbLf & "Póliza N° 4401201" & vbLf &
            "Razón Social: EMPRESA DOCE SAC" & vbLf & "Vigencia Inicio: 03/01/2024 Término: 03/01/2025 12:00" & vbLf &
            "Prima Comercial US$ 300.00" & vbLf & "Ubicación de riesgo: Av. Lima 100" & vbLf & "CONDICIONES PARTICULARES" & vbLf &
            "Dirección Av. Lima 100" & vbLf & "Edificio de material noble" & vbLf & "fin")
        Assert.StartsWith("POSITIVA/DOMICILIARIO/RENOVACION/POSITIVA_DOMICILIARIO_RENOVACION#,#", e)
        ' Index 18 of the raw row, split on "#,#", is the insured amount; no amount label appears
        ' on the pages, so it is 0.
        Assert.Equal("0", Split(Procedimientos.vMtz_SP(0), "#,#")(18))
        Assert.Equal(300D, Grabar("4401201", "7701201"))
    End Sub

    <Fact>
    Public Sub MultiriesgoPositivaInclusion()
        Poliza("POSITIVA", "MULTIRIESGO NEGOCIOS", Nothing, "4401101")
        Dim e = Leer("I_4401101.pdf", "HP Exstream Version 9.5",
            "LA POSITIVA SEGUROS" & vbLf & "ENDOSO DE MODIFICACIÓN" & vbLf & "Póliza N° 4401101" & vbLf &
            "Vigencia-Inicio: 03/01/2024 12:00 Término: 03/01/2025 12:00" & vbLf & "Razón Social: EMPRESA ONCE SAC Nacionalidad: PERUANO" & vbLf &
            "Proforma Nro.  7701101 del 03/01/2024" & vbLf & "Prima Comercial US$ 120.00" & vbLf & "Existencias US$ 20000.00" & vbLf & "fin")
        Assert.StartsWith("POSITIVA/MULTIRIESGO NEGOCIOS/INCLUSION/POSITIVA_MULTI_NEG_INCLUSION_HPExstream#,#", e)
        ' The I_ prefix gives INCLUSION, the client stops before "Nacionalidad", the amount comes
        ' from "Existencias", and field 20 is empty.
        Assert.Equal("4401101|03/01/2024|03/01/2025|120.00||7701101|DOL|SI|PDF|EMPRESA ONCE SAC|INCLUSION|MULTIRIESGO NEGOCIOS|POSITIVA|N|0|0|0|01/01/1900|20000.00|||0", Campos(Procedimientos.vMtz_SP(0), ruta))
        Assert.Equal(120D, Grabar("4401101", "7701101"))
    End Sub

    <Fact>
    Public Sub ResponsabilidadCivilRimacCondicionesParticulares()
        Dim e = Leer("CP_4401201.pdf", Nothing,
            "RIMAC SEGUROS - RESPONSABILIDAD CIVIL" & vbLf & "CONDICIONES PARTICULARES" & vbLf & "Póliza 1201 - 4401201" & vbLf & "fin")
        Assert.StartsWith("RIMAC/RESPONSABILIDAD CIVIL/CONDICIONES PARTICULARES/RIMAC_RESPONSABILIDADCIVIL_CP#,#", e)
        ' The CP_ prefix gives CONDICIONES PARTICULARES, and the policy is the part after "1201 -
        ' ".
        Assert.Equal("4401201|4401201|CONDICIONES PARTICULARES|4401201|PDF|PDF|RESPONSABILIDAD CIVIL|RIMAC", Campos(Procedimientos.vMtz_IA(0), ruta))
    End Sub

    <Fact>
    Public Sub RoboRimacRenovacion()
        Poliza("RIMAC", "ROBO", Nothing, "4401301")
        Dim e = Leer("R_4401301.pdf", Nothing,
            "RIMAC SEGUROS" & vbLf & "POLIZA DE ROBO Y ASALTO" & vbLf & "Póliza 1302- 4401301" & vbLf & "Contratante : EMPRESA TRECE SAC" & vbLf &
            "Vigencia  del  03/01/2024 al 03/01/2025 a las 12:00" & vbLf & "Certificado 1" & vbLf & "LOCAL" & vbLf & "AV. LIMA 456" & vbLf & "LIMA" & vbLf &
            "DINERO Y/O VALORES" & vbLf & "1" & vbLf & "2" & vbLf & "3" & vbLf & "25000.00" & vbLf & "fin",
            "Consolidado de Primas" & vbLf & "Prima Comercial 350.00" & vbLf & "1 7701301 LQ 350.00" & vbLf & "fin")
        Assert.StartsWith("RIMAC/ROBO/RENOVACION/RIMAC_ROBO_RENOVACION#,#", e)
        ' The policy follows "1302- " with no space before the dash, and the detail joins the
        ' lines LOCAL, AV. LIMA 456 and LIMA with nothing between them.
        Assert.Equal("4401301|03/01/2024|03/01/2025|350.00||7701301|SOL|NO|PDF|EMPRESA TRECE SAC|RENOVACION|ROBO|RIMAC|N|0|0|0|01/01/1900|25000.00|LOCALAV. LIMA 456LIMA|0|0", Campos(Procedimientos.vMtz_SP(0), ruta))
        Assert.Equal(350D, Grabar("4401301", "7701301"))
    End Sub

    <Fact>
    Public Sub TransporteImportacionPositivaInclusion()
        Poliza("POSITIVA", "TRANSPORTE IMPORTACION", Nothing, "4401401")
        Dim e = Leer("I_4401401.pdf", Nothing,
            "LA POSITIVA SEGUROS - TRANSPORTE IMPORTACIÓN" & vbLf & "PROFORMA DE COBERTURA" & vbLf & "Documento de recepción. Nro. 7701401" & vbLf &
            "Asegurado: EMPRESA CATORCE SAC" & vbLf & "Póliza: 4401401 Aplicación 12" & vbLf & "Fecha de Salida : 03/01/2024 Callao" & vbLf &
            "Prima Neta : 75.00" & vbLf & "Descripción MT : REPUESTOS" & vbLf & "fin")
        Assert.StartsWith("POSITIVA/TRANSPORTE IMPORTACION/INCLUSION/POSITIVA_TRANS_IMP_INCLUSION#,#", e)
        ' "Fecha de Salida" supplies both dates, the settlement follows "Documento de recepción.
        ' Nro.", and the description becomes the detail.
        Assert.Equal("4401401|03/01/2024|03/01/2024|75.00||7701401|DOL|SI|PDF|EMPRESA CATORCE SAC|INCLUSION|TRANSPORTE IMPORTACION|POSITIVA|N|0|0|0|01/01/1900|0|REPUESTOS||0", Campos(Procedimientos.vMtz_SP(0), ruta))
        Assert.Equal(75D, Grabar("4401401", "7701401"))
    End Sub

    <Fact>
    Public Sub TransporteNacionalPacificoInclusion()
        Poliza("PACIFICO", "TRANSPORTE NACIONAL", Nothing, "4401501")
        Dim e = Leer("I_4401501.pdf", Nothing,
            "PACIFICO SEGUROS" & vbLf & "AVISO DE COBRANZA N° 7701501" & vbLf & "Emisor" & vbLf & "1" & vbLf & "2" & vbLf & "3" & vbLf & "4" & vbLf &
            "EMPRESA QUINCE SAC" & vbLf & "Póliza  TRANSPORTE" & vbLf & "1" & vbLf & "2" & vbLf & "60.00" & vbLf & "fin",
            "CERTIFICADO N° 15" & vbLf & "TRCA - 4401501" & vbLf & "DESDE HASTA" & vbLf & "03/01/2024" & vbLf & "DESCRIPCION DE LA MERCANCIA" & vbLf & "TELAS" & vbLf & "fin")
        Assert.StartsWith("PACIFICO/TRANSPORTE NACIONAL/INCLUSION/PACIFICO_TRANS_NAC_INCLUSION#,#", e)
        ' The policy comes from "TRCA - 4401501" on the second page, and its single date below
        ' "DESDE HASTA" fills both date fields.
        Assert.Equal("4401501|03/01/2024|03/01/2024|60.00||7701501|DOL|SI|PDF|EMPRESA QUINCE SAC|INCLUSION|TRANSPORTE NACIONAL|PACIFICO|N|0|0|0|01/01/1900|0|TELAS||0", Campos(Procedimientos.vMtz_SP(0), ruta))
        Assert.Equal(60D, Grabar("4401501", "7701501"))
    End Sub

    <Fact>
    Public Sub TrecRimacRenovacion()
        Poliza("RIMAC", "TREC", Nothing, "4401601")
        Dim e = Leer("R_4401601.pdf", Nothing,
            "RIMAC SEGUROS" & vbLf & "POLIZA TODO RIESGO EQ. Y MAQ. DE CONTRATISTA(TREC)" & vbLf & "Póliza 1501-4401601 emitida" & vbLf &
            "PRIMA COMERCIAL" & vbLf & "EMPRESA DIECISEIS SAC" & vbLf & "DIRECCIÓN DE COBRANZA" & vbLf & "03/01/2024 al 03/01/2025 vigencia" & vbLf &
            "I.G.V." & vbLf & "700.00" & vbLf & "fin",
            "Consolidado de Primas" & vbLf & "1 LQ 7701601 03/01/2024" & vbLf & "fin")
        Assert.StartsWith("RIMAC/TREC/RENOVACION/RIMAC_TREC_RENOVACION#,#", e)
        ' The policy follows "1501-", the premium is the line after "I.G.V.", and the settlement
        ' comes from the consolidated page.
        Assert.Equal("4401601|03/01/2024|03/01/2025|700.00||7701601|SOL|NO|PDF|EMPRESA DIECISEIS SAC|RENOVACION|TREC|RIMAC|N|0|0|0|01/01/1900|0||0|0", Campos(Procedimientos.vMtz_SP(0), ruta))
        Assert.Equal(700D, Grabar("4401601", "7701601"))
    End Sub

End Class
