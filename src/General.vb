' Entry point for a hidden-console batch run. Main hides the console window and checks
' crypto.UsuarioActivo unless vAMBIENTE is "DESARROLLO", then calls PrincipalPELRETRA. That
' routine resets the shared counters, fills MatrizCLA through CLASIFICAR, and has LeerClasificados
' pass each entry to a reader that LlamarLector finds by reflection. Its later steps run in a
' fixed order, and the resets in VaciarMatrices must come first.
Imports System.Runtime.InteropServices
Imports PELRETRA.reportetiendas
Imports CapaNegocio

Partial Module General

    Private Const SW_SHOWMINNOACTIVE As Integer = 7
    Private Const SW_SHOWNORMAL As Integer = 1
    Private Const SW_HIDE As Integer = 0

    ''' <summary>
    ''' Returns the handle of the console attached to this process, which Main hides so that only
    ''' message boxes are seen.
    ''' </summary>
    Private Declare Function GetConsoleWindow Lib "kernel32.dll" () As IntPtr
    Private Declare Function ShowWindow Lib "user32.dll" ( _
         ByVal hwnd As IntPtr, ByVal nCmdShow As Integer) As Integer

    Public Liquidaciones As New List(Of cLiquidacion)

    Dim Matriz(400) As String
    Dim MatrizANX(400) As String
    Private ContadorANX As Integer
    ''' <summary>
    ''' Holds 401 slots (0 to 400), and each entry has the form read by LeerClasificados.
    ''' </summary>
    Dim MatrizCLA(400) As String
    Dim ContadorCLA As Integer

    Dim Contador As Integer

    Dim MAil_EPS As Integer = 0
    Dim MAil_FOLARICHI As Integer = 0
    Dim MAil_SCTR As Integer = 0
    Dim MAil_VIDALEY As Integer = 0
    Dim MAil_ASISTENCIAMEDICA As Integer = 0
    Dim MAil_RG_VEHICULAR As Integer = 0
    Dim MAil_RG_GENERAL As Integer = 0
    Dim MAil_RG_3D As Integer = 0
    Dim MAil_RG_CASCOS As Integer = 0
    Dim MAil_RG_CAUCION As Integer = 0
    Dim MAil_RG_DANOS_PATRIMONIALES As Integer = 0
    Dim MAil_RG_DESHONESTIDAD As Integer = 0
    Dim MAil_RG_DOMICILIARIO As Integer = 0
    Dim MAil_RG_INCENDIO As Integer = 0
    Dim MAil_RG_MONTAJE_TODO_RIESGO_EAR As Integer = 0
    Dim MAil_RG_MULTIRIESGO_NEGOCIOS As Integer = 0
    Dim MAil_RG_RESPONSABILIDAD_CIVIL As Integer = 0
    Dim MAil_RG_ROBO As Integer = 0
    Dim MAil_RG_SOAT As Integer = 0
    Dim MAil_RG_TODO_RIESGO_CONTRATISTAS_CAR As Integer = 0
    Dim MAil_RG_TODO_RIESGO_CONTRATISTAS_TREC As Integer = 0
    Dim MAil_RG_TRANSPORTE_EXPORTACION As Integer = 0
    Dim MAil_RG_TRANSPORTE_IMPORTACION As Integer = 0
    Dim MAil_RG_TRANSPORTE_NACIONAL As Integer = 0

    Public vAPLICACION As String

    ''' <summary>
    ''' Any value other than "DESARROLLO" makes Main require an active user from
    ''' crypto.UsuarioActivo.
    ''' </summary>
    Public vAMBIENTE As String = "PRODUCCION"
    ''' <summary>
    ''' The trailing backslash matters because this path is handed to the classification, attachment
    ''' and move steps.
    ''' </summary>
    Public vDirectorioPDF As String = "C:\PELRETRA\"

    ''' <summary>
    ''' Puts the main thread in a single-threaded apartment, which Windows UI calls such as MsgBox
    ''' expect.
    ''' </summary>
    <STAThread()>
    Sub Main()
        Dim vUsuario As String = ""

        ' Stores the entry mode in a public field that the rest of the program can read.
        vAPLICACION = "CONSOLA"
        Dim i As IntPtr
        i = GetConsoleWindow()
        ShowWindow(i, SW_HIDE)

        ' The empty branch means the user check is skipped in development.
        If vAMBIENTE = "DESARROLLO" Then
        Else
            If crypto.UsuarioActivo = False Then
                GoTo Fin
            End If
        End If
        '--------------------
        PrincipalPELRETRA()
        MsgBox("Acabo el proceso de PELRETRA - 2023.ENE", vbInformation)
        ' Stops the success path from falling through into the access-denied message at Fin.
        Exit Sub
Fin:
        MsgBox("Acceso denegado, comuniquese con sistemas", vbCritical)
    End Sub

    ''' <summary>
    ''' One run over the inbox vDirectorioPDF: classify every file, hand each classified file to
    ''' its reader, add the spreadsheet attachments, record what the readers left in the
    ''' database, move the files, quarantine the rest and mail the summary.
    ''' </summary>
    Public Sub PrincipalPELRETRA()
        Dim HoraInicio As Date = Date.Now
        VaciarMatrices()

        CLASIFICAR(vDirectorioPDF)
        LeerClasificados()
        CiaRamoTipo.AdjuntosExtras(vDirectorioPDF)

        GrabarMatriz_SP()
        GrabarMatriz_IA()
        MoverArchivosPELRETRA(vDirectorioPDF)
        MoverArchivosCUARENTENA(vDirectorioPDF)
        EnvioCorreo(HoraInicio)
        ActivaMailFacturacionXUsuario()
    End Sub

    ''' <summary>Empties the matrices of Procedimientos: -1 means empty, the first entry goes to 0.</summary>
    Public Sub VaciarMatrices()
        cMtz_SP = -1 : cMtz_IA = -1 : cMtz_IAERROR = -1 : cMtz_SPMail = -1 : cMtz_IAMail = -1 : cMtz_Moverfiles = -1
    End Sub

    ''' <summary>Hands each file that CLASIFICAR kept to its reader.</summary>
    Public Sub LeerClasificados()
        ' The bound is inclusive, so ContadorCLA acts as the index of the last entry, not as a
        ' count.
        For i As Integer = 0 To ContadorCLA
            ' "CIA/RAMO/TIPO/LECTOR#,#creator#,#file"
            Dim vEntrada() As String = Split(MatrizCLA(i), "#,#")
            ' For "ABC/VIDA/POLIZA/LeerPoliza#,#u#,#f.pdf", vClase(0)="ABC", vClase(2)="POLIZA"
            ' and vClase(3)="LeerPoliza", so the call is LlamarLector("LeerPoliza", "f.pdf",
            ' "POLIZA", "ABC").
            Dim vClase() As String = Split(vEntrada(0), "/")
            ' These two classes have only three segments and no vClase(3), so they map to fixed
            ' reader names.
            Select Case vEntrada(0)
                Case "MILAVAN/CORREO/CARTA" : LlamarLector("MILAVAN_CORREO_CARTA", vEntrada(2), vClase(2), vClase(0))
                Case "MILAVAN/FACTURACION/XML" : LlamarLector("MILAVAN_XML", vEntrada(2), vClase(2), vClase(0))
                Case Else : LlamarLector(vClase(3), vEntrada(2), vClase(2), vClase(0))
            End Select
        Next
    End Sub

    ''' <summary>Calls the reader routine of that name, reader(file, TIPO, CIA). A reader that fails
    ''' leaves its file in the inbox, and the run goes on with the next one.</summary>
    Private Sub LlamarLector(vLector As String, vFilename As String, vTipodoc As String, xCia As String)
        ' Takes the first public static method of that name with three parameters found in this
        ' assembly. If none is found, nothing runs and nothing is reported.
        For Each tipo As Type In GetType(General).Assembly.GetTypes()
            Dim metodo = tipo.GetMethod(vLector, Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static)
            If metodo IsNot Nothing AndAlso metodo.GetParameters().Length = 3 Then
                Try
                    metodo.Invoke(Nothing, New Object() {vFilename, vTipodoc, xCia})
                Catch ex As Reflection.TargetInvocationException
                    ' InnerException holds the reader's own exception, because Invoke wraps it.
                    Console.Error.WriteLine(vLector & " " & vFilename & ": " & ex.InnerException.Message)
                End Try
                Exit Sub
            End If
        Next
    End Sub

    Sub Revisiontemporalarchivo()
        Dim db As New StoreProcedure
        Dim vPoliza As String
        Dim vURLorigen As String
        Dim tblDatos As New DataTable


        vPoliza = "508509"
        vURLorigen = "C:\SCANEADOSALIDA\" & "ES4481313-01 pol.PDF"

        ' A non-empty table means this policy and file pair is already recorded as an attachment.
        tblDatos = db.ValidarRepetidoAdjunto(vPoliza, vURLorigen)
        If tblDatos.Rows.Count > 0 Then
            vPoliza = ""
        End If

    End Sub

End Module
