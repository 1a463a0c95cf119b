''' <summary>
''' Checks PDF-to-text extraction and one company reader against exact expected strings.
''' ExtraeTXT_PDF returns every page framed by INI/FIN markers and sets its second argument to the
''' PDF creator. PasarArchivoTEXTO writes a .txt beside each PDF and leaves other files alone. The
''' CRECER reader test clears the matrices first so its rows land at index 0. Pagina rebuilds the
''' page framing these expectations compare against.
''' </summary>
Public Class PdfTests

    Private Shared Function Pagina(n As Integer, texto As String) As String
        ' Markers and the page end use vbCrLf, while vbLf breaks inside the page text survive
        ' unchanged.
        Return "**********************    INI PAG." & n & "    ****************************" & vbCrLf & texto & vbCrLf &
               "**********************    FIN PAG." & n & "    ****************************" & vbCrLf
    End Function

    <Fact>
    Public Sub ExtraeTextoDeTodasLasPaginasYElCreador()
        Dim pdf = CarpetaNueva() & "aviso.pdf"
        CrearPdf(pdf, "Crystal Reports", "POLIZA 123" & vbLf & "D'ONOFRIO S.A.", "TOTAL 45.00")
        Dim app = ""
        Dim texto = General.ExtraeTXT_PDF(pdf, app)
        ' ExtraeTXT_PDF drops the apostrophe ("D'ONOFRIO" becomes "DONOFRIO"), while the .txt
        ' written by PasarArchivoTEXTO keeps it.
        Assert.Equal(Pagina(1, "POLIZA 123" & vbLf & "DONOFRIO S.A.") & Pagina(2, "TOTAL 45.00"), texto)
        Assert.Equal("Crystal Reports", app)
    End Sub

    <Fact>
    Public Sub SinCreadorElAppEsNinguno()
        Dim pdf = CarpetaNueva() & "sin.pdf"
        CrearPdf(pdf, Nothing, "TEXTO")
        ' Starting from "previo" shows the value is overwritten rather than left as it was.
        Dim app = "previo"
        General.ExtraeTXT_PDF(pdf, app)
        Assert.Equal("NINGUNO", app)
    End Sub

    <Fact>
    Public Sub PasaCadaPdfATextoYDejaLosDemasArchivos()
        Dim carpeta = CarpetaNueva()
        CrearPdf(carpeta & "a.pdf", "Writer", "D'ONOFRIO" & vbLf & "LINEA 2")
        File.WriteAllText(carpeta & "b.xls", "otro")
        General.PasarArchivoTEXTO(carpeta)
        ' The program writes carpeta & "\" & name; MONO_IOMAP=all (run-tests.sh) turns it into a.txt.
        Assert.Equal(Pagina(1, "D'ONOFRIO" & vbLf & "LINEA 2"), File.ReadAllText(carpeta & "a.txt"))
        Assert.Equal("otro", File.ReadAllText(carpeta & "b.xls"))
        ' The three files are a.pdf, b.xls and the new a.txt.
        Assert.Equal(3, Directory.GetFiles(carpeta).Length)
    End Sub

    <Fact>
    Public Sub CrecerSctrPensionInclusionLeeElAviso()
        PELRETRA.General.VaciarMatrices()
        Dim pdf = CarpetaNueva() & "crecer.pdf"
        CrearPdf(pdf, "Writer", "AVISO DE COBRANZA" & vbLf &
                 "Contrato: 7001234 Moneda: SOLES" & vbLf &
                 "Vigencia: Desde 01/02/2024 hasta 01/02/2025" & vbLf &
                 "Liquidacion: CS-SCTR-0045678" & vbLf &
                 "Usuario: TRANSPORTES ANDINOS S.A.C." & vbLf &
                 "PRIMA TOTAL 1,250.40" & vbLf &
                 "Vencimiento: 15/02/2024")
        CiaRamoTipo.CRECER_SCTR_PENSION_INCLUSION(pdf, "INCLUSION", "CRECER")
        Assert.Equal(0, Procedimientos.cMtz_SP)
        ' "CS-SCTR-0045678" is cut to "0045678" and "1,250.40" keeps its comma. The due date
        ' appears nowhere, and field 8 is the PDF path.
        Assert.Equal("7001234#,#01/02/2024#,#01/02/2025#,#1,250.40#,##,#0045678#,#SOL#,#SI#,#" & pdf &
                     "#,#TRANSPORTES ANDINOS S.A.C.#,#INCLUSION#,#PENSION#,#CRECER#,#N#,#0#,#0#,#0#,#01/01/1900#,#0#,##,#0#,#0",
                     Procedimientos.vMtz_SP(0))
        Assert.Equal(0, Procedimientos.cMtz_IA)
        Assert.Equal("7001234#,#0045678#,#LIQ#,#0045678#,#" & pdf & "#,#PDF#,#PENSION#,#CRECER", Procedimientos.vMtz_IA(0))
    End Sub

End Class
