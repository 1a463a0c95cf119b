' Stand-in for Microsoft.Office.Interop.Excel (Excel is a host program; its interop is not served here).
' Plain objects with only the members PELRETRA calls; the workbook is read through NPOI.
Imports System.IO
Imports NPOI.SS.UserModel

Namespace Microsoft.Office.Interop.Excel
    Public Class Application
        Public Property ScreenUpdating As Boolean
        Public ReadOnly Property Workbooks As New Workbooks
        Public Sub Quit()
        End Sub
    End Class
    Public Class Workbooks
        ''' <summary>Reads the whole file (.xls or .xlsx) and closes it at once.</summary>
        Public Function Open(filename As String) As Workbook
            Using fs = File.OpenRead(filename)
                Return New Workbook(WorkbookFactory.Create(fs))
            End Using
        End Function
    End Class
    Public Class Workbook
        Private ReadOnly libro As IWorkbook
        Friend Sub New(libro As IWorkbook)
            Me.libro = libro
        End Sub
        ''' <summary>1-based, as in Excel.</summary>
        Public Function Worksheets(index As Integer) As Worksheet
            Return New Worksheet(libro.GetSheetAt(index - 1))
        End Function
        Public Sub Close()
            libro.Close()
        End Sub
    End Class
    Public Class Worksheet
        Private ReadOnly hoja As ISheet
        Friend Sub New(hoja As ISheet)
            Me.hoja = hoja
        End Sub
        ''' <summary>1-based, as in Excel. Value: text, number (Double), Boolean or date; Nothing
        ''' for an empty or missing cell.</summary>
        Public Function Cells(row As Integer, column As Integer) As Range
            Dim celda = hoja.GetRow(row - 1)?.GetCell(column - 1)
            Dim valor As Object = Nothing
            If celda IsNot Nothing Then
                Dim tipo = If(celda.CellType = CellType.Formula, celda.CachedFormulaResultType, celda.CellType)
                Select Case tipo
                    Case CellType.String : valor = celda.StringCellValue
                    Case CellType.Numeric : valor = If(DateUtil.IsCellDateFormatted(celda), CObj(celda.DateCellValue), celda.NumericCellValue)
                    Case CellType.Boolean : valor = celda.BooleanCellValue
                End Select
            End If
            Return New Range With {.Value = valor}
        End Function
    End Class
    Public Class Range
        Public Property Value As Object
    End Class
End Namespace
