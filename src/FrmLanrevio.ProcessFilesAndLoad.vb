' Three routines import shipment, package and invoice files from the input folder, each first
' optionally copying files in from an original location. Each file goes to LocateData and is then
' renamed and moved to backup only if MoveFileToBackup is still True. MoveFileToBackup is shared
' form state: each routine sets it True before LocateData, so LocateData can clear it to keep that
' file in place. The load handler checks the schema and misc settings, closes the form if either
' fails, optionally purges old records, and restores the timer schedule.
Option Strict Off
Option Explicit On

Imports System.Security.AccessControl
Imports System.Data.OleDb
Imports ADODB
Imports System.Data.SqlClient
Imports System.Data.Odbc
Imports Microsoft.VisualBasic.FileIO
Imports VB = Microsoft.VisualBasic
Imports System.Threading

Partial Public Class FrmLanrevio
    Inherits System.Windows.Forms.Form

    Private Sub ProcessShipment()
        '************************************************************************************
        ' Purpose: The source are put in the Original folder if you want to copy them
        ' into the SourceDirectory and then proceed with importing 
        '************************************************************************************
        If Not ShipmentCopyOriginalFiles = "" Then
            ' The copy runs before the folder is listed, so files copied here are imported in the
            ' same pass.
            CopyFilesFromOriginalToSourceDirectory(ShipmentCopyOriginalFiles, ShipmentFile_Name_and_Extention, ShipmentDeleteOriginalFiles)
        End If
        Dim FileName As String
        For Each FileName In System.IO.Directory.GetFiles(txt_Input_Path.Text, ShipmentFile_Name_and_Extention)

            ' A file is imported when the setting is "YES", or when it is "NO" and no file exists
            ' whose name is RetrieveFileNameNoExtensionNoPath's result plus the last four
            ' characters of the pattern (for "*.csv" that suffix is ".csv"). Any other setting
            ' value, including empty, sends every matching file to deletion.
            If (ShipmentFiles_in_backup = "YES") OrElse
              (ShipmentFiles_in_backup = "NO" AndAlso
               Not FileExists(RetrieveFileNameNoExtensionNoPath(FileName, "S"c) & Microsoft.VisualBasic.Right(ShipmentFile_Name_and_Extention, 4))) Then
                ' Lets the form repaint and handle input between files.
                System.Windows.Forms.Application.DoEvents()
                MoveFileToBackup = True
                LocateData("Shipment", FileName, ShipmentFile_Name_and_Extention, Shipment_First_row_contains_column_names, ShipmentRemoveChar)
                ' The "S" flag is passed to the rename step here, matching the one used in the
                ' existence check above.
                If MoveFileToBackup = True Then RenameThenMoveTheFilesToTheBackupDir(FileName, Shipment_First_row_contains_column_names, "S"c)

            Else
                ' Files that fail the test are removed without being imported.
                System.IO.File.Delete(FileName)
            End If
        Next
    End Sub

    Private Sub ProcessPackage()
        '************************************************************************************
        ' Purpose: The source are put in the Original folder if you want to copy them
        ' into the SourceDirectory and then proceed with importing 
        '************************************************************************************
        If Not PackagesCopyOriginalFiles = "" Then
            CopyFilesFromOriginalToSourceDirectory(PackagesCopyOriginalFiles, PackagesFile_Name_and_Extention, PackagesDeleteOriginalFiles)
        End If
        Dim FileName As String
        For Each FileName In System.IO.Directory.GetFiles(txt_Input_Path.Text, PackagesFile_Name_and_Extention)
            ' Uses And rather than AndAlso, so FileExists is evaluated even when the setting is
            ' "YES"; the outcome matches the shipment test.
            If (PackagesFiles_in_backup = "YES") OrElse
              (PackagesFiles_in_backup = "NO" And Not FileExists(RetrieveFileNameNoExtensionNoPath(FileName, "P"c) & Microsoft.VisualBasic.Right(PackagesFile_Name_and_Extention, 4))) Then
                System.Windows.Forms.Application.DoEvents()
                MoveFileToBackup = True
                LocateData("Packages", FileName, PackagesFile_Name_and_Extention, Packages_First_row_contains_column_names, PackagesRemoveChar)
                If MoveFileToBackup = True Then RenameThenMoveTheFilesToTheBackupDir(FileName, Packages_First_row_contains_column_names, "P"c)
            Else
                ' As with shipments, rejected package files are deleted unimported.
                System.IO.File.Delete(FileName)
            End If
        Next
    End Sub

    Private Sub ProcessInvoice()
        '************************************************************************************
        ' Purpose: The source are put in the Original folder if you want to copy them
        ' into the SourceDirectory and then proceed with importing 
        '************************************************************************************
        If Not InvoiceCopyOriginalFiles = "" Then
            CopyFilesFromOriginalToSourceDirectory(InvoiceCopyOriginalFiles, InvoiceFile_Name_and_Extention, InvoiceDeleteOriginalFiles)
        End If
        Dim FileName As String
        For Each FileName In System.IO.Directory.GetFiles(txt_Input_Path.Text, InvoiceFile_Name_and_Extention)
            ' Same test as for shipments, with the "I" flag.
            If (InvoiceFiles_in_backup = "YES") OrElse
              (InvoiceFiles_in_backup = "NO" And Not FileExists(RetrieveFileNameNoExtensionNoPath(FileName, "I"c) & Microsoft.VisualBasic.Right(InvoiceFile_Name_and_Extention, 4))) Then
                System.Windows.Forms.Application.DoEvents()
                MoveFileToBackup = True
                LocateData("Invoice", FileName, InvoiceFile_Name_and_Extention, Invoice_First_row_contains_column_names, InvoiceRemoveChar)
                If MoveFileToBackup = True Then RenameThenMoveTheFilesToTheBackupDir(FileName, Invoice_First_row_contains_column_names, "I"c)
            Else
                System.IO.File.Delete(FileName)
            End If
        Next
    End Sub

    Private Sub FrmLanrevio_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        LblRecordProcess.Text = ""
        CountLbl.Text = ""
        ' Or evaluates both checks even when the first already failed, so MiscSettingOK always
        ' runs.
        If Not LoadSettingFromSchema() Or Not MiscSettingOK() Then
            Me.Close()
            Exit Sub
        ElseIf MDeleteOldShipment > 0 Then
            RemoveOldShipmentPackagesInvoiceandCreateBackupDir()
        End If
        ' The saved schedule is loaded whether or not the purge runs.
        Dim TimerSettingFile As String
        ' The file is looked for beside the executable, while LoadTheTimerSetting is given only
        ' its name.
        TimerSettingFile = System.Windows.Forms.Application.StartupPath & "\TimerSetting.txt"
        If System.IO.File.Exists(TimerSettingFile) = True Then
            LoadTheTimerSetting("TimerSetting.txt")
        Else
            ' Without a saved schedule, automatic processing stays off and the checkbox shows
            ' that.
            TimerAutoProcess.Enabled = False
            TimerCheckBox.Checked = False
        End If
    End Sub

End Class
