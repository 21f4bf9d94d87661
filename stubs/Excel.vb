Namespace Microsoft.Office.Interop.Excel
    Public Class Application
        Public ReadOnly Property Workbooks As New Workbooks
        Public Function Sheets(ByVal Index As Integer) As Worksheet
            Return Nothing
        End Function
        Public Sub Quit()
        End Sub
    End Class
    Public Class Workbooks
        Public Sub Open(ByVal Filename As String)
        End Sub
    End Class
    Public Class Worksheet
        Public ReadOnly Property UsedRange As Range
    End Class
    Public Class Range
        Public ReadOnly Property Count As Integer
        Public ReadOnly Property Value As Object
        Public ReadOnly Property Rows As Range
        Public ReadOnly Property Columns As Range
        Public ReadOnly Property Cells(ByVal Row As Integer, ByVal Column As Integer) As Range
            Get
                Return Nothing
            End Get
        End Property
    End Class
End Namespace
