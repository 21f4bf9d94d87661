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
    ' What to do with a dialog of the program (not a message box) while it is open: a step a tick.
    Public ReadOnly Steps As New Queue(Of Action(Of Form))
    Private Busy As Boolean
    Private WithEvents Watcher As New Timer With {.Interval = 100}
    Private WithEvents Driver As New Timer With {.Interval = 100}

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
        Driver.Start()
    End Sub

    Function Start() As FrmLanrevio
        Dim Main As New FrmLanrevio
        Main.Show()
        Application.DoEvents()
        Return Main
    End Function

    ' A shipment line with every mapped field: ID, name, address, city, postal, country, phone,
    ' weight, service, contact.
    Function Shipment(ByVal Id As String, ByVal Name As String) As String
        Return Id & "," & Name & ",1 Main St,Springfield,12345,US,555-1234,12.5,01,Bob"
    End Function

    Sub Drop(ByVal Name As String, ParamArray Lines() As String)
        File.WriteAllLines(Path.Combine(Source, Name), Lines)
    End Sub

    ' Statements run on the destination's tables through the ADODB stand-in.
    Sub Run(ParamArray Statements() As String)
        Dim Connection As New ADODB.Connection
        Connection.Open("Data Source=" & Destination)
        For Each Statement As String In Statements
            Connection.Execute(Statement)
        Next
        Connection.Close()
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

    ' A click as a user's: a check box toggles first, then Click is raised.
    Sub Click(ByVal Target As Control)
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Target, {EventArgs.Empty})
    End Sub

    Sub Tick(ByVal Target As Timer)
        GetType(Timer).GetMethod("OnTick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Target, {EventArgs.Empty})
    End Sub

    Sub CleanUp()
        Watcher.Stop()
        Driver.Stop()
        For Each Open As Form In Application.OpenForms.Cast(Of Form)().ToList()
            Open.Dispose()
        Next
        Messages.Clear()
        Steps.Clear()
        File.Delete(Beside("MiscSetting.sch"))
        File.Delete(Beside("TimerSetting.txt"))
        If Directory.Exists(Root) Then Directory.Delete(Root, True)
    End Sub

    Private Sub Watcher_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Watcher.Tick
        For Each Open As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If Open.GetType().Name = "MessageBoxForm" Then
                Messages.Add(CStr(Open.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Open)))
                Open.Close()
            End If
        Next
    End Sub

    ' Apart from the watcher, so that a message box shown by a step still closes.
    Private Sub Driver_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Driver.Tick
        Dim Open As List(Of Form) = Application.OpenForms.Cast(Of Form)().ToList()
        If Busy OrElse Steps.Count = 0 OrElse Open.Any(Function(F) F.GetType().Name = "MessageBoxForm") Then Exit Sub
        Dim Dialog As Form = Open.LastOrDefault(Function(F) F.Modal)
        If Dialog Is Nothing Then Exit Sub
        Busy = True
        Steps.Dequeue()(Dialog)
        Busy = False
    End Sub
End Module
