Public Class OrderTests
    Implements IDisposable

    ' Two shipments imported, 1001 with two package and two invoice rows (the second rows put in
    ' through the stand-in, as an import replaces a shipment's rows), then order.txt written by a
    ' second transfer.
    Private Shared Sub TransferTwoShipments()
        Drop("SHIP1.TXT", Shipment("1001", "ACME"), Shipment("1002", "Zenith"))
        Drop("PACK1.TXT", "1001,3.5,10,20,30", "1002,1,2,3,4")
        Drop("INV1.TXT", "1001,P-1,Widget,2,9.99,EA,US")
        Using Main As FrmLanrevio = Start()
            ' The first click imports the dropped files. The second click writes the order file
            ' again from the tables, which now hold the rows inserted below.
            Main.BtnTransferData.PerformClick()
            Run("Insert into Package(SHIPMENTID,WGT,REFERENCE1) Values('1001','4.5','1001')",
                "Insert into Invoice(SHIPMENTID,PART_NUM,UNIT_VALUE) Values('1001','P-2','5')")
            Main.BtnTransferData.PerformClick()
        End Using
    End Sub

    Private Shared Function Order(ByVal Name As String) As String()
        Return File.ReadAllLines(Path.Combine(Destination, Name))
    End Function

    <Fact>
    Public Sub WritesAnHLinePerShipmentThenIAndPLinesForTheFurtherRows()
        Prepare()
        ' Without the append setting the old content is replaced, so only the four new lines
        ' remain.
        File.WriteAllText(Path.Combine(Destination, "Order.txt"), "old line")
        TransferTwoShipments()
        Assert.Empty(Messages)
        Dim Lines() As String = Order("Order.txt")
        Assert.Equal(4, Lines.Length)
        Dim H() As String = Lines(0).Split(","c)
        ' Traced from the shipment line, the name is field 4, contact 5, phone 6, address 7,
        ' country 10, city 11, postal 12 and service 14. Field 16 is 2 for the two package rows
        ' (Zenith's, with one row, is 1). Fields 17 and 19 to 21 come from the first package: 3.5
        ' and 10, 20, 30.
        Assert.Equal({"H", "5", "", "", "ACME", "Bob", "555-1234", "1 Main St", "", "", "US", "Springfield", "12345", "", "01", "0", "2", "3.5", "0", "10", "20", "30"}, H.Take(22))
        Assert.Equal({"2", "P-1", "2", "EA", "Widget"}, H.Skip(62).Take(5))
        Assert.Equal("I,5,P-2,,,,,,,,5,", Lines(1))
        Assert.Equal("P,5,4.5,,,,,,,1001,,,,0,0,,0,0,,", Lines(2))
        Assert.StartsWith("H,5,,,Zenith,", Lines(3))
        Assert.Equal("1", Lines(3).Split(","c)(16))
    End Sub

    <Fact>
    Public Sub TabDelimiterAppendAndFileName()
        Prepare("[ORDER.TXT DELIMITED CHAR]=TAB", "[APPEND TO ORDER.TXT]=YES", "[RENAME ORDER.TXT]=Orders.txt")
        File.WriteAllText(Path.Combine(Destination, "Orders.txt"), "old line" & vbCrLf)
        TransferTwoShipments()
        Dim Lines() As String = Order("Orders.txt")
        Assert.Equal("old line", Lines(0))
        ' The first transfer appended the two shipments with one row each, the second all four lines.
        Assert.Equal({"H", "H", "H", "I", "P", "H"}, Lines.Skip(1).Select(Function(L) L.Split(vbTab(0))(0)))
        Assert.Equal("ACME", Lines(3).Split(vbTab(0))(4))
        Assert.False(File.Exists(Path.Combine(Destination, "Order.txt")))
    End Sub

    <Fact>
    Public Sub AGivenDateExportsThatDaysShipmentsOnly()
        Dim Day As String = Now.AddDays(-3).ToString("MM/dd/yyyy")
        Prepare("[CREATE ORDER.TXT FOR THE DATE]=" & Day)
        ' This row is inserted straight into the table with that date. The transferred shipments
        ' get today's date, so only this one is exported.
        Run("Insert into Shipment(SHIPMENTID,REFERENCE1,ST_NAME,REFERENCE9) Values('999','999','Earlier','" & Day & "')")
        TransferTwoShipments()
        Dim Lines() As String = Order("Order.txt")
        Assert.StartsWith("H,5,,,Earlier,", Lines.Single())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CleanUp()
    End Sub
End Class
