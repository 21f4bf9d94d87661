Imports System
Imports System.Threading
Imports VB = Microsoft.VisualBasic

Imports System.Security.Cryptography
Imports ADODB
Imports System.Data.SqlClient

Partial Public Class FrmLanrevio
    Inherits System.Windows.Forms.Form

#Region "        DECLARATIONS"

#End Region

#Region "   Functions "

    ''' <summary>
    ''' Replaces any stored Shipment row for one input line, then inserts one new row built from
    ''' that line. The line is split on TheDelim, and each Shipment column takes its piece through
    ''' RetriveTheValue, using the mapping that LoadSettingFromSchema read into ShipmentDBF. The
    ''' removal runs before the insert, so importing the same reference twice leaves one row for it
    ''' instead of two.
    ''' </summary>
    Private Sub LoadDataToShipmentDBF(ByVal TheRowTextLine As String, ByVal TheDelim As String, ByVal RemoveChar As String)
        ' Exit flag for the insert loop. It is set True at the start of each attempt and cleared
        ' only by the first failure, which is what makes the loop run its body a second time.
        Dim RetryOnce As Boolean = False
        ' Records that the one allowed retry has started. The second failure then goes to the
        ' caller instead of looping without end.
        Dim Retried As Boolean = False
        Dim MyFoxProQuery As String
        ' Pieces of TheRowTextLine between delimiters. A line with n delimiters gives n + 1
        ' pieces. Split does not honor quotes, so a delimiter inside a quoted value still splits
        ' it.
        Dim arry As String()
        ' The reference used to find and remove earlier rows. It comes from the same mapping entry
        ' (79) that fills REFERENCE1 and SHIPMENTID in the insert, so the value searched for here
        ' is the value that gets stored.
        Dim TheSHIPMENTID As String
        'The Columns should be same as the the DBF Table Coulmns Widht

        arry = Split(TheRowTextLine, TheDelim, , vbBinaryCompare)
        ' The 20 matches the number passed for mapping 79 at both places in the insert. Keep the
        ' three calls alike, or the removal key could differ from the stored reference.
        TheSHIPMENTID = RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(79), 20, RemoveChar)
        ' Errors from the update or the delete are shown and then dropped. The insert below still
        ' runs, so after such an error an older row with the same REFERENCE1 can remain beside the
        ' new one.
        Try
            ' The first step marks matching rows by prefixing "D" to both SHIPMENTID and
            ' REFERENCE1. With reference "1234", every row whose REFERENCE1 is "1234" ends up with
            ' REFERENCE1 "D1234". The bang syntax and & concatenation are Access-style SQL.
            MyFoxProQuery = "UPDATE Shipment SET Shipment.SHIPMENTID = 'D' & [Shipment]![SHIPMENTID], Shipment.REFERENCE1 = 'D' & [Shipment]![REFERENCE1] Where REFERENCE1 =?;"
            ' DoEvents lets the form handle pending messages between database steps. Event
            ' handlers can therefore run while this method is partway through one line.
            Application.DoEvents()
            ' TheSHIPMENTID is the only value passed, and it fills the single "?" in the WHERE
            ' clause.
            ExecuteDBFCommand(MyFoxProQuery, TheSHIPMENTID)
            Application.DoEvents()
            ' The second step deletes the rows that were just marked. It also removes any row
            ' whose REFERENCE1 was already "D" plus the same reference before this call.
            MyFoxProQuery = "Delete from Shipment Where REFERENCE1 =?;"
            Application.DoEvents()
            ' The "D" prefix is added here so the key matches the value written by the update.
            ' With "1234", this deletes rows where REFERENCE1 = "D1234".
            ExecuteDBFCommand(MyFoxProQuery, "D" & TheSHIPMENTID)

        Catch ex As Exception
            ' The message shows the error number 5 and the provider's text. The method carries on
            ' to the insert.
            MessageBox.Show("Error # 5, " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            MyFoxProQuery = ""
        End Try

        ' Runs at most twice. RetryOnce is True after a successful attempt, and the first failure
        ' clears it to start one more attempt.
        Do Until RetryOnce = True
            Try
                ' Set before the insert, so a successful attempt leaves the loop. Only the Catch
                ' below can reset it.
                RetryOnce = True
                ' Builds one "?" per column. For example, Space(3) gives three spaces, Replace
                ' gives ",?,?,?", and Mid from position 2 gives "?,?,?". Here Space(147) yields
                ' 147 placeholders for the 147 listed columns. The column list, this count and the
                ' argument list below must change together.
                MyFoxProQuery = "Insert into Shipment(SHIPPER_ID,SH_ACCTNO,SH_NAME,SH_ADDR1,SH_ADDR2,SH_ADDR3,SH_POSTAL,SH_CITY,SH_PROV, " & _
               "SH_COUNTRY,SH_CONTACT,SH_PHONE,SH_FAX,SH_TAXID,ST_ACCTNO,ST_NAME,ST_ADDR1,ST_ADDR2,ST_ADDR3,ST_POSTAL,ST_CITY,ST_PROV," & _
               "ST_COUNTRY,CTRY_NAME,ST_CONTACT,ST_PHONE,ST_FAX,ST_CUSTID,ST_TAXID,SO_ACCTNO,SO_NAME,SO_ADDR1,SO_ADDR2,SO_ADDR3,SO_POSTAL, " & _
               "SO_CITY,SO_PROV,SO_COUNTRY,SO_CONTACT,SO_PHONE,SO_FAX,SO_CUSTID,SO_TAXID,BT_ACCTNO,BT_NAME,BT_ADDR1,BT_ADDR2,BT_ADDR3," & _
               "BT_POSTAL,BT_CITY,BT_PROV,BT_COUNTRY,BT_CONTACT,BT_PHONE,BT_FAX,BT_CUSTID,BT_TAXID,DT_ACCTNO,DT_NAME,DT_ADDR1,DT_ADDR2," & _
               "DT_ADDR3,DT_POSTAL,DT_CITY,DT_PROV,DT_COUNTRY,DT_CONTACT,DT_PHONE,DT_FAX,DT_CUSTID,DT_TAXID,BILL_FRT,BILL_DT,BILL_OPT,SRV_LVL," & _
               "PKG_TYPE,TOT_WGT,TOT_DIM,COMM_ENTS,REFERENCE1,REFERENCE2,REFERENCE3,REFERENCE4,REFERENCE5,REFERENCE6,DOCUMENTS,CST_BROKER," & _
               "CUSTOMS_D,INVOICE_NO,INV_COMM,TERMS_SALE,CURR_TYPE,X_COD_AMT,X_COD_TRNO,SAT_DELV,ADULT_SIG,ADD_DOC,DECL_VALUE,VRBL_CONF,CSE,CC," & _
               "US_DIRECT,DECL_STMT,IDG,CARRIER,FSI_ACCTNO,TRUCK_NO,RES_IND,CWT,RS,EMAILASN3,EMAILASN2,EMAILTEXT2,EMAILASN,EMAILTEXT,QVNENABLE,QVNFAIL," & _
                "QVNSHIP1,QVNEXC1,QVNDEL1,QVNSUB1,QVNEMAIL1,QVNSHIP2,QVNEXC2,QVNDEL2,QVNSUB2,QVNEMAIL2,QVNSHIP3,QVNEXC3,QVNDEL3,QVNSUB3,QVNEMAIL3," & _
                "QVNSHIP4,QVNEXC4,QVNDEL4,QVNSUB4,QVNEMAIL4,QVNSHIP5,QVNEXC5,QVNDEL5,QVNSUB5,QVNEMAIL5,GCC,PORT_CODE,WS_ID,SHIPMENTID,REFERENCE9)" & _
                "Values(" & Mid(Replace(Space(147), " ", ",?"), 2) & ");"

                ' Same message pump as above. It runs again before each attempt, including the
                ' retry.
                Application.DoEvents()
                ' The values after the query line up in order with the placeholders.
                ' ShipmentDBF(0) to ShipmentDBF(144) fill the first 145 columns through WS_ID.
                ' Mapping 79 then fills SHIPMENTID, and today's date as MM/dd/yyyy fills
                ' REFERENCE9. Every value wrapped in Val is passed 0 as its number. Val keeps only
                ' a leading number, so "12.5kg" gives 12.5, and "" or "abc" gives 0.
                ExecuteDBFCommand(MyFoxProQuery, _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(0), 10, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(1), 10, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(2), 35, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(3), 35, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(4), 35, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(5), 35, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(6), 15, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(7), 30, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(8), 30, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(9), 3, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(10), 35, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(11), 25, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(12), 25, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(13), 35, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(14), 10, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(15), 35, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(16), 35, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(17), 35, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(18), 35, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(19), 15, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(20), 30, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(21), 30, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(22), 3, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(23), 25, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(24), 35, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(25), 25, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(26), 25, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(27), 14, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(28), 35, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(29), 10, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(30), 35, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(31), 35, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(32), 35, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(33), 35, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(34), 15, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(35), 30, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(36), 30, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(37), 3, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(38), 35, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(39), 25, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(40), 25, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(41), 14, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(42), 35, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(43), 10, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(44), 35, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(45), 35, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(46), 35, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(47), 35, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(48), 15, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(49), 30, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(50), 30, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(51), 3, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(52), 35, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(53), 25, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(54), 25, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(55), 14, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(56), 35, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(57), 10, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(58), 35, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(59), 35, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(60), 35, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(61), 35, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(62), 14, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(63), 30, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(64), 30, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(65), 3, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(66), 35, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(67), 25, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(68), 25, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(69), 14, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(70), 35, RemoveChar), _
                Val(RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(71), 0, RemoveChar)), _
                Val(RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(72), 0, RemoveChar)), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(73), 3, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(74), 2, RemoveChar), _
                Val(RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(75), 0, RemoveChar)), _
                Val(RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(76), 0, RemoveChar)), _
                Val(RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(77), 0, RemoveChar)), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(78), 50, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(79), 20, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(80), 20, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(81), 20, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(82), 20, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(83), 20, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(84), 20, RemoveChar), _
                Val(RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(85), 0, RemoveChar)), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(86), 35, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(87), 60, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(88), 35, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(89), 60, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(90), 3, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(91), 3, RemoveChar), _
                Val(RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(92), 0, RemoveChar)), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(93), 20, RemoveChar), _
                Val(RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(94), 0, RemoveChar)), _
                Val(RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(95), 0, RemoveChar)), _
                Val(RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(96), 0, RemoveChar)), _
                Val(RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(97), 0, RemoveChar)), _
                Val(RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(98), 0, RemoveChar)), _
                Val(RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(99), 0, RemoveChar)), _
                Val(RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(100), 0, RemoveChar)), _
                Val(RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(101), 0, RemoveChar)), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(102), 250, RemoveChar), _
                Val(RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(103), 0, RemoveChar)), _
                Val(RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(104), 0, RemoveChar)), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(105), 6, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(106), 20, RemoveChar), _
                Val(RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(107), 0, RemoveChar)), _
                Val(RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(108), 0, RemoveChar)), _
                Val(RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(109), 0, RemoveChar)), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(110), 250, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(111), 100, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(112), 120, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(113), 100, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(114), 120, RemoveChar), _
                Val(RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(115), 0, RemoveChar)), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(116), 50, RemoveChar), _
                Val(RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(117), 0, RemoveChar)), _
                Val(RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(118), 0, RemoveChar)), _
                Val(RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(119), 0, RemoveChar)), _
                Val(RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(120), 0, RemoveChar)), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(121), 50, RemoveChar), _
                Val(RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(122), 0, RemoveChar)), _
                Val(RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(123), 0, RemoveChar)), _
                Val(RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(124), 0, RemoveChar)), _
                Val(RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(125), 0, RemoveChar)), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(126), 50, RemoveChar), _
                Val(RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(127), 0, RemoveChar)), _
                Val(RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(128), 0, RemoveChar)), _
                Val(RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(129), 0, RemoveChar)), _
                Val(RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(130), 0, RemoveChar)), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(131), 50, RemoveChar), _
                Val(RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(132), 0, RemoveChar)), _
                Val(RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(133), 0, RemoveChar)), _
                Val(RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(134), 0, RemoveChar)), _
                Val(RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(135), 0, RemoveChar)), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(136), 50, RemoveChar), _
                Val(RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(137), 0, RemoveChar)), _
                Val(RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(138), 0, RemoveChar)), _
                Val(RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(139), 0, RemoveChar)), _
                Val(RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(140), 0, RemoveChar)), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(141), 50, RemoveChar), _
                Val(RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(142), 0, RemoveChar)), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(143), 4, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(144), 20, RemoveChar), _
                RetriveTheValue(arry, TheRowTextLine, ShipmentDBF(79), 20, RemoveChar), _
                Format(Now, "MM/dd/yyyy"))
            Catch ex As Exception
                ' A failed insert is tried once more after 3 seconds; a second failure goes to the
                ' caller, which shows it and keeps the file out of the backup folder.
                If Retried Then Throw
                ' From here on, the next failure reaches the Throw above instead of this branch.
                Retried = True
                ' Clearing the flag makes the Do Until condition false, so the insert is tried
                ' again. Without this line the first failure would end the loop with no row and no
                ' error raised.
                RetryOnce = False
                ' The 3-second wait blocks the form's thread. No messages are handled during it,
                ' because DoEvents is not called until the next attempt starts.
                System.Threading.Thread.Sleep(3000)
            Finally
                ' Runs after each attempt, whether it succeeded or failed. The retry then rebuilds
                ' the full insert text before running it again.
                MyFoxProQuery = ""
            End Try
        Loop




    End Sub

#End Region

End Class
