' Stand-in for Microsoft.Office.Interop.Excel, Excel's COM automation, which can't be had here.
' It hands the reading of a workbook to the ExcelDataReader package and has only the members the
' program calls: the sheets of the opened workbook, a sheet's used range, its size and its cells.
Imports System.IO
Imports System.Linq
Imports ExcelDataReader

Namespace Microsoft.Office.Interop.Excel

    Public Class Application
        Public ReadOnly Property Workbooks As New Workbooks

        ' Counted from 1, as Excel counts.
        Public Function Sheets(ByVal Index As Integer) As Worksheet
            Return Workbooks.Sheets(Index - 1)
        End Function

        ' Lets the workbook go.
        Public Sub Quit()
            Workbooks.Sheets.Clear()
        End Sub
    End Class

    Public Class Workbooks
        Friend ReadOnly Sheets As New List(Of Worksheet)

        ' Reads every sheet's rows as ExcelDataReader gives them (text or numbers, Nothing for an
        ' empty cell) and closes the file.
        Public Sub Open(ByVal Filename As String)
            Using Stream As New FileStream(Filename, FileMode.Open, FileAccess.Read, FileShare.ReadWrite), Reader As IExcelDataReader = ExcelReaderFactory.CreateReader(Stream)
                Do
                    Dim Rows As New List(Of Object())
                    While Reader.Read()
                        Dim Row(Reader.FieldCount - 1) As Object
                        Reader.GetValues(Row)
                        Rows.Add(Row)
                    End While
                    Sheets.Add(New Worksheet(Rows))
                Loop While Reader.NextResult()
            End Using
        End Sub
    End Class

    Public Class Worksheet
        Private ReadOnly Rows As List(Of Object())

        Friend Sub New(ByVal Rows As List(Of Object()))
            Me.Rows = Rows
        End Sub

        Public ReadOnly Property UsedRange As Range
            Get
                Return New Range(Rows)
            End Get
        End Property
    End Class

    ' A block of cells, or (as Rows and Columns) just how many rows or columns it has.
    Public Class Range
        Private ReadOnly Block As List(Of Object())
        Public ReadOnly Property Count As Integer
        Public ReadOnly Property Value As Object

        Friend Sub New(ByVal Block As List(Of Object()))
            Me.Block = Block
        End Sub

        Private Sub New(ByVal Count As Integer, ByVal Value As Object)
            Me.Count = Count
            Me.Value = Value
        End Sub

        Public ReadOnly Property Rows As Range
            Get
                Return New Range(Block.Count, Nothing)
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return New Range(If(Block.Count = 0, 0, Block.Max(Function(R) R.Length)), Nothing)
            End Get
        End Property

        ' Counted from 1, as Excel counts.
        Public ReadOnly Property Cells(ByVal Row As Integer, ByVal Column As Integer) As Range
            Get
                Dim Line As Object() = Block(Row - 1)
                Return New Range(1, If(Column <= Line.Length, Line(Column - 1), Nothing))
            End Get
        End Property
    End Class

End Namespace
