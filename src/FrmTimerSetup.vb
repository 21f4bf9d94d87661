' Edits a timer schedule kept as a sectioned text file in the application's startup folder. On
' load, the file is parsed back into the controls: the checked days, then either fixed run times
' or a repeat interval with an optional excluded time window. With no file, the form opens in
' fixed-time mode. OK validates the entries through AllRequerementOk, then rewrites the whole file
' in the layout the loader reads. The TheModalresult flag, set by OK and Cancel, decides in the
' Closing handler whether the form may close.
Option Explicit On 
Imports System.ComponentModel
Partial Public Class FrmTimerSetup

    ''' <summary>
    ''' Read by the Closing handler, where False blocks closing. It becomes False after a failed
    ''' validation or write, and True again on a successful OK or on Cancel.
    ''' </summary>
    Private TheModalresult As Boolean = True

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub FrmTimerSetup_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The same path is rebuilt in BtnOk_Click, so load and save always use one file.
        Dim FileName As String = Application.StartupPath & "\" & FrmLanrevio.TimerSetUpFileName

        If System.IO.File.Exists(FileName) Then 'if the setup file does not exist, just show the form
            Dim TempStrArray() As String
            Dim Str As String
            Dim Reader As System.IO.StreamReader = New System.IO.StreamReader(FileName)
            Dim Section_Days As Boolean = False
            Dim Section_At As Boolean = False

            Try
                While Reader.Peek <> -1
                    ' Lines are trimmed and upper-cased only so that headers match, e.g. "[Days]"
                    ' written by the save becomes "[DAYS]". Lines outside the Days and At sections
                    ' that match no header, such as the note text, fall through and are ignored.
                    Str = Trim(UCase(Reader.ReadLine))
                    Select Case Str
                        Case "" 'Empty line
                            ' A blank line ends the current section, and the save writes one after
                            ' the day entries.
                            Section_Days = False
                            Section_At = False
                        Case "[DAYS]"
                            Section_Days = True
                            ' The first entry is read here so the header line never reaches the
                            ' index parsing below. BtnOk only saves with at least one day checked,
                            ' so this line is an entry.
                            Str = Reader.ReadLine 'Read the selected days line
                        Case "[AT]"
                            DPickerStartTime.Enabled = False
                            DPickerEndTime.Enabled = False
                            Label1.Enabled = False
                            Label2.Enabled = False
                            RdBtnAt.Checked = True
                            Section_At = True
                            ' As for days: a save in At mode always has at least one time checked,
                            ' so this line is an entry.
                            Str = Reader.ReadLine 'Read the sleected At line
                        Case "[FREQUENTLY]"
                            RdBtnFrequently.Checked = True
                            Str = Reader.ReadLine 'Read the Run the process every = ?? line
                            TempStrArray = Split(Str, "=")
                            ' Val keeps the leading number, e.g. "Run the process every=15" gives
                            ' 15.
                            TxtBoxMints.Text = CStr(Val(Trim(TempStrArray(1))))
                            Str = Reader.ReadLine 'Read the exclude the time line
                            TempStrArray = Split(Str, "=")
                            If UCase(Trim(TempStrArray(1))) = "YES" Then
                                ChkBoxExcludeTime.Checked = True
                            Else
                                ChkBoxExcludeTime.Checked = False
                            End If
                            ' Called directly so the pickers' enabled state follows the box even
                            ' when setting Checked changed nothing and raised no event.
                            ChkBoxExcludeTime_CheckStateChanged(sender, System.EventArgs.Empty)
                            If ChkBoxExcludeTime.Checked Then
                                ' These two lines exist only when Exclude Time is Yes, mirroring
                                ' the save.
                                Str = Reader.ReadLine 'Rad exclude the hours after line ?? = startTime
                                TempStrArray = Split(Str, "=")
                                DPickerStartTime.Text = Trim(TempStrArray(1))
                                Str = Reader.ReadLine 'Rad exclude the hours before line ?? = endTime
                                TempStrArray = Split(Str, "=")
                                DPickerEndTime.Text = Trim(TempStrArray(1))
                            End If

                    End Select
                    If Section_Days Then
                        TempStrArray = Split(Str, "=")
                        ' Entries look like "Name=3". Only the index after the equal sign is used,
                        ' so the item text and the upper-casing do not matter. Here Val gives 3,
                        ' and item 3 is checked.
                        CheckedListBox1.SetItemChecked(CInt(Val(Trim(TempStrArray(1)))), True)
                    End If

                    If Section_At Then
                        TempStrArray = Split(Str, "=")
                        CheckedListBox2.SetItemChecked(CInt(Val(Trim(TempStrArray(1)))), True)
                    End If
                End While
            Catch myError As Exception
                ' Any read or parse failure stops reading, and the controls keep whatever was set
                ' up to that point.
                MessageBox.Show("Error # 1, " & myError.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                Reader.Close()
                Reader = Nothing
            End Try
        Else
            'set the default radio button to At
            RdBtnAt.Checked = True
            DPickerStartTime.Enabled = False
            DPickerEndTime.Enabled = False
            Label1.Enabled = False
            Label2.Enabled = False
        End If

    End Sub

    Private Sub FrmTimerSetup_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Cancels the close whenever the flag is False, keeping the user's entries on screen after
        ' an error.
        If TheModalresult Then
            e.Cancel = False
        Else
            e.Cancel = True
        End If

    End Sub

    Private Sub RdBtnAt_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RdBtnAt.CheckedChanged
        If RdBtnAt.Checked Then
            GrBoxRunEvery.Visible = False
            ' Both group boxes are placed at the same point, and each handler hides the other, so
            ' only one shows at a time.
            GrBoxSelectRunTime.Location = New Point(208, 176)
            GrBoxSelectRunTime.Visible = True
        Else
            GrBoxSelectRunTime.Visible = False
        End If
    End Sub

    Private Sub RdBtnFrequently_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RdBtnFrequently.CheckedChanged
        If RdBtnFrequently.Checked Then
            GrBoxSelectRunTime.Visible = False
            ' Uses the same point as the run-time box in RdBtnAt_CheckedChanged.
            GrBoxRunEvery.Location = New Point(208, 176)
            GrBoxRunEvery.Visible = True
        Else
            GrBoxRunEvery.Visible = False
        End If

    End Sub

    Private Sub TxtBoxMints_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxtBoxMints.KeyPress
        ' Only digits and Backspace are let through to the text box, and all other typed keys are
        ' discarded.
        If Char.IsNumber(e.KeyChar) OrElse e.KeyChar = ControlChars.Back Then
            e.Handled = False
        Else
            e.Handled = True
        End If

    End Sub

    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOk.Click
        Dim Error_Msg As String = AllRequerementOk()
        If Trim(Error_Msg) = "" Then
            TheModalresult = True
            Dim i As Integer
            Dim Writer As System.IO.StreamWriter = Nothing
            Try
                ' False overwrites the whole file on each save.
                ' A file that can't be opened shows Error # 2.
                Writer = New System.IO.StreamWriter(Application.StartupPath & "\" & FrmLanrevio.TimerSetUpFileName, False)
                'write all the values in the drop down

                Writer.WriteLine("[Note]")
                Writer.WriteLine("Do not modify this file")
                Writer.WriteLine("Days and AT section the number(s) after the equal sign is for program use")
                Writer.WriteLine("")
                Writer.WriteLine("[Timer]")
                ' Always written as True, and the loader in this form does not read the Timer
                ' section.
                Writer.WriteLine("TimerCheckBox=True")
                Writer.WriteLine("")
                Writer.WriteLine("[Days]")
                'Save the selected days
                For Each i In Me.CheckedListBox1.CheckedIndices
                    ' Each entry is the item text, an equal sign and the list index, e.g. index 2
                    ' gives "Name=2". The loader checks items by that index.
                    Writer.WriteLine(Me.CheckedListBox1.Items(i).ToString & "=" & CStr(i))
                Next
                ' This blank line ends the Days section for the loader.
                Writer.WriteLine("")
                If RdBtnAt.Checked Then
                    Writer.WriteLine("[At]")
                    'Save the selected time
                    For Each i In Me.CheckedListBox2.CheckedIndices
                        Writer.WriteLine(Me.CheckedListBox2.Items(i).ToString & "=" & CStr(i))
                    Next
                Else

                    Writer.WriteLine("[Frequently]")
                    Writer.WriteLine("Run the process every=" & Trim(TxtBoxMints.Text))
                    If ChkBoxExcludeTime.Checked Then
                        Writer.WriteLine("Exclude Time=Yes")
                        ' Written only when exclusion is on, which is why the loader reads these
                        ' two lines only after Exclude Time=Yes.
                        Writer.WriteLine("Exclude the hours after=" & Trim(DPickerStartTime.Text))
                        Writer.WriteLine("Exclude the hours before=" & Trim(DPickerEndTime.Text))
                    Else
                        Writer.WriteLine("Exclude Time=No")
                    End If
                End If
            Catch myError As Exception
                ' Keeps the form open after a failed write.
                TheModalresult = False
                MessageBox.Show("Error # 2, " & myError.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                If Writer IsNot Nothing Then
                    Writer.Close()
                End If
                Writer = Nothing
            End Try
        Else
            TheModalresult = False
            ' The caller appends " section" to the message, e.g. "Make sure you select a day from
            ' Days section".
            MessageBox.Show(Error_Msg & " section", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    ''' <summary>
    ''' Returns "" when the entries can be saved, or otherwise the first problem found. A day must
    ''' be checked; then At mode needs a time checked, and Frequently mode needs filled fields and,
    ''' with exclusion on, different start and end times.
    ''' </summary>
    Private Function AllRequerementOk() As String
        AllRequerementOk = ""
        Dim i As Integer
        Dim ErrorMsg As String

        ErrorMsg = "Make sure you select a day from Days"
        ' The loop body runs only if some index is checked, so any checked day clears the message.
        For Each i In Me.CheckedListBox1.CheckedIndices
            ErrorMsg = ""
        Next
        If ErrorMsg = "" Then
            i = 0
            If RdBtnAt.Checked = True Then
                ErrorMsg = "Select run time from the Select Run Time"
                For Each i In Me.CheckedListBox2.CheckedIndices
                    ErrorMsg = ""
                Next
            Else
                ' The interval and both picker texts must be non-empty even when exclusion is off.
                If Trim(TxtBoxMints.Text) = "" OrElse Trim(DPickerStartTime.Text) = "" OrElse Trim(DPickerEndTime.Text = "") Then
                    ErrorMsg = "Make sure you fill out all fields from Run Every"
                ElseIf ChkBoxExcludeTime.Checked AndAlso Trim(DPickerStartTime.Text) = Trim(DPickerEndTime.Text) Then
                    ErrorMsg = "From and To time can not be equal"
                End If
            End If
        End If
        AllRequerementOk = ErrorMsg
    End Function

    Private Sub ChkBoxExcludeTime_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkBoxExcludeTime.CheckStateChanged
        ' Also called from the loader right after it sets the box.
        If ChkBoxExcludeTime.Checked Then
            DPickerStartTime.Enabled = True
            DPickerEndTime.Enabled = True
            Label1.Enabled = True
            Label2.Enabled = True
        Else
            DPickerStartTime.Enabled = False
            DPickerEndTime.Enabled = False
            Label1.Enabled = False
            Label2.Enabled = False
        End If
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
        ' Resets the flag so Closing lets the form close even after an earlier failed OK.
        TheModalresult = True
    End Sub
End Class
