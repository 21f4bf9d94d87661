' What the tests share: fresh source and destination folders with the blank tables, the shipped
' MiscSetting.sch with some settings changed written beside the test host, the main form, and a
' watcher that closes each message box the program shows and keeps its text.
Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module Harness
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "lanrevio-tests")
    Public ReadOnly Source As String = Path.Combine(Root, "in")
    Public ReadOnly Destination As String = Path.Combine(Root, "out")
    Public ReadOnly Messages As New List(Of String)
    ' What to do with the next dialog of the program (not a message box) once it is open.
    Public OnDialog As Action(Of Form)
    Private WithEvents Watcher As New Timer With {.Interval = 100}

    Function Repo(ParamArray Parts() As String) As String
        Dim Folder As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until Directory.Exists(Path.Combine(Folder, "stubs"))
            Folder = Path.GetDirectoryName(Folder.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        Return Path.Combine({Folder}.Concat(Parts).ToArray())
    End Function

    Function Beside(ByVal Name As String) As String
        Return Path.Combine(Application.StartupPath, Name)
    End Function

    ' Each setting is "[SECTION]=value" for a section's value line, or "COLUMN=value" for the first
    ' mapping line of that column.
    Sub Prepare(ParamArray Settings() As String)
        CleanUp()
        Directory.CreateDirectory(Source)
        Directory.CreateDirectory(Destination)
        For Each Table As String In {"Shipment", "Package", "Invoice"}
            File.Copy(Repo("stubs", Table & ".DBF"), Path.Combine(Destination, Table & ".DBF"))
        Next
        Dim Lines As List(Of String) = File.ReadAllLines(Repo("src", "MiscSetting.sch")).ToList()
        For Each Setting As String In {"[SOURCE FILE]=" & Source, "[DESTINATION]=" & Destination}.Concat(Settings)
            Dim Key As String = Setting.Substring(0, Setting.IndexOf("="c))
            Dim Line As Integer = If(Key.StartsWith("["), Lines.IndexOf(Key) + 1, Lines.FindIndex(Function(L) L.StartsWith(Key & "=")))
            Lines(Line) = Lines(Line).Substring(0, Lines(Line).IndexOf("="c)) & Setting.Substring(Key.Length)
        Next
        File.WriteAllLines(Beside("MiscSetting.sch"), Lines)
        Watcher.Start()
    End Sub

    Function Start() As FrmLanrevio
        Dim Main As New FrmLanrevio
        Main.Show()
        Application.DoEvents()
        Return Main
    End Function

    Sub Drop(ByVal Name As String, ParamArray Lines() As String)
        File.WriteAllLines(Path.Combine(Source, Name), Lines)
    End Sub

    ' The values of one column in the rows of a table, through the ADODB stand-in.
    Function Column(ByVal Table As String, ByVal Name As String) As List(Of String)
        Dim Values As New List(Of String)
        Dim Connection As New ADODB.Connection
        Connection.Open("Data Source=" & Destination)
        Dim Rows As ADODB.Recordset = Connection.Execute("Select * from " & Table)
        Do Until Rows.EOF
            Values.Add(Convert.ToString(Rows.Fields(Name).Value))
            Rows.MoveNext()
        Loop
        Connection.Close()
        Return Values
    End Function

    Sub CleanUp()
        Watcher.Stop()
        For Each Open As Form In Application.OpenForms.Cast(Of Form)().ToList()
            Open.Dispose()
        Next
        Messages.Clear()
        OnDialog = Nothing
        File.Delete(Beside("MiscSetting.sch"))
        File.Delete(Beside("TimerSetting.txt"))
        If Directory.Exists(Root) Then Directory.Delete(Root, True)
    End Sub

    Private Sub Watcher_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Watcher.Tick
        For Each Open As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If Open.GetType().Name = "MessageBoxForm" Then
                Messages.Add(CStr(Open.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Open)))
                Open.Close()
            ElseIf Open.Modal AndAlso OnDialog IsNot Nothing Then
                Dim Act As Action(Of Form) = OnDialog
                OnDialog = Nothing
                Act(Open)
            End If
        Next
    End Sub
End Module
