' Moves delimited shipment text into dBASE tables and purges aged records, all through the form's
' shared ADODB connection ConnDBF. Each text line is split on a delimiter, and RetriveTheValue
' builds every column value from a position spec in the PackageDBF or InvoiceDBF mapping arrays.
' ExecuteDBFCommand then sends those values as text parameters. Before a row is inserted, rows
' with the same SHIPMENTID are renamed with a D prefix and deleted, and a failed insert is tried
' once more after three seconds. The purge deletes Invoice and Package rows of old shipments, then
' the Shipment rows, closes the Jet connection and packs the files through a separate Visual
' FoxPro OLE DB connection, after which old backup files are removed. Helpers check the configured
' paths, copy or move input files, look up backup names and switch off the auto-process timer.
Imports System.Threading
Imports ADODB

Partial Public Class FrmLanrevio
    Inherits System.Windows.Forms.Form

    '************************************** load data to table(Packages)********************************************************
    Private Sub LoadDataToPackagesDBF(ByVal TheRowTextLine As String, ByVal TheDelim As String, ByVal RemoveChar As String)
        Dim FinishInsert As Boolean = False ' it was created to verify if the insertion is ok or not, if it was not ok the application will try it again
        Dim Retried As Boolean = False
        Dim SQL As String
        Dim SpreadRowArr() As String
        ' The fields go to RetriveTheValue, and the whole line is passed along with them because
        ' '(start,length)' specs cut from the raw text rather than from the fields. ConnDBF must
        ' already be open, as this method never opens it.
        SpreadRowArr = Split(TheRowTextLine, TheDelim)
        ' The key is read with the same spec and 20-character limit as the first insert value, so
        ' the delete matches what the insert writes. An exception here is not caught and goes
        ' straight to the caller.
        Dim ShipmentID As String = RetriveTheValue(SpreadRowArr, TheRowTextLine, PackageDBF(0), 20, RemoveChar)
        ' Find if ShipmentID exists in Packages.dbf, if exists Delete the record in PackagesDBF and insert this new record
        If System.IO.File.Exists(txt_Output_Path.Text & "\Package.DBF") Then
            Try
                ' Renames each existing row with this ID by prefixing D, and the delete below then
                ' removes rows holding the prefixed ID; an ID '123' becomes 'D123' and is deleted.
                ' A failure in either step only shows Error # 6, and the insert still runs.
                SQL = "UPDATE Package SET Package.SHIPMENTID = 'D' & [Package]![SHIPMENTID] where Package.SHIPMENTID =?;"
                Application.DoEvents()
                ExecuteDBFCommand(SQL, ShipmentID)
                Application.DoEvents()
                SQL = "DELETE FROM Package where Package.SHIPMENTID =?;"
                Application.DoEvents()
                ExecuteDBFCommand(SQL, "D" & ShipmentID)
            Catch ex As Exception
                MessageBox.Show("Error # 6, " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                SQL = ""
            End Try
        End If
        '************************************************************************
        While FinishInsert = False
            Try
                ' This is set before the attempt so a successful Execute ends the loop. Any
                ' exception, including one from RetriveTheValue, resets it and retries after 3
                ' seconds.
                ' A second failure is passed on to the caller.
                FinishInsert = True
                ' Space(22) becomes 22 ',?' pairs, and Mid from 2 drops the leading comma, leaving
                ' '?,?,...,?' with 22 markers: one for each listed column and each value passed
                ' below, in the same order.
                SQL = "Insert into Package" & _
                      "(SHIPMENTID,LENGTH,WIDTH,HEIGHT,WGT,DIM_WGT,OVER_SIZE,DECL_VAL,COD_AMT,CASH_ONLY,ADD_HAND,BOX_NO,REFERENCE1," & _
                      "REFERENCE2,REFERENCE3,REFERENCE4,CARTONS,SKIDS,DEL_CONF,DRY_ICE,DRYICE_WGT,DRYICE_UNT)" & _
                      "Values(" & Mid(Replace(Space(22), " ", ",?"), 2) & ");"
                Application.DoEvents()
                ' RetriveTheValue cuts text columns to their width, while numeric ones pass
                ' through Val, which reads the leading number and gives 0 for empty text. Because
                ' ExecuteDBFCommand turns every value into text, '12.5kg' is sent as '12.5' and ''
                ' as '0'.
                ExecuteDBFCommand(SQL, RetriveTheValue(SpreadRowArr, TheRowTextLine, PackageDBF(0), 20, RemoveChar), _
                      Val(RetriveTheValue(SpreadRowArr, TheRowTextLine, PackageDBF(1), 0, RemoveChar)), _
                      Val(RetriveTheValue(SpreadRowArr, TheRowTextLine, PackageDBF(2), 0, RemoveChar)), _
                      Val(RetriveTheValue(SpreadRowArr, TheRowTextLine, PackageDBF(3), 0, RemoveChar)), _
                      Val(RetriveTheValue(SpreadRowArr, TheRowTextLine, PackageDBF(4), 0, RemoveChar)), _
                      Val(RetriveTheValue(SpreadRowArr, TheRowTextLine, PackageDBF(5), 0, RemoveChar)), _
                      Val(RetriveTheValue(SpreadRowArr, TheRowTextLine, PackageDBF(6), 0, RemoveChar)), _
                      Val(RetriveTheValue(SpreadRowArr, TheRowTextLine, PackageDBF(7), 0, RemoveChar)), _
                      Val(RetriveTheValue(SpreadRowArr, TheRowTextLine, PackageDBF(8), 0, RemoveChar)), _
                      Val(RetriveTheValue(SpreadRowArr, TheRowTextLine, PackageDBF(9), 0, RemoveChar)), _
                      Val(RetriveTheValue(SpreadRowArr, TheRowTextLine, PackageDBF(10), 0, RemoveChar)), _
                      RetriveTheValue(SpreadRowArr, TheRowTextLine, PackageDBF(11), 10, RemoveChar), _
                      RetriveTheValue(SpreadRowArr, TheRowTextLine, PackageDBF(12), 35, RemoveChar), _
                      RetriveTheValue(SpreadRowArr, TheRowTextLine, PackageDBF(13), 35, RemoveChar), _
                      RetriveTheValue(SpreadRowArr, TheRowTextLine, PackageDBF(14), 35, RemoveChar), _
                      RetriveTheValue(SpreadRowArr, TheRowTextLine, PackageDBF(15), 35, RemoveChar), _
                      Val(RetriveTheValue(SpreadRowArr, TheRowTextLine, PackageDBF(16), 0, RemoveChar)), _
                      Val(RetriveTheValue(SpreadRowArr, TheRowTextLine, PackageDBF(17), 0, RemoveChar)), _
                      Val(RetriveTheValue(SpreadRowArr, TheRowTextLine, PackageDBF(18), 0, RemoveChar)), _
                      Val(RetriveTheValue(SpreadRowArr, TheRowTextLine, PackageDBF(19), 0, RemoveChar)), _
                      Val(RetriveTheValue(SpreadRowArr, TheRowTextLine, PackageDBF(20), 0, RemoveChar)), _
                      Val(RetriveTheValue(SpreadRowArr, TheRowTextLine, PackageDBF(21), 0, RemoveChar)))
            Catch ex As Exception
                If Retried Then Throw
                Retried = True
                FinishInsert = False
                Thread.Sleep(3000)
            Finally
                SQL = ""
            End Try
        End While
    End Sub
    ''' <summary>
    ''' Same flow as the Package load, against Invoice.DBF with 15 columns and Error # 7: matching
    ''' SHIPMENTID rows are renamed with D and deleted, then the row is inserted with one retry
    ''' after three seconds, and a second failure is rethrown.
    ''' </summary>
    Private Sub LoadDataToInvoiceDBF(ByVal TheRowTextLine As String, ByVal TheDelim As String, ByVal RemoveChar As String)
        Dim FinishInsert As Boolean = False  ' it was created to verify if the insertion is ok or not, if it was not ok the application will try it again
        Dim Retried As Boolean = False
        Dim SQL As String
        Dim SpreadRowArr() As String
        SpreadRowArr = Split(TheRowTextLine, TheDelim)
        Dim ShipmentID As String = RetriveTheValue(SpreadRowArr, TheRowTextLine, InvoiceDBF(0), 20, RemoveChar)
        ' Find if ShipmentID exists in Invoice.dbf, if exists Delete the record in InvoiceDBF and insert this new record
        If System.IO.File.Exists(txt_Output_Path.Text & "\Invoice.DBF") Then
            Try
                SQL = "UPDATE Invoice SET Invoice.SHIPMENTID = 'D' & [Invoice]![SHIPMENTID] where Invoice.SHIPMENTID =?;"
                Application.DoEvents()
                ExecuteDBFCommand(SQL, ShipmentID)
                Application.DoEvents()
                SQL = "DELETE FROM Invoice where Invoice.SHIPMENTID =?;"
                Application.DoEvents()
                ExecuteDBFCommand(SQL, "D" & ShipmentID)
            Catch ex As Exception
                MessageBox.Show("Error # 7, " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                SQL = ""
            End Try
        End If
        '************************************************************************
        While FinishInsert = False
            Try
                FinishInsert = True
                ' The 15 '?' markers are built as in the Package insert. Widths 20, 35, 3, 2 and
                ' 140 bound the text columns, and width 0 wrapped in Val marks the numeric ones.
                SQL = "Insert into Invoice" & _
                      "(SHIPMENTID,INVOICE_NO,PART_NUM,PART_DESC1,PART_DESC2,PART_DESC3,NUM_UNITS,UNIT_MEAS,UNIT_VALUE, HARM_CODE,CTRY_ORG,COM_REMARK,FDA,NET_WGT,NAFTA)" & _
                      "Values(" & Mid(Replace(Space(15), " ", ",?"), 2) & ");"
                Application.DoEvents()
                ExecuteDBFCommand(SQL, RetriveTheValue(SpreadRowArr, TheRowTextLine, InvoiceDBF(0), 20, RemoveChar), _
                      RetriveTheValue(SpreadRowArr, TheRowTextLine, InvoiceDBF(1), 35, RemoveChar), _
                      RetriveTheValue(SpreadRowArr, TheRowTextLine, InvoiceDBF(2), 35, RemoveChar), _
                      RetriveTheValue(SpreadRowArr, TheRowTextLine, InvoiceDBF(3), 35, RemoveChar), _
                      RetriveTheValue(SpreadRowArr, TheRowTextLine, InvoiceDBF(4), 35, RemoveChar), _
                      RetriveTheValue(SpreadRowArr, TheRowTextLine, InvoiceDBF(5), 35, RemoveChar), _
                      Val(RetriveTheValue(SpreadRowArr, TheRowTextLine, InvoiceDBF(6), 0, RemoveChar)), _
                      RetriveTheValue(SpreadRowArr, TheRowTextLine, InvoiceDBF(7), 3, RemoveChar), _
                      Val(RetriveTheValue(SpreadRowArr, TheRowTextLine, InvoiceDBF(8), 0, RemoveChar)), _
                      RetriveTheValue(SpreadRowArr, TheRowTextLine, InvoiceDBF(9), 35, RemoveChar), _
                      RetriveTheValue(SpreadRowArr, TheRowTextLine, InvoiceDBF(10), 2, RemoveChar), _
                      RetriveTheValue(SpreadRowArr, TheRowTextLine, InvoiceDBF(11), 140, RemoveChar), _
                      Val(RetriveTheValue(SpreadRowArr, TheRowTextLine, InvoiceDBF(12), 0, RemoveChar)), _
                      Val(RetriveTheValue(SpreadRowArr, TheRowTextLine, InvoiceDBF(13), 0, RemoveChar)), _
                      Val(RetriveTheValue(SpreadRowArr, TheRowTextLine, InvoiceDBF(14), 0, RemoveChar)))
            Catch ex As Exception
                If Retried Then Throw
                Retried = True
                FinishInsert = False
                Thread.Sleep(3000)
            Finally
                SQL = ""
            End Try
        End While
    End Sub
    ''' <summary>
    ''' Builds one column value from a spec. Parts split on '&amp;' are joined with single spaces
    ''' and trimmed, then RemoveChar is turned into spaces and the result is cut to
    ''' ReturnValueLength, where 0 means no limit. With fields 17='AB' and 18='CD', the spec
    ''' '17&amp;18' gives 'AB CD'.
    ''' </summary>
    Private Function RetriveTheValue(ByVal str_Array() As String, ByVal Read_Line As String, ByVal PositionNum As String, ByVal ReturnValueLength As Integer, ByVal RemoveChar As String) As String
        ' A blank spec means the column is unmapped and gets empty text, which Val in the callers
        ' turns into 0 for numeric columns.
        If Trim(PositionNum) = "" Then
            Return ""
        End If
        Dim PositionParts() As String
        Dim LengthToSubstr() As String, TheValue As String
        Dim i As Integer = 0
        TheValue = ""
        PositionNum = Trim(PositionNum)
        '************************************************
        '  Examples of PositionNum
        '   ''HAWB''      ==> Fixed Value returned is HAWB
        '   17             ==> Returns the value in the 17th position of spreadcell array
        '   17&18&19&20    ==> Concatenate the values in the 17th, 18th, 19th, 20th postions in spreadcell array
        '   17&''HAWB''    ==> Concatenate the values in the 17th position and the HAWB value
        '   '(118,9)'      ==> Sub-string of RowTextLine between the 118 and 118+9=127 postions
        '************************************************
        PositionParts = Split(PositionNum, "&")
        ' Only the first character of each part picks its kind. Spaces around '&' therefore send a
        ' quoted or bracketed part to the index branch, where CInt throws.
        For i = 0 To PositionParts.Length - 1
            If Strings.Left(PositionParts(i), 1) = "'" Then
                ' Every quote in the part is stripped, so ''HAWB'' and 'HAWB' both give HAWB.
                TheValue = Trim(TheValue & " " & Trim(Replace(PositionParts(i), "'", "")))
            ElseIf Strings.Left(PositionParts(i), 1) = "(" Then
                PositionParts(i) = Replace(PositionParts(i), "(", "")
                PositionParts(i) = Trim(Replace(PositionParts(i), ")", ""))
                LengthToSubstr = Split(PositionParts(i), ",")
                ' The start is zero-based: '(118,9)' passes 119 to Mid, taking the characters at
                ' one-based positions 119 to 127. A shorter line yields whatever remains, or empty
                ' text.
                TheValue = Trim(TheValue & " " & Trim(Mid(Read_Line, LengthToSubstr(0) + 1, LengthToSubstr(1))))
            Else
                ' A field index is zero-based into the split line. An index past its end throws,
                ' which the insert loops treat as a failed attempt.
                TheValue = Trim(TheValue & " " & Trim(str_Array(CInt(PositionParts(i)))))
            End If
        Next
        '********************************************************************************************************************
        'remove an SINGLE CHARACTER STRING OR MANY CHARACHTERS STRING depends user configuration in Function Configuration
        '********************************************************************************************************************
        If Not RemoveChar = "" Then
            ' Each occurrence becomes a space rather than being dropped, so '12-34' with
            ' RemoveChar '-' gives '12 34'; only the ends are trimmed.
            TheValue = Trim(Replace(TheValue, RemoveChar, " "))
        End If
        '***************************************************************************************
        If ReturnValueLength = 0 Then
            Return TheValue
        Else
            ' Trimming after the cut can shorten the value further: 'AB  CDEF' cut to 4 is 'AB  ',
            ' and 'AB' is returned.
            Return Trim(Strings.Left(TheValue, ReturnValueLength))
        End If
    End Function
    ''' <summary>
    ''' Checks the settings in a fixed order and stops at the first failure, showing only that
    ''' message and returning False. True means the input and output folders, the shipment file
    ''' pattern and Shipment.DBF in the output folder all passed.
    ''' </summary>
    Private Function MiscSettingOK() As Boolean
        MiscSettingOK = True
        If Not System.IO.Directory.Exists(txt_Input_Path.Text) Then
            MessageBox.Show("Error # 8, directory " & txt_Input_Path.Text & "," & vbCrLf & "does not exist, application will terminate", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            MiscSettingOK = False
        ElseIf Not System.IO.Directory.Exists(txt_Output_Path.Text) Then
            MessageBox.Show("Error # 9, directory " & txt_Output_Path.Text & "," & vbCrLf & "does not exist, application will terminate", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            MiscSettingOK = False
        ElseIf ShipmentFile_Name_and_Extention = "*." Then 'shipment file is blank plus * or ?
            MessageBox.Show("Error # 10, file extension can not be blank, application will terminate", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            MiscSettingOK = False
        ElseIf Not System.IO.File.Exists(txt_Output_Path.Text & "\Shipment.DBF") Then
            MessageBox.Show("Error # 11, file " & txt_Output_Path.Text & "\Shipment.DBF," & vbCrLf & "does not exist, application will terminate", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            MiscSettingOK = False
        End If
    End Function
    ''' <summary>
    ''' The transfer runs only when Validate_Delivery returns True, with the timer passed as sender
    ''' and empty event data.
    ''' </summary>
    Private Sub TimerAutoProcess_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerAutoProcess.Tick
        If Validate_Delivery() = True Then
            BtnTransferData_Click(sender, System.EventArgs.Empty)
        End If
    End Sub
    ''' <summary>
    ''' Repeats the purge every three seconds, with no retry limit, until a pass succeeds. Only then
    ''' does it make sure Backup exists and clear old backups; the folder is created first because
    ''' RemoveOldFiles lists it, and listing a missing folder throws.
    ''' </summary>
    Private Sub RemoveOldShipmentPackagesInvoiceandCreateBackupDir()
        Dim FinishProcess As Boolean = False
        While FinishProcess = False
            FinishProcess = True
            If Not ShipmentPackagesInvoiceRemovedOk() Then
                FinishProcess = False
                Thread.Sleep(3000)
            Else
                If Not System.IO.Directory.Exists(txt_Output_Path.Text & "\Backup") Then
                    System.IO.Directory.CreateDirectory(txt_Output_Path.Text & "\Backup")
                End If
                RemoveOldFiles()
            End If
        End While
    End Sub
    ''' <summary>
    ''' Returns False when any step throws, leaving the caller to retry. The Invoice and Package
    ''' deletes run before the Shipment delete because their subqueries find the old IDs in
    ''' Shipment; once those Shipment rows are gone, nothing would match.
    ''' </summary>
    Private Function ShipmentPackagesInvoiceRemovedOk() As Boolean
        Dim NewConn As New Connection
        Try
            ShipmentPackagesInvoiceRemovedOk = True
            Dim SQL As String
            ' When opening fails, OpenDBFConnection shows its own error and leaves ConnDBF
            ' Nothing. The next command then has no connection and throws, so this pass returns
            ' False.
            OpenDBFConnection()
            ' The cutoff is today minus MDeleteOldShipment days. REFERENCE9 holds MM/dd/yyyy text, so
            ' it is compared with <= as yyyy followed by MM/dd, which orders as the dates do.
            Dim StrToDelete As String = Format(Now.AddDays(-MDeleteOldShipment), "yyyyMM/dd")
            'it was checked if the table exist if it does not exist it just did not delete the records.
            If InvoiceIsFieldMapped And System.IO.File.Exists(txt_Output_Path.Text & "\Invoice.DBF") Then
                SQL = "DELETE FROM Invoice where Invoice.SHIPMENTID IN (Select ShipmentID from Shipment Where (Right(Shipment.REFERENCE9,4) & Left(Shipment.REFERENCE9,5)<=?));"
                Application.DoEvents()
                ExecuteDBFCommand(SQL, StrToDelete)
            End If
            'it was checked if the table exist if it does not exist it just did not delete the records.
            If PackagesIsFieldMapped And System.IO.File.Exists(txt_Output_Path.Text & "\Package.DBF") Then
                SQL = "DELETE FROM Package where Package.SHIPMENTID IN (Select ShipmentID from Shipment Where (Right(Shipment.REFERENCE9,4) & Left(Shipment.REFERENCE9,5)<=?));"
                Application.DoEvents()
                ExecuteDBFCommand(SQL, StrToDelete)
            End If
            ' Through the dBASE driver a delete only flags records; the Pack that runs after a
            ' successful pass removes them from the files.
            SQL = "Delete from Shipment.DBF where Right(REFERENCE9,4) & Left(REFERENCE9,5)<=?;"
            Application.DoEvents()
            ExecuteDBFCommand(SQL, StrToDelete)
        Catch ex As Exception
            ShipmentPackagesInvoiceRemovedOk = False
        Finally
            ' Only after every delete succeeded is the Jet connection closed and released. The
            ' pack then runs through its own VFP OLE DB connection.
            ' After a failure it is only closed, before the retry opens another.
            If ShipmentPackagesInvoiceRemovedOk = True Then
                ConnDBF.Close()
                ConnDBF = Nothing
                ' The pack runs inside this Finally and handles its own errors as Error # 17, so a
                ' failed pack does not turn this result into False.
                RemoveOldShipmentPermanently()
            ElseIf ConnDBF IsNot Nothing AndAlso ConnDBF.State <> ObjectStateEnum.adStateClosed Then
                ConnDBF.Close()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Deletes backup files whose embedded date is on or before the same cutoff the shipment purge
    ''' uses. The last 4 and first 4 of the 8 characters are swapped before comparing, so '12345678'
    ''' compares as '56781234'.
    ''' </summary>
    Private Sub RemoveOldFiles()
        Dim FileNameToVerify As String
        Try
            ' The Try covers the whole loop, so the first error stops it and the remaining files
            ' wait for the next call.
            For Each FileNameToVerify In System.IO.Directory.GetFiles(txt_Output_Path.Text & "\Backup", "*.*")
                ' This takes the 8 characters starting 21st from the end of the full path and
                ' compares them as yyyyMMdd text with the cutoff.
                Dim FileDateToDeleteOld As String = Mid(FileNameToVerify, Len(FileNameToVerify) - 20, 8)
                Dim DateToCompare As Date = Now
                ' Both sides are 8-character text compared character by character, which orders
                ' like dates only when the name holds digits at that position.
                If Strings.Right(FileDateToDeleteOld, 4) & Strings.Left(FileDateToDeleteOld, 4) <= Format(DateToCompare.AddDays(-MDeleteOldShipment), "yyyyMMdd") Then
                    System.IO.File.Delete(FileNameToVerify)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("Error # 12, " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Stops the auto-process timer, unticks its checkbox and rewrites the setup file in the
    ''' startup folder with every 'True' replaced by 'False', wherever it occurs in the text. When
    ''' the file is missing, nothing is written.
    ''' </summary>
    Private Sub DisableTimer(ByVal Timer_SetUpFile As String)
        TimerAutoProcess.Enabled = False
        TimerCheckBox.Checked = False
        Dim FileReader As System.IO.StreamReader
        Dim FileWriter As System.IO.StreamWriter
        Dim FileContent As String = Nothing
        If System.IO.File.Exists(Application.StartupPath & "\" & Timer_SetUpFile) Then
            FileReader = New System.IO.StreamReader(Application.StartupPath & "\" & Timer_SetUpFile)
            Try
                FileContent = FileReader.ReadToEnd
            Catch ex As Exception
                MessageBox.Show("Error # 13, " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                FileReader.Close()
                FileReader = Nothing
            End Try
            ' The writer opens with append False, which empties the file before the edited text
            ' goes in. If the read above failed, FileContent is still Nothing and the file is left
            ' empty.
            FileWriter = New System.IO.StreamWriter(Application.StartupPath & "\" & Timer_SetUpFile, False)
            Try
                FileContent = Replace(FileContent, "True", "False")
                FileWriter.Write(FileContent)
            Catch ex As Exception
                MessageBox.Show("Error # 14, " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                FileWriter.Close()
                FileWriter = Nothing
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Copies or moves every file matching the pattern from the given folder into the input folder,
    ''' keeping its name. Only the exact text 'NO' copies, overwriting any file with the same name;
    ''' any other value moves.
    ''' </summary>
    Private Sub CopyFilesFromOriginalToSourceDirectory(ByVal DoCopyOriginalFiles As String, ByVal Do_File_Name_and_Extention As String, ByVal DeleteOriginalFiles As String)
        Dim FileNameToCopy As String
        Try
            For Each FileNameToCopy In System.IO.Directory.GetFiles(DoCopyOriginalFiles, Do_File_Name_and_Extention)
                Try
                    If DeleteOriginalFiles = "NO" Then
                        System.IO.File.Copy(FileNameToCopy, txt_Input_Path.Text & "\" & System.IO.Path.GetFileName(FileNameToCopy), True)
                    Else
                        ' Move does not overwrite, so an existing target throws. The inner Try has
                        ' no Catch, so that error reaches the outer handler, which shows Error #
                        ' 15 and ends the loop.
                        System.IO.File.Move(FileNameToCopy, txt_Input_Path.Text & "\" & System.IO.Path.GetFileName(FileNameToCopy))
                    End If
                Finally
                    ' DoEvents runs after each file whether or not it succeeded, letting the form
                    ' process messages during a long copy.
                    Application.DoEvents()
                End Try
            Next
        Catch ex As Exception
            MessageBox.Show("Error # 15, " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Reports whether Backup holds a file whose name before the first '_', plus the last four
    ''' characters of ShipmentFile_Name_and_Extention, equals the trimmed FileNameToCheck. Only
    ''' backups with that ending are listed: with '.TXT', backup '1234567890_01022011095034.TXT'
    ''' matches '1234567890.TXT'.
    ''' </summary>
    Private Function FileExists(ByVal FileNameToCheck As String) As Boolean
        FileExists = False
        Try
            Dim SeparatorPosition As Integer
            Dim FileNameOnly As String
            For Each FileNameOnly In System.IO.Directory.GetFiles(txt_Output_Path.Text & "\Backup", "*" & Strings.Right(ShipmentFile_Name_and_Extention, 4))
                'filename is just for example 1234567890_01022011095034.TXT, the separator is represent by "_"
                SeparatorPosition = InStr(1, System.IO.Path.GetFileName(FileNameOnly), "_") - 1
                If Trim(Strings.Left(System.IO.Path.GetFileName(FileNameOnly), SeparatorPosition)) & Strings.Right(ShipmentFile_Name_and_Extention, 4) = Trim(FileNameToCheck) Then
                    ' The loop keeps scanning after a match, but the result stays True.
                    FileExists = True
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("Error # 16, " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' Packs Shipment, Package and Invoice, where each file exists, through a local connection that
    ''' hides the form's ConnDBF, so the shared field stays as the caller left it. The first failing
    ''' Pack shows Error # 17 and skips the tables after it, and the connection is closed either
    ''' way.
    ''' </summary>
    Private Sub RemoveOldShipmentPermanently()
        Dim SQL As String
        Dim ConnDBF As New Connection
        Try
            ConnDBF.Open("Provider=VfpOleDB.1;Data Source=" & txt_Output_Path.Text & ";Extended Properties=""DBASE IV;"";")
            If System.IO.File.Exists(txt_Output_Path.Text & "\Shipment.DBF") Then
                SQL = "Pack Shipment.DBF;"
                Application.DoEvents()
                ConnDBF.Execute(SQL)
            End If
            '*******************************************************************************
            If System.IO.File.Exists(txt_Output_Path.Text & "\Package.DBF") Then
                SQL = "Pack Package.DBF;"
                Application.DoEvents()
                ConnDBF.Execute(SQL)
            End If
            '*******************************************************************************
            If System.IO.File.Exists(txt_Output_Path.Text & "\Invoice.DBF") Then
                SQL = "Pack Invoice.DBF;"
                Application.DoEvents()
                ConnDBF.Execute(SQL)
            End If
        Catch ex As Exception
            MessageBox.Show("Error # 17, " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If ConnDBF.State <> ObjectStateEnum.adStateClosed Then
                ConnDBF.Close()
            End If
            ConnDBF = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Replaces ConnDBF with a new Jet connection to the output folder on each call. A failure is
    ''' not passed on: it shows Error # 18 and leaves ConnDBF Nothing, so callers learn of it only
    ''' when their next command fails.
    ''' </summary>
    Private Sub OpenDBFConnection()
        ' Open the connection
        Try
            ConnDBF = New Connection
            ConnDBF.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & txt_Output_Path.Text & ";Extended Properties=""DBASE IV;"";")
        Catch ex As Exception
            If ConnDBF IsNot Nothing AndAlso ConnDBF.State <> ObjectStateEnum.adStateClosed Then
                ConnDBF.Close()
            End If
            ConnDBF = Nothing
            MessageBox.Show("Error # 18, " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ' Runs SQL on ConnDBF; each ? in it takes the next value, as text, as a parameter.
    Private Sub ExecuteDBFCommand(ByVal SQL As String, ByVal ParamArray Values() As Object)
        ' A new command is built for each call and binds to whatever ConnDBF holds at that moment.
        Dim DBFCmd As ADODB.Command = New ADODB.Command
        DBFCmd.ActiveConnection = ConnDBF
        DBFCmd.CommandText = SQL
        For Each Value As Object In Values
            ' Appending to empty text turns Nothing into '' and a number from Val into its text,
            ' so 3 is sent as '3'.
            Dim ValueText As String = Value & ""
            ' The parameters have empty names, so the markers are filled in the order the values
            ' are appended. The size is the text length with a floor of 1, because a
            ' variable-length ADO parameter needs a positive size.
            DBFCmd.Parameters.Append(DBFCmd.CreateParameter("", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(Len(ValueText), 1), ValueText))
        Next
        DBFCmd.Execute()
    End Sub

End Class
