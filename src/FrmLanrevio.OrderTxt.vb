' Reads every shipment whose REFERENCE9 equals OrderTxtDate from the DBF database through ADO, and
' writes one delimited text record group per shipment into the output folder. For each shipment it
' opens the matching Invoice and Package rows, but only when Invoice.DBF or Package.DBF exists
' there. The first invoice row and the first package row are merged into the shipment's "H" line.
' Each later row becomes its own "I" or "P" line. The child recordsets opened before the H line
' are walked again after it without a requery, so that order must stay. The Finally block closes
' ConnDBF and sets it to Nothing, so the connection lasts only for one call.
Option Strict Off
Option Explicit On

Imports System.IO

Partial Public Class FrmLanrevio
    Inherits System.Windows.Forms.Form

    Private Sub CreateOrderTxtFile()
        ' The commands below all run on ConnDBF. The Finally block closes it and sets it to
        ' Nothing, so this method depends on OpenDBFConnection to make it usable again at the
        ' start of every run.
        OpenDBFConnection()
        Dim count1 As Integer = 0
        Dim objWriter As StreamWriter
        Dim Index As Integer
        Dim VfpRecordsetInvoices, VfpRecordsetPieces As ADODB.Recordset
        ' These hold the first invoice row's values for the H line. They are reset to empty text
        ' for each shipment, so a shipment with no invoice rows writes blanks rather than the
        ' previous shipment's values.
        Dim Com_Remark, Part_Num, Num_Units, Unit_Meas, Part_Desc1, Part_Desc2, Part_Desc3, Harm_Code As String
        Dim Ctry_Org, Unit_Value, Total_Val As String

        ' These hold the first package row's values for the H line. Cash_Only, Add_Hand and
        ' DG_Exempt get a "False" default each time the loop resets them, so ConvertBToInt always
        ' receives text even when no package row exists.
        Dim Wgt, Dim_Wgt, Length, Width, Height, Cash_Only, Add_Hand, Del_Conf, DG_Exempt, OrderShipmentID, Ref2, Ref3, Ref4 As String
        Dim Dry_Ice As String
        Dim DryIce_Wgt As String
        Dim DryIce_Unt As String
        Dim CN22invoicecount, CN22PackCount, RecordCount As Integer

        'Create and initialize a recordset object.
        Dim VfpRecordsetShipments As ADODB.Recordset = New ADODB.Recordset
        VfpRecordsetPieces = New ADODB.Recordset
        VfpRecordsetInvoices = New ADODB.Recordset
        CN22PackCount = 0
        CN22invoicecount = 0
        RecordCount = 0
        Index = 0
        Dim strSQL As String
        Dim CurSQL As String
        Dim vSQL As String
        Dim ShipmentIDText As String
        ' Concatenating "" turns OrderTxtDate into a String for the parameter value and for Len
        ' below.
        Dim OrderDateText As String = OrderTxtDate & ""
        strSQL = "Select * from Shipment where Shipment.REFERENCE9=?;"
        Dim ShipmentCmd As ADODB.Command = New ADODB.Command
        ShipmentCmd.ActiveConnection = ConnDBF
        ShipmentCmd.CommandText = strSQL
        ' Passing the date as a "?" parameter keeps it out of the SQL text. The size is the text
        ' length, with a floor of 1: a six-character value such as "ABC123" gives size 6, and an
        ' empty value gives 1 rather than 0.
        ShipmentCmd.Parameters.Append(ShipmentCmd.CreateParameter("REFERENCE9", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(Len(OrderDateText), 1), OrderDateText))
        ' This runs before the Try, so an error from this query goes back to the caller instead of
        ' showing the Error # 19 message.
        VfpRecordsetShipments = ShipmentCmd.Execute()

        Try
            ' Appends only when the file already exists and the flag is exactly "YES", which is
            ' case-sensitive. In every other case the file is created or overwritten. The writer is
            ' opened inside the Try, so a failure here shows the Error # 19
            ' message.
            If File.Exists(txt_Output_Path.Text & "\" & RenameOrderTxt) And Append_To_OrderTxt = "YES" Then
                objWriter = New StreamWriter(txt_Output_Path.Text & "\" & RenameOrderTxt, True)
            Else
                objWriter = New StreamWriter(txt_Output_Path.Text & "\" & RenameOrderTxt, False)
            End If

            While VfpRecordsetShipments.EOF = False
                RecordCount = RecordCount + 1


                ' The shipment loop runs on the form's thread, so Panel1.Refresh forces the
                ' counter label to repaint while the loop is still running.
                CountLbl.Text = RecordCount
                Panel1.Refresh()

                Com_Remark = ""
                Part_Num = ""
                Num_Units = ""
                Unit_Meas = ""
                Part_Desc1 = ""
                Part_Desc2 = ""
                Part_Desc3 = ""
                Harm_Code = ""
                Ctry_Org = ""
                Unit_Value = ""
                Total_Val = ""

                ' If the invoice file is missing or has no rows for this shipment, this stays 0,
                ' and 0 is the invoice count written in the H line.
                CN22invoicecount = 0

                ' The invoice query runs only when Invoice.DBF is in the output folder. The loop
                ' further down repeats this same check before it reads VfpRecordsetInvoices.
                If File.Exists(txt_Output_Path.Text & "\Invoice.DBF") Then
                    ' The shipment ID is passed as a string parameter, using the same
                    ' length-with-floor-of-1 sizing as the date parameter.
                    ShipmentIDText = VfpRecordsetShipments.Fields.Item("SHIPMENTID").Value & ""
                    CurSQL = "Select * from Invoice where Invoice.ShipmentID = ?;"
                    Dim InvoiceCmd As ADODB.Command = New ADODB.Command
                    InvoiceCmd.ActiveConnection = ConnDBF
                    InvoiceCmd.CommandText = CurSQL
                    InvoiceCmd.Parameters.Append(InvoiceCmd.CreateParameter("ShipmentID", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(Len(ShipmentIDText), 1), ShipmentIDText))
                    ' The recordset is left open on its first row. The H line copies that row's
                    ' values, and the invoice loop after the H line continues from this same
                    ' position. Moving or closing it here would change what both steps see.
                    VfpRecordsetInvoices = InvoiceCmd.Execute()

                    If Not VfpRecordsetInvoices.EOF Then

                        ' Convert.ToString turns a DBNull field into empty text, so a null invoice
                        ' column writes a blank field.
                        Com_Remark = Convert.ToString(VfpRecordsetInvoices.Fields.Item("COM_REMARK").Value)
                        Part_Num = Convert.ToString(VfpRecordsetInvoices.Fields.Item("PART_NUM").Value)
                        Num_Units = Convert.ToString(VfpRecordsetInvoices.Fields.Item("NUM_UNITS").Value)
                        Unit_Meas = Convert.ToString(VfpRecordsetInvoices.Fields.Item("UNIT_MEAS").Value)
                        Part_Desc1 = Convert.ToString(VfpRecordsetInvoices.Fields.Item("PART_DESC1").Value)
                        Part_Desc2 = Convert.ToString(VfpRecordsetInvoices.Fields.Item("PART_DESC2").Value)
                        Part_Desc3 = Convert.ToString(VfpRecordsetInvoices.Fields.Item("PART_DESC3").Value)
                        Harm_Code = Convert.ToString(VfpRecordsetInvoices.Fields.Item("HARM_CODE").Value)
                        Ctry_Org = Convert.ToString(VfpRecordsetInvoices.Fields.Item("CTRY_ORG").Value)
                        Unit_Value = Convert.ToString(VfpRecordsetInvoices.Fields.Item("UNIT_VALUE").Value)
                        Total_Val = Convert.ToString(VfpRecordsetInvoices.Fields.Item("TOTAL_VAL").Value)
                        ' This total goes into the H line. It comes from a separate
                        ' GetTheRecordCount call on the raw SHIPMENTID value, not from counting
                        ' the rows in VfpRecordsetInvoices.
                        CN22invoicecount = GetTheRecordCount("Invoice", VfpRecordsetShipments.Fields.Item("SHIPMENTID").Value)


                    End If
                End If


                Wgt = ""
                Dim_Wgt = ""
                Length = ""
                Width = ""
                Height = ""
                OrderShipmentID = ""
                Ref2 = ""
                Ref3 = ""
                Ref4 = ""
                ' A null CASH_ONLY, ADD_HAND or DEL_CONF becomes empty text through
                ' Convert.ToString further down. Only DG_EXEMPT and Dry_Ice keep their "False"
                ' default when null, because they are read behind an IsDBNull check.
                Cash_Only = "False"
                Add_Hand = "False"
                Del_Conf = ""
                DG_Exempt = "False"
                Dry_Ice = "False"
                DryIce_Wgt = ""
                DryIce_Unt = ""


                CN22PackCount = 0

                ' This repeats the invoice pattern for packages: query by shipment ID, copy the
                ' first row into locals for the H line, and leave the recordset open for the P
                ' loop below.
                If File.Exists(txt_Output_Path.Text & "\Package.DBF") Then
                    ShipmentIDText = VfpRecordsetShipments.Fields.Item("SHIPMENTID").Value & ""
                    vSQL = "Select * from Package where Package.ShipmentID = ?;"
                    Dim PackageCmd As ADODB.Command = New ADODB.Command
                    PackageCmd.ActiveConnection = ConnDBF
                    PackageCmd.CommandText = vSQL
                    PackageCmd.Parameters.Append(PackageCmd.CreateParameter("ShipmentID", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(Len(ShipmentIDText), 1), ShipmentIDText))
                    VfpRecordsetPieces = PackageCmd.Execute()
                    If Not VfpRecordsetPieces.EOF Then

                        Wgt = Convert.ToString(VfpRecordsetPieces.Fields.Item("WGT").Value)
                        Dim_Wgt = Convert.ToString(VfpRecordsetPieces.Fields.Item("DIM_WGT").Value)
                        Length = Convert.ToString(VfpRecordsetPieces.Fields.Item("LENGTH").Value)
                        Width = Convert.ToString(VfpRecordsetPieces.Fields.Item("WIDTH").Value)
                        Height = Convert.ToString(VfpRecordsetPieces.Fields.Item("HEIGHT").Value)
                        ' The first package's REFERENCE1 is stored as OrderShipmentID. In the H
                        ' line it is written after the shipment's own REFERENCE1 and REFERENCE2.
                        OrderShipmentID = Convert.ToString(VfpRecordsetPieces.Fields.Item("REFERENCE1").Value)
                        Ref2 = Convert.ToString(VfpRecordsetPieces.Fields.Item("REFERENCE2").Value)
                        Ref3 = Convert.ToString(VfpRecordsetPieces.Fields.Item("REFERENCE3").Value)
                        Ref4 = Convert.ToString(VfpRecordsetPieces.Fields.Item("REFERENCE4").Value)
                        Cash_Only = Convert.ToString(VfpRecordsetPieces.Fields.Item("CASH_ONLY").Value)
                        Add_Hand = Convert.ToString(VfpRecordsetPieces.Fields.Item("ADD_HAND").Value)
                        Del_Conf = Convert.ToString(VfpRecordsetPieces.Fields.Item("DEL_CONF").Value)
                        ' A null flag keeps its "False" default.
                        If Not IsDBNull(VfpRecordsetPieces.Fields.Item("DG_EXEMPT").Value) Then
                            DG_Exempt = CStr(VfpRecordsetPieces.Fields.Item("DG_EXEMPT").Value)
                        End If
                        If Not IsDBNull(VfpRecordsetPieces.Fields.Item("Dry_Ice").Value) Then
                            Dry_Ice = CStr(VfpRecordsetPieces.Fields.Item("Dry_Ice").Value)
                        End If
                        DryIce_Wgt = Convert.ToString(VfpRecordsetPieces.Fields.Item("DryIce_Wgt").Value)
                        DryIce_Unt = Convert.ToString(VfpRecordsetPieces.Fields.Item("DryIce_Unt").Value)

                        ' This package total is written into the H line. The counter is reset to 0
                        ' before the P loop reuses it.
                        CN22PackCount = GetTheRecordCount("Package", VfpRecordsetShipments.Fields.Item("SHIPMENTID").Value)
                    End If

                End If

                ' Field position defines the format. Several shipment columns appear twice:
                ' CUSTOMS_D, DOCUMENTS, EMAILASN, EMAILTEXT, SO_TAXID, AES and DT_ACCTNO. Removing
                ' an apparent repeat would therefore shift every later field. Yes/no shipment
                ' columns pass through ConvertBToInt, and package flags use the defaulted locals.
                ' Any column name missing from Shipment throws here, and the error ends in the
                ' Error # 19 message.
                objWriter.WriteLine("H" & OrderTxtDelimitedChar & Version_Control & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("REFERENCE0").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("ST_CUSTID").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("ST_NAME").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("ST_CONTACT").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("ST_PHONE").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("ST_ADDR1").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("ST_ADDR2").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("ST_ADDR3").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("ST_COUNTRY").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("ST_CITY").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("ST_POSTAL").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("ST_PROV").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("SRV_LVL").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("PKG_TYPE").Value & OrderTxtDelimitedChar & CN22PackCount & OrderTxtDelimitedChar & Wgt & OrderTxtDelimitedChar & Dim_Wgt & OrderTxtDelimitedChar & Length & OrderTxtDelimitedChar & Width & OrderTxtDelimitedChar & Height & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("BILL_OPT").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("BT_CUSTID").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("BT_NAME").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("BT_ACCTNO").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("BT_CONTACT").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("BT_PHONE").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("BT_ADDR1").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("BT_ADDR2").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("BT_ADDR3").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("BT_COUNTRY").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("BT_POSTAL").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("BT_CITY").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("BT_PROV").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("DT_ACCTNO").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("CUSTOMS_D").Value & OrderTxtDelimitedChar & ConvertBToInt(VfpRecordsetShipments.Fields.Item("SAT_DELV").Value) & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("X_COD_TRNO").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("X_COD_AMT").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("COMM_ENTS").Value & OrderTxtDelimitedChar & ConvertBToInt(VfpRecordsetShipments.Fields.Item("ADULT_SIG").Value) & OrderTxtDelimitedChar & ConvertBToInt(VfpRecordsetShipments.Fields.Item("DOCUMENTS").Value) & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("INVOICE_NO").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("SO_TAXID").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("CST_BROKER").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("SO_CUSTID").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("SO_NAME").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("SO_CONTACT").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("SO_PHONE").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("SO_ADDR1").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("SO_ADDR2").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("SO_ADDR3").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("SO_COUNTRY").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("SO_CITY").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("SO_POSTAL").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("SO_PROV").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("CUSTOMS_D").Value & OrderTxtDelimitedChar & Com_Remark & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("Curr_Type").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("TERMS_SALE").Value & OrderTxtDelimitedChar & ConvertBToInt(VfpRecordsetShipments.Fields.Item("DOCUMENTS").Value) & OrderTxtDelimitedChar & CN22invoicecount & OrderTxtDelimitedChar & Part_Num & OrderTxtDelimitedChar & Num_Units & OrderTxtDelimitedChar & Unit_Meas & OrderTxtDelimitedChar & Part_Desc1 & OrderTxtDelimitedChar & Part_Desc2 & OrderTxtDelimitedChar & Part_Desc3 & OrderTxtDelimitedChar & Harm_Code & OrderTxtDelimitedChar & Ctry_Org & OrderTxtDelimitedChar & Unit_Value & OrderTxtDelimitedChar & Total_Val & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("REFERENCE1").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("REFERENCE2").Value & OrderTxtDelimitedChar & OrderShipmentID & OrderTxtDelimitedChar & Ref2 & OrderTxtDelimitedChar & Ref3 & OrderTxtDelimitedChar & Ref4 & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("SHIPPER_ID").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("SH_ACCTNO").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("SH_NAME").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("SH_CONTACT").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("SH_PHONE").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("SH_FAX").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("SH_ADDR1").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("SH_ADDR2").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("SH_ADDR3").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("SH_COUNTRY").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("SH_CITY").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("SH_POSTAL").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("SH_PROV").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("EMAILASN").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("EMAILTEXT").Value & OrderTxtDelimitedChar & ConvertBToInt(VfpRecordsetShipments.Fields.Item("VRBL_CONF").Value) & OrderTxtDelimitedChar & ConvertBToInt(VfpRecordsetShipments.Fields.Item("CSE").Value) & OrderTxtDelimitedChar & ConvertBToInt(VfpRecordsetShipments.Fields.Item("CC").Value) & OrderTxtDelimitedChar & ConvertBToInt(VfpRecordsetShipments.Fields.Item("US_DIRECT").Value) & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("RS").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("RELE_DATE").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("AES").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("DECL_STMT").Value & OrderTxtDelimitedChar & ConvertBToInt(Cash_Only) & OrderTxtDelimitedChar & ConvertBToInt(Add_Hand) & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("SO_ACCTNO").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("SO_TAXID").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("GCC").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("PORT_CODE").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("LID").Value & OrderTxtDelimitedChar & Del_Conf & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("CARRIER").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("FSI_ACCTNO").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("TRACK_NO").Value & OrderTxtDelimitedChar & ConvertBToInt(VfpRecordsetShipments.Fields.Item("RES_IND").Value) & OrderTxtDelimitedChar & ConvertBToInt(VfpRecordsetShipments.Fields.Item("CWT").Value) & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("EMAILASN").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("EMAILTEXT").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("EMAILASN3").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("EMAILTEXT2").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("EXC_RMAIL").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("EXC_SMAIL").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("EXC_AMOUNT").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("EXC_CURR").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("EXC_RPCT").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("EXC_DESC").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("EXC_ADDC").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("DT_CUSTID").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("DT_NAME").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("DT_ACCTNO").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("DT_CONTACT").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("DT_PHONE").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("DT_ADDR1").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("DT_ADDR2").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("DT_ADDR3").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("DT_COUNTRY").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("DT_POSTAL").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("DT_CITY").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("DT_PROV").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("DT_FAX").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("DT_TAXID").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("BILL_FRT").Value & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("BILL_DT").Value & OrderTxtDelimitedChar & ConvertBToInt(DG_Exempt) & OrderTxtDelimitedChar & VfpRecordsetShipments.Fields.Item("AES").Value & OrderTxtDelimitedChar & ConvertBToInt(Dry_Ice) & OrderTxtDelimitedChar & DryIce_Wgt & OrderTxtDelimitedChar & DryIce_Unt)

                CN22invoicecount = 0
                ' When this check passes, the same check above has just executed
                ' VfpRecordsetInvoices for this shipment, so its EOF reflects the current
                ' shipment's rows.
                If File.Exists(txt_Output_Path.Text & "\Invoice.DBF") Then
                    Do While VfpRecordsetInvoices.EOF = False
                        CN22invoicecount = CN22invoicecount + 1
                        ' The label and counter show the position within the current shipment's
                        ' invoices. The next shipment overwrites CountLbl with the shipment count
                        ' again.
                        LblRecordProcess.Text = "Loading Invoice record "
                        CountLbl.Text = CN22invoicecount
                        Panel1.Refresh()

                        If CN22invoicecount > 1 Then
                            ' Unlike the H line, these values are read straight from the field,
                            ' without Convert.ToString.
                            objWriter.WriteLine("I" & OrderTxtDelimitedChar & Version_Control & OrderTxtDelimitedChar & VfpRecordsetInvoices.Fields.Item("PART_NUM").Value & OrderTxtDelimitedChar & VfpRecordsetInvoices.Fields.Item("NUM_UNITS").Value & OrderTxtDelimitedChar & VfpRecordsetInvoices.Fields.Item("UNIT_MEAS").Value & OrderTxtDelimitedChar & VfpRecordsetInvoices.Fields.Item("PART_DESC1").Value & OrderTxtDelimitedChar & VfpRecordsetInvoices.Fields.Item("PART_DESC2").Value & OrderTxtDelimitedChar & VfpRecordsetInvoices.Fields.Item("PART_DESC3").Value & OrderTxtDelimitedChar & VfpRecordsetInvoices.Fields.Item("HARM_CODE").Value & OrderTxtDelimitedChar & VfpRecordsetInvoices.Fields.Item("CTRY_ORG").Value & OrderTxtDelimitedChar & VfpRecordsetInvoices.Fields.Item("UNIT_VALUE").Value & OrderTxtDelimitedChar & VfpRecordsetInvoices.Fields.Item("TOTAL_VAL").Value)
                        End If
                        VfpRecordsetInvoices.MoveNext()
                    Loop
                    ' Closing it here means the Catch block's State check skips this recordset if
                    ' a later step fails.
                    VfpRecordsetInvoices.Close()


                End If
                ' This works like the invoice counter: position 1 is the package row already
                ' merged into the H line.
                CN22PackCount = 0

                If File.Exists(txt_Output_Path.Text & "\Package.DBF") Then
                    Do While VfpRecordsetPieces.EOF = False
                        CN22PackCount = CN22PackCount + 1
                        LblRecordProcess.Text = "Loading Package record "
                        CountLbl.Text = CN22PackCount
                        Panel1.Refresh()

                        If CN22PackCount > 1 Then
                            ' P lines carry DECL_VAL and COD_AMT, which the H line does not. Their
                            ' flags pass the raw field values to ConvertBToInt, without the
                            ' "False" defaults the H line uses.
                            objWriter.WriteLine("P" & OrderTxtDelimitedChar & Version_Control & OrderTxtDelimitedChar & VfpRecordsetPieces.Fields.Item("WGT").Value & OrderTxtDelimitedChar & VfpRecordsetPieces.Fields.Item("DIM_WGT").Value & OrderTxtDelimitedChar & VfpRecordsetPieces.Fields.Item("LENGTH").Value & OrderTxtDelimitedChar & VfpRecordsetPieces.Fields.Item("WIDTH").Value & OrderTxtDelimitedChar & VfpRecordsetPieces.Fields.Item("HEIGHT").Value & OrderTxtDelimitedChar & VfpRecordsetPieces.Fields.Item("DECL_VAL").Value & OrderTxtDelimitedChar & VfpRecordsetPieces.Fields.Item("COD_AMT").Value & OrderTxtDelimitedChar & VfpRecordsetPieces.Fields.Item("REFERENCE1").Value & OrderTxtDelimitedChar & VfpRecordsetPieces.Fields.Item("REFERENCE2").Value & OrderTxtDelimitedChar & VfpRecordsetPieces.Fields.Item("REFERENCE3").Value & OrderTxtDelimitedChar & VfpRecordsetPieces.Fields.Item("REFERENCE4").Value & OrderTxtDelimitedChar & ConvertBToInt(VfpRecordsetPieces.Fields.Item("CASH_ONLY").Value) & OrderTxtDelimitedChar & ConvertBToInt(VfpRecordsetPieces.Fields.Item("ADD_HAND").Value) & OrderTxtDelimitedChar & VfpRecordsetPieces.Fields.Item("DEL_CONF").Value & OrderTxtDelimitedChar & ConvertBToInt(VfpRecordsetPieces.Fields.Item("DG_EXEMPT").Value) & OrderTxtDelimitedChar & ConvertBToInt(VfpRecordsetPieces.Fields.Item("Dry_Ice").Value) & OrderTxtDelimitedChar & VfpRecordsetPieces.Fields.Item("DryIce_Wgt").Value & OrderTxtDelimitedChar & VfpRecordsetPieces.Fields.Item("DryIce_Unt").Value)
                        End If
                        ' This must advance on every pass, including the first one that writes
                        ' nothing, or the loop would never reach EOF.
                        VfpRecordsetPieces.MoveNext()

                    Loop
                    VfpRecordsetPieces.Close()

                End If

                VfpRecordsetShipments.MoveNext()


            End While
        Catch ex As Exception
            ' One failing shipment stops the whole run. Lines already written remain in the file,
            ' because the Finally block closes the writer.
            MessageBox.Show("Error # 19 " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Only recordsets still open are closed here. A recordset that the loops already
            ' closed, or one that was created but never executed because its DBF file was absent,
            ' is in the closed state and is skipped.
            If VfpRecordsetInvoices.State <> ADODB.ObjectStateEnum.adStateClosed Then VfpRecordsetInvoices.Close()
            If VfpRecordsetPieces.State <> ADODB.ObjectStateEnum.adStateClosed Then VfpRecordsetPieces.Close()

        Finally
            ' The shipment recordset and ConnDBF are closed here whether the loop finishes or
            ' fails. ConnDBF is then cleared, so a later call needs a fresh connection.
            VfpRecordsetShipments.Close()
            ConnDBF.Close()
            ConnDBF = Nothing
            ' objWriter is still Nothing when the StreamWriter constructor threw. Closing the
            ' writer flushes its buffer, which is how written lines reach the file.
            If objWriter IsNot Nothing Then
                objWriter.Close()
            End If
            objWriter = Nothing
        End Try


    End Sub
End Class
