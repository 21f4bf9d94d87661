''' <summary>
''' Checks the schedule chosen in FrmTimerSetup, which opens when the main form's timer check box is
''' ticked. It also checks the TimerSetting.txt the dialog writes and how that file sets up
''' TimerAutoProcess at start. Steps are queued before the click and run by the harness while the
''' dialog is modal. The click returns only after the dialog closes, so an empty queue afterwards
''' shows the step ran. SaveTimerSetting writes the file directly, with the timer on and today as
''' the only day, followed by the given schedule section.
''' </summary>
Public Class ScheduleTests
    Implements IDisposable

    Private Shared Sub SaveTimerSetting(ParamArray Schedule() As String)
        File.WriteAllLines(Beside("TimerSetting.txt"), {"[Timer]", "TimerCheckBox=True", "", "[Days]", Now.DayOfWeek.ToString() & "=" & CInt(Now.DayOfWeek), ""}.Concat(Schedule))
    End Sub

    <Fact>
    Public Sub SavedDaysAndTimesStartTheTimerAndShowAgainInTheDialog()
        Prepare()
        Using Main As FrmLanrevio = Start()
            Steps.Enqueue(Sub(Dialog)
                              Dim Setup As FrmTimerSetup = DirectCast(Dialog, FrmTimerSetup)
                              ' Indices 1 and 3 of the day list save as Monday and Wednesday.
                              ' Indices 0 and 50 of the time list save as 1:00 and 13:30. Each
                              ' saved line ends in its index.
                              Setup.CheckedListBox1.SetItemChecked(1, True)
                              Setup.CheckedListBox1.SetItemChecked(3, True)
                              Setup.CheckedListBox2.SetItemChecked(0, True)
                              Setup.CheckedListBox2.SetItemChecked(50, True)
                              Setup.BtnOk.PerformClick()
                          End Sub)
            Click(Main.TimerCheckBox)
            Assert.Empty(Steps)
            Assert.True(Main.TimerCheckBox.Checked)
            Assert.True(Main.TimerAutoProcess.Enabled)
            ' With run times chosen, the timer ticks each minute.
            Assert.Equal(60000, Main.TimerAutoProcess.Interval)
        End Using
        Dim Saved() As String = File.ReadAllLines(Beside("TimerSetting.txt"))
        Assert.Equal({"[Days]", "Monday=1", "Wednesday=3", "", "[At]", "1:00=0", "13:30=50"}, Saved.Skip(Array.IndexOf(Saved, "[Days]")))
        ' A new dialog reads the file back, checking the same indices and selecting the At option.
        Using Setup As New FrmTimerSetup
            Setup.Show()
            Assert.Equal({1, 3}, Setup.CheckedListBox1.CheckedIndices.Cast(Of Integer)())
            Assert.Equal({0, 50}, Setup.CheckedListBox2.CheckedIndices.Cast(Of Integer)())
            Assert.True(Setup.RdBtnAt.Checked)
        End Using
    End Sub

    ' Under Mono the dialog closes after the message (it raises Closing before the button's Click),
    ' so each case opens it again.
    <Fact>
    Public Sub SaveWithoutADayATimeOrMinutesShowsItsMessageAndWritesNothing()
        Prepare()
        ' Each case leaves out one required part: first a day, then a run time, then the minutes
        ' for the frequent option.
        Dim Cases As New List(Of Action(Of FrmTimerSetup)) From {
            Sub(Setup) Setup.BtnOk.PerformClick(),
            Sub(Setup)
                Setup.CheckedListBox1.SetItemChecked(2, True)
                Setup.BtnOk.PerformClick()
            End Sub,
            Sub(Setup)
                Setup.CheckedListBox1.SetItemChecked(2, True)
                Setup.RdBtnFrequently.Checked = True
                Setup.BtnOk.PerformClick()
            End Sub}
        Using Main As FrmLanrevio = Start()
            For Each [Case] As Action(Of FrmTimerSetup) In Cases
                Steps.Enqueue(Sub(Dialog) [Case](DirectCast(Dialog, FrmTimerSetup)))
                Click(Main.TimerCheckBox)
                Assert.Empty(Steps)
                ' A failed save leaves the box unchecked and the timer stopped.
                Assert.False(Main.TimerCheckBox.Checked)
                Assert.False(Main.TimerAutoProcess.Enabled)
            Next
        End Using
        Assert.Equal({"Make sure you select a day from Days section", "Select run time from the Select Run Time section", "Make sure you fill out all fields from Run Every section"}, Messages)
        ' No case writes the settings file.
        Assert.False(File.Exists(Beside("TimerSetting.txt")))
    End Sub

    <Fact>
    Public Sub FrequentlyWithoutExcludedHoursSavesWhateverTimesThePickersShow()
        Prepare()
        Using Main As FrmLanrevio = Start()
            Steps.Enqueue(Sub(Dialog)
                              Dim Setup As FrmTimerSetup = DirectCast(Dialog, FrmTimerSetup)
                              Setup.CheckedListBox1.SetItemChecked(2, True)
                              Setup.RdBtnFrequently.Checked = True
                              ' Five minutes gives an interval of 5 × 60000 = 300000 ms.
                              Setup.TxtBoxMints.Text = "5"
                              Setup.DPickerStartTime.Value = Setup.DPickerEndTime.Value
                              Setup.BtnOk.PerformClick()
                          End Sub)
            Click(Main.TimerCheckBox)
            Assert.Equal(300000, Main.TimerAutoProcess.Interval)
        End Using
        Assert.Empty(Messages)
        ' From the eleventh line on, the frequent section holds only the minutes and Exclude
        ' Time=No. It holds no excluded hours, though both pickers show the same time.
        Assert.Equal({"[Frequently]", "Run the process every=5", "Exclude Time=No"}, File.ReadAllLines(Beside("TimerSetting.txt")).Skip(10))
    End Sub

    <Fact>
    Public Sub ASettingsFileThatCantBeWrittenShowsError2()
        Prepare()
        ' A folder with the settings file's name makes writing the file fail.
        Directory.CreateDirectory(Beside("TimerSetting.txt"))
        Try
            Using Main As FrmLanrevio = Start()
                Steps.Enqueue(Sub(Dialog)
                                  Dim Setup As FrmTimerSetup = DirectCast(Dialog, FrmTimerSetup)
                                  Setup.CheckedListBox1.SetItemChecked(2, True)
                                  Setup.CheckedListBox2.SetItemChecked(0, True)
                                  Setup.BtnOk.PerformClick()
                              End Sub)
                Click(Main.TimerCheckBox)
                Assert.False(Main.TimerCheckBox.Checked)
            End Using
            Assert.StartsWith("Error # 2, ", Messages.Single())
        Finally
            ' CleanUp removes the settings file with File.Delete, so this folder has to be removed
            ' here.
            Directory.Delete(Beside("TimerSetting.txt"))
        End Try
    End Sub

    ' With the purge off too, which then neither loads the schedule nor makes the Backup folder.
    <Theory>
    <InlineData("30")>
    <InlineData("0")>
    Public Sub ATickOnASavedDayAndTimeRunsTheTransfer(ByVal PurgeDays As String)
        Prepare("[DELETE OLD SHIPMENTS]=" & PurgeDays)
        ' Written as the dialog's list writes times, without a leading zero before 10:00.
        SaveTimerSetting("[At]", Now.ToString("H:mm") & "=0", Now.AddMinutes(1).ToString("H:mm") & "=1")
        Drop("SHIP1.TXT", Shipment("1001", "ACME"))
        Using Main As FrmLanrevio = Start()
            ' The saved file alone turns the timer on when the form starts.
            Assert.True(Main.TimerAutoProcess.Enabled)
            ' Raises the tick directly instead of waiting a minute.
            Tick(Main.TimerAutoProcess)
        End Using
        Assert.Equal({"1001"}, Column("Shipment", "REFERENCE1"))
        ' The transfer moved SHIP1.TXT into Backup, so that folder exists even with the purge off.
        Assert.Single(Directory.GetFiles(Path.Combine(Destination, "Backup")))
    End Sub

    <Theory>
    <InlineData("Yes", False)>
    <InlineData("No", True)>
    Public Sub FrequentlySetsTheIntervalAndAnExcludedSpanAroundNowKeepsTheTickFromRunning(ByVal Exclude As String, ByVal Runs As Boolean)
        Prepare()
        ' The excluded span runs from an hour before now to an hour after. With Exclude Time=Yes
        ' the tick falls inside it and imports nothing.
        SaveTimerSetting("[Frequently]", "Run the process every=5", "Exclude Time=" & Exclude, "Exclude the hours after=" & Now.AddHours(-1).ToString("HH:mm"), "Exclude the hours before=" & Now.AddHours(1).ToString("HH:mm"))
        Drop("SHIP1.TXT", Shipment("1001", "ACME"))
        Using Main As FrmLanrevio = Start()
            Assert.Equal(300000, Main.TimerAutoProcess.Interval)
            Tick(Main.TimerAutoProcess)
        End Using
        Assert.Equal(Runs, Column("Shipment", "REFERENCE1").Contains("1001"))
    End Sub

    <Fact>
    Public Sub UntickingWritesFalseIntoTheFileAndStopsTheTimer()
        Prepare()
        ' Any saved run time will do; only the check box state matters here.
        SaveTimerSetting("[At]", "1:00=0")
        Using Main As FrmLanrevio = Start()
            Assert.True(Main.TimerAutoProcess.Enabled)
            Click(Main.TimerCheckBox)
            Assert.False(Main.TimerCheckBox.Checked)
            Assert.False(Main.TimerAutoProcess.Enabled)
        End Using
        ' Unticking rewrites the timer line in the file rather than deleting the file.
        Assert.Contains("TimerCheckBox=False", File.ReadAllLines(Beside("TimerSetting.txt")))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CleanUp()
    End Sub
End Class
