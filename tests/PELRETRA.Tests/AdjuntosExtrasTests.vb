Imports NPOI.HSSF.UserModel
Imports NPOI.SS.Util

''' <summary>CiaRamoTipo.AdjuntosExtras: the inbox's .XLS (read through AnalizaEXCEL), .CSV and .XLSM
''' files become IA rows.</summary>
Public Class AdjuntosExtrasTests

    ''' <summary>Writes an .xls whose first sheet holds the given cells: "D1", value, "D2", value, ...</summary>
    Private Shared Sub CrearXls(ruta As String, ParamArray celdas() As Object)
        ' Cells come in pairs, a reference such as "D2" followed by its value. A Double becomes a
        ' numeric cell and anything else goes through CStr into a text cell, so ("D1",
        ' "nro_poliza", "D2", 12345678.0) gives a text header above a number.
        Dim libro As New HSSFWorkbook()
        Dim hoja = libro.CreateSheet()
        For i = 0 To celdas.Length - 1 Step 2
            Dim ref As New CellReference(CStr(celdas(i)))
            ' Reuses a row that an earlier pair already created, so cells of one row, such as A1
            ' and D1, go into the same row object.
            Dim fila = If(hoja.GetRow(ref.Row), hoja.CreateRow(ref.Row))
            If TypeOf celdas(i + 1) Is Double Then
                fila.CreateCell(ref.Col).SetCellValue(CDbl(celdas(i + 1)))
            Else
                fila.CreateCell(ref.Col).SetCellValue(CStr(celdas(i + 1)))
            End If
        Next
        Using fs = File.Create(ruta)
            libro.Write(fs)
        End Using
        libro.Close()
    End Sub

    Private Shared Function FilasIA() As String()
        ' The counter holds the last used index, so Take(counter + 1) gives exactly the filled
        ' rows. Sorting makes the comparison independent of the order in which the folder's files
        ' are read.
        Return Procedimientos.vMtz_IA.Take(Procedimientos.cMtz_IA + 1).OrderBy(Function(f) f).ToArray()
    End Function

    Private Shared Function FilaIA(poliza As String, liq As String, tipo As String, ruta As String, ext As String, cia As String) As String
        ' The settlement is written twice and the seventh field is fixed at "EPS": FilaIA("1",
        ' "MAR 2024", "T", "/a.xls", "XLS", "RIMAC EPS") gives "1#,#MAR 2024#,#T#,#MAR
        ' 2024#,#/a.xls#,#XLS#,#EPS#,#RIMAC EPS".
        Return String.Join("#,#", poliza, liq, tipo, liq, ruta, ext, "EPS", cia)
    End Function

    <Fact>
    Public Sub ListasDeAfiliadosXlsPorSuCabecera()
        ' The matrices are module fields shared by every test, so rows left by an earlier test
        ' would otherwise show up in FilasIA.
        PELRETRA.General.VaciarMatrices()
        Dim carpeta = CarpetaNueva()
        Dim conD1 = carpeta & "nro.xls", conA1 = carpeta & "apellidos.xls"
        CrearXls(conD1, "D1", "nro_poliza", "D2", 12345678.0)
        CrearXls(conA1, "A1", "apellidos_nombres_concat", "X2", "87654321")
        ' This header ("poliza" in D1) is not one that is recognised, so the file adds no row. The
        ' numeric policy 12345678.0 in nro.xls is expected back as "12345678".
        CrearXls(carpeta & "otro.xls", "A1", "nombre", "D1", "poliza", "D2", "111")

        CiaRamoTipo.AdjuntosExtras(carpeta)

        ' The expected settlement is the file's creation month and year in upper case, using the
        ' current culture's month abbreviation.
        Dim mes = Function(f As String) Format(File.GetCreationTime(f), "MMM yyyy").ToUpper
        Dim tipo = "LISTA CONTROL AFILIADOS"
        Assert.Equal({FilaIA("12345678", mes(conD1), tipo, conD1, "XLS", "RIMAC EPS"),
                      FilaIA("87654321", mes(conA1), tipo, conA1, "XLS", "RIMAC EPS")}.OrderBy(Function(f) f),
                     FilasIA())

        ' A file that is no workbook: AnalizaEXCEL closes what it opened and finds no policy.
        Dim roto = carpeta & "roto.xls", poliza = "", otro = ""
        File.WriteAllText(roto, "no es un libro")
        ' The five other outputs share one variable because only the policy is checked.
        Procedimientos.AnalizaEXCEL(roto, poliza, otro, otro, otro, otro, otro)
        Assert.Equal("", poliza)
    End Sub

    <Fact>
    Public Sub ListasDePoblacionCsvYXlsmPorSuNombre()
        PELRETRA.General.VaciarMatrices()
        Dim carpeta = CarpetaNueva()
        ' Prefix (11), policy (8), separator, "POBLACION" from index 20, settlement (7), extension.
        Dim csv = carpeta & "MILAVAN Y__1234567 _POBLACION2024-01.CSV", xlsm = carpeta & "P_12345_X.xlsm"
        ' The files are empty, so the expected rows come from their names alone.
        File.WriteAllText(csv, "")
        File.WriteAllText(xlsm, "")
        ' This name has the same layout as the accepted CSV but a different prefix, and it yields
        ' no row.
        File.WriteAllText(carpeta & "OTRA LISTA_1234567 _POBLACION2024-01.CSV", "")

        CiaRamoTipo.AdjuntosExtras(carpeta)

        ' The policy "1234567" is the 8-character slice after the prefix with its trailing space
        ' dropped. The extension keeps the file's own case and its dot, unlike the "XLS" of the
        ' workbook test.
        Assert.Equal({FilaIA("1234567", "2024-01", "CONTROL AFILIADOS", csv, ".CSV", "RIMAC"),
                      FilaIA("12345", "12345", "INFORME CONTROL AFILIADOS", xlsm, ".xlsm", "PACIFICO EPS")}.OrderBy(Function(f) f),
                     FilasIA())
    End Sub

End Class
