' Loads the form's settings from MiscSetting.sch in the startup folder, and moves each processed
' input file into a time-stamped Backup folder. LoadSettingFromSchema reads the file as bracketed
' headers, each followed by one name=value line. Three field-mapping sections instead run until a
' blank line. It fills the form fields and controls that the rest of the class reads.
' RenameThenMoveTheFilesToTheBackupDir puts files under the output path text box that the loader
' fills, so the loaded destination decides where backups land. It names each file with
' RetrieveFileNameNoExtensionNoPath plus a time stamp.
Option Strict Off
Option Explicit On

Imports System.IO

Partial Public Class FrmLanrevio
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns False only when the file is missing. Once the file exists the result is True, even
    ''' if reading stops early on an error.
    ''' </summary>
    Private Function LoadSettingFromSchema() As Boolean

        Dim FileName As String
        Dim SourcePath As String = Nothing
        Dim DestinationPath As String = Nothing

        Dim SettingArray() As String
        Dim lineSetting As String

        Dim IsDBFShipment As Boolean
        Dim IsDBFPackage As Boolean
        Dim IsDBFInvoice As Boolean


        ' One counter is shared by all three mapping sections. It restarts at 0 only on a blank
        ' line, so each section must end with a blank line or the next section continues the
        ' previous numbering.
        Dim index As Integer

        FileName = Application.StartupPath & "\MiscSetting.sch"

        index = 0

        IsDBFShipment = False
        IsDBFPackage = False
        IsDBFInvoice = False

        If File.Exists(FileName) = False Then

            ' The message is shown and nothing else is set, so every field keeps whatever value it
            ' had before the call.
            MessageBox.Show("Error # 1, File " & Application.StartupPath & "\MiscSetting.sch," & vbCrLf & "may corrupted or does not exist, application will terminate", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            LoadSettingFromSchema = False
        Else
            ' Set before reading, so an exception caught below still leaves the result True.
            LoadSettingFromSchema = True
            Dim sr As StreamReader = New StreamReader(FileName)
            Try

                Do While sr.Peek() <> -1
                    ' Headers match regardless of case and surrounding spaces, so "[source file]"
                    ' selects the same branch as "[SOURCE FILE]".
                    lineSetting = Trim(UCase(sr.ReadLine))

                    Select Case lineSetting
                        ' A blank line ends any mapping section. Because this branch clears the
                        ' flags first, the blank line itself is never stored as a mapping.
                        Case ""
                            IsDBFShipment = False
                            IsDBFPackage = False
                            IsDBFInvoice = False
                            index = 0
                        Case "[DELETE OLD SHIPMENTS]"
                            ' The value line is read raw and split on every "=". Only the piece
                            ' after the first "=" is kept, so "Path=a=b" yields "a". A line with
                            ' no "=" makes SettingArray(1) throw, which the Catch reports as Error
                            ' # 2, and the remaining lines are not read.
                            lineSetting = sr.ReadLine
                            SettingArray = Split(lineSetting, "=")
                            ' Val reads leading digits and returns 0 for non-numeric text, so "30
                            ' days" gives 30 and "abc" gives 0.
                            MDeleteOldShipment = CInt(Val(Trim(SettingArray(1))))
                        Case "[SOURCE FILE]"
                            lineSetting = sr.ReadLine
                            SettingArray = Split(lineSetting, "=")
                            SourcePath = Trim(SettingArray(1))
                        Case "[DESTINATION]"
                            lineSetting = sr.ReadLine
                            SettingArray = Split(lineSetting, "=")
                            DestinationPath = Trim(SettingArray(1))
                        Case "[CREATE ORDER.TXT]"
                            lineSetting = sr.ReadLine
                            SettingArray = Split(lineSetting, "=")
                            If UCase(Trim(SettingArray(1))) = "YES" Then
                                Me.CreateOrderTxt.Checked = True
                            Else
                                Me.CreateOrderTxt.Checked = False
                            End If
                        Case "[VERSION CONTROL]"
                            lineSetting = sr.ReadLine
                            SettingArray = Split(lineSetting, "=")
                            ' An empty value leaves Version_Control at its prior value rather than
                            ' blanking it.
                            If Trim(SettingArray(1)) <> "" Then Me.Version_Control = Trim(SettingArray(1))
                        Case "[APPEND TO ORDER.TXT]"
                            lineSetting = sr.ReadLine
                            SettingArray = Split(lineSetting, "=")
                            ' Only "YES" changes this field. Any other value leaves it as it was,
                            ' so it can never be switched back here.
                            If UCase(Trim(SettingArray(1))) = "YES" Then Me.Append_To_OrderTxt = "YES"
                        Case "[CREATE ORDER.TXT FOR THE DATE]"
                            lineSetting = sr.ReadLine
                            SettingArray = Split(lineSetting, "=")
                            ' An empty value or TODAY takes the current date. Anything else goes
                            ' through CDate, which throws on text it cannot read as a date.
                            If Trim(SettingArray(1)) = "" Or UCase(Trim(SettingArray(1))) = "TODAY" Then
                                OrderTxtDate = Format(Now(), "MM/dd/yyyy")
                            Else
                                OrderTxtDate = Format(CDate(Trim(SettingArray(1))), "MM/dd/yyyy")
                            End If
                        Case "[ORDER.TXT DELIMITED CHAR]"
                            lineSetting = sr.ReadLine
                            SettingArray = Split(lineSetting, "=")
                            ' TAB becomes a real tab character. An empty value keeps the earlier
                            ' delimiter, unlike the shipment, package and invoice delimiters
                            ' below, which are set to empty.
                            If UCase(Trim(SettingArray(1))) = "TAB" Then
                                OrderTxtDelimitedChar = vbTab
                            ElseIf UCase(Trim(SettingArray(1))) <> "" Then
                                OrderTxtDelimitedChar = Trim(SettingArray(1))
                            End If
                        Case "[RENAME ORDER.TXT]"
                            lineSetting = sr.ReadLine
                            SettingArray = Split(lineSetting, "=")
                            If Trim(SettingArray(1)) <> "" Then Me.RenameOrderTxt = Trim(SettingArray(1))


                        Case "[SHIPMENT COPY ORIGINAL FILE]"
                            lineSetting = sr.ReadLine
                            SettingArray = Split(lineSetting, "=")
                            ShipmentCopyOriginalFiles = Trim(SettingArray(1))
                        Case "[SHIPMENT DELETE ORIGINAL FILE AFTER COPY]"
                            lineSetting = sr.ReadLine
                            SettingArray = Split(lineSetting, "=")
                            ShipmentDeleteOriginalFiles = UCase(Trim(SettingArray(1)))
                            ' Empty values default to NO here and for the header flags, but to YES
                            ' for the files-in-backup settings.
                            If Trim(ShipmentDeleteOriginalFiles) = "" Then ShipmentDeleteOriginalFiles = "NO"
                        Case "[SHIPMENT FILE NAME AND EXTENTION]"
                            lineSetting = sr.ReadLine
                            SettingArray = Split(lineSetting, "=")
                            ShipmentFile_Name_and_Extention = Trim(SettingArray(1))
                        Case "[SHIPMENT DELIMITED TYPE]"
                            lineSetting = sr.ReadLine
                            SettingArray = Split(lineSetting, "=")
                            If UCase(Trim(SettingArray(1))) = "TAB" Then
                                ShipmentDelimited = vbTab
                            Else
                                ShipmentDelimited = Trim(SettingArray(1))

                            End If
                        Case "[SHIPMENT REMOVE CHARACTER]"
                            lineSetting = sr.ReadLine
                            SettingArray = Split(lineSetting, "=")
                            ShipmentRemoveChar = Trim(SettingArray(1))
                        Case "[SHIPMENT HEADER]"
                            lineSetting = sr.ReadLine
                            SettingArray = Split(lineSetting, "=")
                            Shipment_First_row_contains_column_names = UCase(Trim(SettingArray(1)))
                            If Trim(Shipment_First_row_contains_column_names) = "" Then Shipment_First_row_contains_column_names = "NO"
                        Case "[SHIPMENT FILES IN BACKUP]"
                            lineSetting = sr.ReadLine
                            SettingArray = Split(lineSetting, "=")
                            ShipmentFiles_in_backup = UCase(Trim(SettingArray(1)))
                            If Trim(ShipmentFiles_in_backup) = "" Then ShipmentFiles_in_backup = "YES"
                        Case "[SHIPMENT.DBF]"
                            ' The line after the header is read here, so the block after the
                            ' Select stores it as mapping 0 in this same pass. Later lines fall
                            ' through the Select and are stored by that block until a blank line.
                            IsDBFShipment = True
                            lineSetting = UCase(sr.ReadLine)
                        Case "[PACKAGES COPY ORIGINAL FILE]"
                            lineSetting = sr.ReadLine
                            SettingArray = Split(lineSetting, "=")
                            PackagesCopyOriginalFiles = Trim(SettingArray(1))
                        Case "[PACKAGES DELETE ORIGINAL FILE AFTER COPY]"
                            lineSetting = sr.ReadLine
                            SettingArray = Split(lineSetting, "=")
                            PackagesDeleteOriginalFiles = UCase(Trim(SettingArray(1)))
                            If Trim(PackagesDeleteOriginalFiles) = "" Then PackagesDeleteOriginalFiles = "NO"
                        Case "[PACKAGES FILE NAME AND EXTENTION]"
                            lineSetting = sr.ReadLine
                            SettingArray = Split(lineSetting, "=")
                            PackagesFile_Name_and_Extention = Trim(SettingArray(1))
                        Case "[PACKAGES DELIMITED TYPE]"
                            lineSetting = sr.ReadLine
                            SettingArray = Split(lineSetting, "=")
                            If UCase(Trim(SettingArray(1))) = "TAB" Then
                                PackagesDelimited = vbTab
                            Else
                                PackagesDelimited = Trim(SettingArray(1))
                            End If
                        Case "[PACKAGES REMOVE CHARACTER]"
                            lineSetting = sr.ReadLine
                            SettingArray = Split(lineSetting, "=")
                            PackagesRemoveChar = Trim(SettingArray(1))
                        Case "[PACKAGES HEADER]"
                            lineSetting = sr.ReadLine
                            SettingArray = Split(lineSetting, "=")
                            Packages_First_row_contains_column_names = UCase(Trim(SettingArray(1)))
                            If Trim(Packages_First_row_contains_column_names) = "" Then Packages_First_row_contains_column_names = "NO"
                        Case "[PACKAGES FILES IN BACKUP]"
                            lineSetting = sr.ReadLine
                            SettingArray = Split(lineSetting, "=")
                            PackagesFiles_in_backup = UCase(Trim(SettingArray(1)))
                            If Trim(PackagesFiles_in_backup) = "" Then PackagesFiles_in_backup = "YES"
                        Case "[PACKAGES.DBF]"
                            IsDBFPackage = True
                            lineSetting = UCase(sr.ReadLine)

                        Case "[INVOICE COPY ORIGINAL FILE]"
                            lineSetting = sr.ReadLine
                            SettingArray = Split(lineSetting, "=")
                            InvoiceCopyOriginalFiles = Trim(SettingArray(1))
                        Case "[INVOICE DELETE ORIGINAL FILE AFTER COPY]"
                            lineSetting = sr.ReadLine
                            SettingArray = Split(lineSetting, "=")
                            InvoiceDeleteOriginalFiles = UCase(Trim(SettingArray(1)))
                            If Trim(InvoiceDeleteOriginalFiles) = "" Then InvoiceDeleteOriginalFiles = "NO"
                        Case "[INVOICE FILE NAME AND EXTENTION]"
                            lineSetting = sr.ReadLine
                            SettingArray = Split(lineSetting, "=")
                            InvoiceFile_Name_and_Extention = Trim(SettingArray(1))
                        Case "[INVOICE DELIMITED TYPE]"
                            lineSetting = sr.ReadLine
                            SettingArray = Split(lineSetting, "=")
                            If UCase(Trim(SettingArray(1))) = "TAB" Then
                                InvoiceDelimited = vbTab
                            Else
                                InvoiceDelimited = Trim(SettingArray(1))
                            End If
                        Case "[INVOICE REMOVE CHARACTER]"
                            lineSetting = sr.ReadLine
                            SettingArray = Split(lineSetting, "=")
                            InvoiceRemoveChar = Trim(SettingArray(1))
                        Case "[INVOICE HEADER]"
                            lineSetting = sr.ReadLine
                            SettingArray = Split(lineSetting, "=")
                            Invoice_First_row_contains_column_names = UCase(Trim(SettingArray(1)))
                            If Trim(Invoice_First_row_contains_column_names) = "" Then Invoice_First_row_contains_column_names = "NO"
                        Case "[INVOICE FILES IN BACKUP]"
                            lineSetting = sr.ReadLine
                            SettingArray = Split(lineSetting, "=")
                            InvoiceFiles_in_backup = UCase(Trim(SettingArray(1)))
                            If Trim(InvoiceFiles_in_backup) = "" Then InvoiceFiles_in_backup = "YES"
                        Case "[INVOICE.DBF]"
                            IsDBFInvoice = True
                            lineSetting = UCase(sr.ReadLine)
                    End Select

                    ' Mapping values are uppercased and trimmed. A single non-empty value marks
                    ' the whole section as mapped.
                    If IsDBFShipment = True Then
                        SettingArray = Split(lineSetting, "=")
                        ShipmentDBF(index) = Trim(SettingArray(1))
                        If ShipmentDBF(index) <> "" Then ShipmentIsFieldMapped = True
                        index = index + 1
                    End If
                    If IsDBFPackage = True Then
                        SettingArray = Split(lineSetting, "=")
                        PackageDBF(index) = Trim(SettingArray(1))
                        If PackageDBF(index) <> "" Then PackagesIsFieldMapped = True
                        index = index + 1
                    End If
                    If IsDBFInvoice = True Then
                        SettingArray = Split(lineSetting, "=")
                        InvoiceDBF(index) = Trim(SettingArray(1))
                        If InvoiceDBF(index) <> "" Then InvoiceIsFieldMapped = True
                        index = index + 1
                    End If

                Loop
                ' The paths reach the text boxes only if the loop ends without an exception. A
                ' header that is absent leaves its path as Nothing.
                txt_Input_Path.Text = SourcePath
                txt_Output_Path.Text = DestinationPath
            Catch E As Exception

                MessageBox.Show("Error # 2, " & E.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally

                ' Runs whether or not reading failed, so the reader is closed even after Error #
                ' 2.
                sr.Close() : sr = Nothing
            End Try
        End If

        Return LoadSettingFromSchema
    End Function

    ''' <summary>
    ''' The header flag is expected as the uppercased YES or NO that the loader stores. Any other
    ''' value skips both the header adjustment and the status label.
    ''' </summary>
    Private Sub RenameThenMoveTheFilesToTheBackupDir(ByVal fname As String, ByVal BackUp_First_row_contains_column_names As String, ByVal TypeOfFileSHP As Char)
        Dim BackupDir As String
        Dim BackupFileName As String

        BackupDir = txt_Output_Path.Text & "\" & "Backup"
        Me.CountLbl.Text = ""
        ' The name is the type character, the base name, an underscore, a stamp to hundredths of a
        ' second, then the last four characters of fname. For example, "C:\in\ship01.txt" with
        ' type S becomes "Sship01_<stamp>.txt". File.Move throws if the target exists, so the
        ' stamp is what keeps repeated names apart.
        BackupFileName = BackupDir & "\" & RetrieveFileNameNoExtensionNoPath(fname, TypeOfFileSHP) & "_" & Format(Now(), "MMddyyyy_HHmmssff") & Microsoft.VisualBasic.Right(fname, 4)

        ' The start-up purge makes the folder; with the purge off it is made here.
        System.IO.Directory.CreateDirectory(BackupDir)
        System.IO.File.Move(fname, BackupFileName) 'move the received file to backup folder and rename it
        ' When the file had a header row, one is taken off RecordCount so it counts data rows
        ' only.
        If BackUp_First_row_contains_column_names = "YES" Then RecordCount = RecordCount - 1

        ' And binds tighter than Or. With a header, the label updates only if data rows remain.
        ' Without one, it updates even for zero records.
        If BackUp_First_row_contains_column_names = "YES" And RecordCount > 0 Or BackUp_First_row_contains_column_names = "NO" Then
            Me.LblRecordProcess.Text = "Last transfer was " & Format(Now(), "MMM dd, yyyy @ hh:mm tt") & " " & RecordCount & " record(s) was processed"

        End If
    End Sub

    ''' <summary>
    ''' Returns the bare file name with its last four characters cut off, prefixed by the type
    ''' character.
    ''' </summary>
    Private Function RetrieveFileNameNoExtensionNoPath(ByVal PathAndFileNameWithExtension As String, ByVal TypeOfFileSHP As Char) As String
        Dim tempFile() As String

        ' Only the system's directory separator is treated as a separator, so the last segment is
        ' the file name with its extension.
        tempFile = Split(PathAndFileNameWithExtension, System.IO.Path.DirectorySeparatorChar)
        RetrieveFileNameNoExtensionNoPath = tempFile(UBound(tempFile))

        ' The last four characters are assumed to be a dot and a three-letter extension. For
        ' example, "ship01.txt" with type S gives "Sship01". A name shorter than four characters
        ' makes Left throw.
        RetrieveFileNameNoExtensionNoPath = TypeOfFileSHP & Trim(Microsoft.VisualBasic.Left(RetrieveFileNameNoExtensionNoPath, RetrieveFileNameNoExtensionNoPath.Length - 4))

    End Function

End Class
