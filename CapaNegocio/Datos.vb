Imports System.Configuration
Imports Npgsql

''' <summary>
''' Access to the broker's database (PostgreSQL here). The connection string is the setting
''' "CapaNegocio" of the program's config. Every statement takes its values as parameters
''' @p0, @p1, ... in the order given.
''' </summary>
Friend Module Datos

    Friend Function Conectar() As NpgsqlConnection
        Dim cn As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("CapaNegocio").ConnectionString)
        cn.Open()
        Return cn
    End Function

    Friend Function Comando(cn As NpgsqlConnection, sql As String, valores() As Object) As NpgsqlCommand
        Dim cmd As New NpgsqlCommand(sql, cn)
        For i As Integer = 0 To valores.Length - 1
            cmd.Parameters.AddWithValue("p" & i, If(valores(i), DBNull.Value))
        Next
        Return cmd
    End Function

    ''' <summary>Runs a statement and returns the rows it changed.</summary>
    Friend Function Ejecutar(sql As String, ParamArray valores() As Object) As Integer
        Using cn = Conectar(), cmd = Comando(cn, sql, valores)
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>The first column of the first row, or Nothing when there is none.</summary>
    Friend Function Escalar(sql As String, ParamArray valores() As Object) As Object
        Using cn = Conectar(), cmd = Comando(cn, sql, valores)
            Dim r = cmd.ExecuteScalar()
            Return If(TypeOf r Is DBNull, Nothing, r)
        End Using
    End Function

    Friend Function Tabla(sql As String, ParamArray valores() As Object) As DataTable
        Using cn = Conectar(), cmd = Comando(cn, sql, valores), da As New NpgsqlDataAdapter(cmd)
            Dim t As New DataTable
            da.Fill(t)
            Return t
        End Using
    End Function

End Module
