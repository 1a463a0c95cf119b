Imports System.Configuration
Imports Npgsql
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

    ''' <summary>Empties every matrix counter of Procedimientos (-1 means empty).</summary>
    Public Sub ReiniciarMatrices()
        Procedimientos.cMtz_SP = -1 : Procedimientos.cMtz_IA = -1 : Procedimientos.cMtz_IAERROR = -1
        Procedimientos.cMtz_SPMail = -1 : Procedimientos.cMtz_IAMail = -1 : Procedimientos.cMtz_Moverfiles = -1
    End Sub

    Public Function Conexion() As NpgsqlConnection
        Dim cn As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("CapaNegocio").ConnectionString)
        cn.Open()
        Return cn
    End Function

    ''' <summary>Runs SQL with parameters @p0, @p1, ... and returns the first column of the first row.</summary>
    Public Function Sql(texto As String, ParamArray valores() As Object) As Object
        Using cn = Conexion(), cmd As New NpgsqlCommand(texto, cn)
            For i = 0 To valores.Length - 1
                cmd.Parameters.AddWithValue("p" & i, If(valores(i), DBNull.Value))
            Next
            Dim r = cmd.ExecuteScalar()
            Return If(TypeOf r Is DBNull, Nothing, r)
        End Using
    End Function

    ''' <summary>Runs General.CLASIFICAR on the folder and hands what it kept to the readers
    ''' (General.LeerClasificados), after emptying the matrices; returns the entries of
    ''' MatrizCLA ("CIA/RAMO/TIPO/LECTOR#,#creator#,#file").</summary>
    Public Function ClasificarYLeer(carpeta As String) As String()
        ReiniciarMatrices()
        PELRETRA.General.CLASIFICAR(carpeta)
        Dim tipo = GetType(PELRETRA.General)
        Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static
        Dim matriz = CType(tipo.GetField("MatrizCLA", flags).GetValue(Nothing), String())
        Dim contador = CInt(tipo.GetField("ContadorCLA", flags).GetValue(Nothing))
        PELRETRA.General.LeerClasificados()
        Return matriz.Take(contador + 1).ToArray()
    End Function

End Module
