' Stand-in for Microsoft.Office.Interop.Excel (Excel is a host program; its interop is not served here).
Namespace Microsoft.Office.Interop.Excel
    Public Class Application
        Public Property ScreenUpdating As Boolean
        Public ReadOnly Property Workbooks As New Workbooks
        Public Sub Quit()
        End Sub
    End Class
    Public Class Workbooks
        Public Function Open(filename As String) As Workbook
            Throw New NotImplementedException()
        End Function
    End Class
    Public Class Workbook
        Public Function Worksheets(index As Integer) As Worksheet
            Throw New NotImplementedException()
        End Function
        Public Sub Close()
        End Sub
    End Class
    Public Class Worksheet
        Public Function Cells(row As Integer, column As Integer) As Range
            Throw New NotImplementedException()
        End Function
    End Class
    Public Class Range
        Public Property Value As Object
    End Class
End Namespace
