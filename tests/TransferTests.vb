''' <summary>
''' Checks BtnTransferData: shipment, package and invoice files in the source folder are read, and
''' their mapped fields are inserted into the three DBF tables. Each file is then moved into a
''' Backup folder under the destination, or left in place when it fails. Transfer opens the form and
''' clicks once, and Backup lists the backup files matching a pattern. Most cases turn the order
''' file off so only the import is examined.
''' </summary>
Public Class TransferTests
    Implements IDisposable

    ''' <summary>
    ''' REFERENCE9 holds the import date in this format.
    ''' </summary>
    Private Shared ReadOnly Today As String = Now.ToString("MM/dd/yyyy")

    Private Shared Function Transfer() As FrmLanrevio
        Dim Main As FrmLanrevio = Start()
        Main.BtnTransferData.PerformClick()
        Return Main
    End Function

    Private Shared Function Backup(ByVal Pattern As String) As String()
        Return Directory.GetFiles(Path.Combine(Destination, "Backup"), Pattern)
    End Function

    <Fact>
    Public Sub ImportsTheThreeTypesIntoTheTablesAndMovesTheFilesToBackup()
        Prepare("[CREATE ORDER.TXT]=NO")
        Drop("SHIP1.TXT", Shipment("1001", "ACME"), "1002,Zenith,2 Elm St,Shelbyville,54321,CA,555-9876,3,02,Ann")
        Drop("PACK1.TXT", "1001,3.5,10,20,30")
        Drop("INV1.TXT", "1001,P-1,Widget,2,9.99,EA,US")
        Using Main As FrmLanrevio = Transfer()
            Assert.Empty(Messages)
            ' REFERENCE1 and SHIPMENTID both take the ID from the line's first field.
            Assert.Equal({"1001", "1002"}, Column("Shipment", "REFERENCE1"))
            Assert.Equal({"1001", "1002"}, Column("Shipment", "SHIPMENTID"))
            Assert.Equal({"ACME", "Zenith"}, Column("Shipment", "ST_NAME"))
            Assert.Equal({"12.5", "3"}, Column("Shipment", "TOT_WGT"))
            Assert.Equal({"LANREVIO", "LANREVIO"}, Column("Shipment", "SH_NAME"))
            Assert.Equal({Today, Today}, Column("Shipment", "REFERENCE9"))
            Assert.Equal({"3.5"}, Column("Package", "WGT"))
            Assert.Equal({"1001"}, Column("Package", "REFERENCE1"))
            Assert.Equal({"Widget"}, Column("Invoice", "PART_DESC1"))
            Assert.Equal({"9.99"}, Column("Invoice", "UNIT_VALUE"))
            Assert.Empty(Directory.GetFiles(Source))
            ' Each backup name is the type letter, the file's own name, today's date and eight
            ' more characters, with the extension kept: SHIP1.TXT becomes
            ' SSHIP1_MMddyyyy_????????.TXT.
            Dim Stamp As String = "_" & Now.ToString("MMddyyyy") & "_????????.TXT"
            Assert.Single(Backup("SSHIP1" & Stamp))
            Assert.Single(Backup("PPACK1" & Stamp))
            Assert.Single(Backup("IINV1" & Stamp))
            Assert.Matches("^Last transfer was .* 1 record\(s\) was processed$", Main.LblRecordProcess.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ImportingAShipmentAgainReplacesItsRowsInTheThreeTables()
        Prepare("[CREATE ORDER.TXT]=NO")
        Drop("SHIP1.TXT", Shipment("1001", "ACME"), Shipment("1002", "Zenith"))
        Drop("PACK1.TXT", "1001,3,1,1,1")
        Drop("INV1.TXT", "1001,P-1,Widget,2,9.99,EA,US")
        Transfer().Dispose()
        ' Importing 1001 again removes its earlier rows from all three tables before inserting the
        ' new ones, which is why it now follows 1002.
        Drop("SHIP2.TXT", Shipment("1001", "ACME Two"))
        Drop("PACK2.TXT", "1001,4,1,1,1")
        Drop("INV2.TXT", "1001,P-2,Widget,2,9.99,EA,US")
        Transfer().Dispose()
        Assert.Empty(Messages)
        Assert.Equal({"1002", "1001"}, Column("Shipment", "REFERENCE1"))
        Assert.Equal({"Zenith", "ACME Two"}, Column("Shipment", "ST_NAME"))
        ' Only the new package and invoice rows of 1001 remain.
        Assert.Equal({"4"}, Column("Package", "WGT"))
        Assert.Equal({"P-2"}, Column("Invoice", "PART_NUM"))
    End Sub

    <Fact>
    Public Sub SkipsTheHeaderLineAndCountsTheDataLines()
        ' With the header setting the first line is skipped and not counted, so two of the three
        ' lines make the count.
        Prepare("[CREATE ORDER.TXT]=NO", "[SHIPMENT HEADER]=YES")
        Drop("SHIP1.TXT", "ID,NAME,ADDRESS", Shipment("1001", "ACME"), Shipment("1002", "Zenith"))
        Using Main As FrmLanrevio = Transfer()
            Assert.Equal({"1001", "1002"}, Column("Shipment", "REFERENCE1"))
            Assert.EndsWith(" 2 record(s) was processed", Main.LblRecordProcess.Text)
        End Using
    End Sub

    <Fact>
    Public Sub MappingFormsAndTheRemoveCharacter()
        ' Fields count from 0, with the ID at 0. So 1&9 joins name and contact with a space,
        ' 1&''SUITE'' joins the name with the literal SUITE, and (5,4) takes the four characters
        ' after the line's first five, here ACME. The remove character turns the phone's hyphen
        ' into a space.
        Prepare("[CREATE ORDER.TXT]=NO", "[SHIPMENT REMOVE CHARACTER]=-", "ST_NAME=1&9", "ST_ADDR2=1&''SUITE''", "ST_ADDR3=(5,4)")
        Drop("SHIP1.TXT", "1001,ACME,1 Main St,Springfield,12345,US,555-1234,12.5,01,Bob")
        Transfer().Dispose()
        Assert.Equal({"ACME Bob"}, Column("Shipment", "ST_NAME"))
        Assert.Equal({"ACME SUITE"}, Column("Shipment", "ST_ADDR2"))
        Assert.Equal({"ACME"}, Column("Shipment", "ST_ADDR3"))
        Assert.Equal({"555 1234"}, Column("Shipment", "ST_PHONE"))
    End Sub

    <Fact>
    Public Sub AQuoteAtTheCutLengthIsStoredAsItIs()
        Prepare("[CREATE ORDER.TXT]=NO")
        ' The name has thirty-five characters, the last a quote. It is stored unchanged, as is a
        ' quote inside a shorter name, with no error.
        Dim Name As String = New String("A"c, 34) & "'"
        Drop("SHIP1.TXT", Shipment("1001", Name), Shipment("1002", "O'Brien"))
        Transfer().Dispose()
        Assert.Empty(Messages)
        Assert.Equal({Name, "O'Brien"}, Column("Shipment", "ST_NAME"))
    End Sub

    ' A shipment weight too large for TOT_WGT, or a package line without the mapped fields.
    <Theory>
    <InlineData("SHIP1.TXT", "1001,ACME,1 Main St,Springfield,12345,US,555-1234,123456789012345,01,Bob")>
    <InlineData("PACK1.TXT", "1001")>
    Public Sub ALineThatCantBeInsertedShowsError4AndItsFileStaysInTheSourceFolder(ByVal Name As String, ByVal Line As String)
        Prepare("[CREATE ORDER.TXT]=NO")
        Drop("SHIP1.TXT", Shipment("1001", "ACME"))
        ' When Name is SHIP1.TXT, this replaces the good shipment line.
        Drop(Name, Line)
        Transfer().Dispose()
        Assert.StartsWith("Error # 4, ", Messages.Single())
        ' Only the failing file stays; in the PACK1.TXT case, SHIP1.TXT was imported and moved.
        Assert.Equal({Name}, Directory.GetFiles(Source).Select(Function(F) Path.GetFileName(F)))
    End Sub

    <Theory>
    <InlineData("NO", True)>
    <InlineData("YES", False)>
    Public Sub CopiesOrMovesFilesInFromTheOriginalFolder(ByVal DeleteOriginal As String, ByVal OriginalStays As Boolean)
        ' The folder sits under Root, so CleanUp removes it.
        Dim Original As String = Path.Combine(Root, "original")
        Prepare("[CREATE ORDER.TXT]=NO", "[SHIPMENT COPY ORIGINAL FILE]=" & Original, "[SHIPMENT DELETE ORIGINAL FILE AFTER COPY]=" & DeleteOriginal)
        Directory.CreateDirectory(Original)
        File.WriteAllText(Path.Combine(Original, "SHIP1.TXT"), Shipment("1001", "ACME"))
        Transfer().Dispose()
        Assert.Equal({"1001"}, Column("Shipment", "REFERENCE1"))
        Assert.Equal(OriginalStays, File.Exists(Path.Combine(Original, "SHIP1.TXT")))
        ' The copied file is imported and moved to Backup like a dropped one.
        Assert.Empty(Directory.GetFiles(Source))
    End Sub

    <Fact>
    Public Sub WithFilesInBackupNoAFileAlreadyInBackupIsDeletedUnread()
        Prepare("[CREATE ORDER.TXT]=NO", "[SHIPMENT FILES IN BACKUP]=NO")
        Drop("SHIP1.TXT", Shipment("1001", "ACME"))
        Drop("SHIP2.TXT", Shipment("1002", "Zenith"))
        Directory.CreateDirectory(Path.Combine(Destination, "Backup"))
        ' This is the backup name SHIP1.TXT would get today. With the setting NO, SHIP1.TXT is
        ' deleted without import, so only 1002 arrives.
        File.WriteAllText(Path.Combine(Destination, "Backup", "SSHIP1_" & Now.ToString("MMddyyyy") & "_10301599.TXT"), "")
        Transfer().Dispose()
        Assert.Equal({"1002"}, Column("Shipment", "REFERENCE1"))
        Assert.Empty(Directory.GetFiles(Source))
    End Sub

    <Fact>
    Public Sub PackagesMappedWithoutPackageDbfShowTheErrorAndImportNothing()
        Prepare("[CREATE ORDER.TXT]=NO")
        ' With Package.DBF gone, the transfer stops before importing anything and SHIP1.TXT stays
        ' in the source folder.
        File.Delete(Path.Combine(Destination, "Package.DBF"))
        Drop("SHIP1.TXT", Shipment("1001", "ACME"))
        Transfer().Dispose()
        Assert.StartsWith("There was an error, make sure all exist", Messages.Single())
        Assert.Empty(Column("Shipment", "REFERENCE1"))
        Assert.True(File.Exists(Path.Combine(Source, "SHIP1.TXT")))
    End Sub

    <Fact>
    Public Sub ImportsTheRowsOfTheFirstSheetOfAnXlsWorkbook()
        ' The xls pattern makes the import read the workbook's first sheet through the Excel
        ' interop types, one row per shipment.
        Prepare("[CREATE ORDER.TXT]=NO", "[SHIPMENT FILE NAME AND EXTENTION]=*.xls")
        File.Copy(Repo("tests", "data", "Shipments.xls"), Path.Combine(Source, "Shipments.xls"))
        Transfer().Dispose()
        Assert.Empty(Messages)
        Assert.Equal({"1001", "1002", "1003"}, Column("Shipment", "REFERENCE1"))
        Assert.Equal({"ACME", "Zenith", "Orbit"}, Column("Shipment", "ST_NAME"))
        Assert.Equal({"12.5", "3", "7.25"}, Column("Shipment", "TOT_WGT"))
        ' The backup keeps the .xls extension.
        Assert.Single(Backup("SShipments_" & Now.ToString("MMddyyyy") & "_????????.xls"))
    End Sub

    <Fact>
    Public Sub AnXlsHeaderRowIsSkippedAndABrokenWorkbookStaysInTheSourceFolder()
        Prepare("[CREATE ORDER.TXT]=NO", "[SHIPMENT FILE NAME AND EXTENTION]=*.xls", "[SHIPMENT HEADER]=YES")
        File.Copy(Repo("tests", "data", "Shipments.xls"), Path.Combine(Source, "Shipments.xls"))
        File.WriteAllText(Path.Combine(Source, "Broken.xls"), "not a workbook")
        ' The broken workbook gives one Error # 3, while the good one is still imported and moved.
        Transfer().Dispose()
        Assert.StartsWith("Error # 3, ", Messages.Single())
        ' The header setting drops the workbook's first row, so 1001 is missing.
        Assert.Equal({"1002", "1003"}, Column("Shipment", "REFERENCE1"))
        Assert.Equal({Path.Combine(Source, "Broken.xls")}, Directory.GetFiles(Source))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CleanUp()
    End Sub
End Class
