''' <summary>
''' Checks that with a purge age set, opening the main form deletes each shipment whose REFERENCE9
''' date lies beyond that many days. Its package and invoice rows go with it, as do the backup files
''' whose names carry such a date. Rows builds the three inserts for one shipment dated Day.
''' </summary>
Public Class PurgeTests
    Implements IDisposable

    Private Shared Function Rows(ByVal Id As String, ByVal Day As Date) As String()
        Return {"Insert into Shipment(SHIPMENTID,REFERENCE1,REFERENCE9) Values('" & Id & "','" & Id & "','" & Day.ToString("MM/dd/yyyy") & "')",
                "Insert into Package(SHIPMENTID,WGT) Values('" & Id & "','2')",
                "Insert into Invoice(SHIPMENTID,PART_NUM) Values('" & Id & "','A')"}
    End Function

    <Fact>
    Public Sub StartDeletesOldShipmentsWithTheirRowsAndBackupFiles()
        Prepare("[DELETE OLD SHIPMENTS]=30")
        ' This one is 31 days old, past the 30-day limit, so it goes; 1002 at 29 days stays.
        Run(Rows("1001", Now.AddDays(-31)))
        Run(Rows("1002", Now.AddDays(-29)))
        ' Older, but later in its year than the cutoff is in its own.
        Dim LastYear As New Date(Now.AddDays(-30).Year - 1, 12, 31)
        ' This shipment is deleted too, which shows the dates are compared as dates, not as their
        ' MM/dd/yyyy text.
        Run(Rows("1003", LastYear))
        Dim Backup As String = Path.Combine(Destination, "Backup")
        Directory.CreateDirectory(Backup)
        ' Backup names carry the date after the first underscore; only the two older files are
        ' expected to be deleted.
        Dim OldFile As String = Path.Combine(Backup, "SSHIP1_" & Now.AddDays(-31).ToString("MMddyyyy") & "_10301599.TXT")
        Dim NewFile As String = Path.Combine(Backup, "SSHIP2_" & Now.AddDays(-29).ToString("MMddyyyy") & "_10301599.TXT")
        Dim LastYearFile As String = Path.Combine(Backup, "SSHIP3_" & LastYear.ToString("MMddyyyy") & "_10301599.TXT")
        File.WriteAllText(OldFile, "")
        File.WriteAllText(LastYearFile, "")
        File.WriteAllText(NewFile, "")

        Using Main As FrmLanrevio = Start()
            Assert.True(Main.Visible)
        End Using

        Assert.Empty(Messages)
        For Each Table As String In {"Shipment", "Package", "Invoice"}
            Assert.Equal({"1002"}, Column(Table, "SHIPMENTID"))
            ' Packed: the deleted rows are gone from the file, not only marked.
            Assert.Equal(1, BitConverter.ToInt32(File.ReadAllBytes(Path.Combine(Destination, Table & ".DBF")), 4))
        Next
        Assert.False(File.Exists(OldFile))
        Assert.False(File.Exists(LastYearFile))
        Assert.True(File.Exists(NewFile))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CleanUp()
    End Sub
End Class
