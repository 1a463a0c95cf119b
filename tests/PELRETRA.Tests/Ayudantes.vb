Imports UglyToad.PdfPig.Core
Imports UglyToad.PdfPig.Content
Imports UglyToad.PdfPig.Writer

' The program keeps its state in module fields, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Helpers shared by the tests: PDFs, folders, the database and the program's counters.</summary>
Public Module Ayudantes

    ''' <summary>Writes a PDF whose pages hold the given lines (one line per vbLf) and whose
    ''' Creator is the given text (Nothing: no Creator entry). The font is DejaVu Sans: PdfPig's
    ''' standard-14 Helvetica cannot write ó, Ñ, ° or º, which the readers look for.</summary>
    Public Sub CrearPdf(ruta As String, creador As String, ParamArray paginas() As String)
        Dim builder As New PdfDocumentBuilder()
        If creador IsNot Nothing Then builder.DocumentInformation.Creator = creador
        Dim fuente = builder.AddTrueTypeFont(File.ReadAllBytes("/usr/share/fonts/truetype/dejavu/DejaVuSans.ttf"))
        For Each pagina In paginas
            Dim page = builder.AddPage(PageSize.A4)
            Dim y As Double = 800
            For Each linea In pagina.Split(ControlChars.Lf)
                If linea.Length > 0 Then page.AddText(linea, 9, New PdfPoint(20, y), fuente)
                y -= 12
            Next
        Next
        File.WriteAllBytes(ruta, builder.Build())
    End Sub

    ''' <summary>A new empty folder; its path ends with the separator, as vDirectorioPDF does.</summary>
    Public Function CarpetaNueva() As String
        Dim ruta = Path.Combine(Path.GetTempPath(), "pelretra-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(ruta)
        Return ruta & Path.DirectorySeparatorChar
    End Function

    ''' <summary>Runs SQL with parameters @p0, @p1, ... and returns the first column of the first row.</summary>
    Public Function Sql(texto As String, ParamArray valores() As Object) As Object
        Return CapaNegocio.Datos.Escalar(texto, valores)
    End Function

    ''' <summary>A matrix row with "|" between fields and "PDF" for the document's path.</summary>
    Public Function Campos(fila As String, ruta As String) As String
        Return fila.Replace(ruta, "PDF").Replace("#,#", "|")
    End Function

    ''' <summary>Records the SP rows the readers left, as user ADMIN, and checks the first was recorded.</summary>
    Public Sub GrabarComoAdmin()
        PELRETRA.crypto.vUSUARIO_SACS = "ADMIN"
        PELRETRA.General.GrabarMatriz_SP()
        Assert.EndsWith("OK", Procedimientos.vMtz_SPMail(0))
    End Sub

    ''' <summary>Runs General.CLASIFICAR on the folder and hands what it kept to the readers
    ''' (General.LeerClasificados), after emptying the matrices; returns the entries of
    ''' MatrizCLA ("CIA/RAMO/TIPO/LECTOR#,#creator#,#file").</summary>
    Public Function ClasificarYLeer(carpeta As String) As String()
        PELRETRA.General.VaciarMatrices()
        PELRETRA.General.CLASIFICAR(carpeta)
        Dim tipo = GetType(PELRETRA.General)
        Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static
        Dim matriz = CType(tipo.GetField("MatrizCLA", flags).GetValue(Nothing), String())
        Dim contador = CInt(tipo.GetField("ContadorCLA", flags).GetValue(Nothing))
        PELRETRA.General.LeerClasificados()
        Return matriz.Take(contador + 1).ToArray()
    End Function

End Module
