' Stand-in for ADODB (ActiveX Data Objects) with the Jet dBASE and VFP OLE DB providers: COM
' libraries that can't be had here. It runs the statements the program writes against the dBASE
' (.DBF) files of the folder named by "Data Source=" in the connection string; each file there is
' a table. Only the members and statement forms that the program uses are here.
Imports System.Globalization
Imports System.IO
Imports System.Linq
Imports System.Text
Imports System.Text.RegularExpressions

Namespace ADODB

    Public Enum ObjectStateEnum
        adStateClosed = 0
        adStateOpen = 1
    End Enum

    Public Enum DataTypeEnum
        adVarChar = 200
    End Enum

    Public Enum ParameterDirectionEnum
        adParamInput = 1
    End Enum

    Public Class Connection
        Private Folder As String
        Public Property State As ObjectStateEnum = ObjectStateEnum.adStateClosed

        Public Sub Open(ByVal ConnectionString As String)
            Dim M As Match = Regex.Match(ConnectionString, "Data Source=([^;]*)", RegexOptions.IgnoreCase)
            If Not M.Success OrElse Not Directory.Exists(M.Groups(1).Value.Trim()) Then
                Throw New DirectoryNotFoundException("'" & M.Groups(1).Value & "' is not a valid path.")
            End If
            Folder = M.Groups(1).Value.Trim()
            State = ObjectStateEnum.adStateOpen
        End Sub

        Public Sub Close()
            If State = ObjectStateEnum.adStateClosed Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
            State = ObjectStateEnum.adStateClosed
        End Sub

        Public Function Execute(ByVal CommandText As String) As Recordset
            If State = ObjectStateEnum.adStateClosed Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
            Return Jet.Run(Folder, CommandText)
        End Function
    End Class

    Public Class ConnectionClass
        Inherits Connection
    End Class

    Public Class Parameter
        Public Property Value As Object
    End Class

    Public Class Parameters
        Friend ReadOnly Items As New List(Of Parameter)

        Public Sub Append(ByVal Item As Parameter)
            Items.Add(Item)
        End Sub
    End Class

    Public Class Command
        Public Property ActiveConnection As Connection
        Public Property CommandText As String
        Public ReadOnly Property Parameters As New Parameters

        Public Function CreateParameter(ByVal Name As String, ByVal Type As DataTypeEnum, ByVal Direction As ParameterDirectionEnum, ByVal Size As Integer, ByVal Value As Object) As Parameter
            ' The name, type, direction and size are dropped, and only the value is kept; an ADO
            ' Parameter keeps all four as properties.
            Return New Parameter With {.Value = Value}
        End Function

        ' Each ? outside quotes takes the next parameter's value as a quoted text.
        Public Function Execute() As Recordset
            ' ADO hands parameter values to the provider apart from the statement text. Here each
            ' value is spliced in as a quoted string whatever its type, so a numeric parameter
            ' reaches the statement as text.
            Dim Text As New StringBuilder
            Dim InQuote As Boolean = False
            Dim Index As Integer = 0
            For Each C As Char In CommandText
                If C = "'"c Then InQuote = Not InQuote
                If C = "?"c AndAlso Not InQuote Then
                    Text.Append("'" & Convert.ToString(Parameters.Items(Index).Value).Replace("'", "''") & "'")
                    Index += 1
                Else
                    Text.Append(C)
                End If
            Next
            Return ActiveConnection.Execute(Text.ToString())
        End Function
    End Class

    Public Class Field
        ''' <summary>
        ''' Value is read-only here, while an ADO Field's Value can be assigned.
        ''' </summary>
        Public ReadOnly Property Value As Object

        Friend Sub New(ByVal Value As Object)
            Me.Value = Value
        End Sub
    End Class

    Public Class Fields
        Private ReadOnly Row As Dictionary(Of String, Object)

        Friend Sub New(ByVal Row As Dictionary(Of String, Object))
            Me.Row = Row
        End Sub

        ''' <summary>
        ''' Only a field name is accepted, while ADO's Fields collection also takes an ordinal
        ''' index.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Name As String) As Field
            Get
                If Not Row.ContainsKey(Name) Then Throw New ArgumentException("Item cannot be found in the collection corresponding to the requested name or ordinal.")
                Return New Field(Row(Name))
            End Get
        End Property
    End Class

    Public Class Recordset
        Friend ReadOnly Rows As New List(Of Dictionary(Of String, Object))
        Private Position As Integer = 0
        Public Property State As ObjectStateEnum = ObjectStateEnum.adStateClosed

        Public ReadOnly Property EOF As Boolean
            Get
                Return Position >= Rows.Count
            End Get
        End Property

        Public ReadOnly Property Fields As Fields
            Get
                ' The error comes as soon as Fields is read at EOF. ADO returns the collection and
                ' raises this error only when a field's value is read.
                If EOF Then Throw New InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted.")
                Return New Fields(Rows(Position))
            End Get
        End Property

        Public Sub MoveNext()
            ' Moving past the end only increments the position, while ADO raises an error for
            ' MoveNext when EOF is already true.
            Position += 1
        End Sub

        Public Sub Close()
            If State = ObjectStateEnum.adStateClosed Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
            State = ObjectStateEnum.adStateClosed
        End Sub
    End Class

    ' The statement forms the program writes, run as Jet runs them on dBASE tables.
    Friend Module Jet
        Private Const Options As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline

        Function Run(ByVal Folder As String, ByVal Statement As String) As Recordset
            Dim Sql As String = Statement.Trim().TrimEnd(";"c).Trim()
            Dim M As Match = Regex.Match(Sql, "^INSERT\s+INTO\s+([\w.]+)\s*\(([^)]*)\)\s*VALUES\s*\((.*)\)$", Options)
            If M.Success Then
                Dim Table As DbfTable = DbfTable.Load(Folder, M.Groups(1).Value)
                Dim Names() As String = M.Groups(2).Value.Split(","c)
                ' Only quoted literals are picked up, so an unquoted value such as 5 or Null
                ' leaves the counts unequal and the insert fails, though Jet accepts such values.
                Dim Values As List(Of String) = Literals(M.Groups(3).Value)
                If Names.Length <> Values.Count Then Throw New InvalidOperationException("Number of query values and destination fields are not the same.")
                Dim Record As Byte() = Table.NewRecord()
                For I As Integer = 0 To Names.Length - 1
                    Table.SetValue(Record, Table.Field(Names(I)), Values(I))
                Next
                Table.Records.Add(Record)
                Table.Save()
                Return New Recordset
            End If

            ' An UPDATE without a WHERE clause does not match this pattern and ends in a syntax
            ' error, whereas Jet updates every row.
            M = Regex.Match(Sql, "^UPDATE\s+([\w.]+)\s+SET\s+(.*?)\s+WHERE\s+(.*)$", Options)
            If M.Success Then
                Dim Table As DbfTable = DbfTable.Load(Folder, M.Groups(1).Value)
                Dim Assignments As List(Of String) = SplitOutsideQuotes(M.Groups(2).Value, ","c)
                For Each Record As Byte() In Table.Matching(Folder, M.Groups(3).Value)
                    ' Every new value is worked out from the row as it was before any is set.
                    Dim NewValues As New List(Of KeyValuePair(Of DbfField, String))
                    For Each Assignment As String In Assignments
                        Dim Equal As Integer = Assignment.IndexOf("="c)
                        If Equal < 0 Then Throw New InvalidOperationException("Syntax error in UPDATE statement.")
                        Dim Value As String = Convert.ToString(Table.Evaluate(Record, Assignment.Substring(Equal + 1)), CultureInfo.InvariantCulture)
                        NewValues.Add(New KeyValuePair(Of DbfField, String)(Table.Field(Assignment.Substring(0, Equal)), Value))
                    Next
                    For Each NewValue As KeyValuePair(Of DbfField, String) In NewValues
                        Table.SetValue(Record, NewValue.Key, NewValue.Value)
                    Next
                Next
                Table.Save()
                Return New Recordset
            End If

            ' Likewise, a DELETE FROM without WHERE is refused here, where Jet deletes all rows.
            M = Regex.Match(Sql, "^DELETE\s+FROM\s+([\w.]+)\s+WHERE\s+(.*)$", Options)
            If M.Success Then
                Dim Table As DbfTable = DbfTable.Load(Folder, M.Groups(1).Value)
                For Each Record As Byte() In Table.Matching(Folder, M.Groups(2).Value)
                    Record(0) = AscW("*"c)
                Next
                Table.Save()
                Return New Recordset
            End If

            ' Only SELECT * and SELECT COUNT(col) AS alias are understood. Column lists, joins and
            ' ORDER BY, which Jet runs, end in a syntax error.
            M = Regex.Match(Sql, "^SELECT\s+(\*|COUNT\s*\(\s*([\w.]+)\s*\)\s+AS\s+(\w+))\s+FROM\s+([\w.]+)(?:\s+WHERE\s+(.*))?$", Options)
            If M.Success Then
                Dim Table As DbfTable = DbfTable.Load(Folder, M.Groups(4).Value)
                Dim Found As List(Of Byte()) = Table.Matching(Folder, M.Groups(5).Value)
                Dim Result As New Recordset With {.State = ObjectStateEnum.adStateOpen}
                If M.Groups(1).Value = "*" Then
                    For Each Record As Byte() In Found
                        Result.Rows.Add(Table.Row(Record))
                    Next
                Else
                    Dim Counted As DbfField = Table.Field(M.Groups(2).Value)
                    Dim Row As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                    Row(M.Groups(3).Value) = Found.Where(Function(R) Not IsDBNull(Table.GetValue(R, Counted))).Count()
                    Result.Rows.Add(Row)
                End If
                Return Result
            End If

            M = Regex.Match(Sql, "^PACK\s+([\w.]+)$", Options)
            If M.Success Then
                Dim Table As DbfTable = DbfTable.Load(Folder, M.Groups(1).Value)
                Table.Records.RemoveAll(Function(R) R(0) = AscW("*"c))
                Table.Save()
                Return New Recordset
            End If

            Throw New InvalidOperationException("Syntax error in the statement '" & Statement & "'.")
        End Function

        ' The texts of the quoted literals in order, with doubled quotes made single.
        Function Literals(ByVal Text As String) As List(Of String)
            Return Regex.Matches(Text, "'((?:[^']|'')*)'").Cast(Of Match)().Select(Function(L) L.Groups(1).Value.Replace("''", "'")).ToList()
        End Function

        Function SplitOutsideQuotes(ByVal Text As String, ByVal Separator As Char) As List(Of String)
            Dim Parts As New List(Of String)
            Dim Part As New StringBuilder
            Dim InQuote As Boolean = False
            For Each C As Char In Text
                If C = "'"c Then InQuote = Not InQuote
                If Not InQuote AndAlso C = Separator Then
                    Parts.Add(Part.ToString())
                    Part.Clear()
                Else
                    Part.Append(C)
                End If
            Next
            Parts.Add(Part.ToString())
            Return Parts
        End Function

        ' Jet compares text without regard to case or trailing blanks.
        Function Compare(ByVal Value As Object, ByVal Literal As String) As Integer
            Return String.Compare(Convert.ToString(Value, CultureInfo.InvariantCulture).TrimEnd(), Literal.TrimEnd(), StringComparison.OrdinalIgnoreCase)
        End Function
    End Module

    Friend Class DbfField
        Public Name As String
        Public Type As Char
        Public Offset As Integer
        Public Length As Integer
        Public Decimals As Integer
    End Class

    ' One dBASE file: header with the record count, 32-byte field descriptors ended by 0x0D,
    ' fixed-width records that start with the deletion flag (" " or "*"), and the 0x1A end marker.
    Friend Class DbfTable
        Private Shared ReadOnly Latin1 As Encoding = Encoding.GetEncoding(28591)
        Private Path As String
        Private Header As Byte()
        Private RecordLength As Integer
        Public ReadOnly Fields As New List(Of DbfField)
        Public ReadOnly Records As New List(Of Byte())

        ' The table is found by its file name without regard to case, with or without ".DBF".
        Shared Function Load(ByVal Folder As String, ByVal Name As String) As DbfTable
            Dim Wanted As String = If(Name.EndsWith(".DBF", StringComparison.OrdinalIgnoreCase), Name, Name & ".DBF")
            Dim Table As New DbfTable
            Table.Path = Directory.GetFiles(Folder).FirstOrDefault(Function(P) String.Equals(IO.Path.GetFileName(P), Wanted, StringComparison.OrdinalIgnoreCase))
            If Table.Path Is Nothing Then Throw New FileNotFoundException("The Microsoft Jet database engine could not find the object '" & Name & "'.")
            Dim Bytes As Byte() = File.ReadAllBytes(Table.Path)
            Dim Count As Integer = BitConverter.ToInt32(Bytes, 4)
            Dim HeaderLength As Integer = BitConverter.ToUInt16(Bytes, 8)
            Table.RecordLength = BitConverter.ToUInt16(Bytes, 10)
            Table.Header = New Byte(HeaderLength - 1) {}
            Array.Copy(Bytes, Table.Header, HeaderLength)
            Dim Offset As Integer = 1
            Dim Position As Integer = 32
            While Bytes(Position) <> &HD
                Dim Field As New DbfField With {
                    .Name = Latin1.GetString(Bytes, Position, 11).Split(ChrW(0))(0).Trim(),
                    .Type = ChrW(Bytes(Position + 11)),
                    .Length = Bytes(Position + 16),
                    .Decimals = Bytes(Position + 17),
                    .Offset = Offset}
                Table.Fields.Add(Field)
                Offset += Field.Length
                Position += 32
            End While
            For I As Integer = 0 To Count - 1
                Dim Record(Table.RecordLength - 1) As Byte
                Array.Copy(Bytes, HeaderLength + I * Table.RecordLength, Record, 0, Table.RecordLength)
                Table.Records.Add(Record)
            Next
            Return Table
        End Function

        Sub Save()
            Header(1) = CByte(Date.Today.Year - 1900)
            Header(2) = CByte(Date.Today.Month)
            Header(3) = CByte(Date.Today.Day)
            BitConverter.GetBytes(Records.Count).CopyTo(Header, 4)
            Using Out As New FileStream(Path, FileMode.Create, FileAccess.Write)
                Out.Write(Header, 0, Header.Length)
                For Each Record As Byte() In Records
                    Out.Write(Record, 0, Record.Length)
                Next
                Out.WriteByte(&H1A)
            End Using
        End Sub

        Function NewRecord() As Byte()
            Return Enumerable.Repeat(CByte(AscW(" "c)), RecordLength).ToArray()
        End Function

        ' A column as the program names it: COL, T.COL or [T]![COL].
        Function Field(ByVal Reference As String) As DbfField
            Dim Name As String = Reference.Trim()
            Name = Name.Substring(Name.LastIndexOfAny(".!".ToCharArray()) + 1).Trim("[]".ToCharArray())
            Dim Found As DbfField = Fields.Find(Function(F) String.Equals(F.Name, Name, StringComparison.OrdinalIgnoreCase))
            If Found Is Nothing Then Throw New InvalidOperationException("No value given for one or more required parameters (" & Reference.Trim() & ").")
            Return Found
        End Function

        Function GetValue(ByVal Record As Byte(), ByVal Field As DbfField) As Object
            Dim Raw As String = Latin1.GetString(Record, Field.Offset, Field.Length)
            Select Case Field.Type
                Case "N"c, "F"c
                    If Raw.Trim() = "" Then Return DBNull.Value
                    Return Double.Parse(Raw.Trim(), CultureInfo.InvariantCulture)
                Case "L"c
                    Return "TtYy".Contains(Raw.Trim()) AndAlso Raw.Trim() <> ""
                Case "D"c
                    Dim Day As Date
                    If Date.TryParseExact(Raw, "yyyyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, Day) Then Return Day
                    Return DBNull.Value
                Case Else
                    Return Raw.TrimEnd()
            End Select
        End Function

        Sub SetValue(ByVal Record As Byte(), ByVal Field As DbfField, ByVal Text As String)
            Dim Stored As String = Text
            Select Case Field.Type
                Case "N"c, "F"c
                    Stored = Microsoft.VisualBasic.Val(Text).ToString("F" & Field.Decimals, CultureInfo.InvariantCulture)
                    If Stored.Length > Field.Length Then Throw New OverflowException("Numeric field overflow.")
                    Stored = Stored.PadLeft(Field.Length)
                Case "L"c
                    Stored = If(Text.Trim().StartsWith("T", StringComparison.OrdinalIgnoreCase) OrElse Microsoft.VisualBasic.Val(Text) <> 0, "T", "F")
                Case "D"c
                    Dim Day As Date
                    Stored = If(Date.TryParse(Text, CultureInfo.InvariantCulture, DateTimeStyles.None, Day), Day.ToString("yyyyMMdd"), "")
            End Select
            Dim Bytes As Byte() = Latin1.GetBytes(Stored.PadRight(Field.Length).Substring(0, Field.Length))
            Array.Copy(Bytes, 0, Record, Field.Offset, Field.Length)
        End Sub

        Function Row(ByVal Record As Byte()) As Dictionary(Of String, Object)
            Dim Values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            For Each F As DbfField In Fields
                Values(F.Name) = GetValue(Record, F)
            Next
            Return Values
        End Function

        ' A column as it is, or 'text', columns, LEFT(COL,n) and RIGHT(COL,n) joined by & as one
        ' text.
        Function Evaluate(ByVal Record As Byte(), ByVal Expression As String) As Object
            ' Only joining with &, quoted text, LEFT and RIGHT are evaluated. Other Jet functions
            ' and operators such as + are read as column names and fail, unlike in Jet.
            Dim Terms As List(Of String) = Jet.SplitOutsideQuotes(Expression, "&"c)
            If Terms.Count = 1 AndAlso Not Expression.Contains("(") AndAlso Not Expression.Contains("'") Then Return GetValue(Record, Field(Expression))
            Dim Text As New StringBuilder
            For Each Term As String In Terms
                If Term.Trim().StartsWith("'") Then
                    Text.Append(Jet.Literals(Term)(0))
                    Continue For
                End If
                Dim F As Match = Regex.Match(Term.Trim(), "^(LEFT|RIGHT)\(\s*([^,\s]+)\s*,\s*(\d+)\s*\)$", RegexOptions.IgnoreCase)
                Dim Value As String = Convert.ToString(GetValue(Record, Field(If(F.Success, F.Groups(2).Value, Term))), CultureInfo.InvariantCulture)
                If Not F.Success Then
                    Text.Append(Value)
                ElseIf F.Groups(1).Value.ToUpper() = "LEFT" Then
                    Text.Append(Microsoft.VisualBasic.Left(Value, CInt(F.Groups(3).Value)))
                Else
                    Text.Append(Microsoft.VisualBasic.Right(Value, CInt(F.Groups(3).Value)))
                End If
            Next
            Return Text.ToString()
        End Function

        ' The rows not marked deleted that meet the condition: an expression op 'text' or
        ' [T.]COL IN (Select COL from T2 Where condition); no condition takes them all.
        Function Matching(ByVal Folder As String, ByVal Condition As String) As List(Of Byte())
            Dim Live As List(Of Byte()) = Records.Where(Function(R) R(0) <> AscW("*"c)).ToList()
            Condition = Condition.Trim()
            While Condition.StartsWith("(") AndAlso Condition.EndsWith(")")
                Condition = Condition.Substring(1, Condition.Length - 2).Trim()
            End While
            If Condition = "" Then Return Live
            Dim M As Match = Regex.Match(Condition, "^([\w.\[\]!]+)\s+IN\s*\(\s*SELECT\s+([\w.]+)\s+FROM\s+([\w.]+)\s+WHERE\s+(.*)\)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If M.Success Then
                Dim Inner As DbfTable = Load(Folder, M.Groups(3).Value)
                Dim Selected As DbfField = Inner.Field(M.Groups(2).Value)
                Dim Wanted As List(Of Object) = Inner.Matching(Folder, M.Groups(4).Value).Select(Function(R) Inner.GetValue(R, Selected)).ToList()
                Dim Column As DbfField = Field(M.Groups(1).Value)
                Return Live.Where(Function(R) Wanted.Any(Function(W) Not IsDBNull(W) AndAlso Jet.Compare(GetValue(R, Column), Convert.ToString(W, CultureInfo.InvariantCulture)) = 0)).ToList()
            End If
            Const Term As String = "(?:(?:LEFT|RIGHT)\(\s*[\w.\[\]!]+\s*,\s*\d+\s*\)|[\w.\[\]!]+)"
            ' Conditions joined by AND, OR or NOT fail here with a syntax error, as do comparisons
            ' against unquoted numbers, dates or another column, though Jet accepts them.
            M = Regex.Match(Condition, "^(" & Term & "(?:\s*&\s*" & Term & ")*)\s*(<=|>=|<>|=|<|>)\s*('(?:[^']|'')*')$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If Not M.Success Then Throw New InvalidOperationException("Syntax error in the condition '" & Condition & "'.")
            Dim Compared As String = M.Groups(1).Value
            Dim Literal As String = Jet.Literals(M.Groups(3).Value)(0)
            Dim Operation As String = M.Groups(2).Value
            Return Live.Where(Function(R)
                                  Dim Value As Object = Evaluate(R, Compared)
                                  If IsDBNull(Value) Then Return False
                                  Dim Order As Integer = Jet.Compare(Value, Literal)
                                  Select Case Operation
                                      Case "=" : Return Order = 0
                                      Case "<>" : Return Order <> 0
                                      Case "<=" : Return Order <= 0
                                      Case ">=" : Return Order >= 0
                                      Case "<" : Return Order < 0
                                      Case Else : Return Order > 0
                                  End Select
                              End Function).ToList()
        End Function
    End Class

End Namespace
