' Reads a sectioned timer settings file from the application folder, sets up the auto-process
' timer from it, and runs the data transfer from a button. LoadTheTimerSetting fills shared fields
' (the run days and times, run mode, excluded time window) and then calls PerformTimerSetUp to
' start the timer. BtnTransferData_Click checks inputs with FilesExistMapIsOk, then processes
' shipments first, then packages and invoices only when they are mapped and their DBF exists.
Imports System.IO
Imports System.Data.SqlClient
Imports ADODB
Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Net.Mail
Imports Microsoft.Office.Interop

Partial Public Class FrmLanrevio
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every line is trimmed and uppercased before it is matched, and a blank line ends a [DAYS] or
    ''' [AT] list. A line without "=" where a value is expected makes line(1) throw, and the Finally
    ''' block still closes the reader.
    ''' </summary>
    Private Sub LoadTheTimerSetting(ByVal TimerSetUpFileNameTxt As String)
        Dim TimerLine As String
        Dim FileLoc As String
        Dim I As Integer
        Dim Days As Boolean
        Dim At As Boolean
        Dim line() As String
        Dim IntervalMinutes As Integer


        FileLoc = Application.StartupPath & "\" & TimerSetUpFileNameTxt
        If File.Exists(FileLoc) Then

            Dim objStreamReader As StreamReader
            objStreamReader = New StreamReader(FileLoc)
            I = 0
            IntervalMinutes = 1

            Days = False
            At = False

            Try
                Do While objStreamReader.Peek() <> -1
                    TimerLine = objStreamReader.ReadLine()
                    TimerLine = Trim(UCase(TimerLine))
                    Select Case TimerLine
                        Case ""
                            Days = False
                            At = False
                        Case "[TIMER]"
                            TimerLine = objStreamReader.ReadLine()
                            TimerLine = Trim(UCase(TimerLine))
                            line = Split(TimerLine, "=")
                            TimerCheckBox.Checked = Convert.ToBoolean(Trim(line(1)))
                        Case "[DAYS]"
                            I = 0
                            Days = True
                            ' The line read here is the first entry, and it is stored by the Days
                            ' block below in this same pass. It skips the trim and uppercase
                            ' applied to later entries.
                            TimerLine = objStreamReader.ReadLine()
                        Case "[AT]"
                            I = 0
                            At = True
                            TimerLine = objStreamReader.ReadLine()
                        ' This section expects fixed lines after the header: the interval, then
                        ' the exclude flag, then a start line and an end line only when the flag
                        ' is YES. Val yields 0 for non-numeric text.
                        Case "[FREQUENTLY]"
                            TimerLine = objStreamReader.ReadLine()
                            TimerLine = Trim(UCase(TimerLine))
                            line = Split(TimerLine, "=")
                            IntervalMinutes = Val(Trim(line(1)))

                            TimerLine = objStreamReader.ReadLine()
                            TimerLine = Trim(UCase(TimerLine))
                            line = Split(TimerLine, "=")

                            RunAtOrFrequently = "FREQUENTLY"
                            Exclude_Time = UCase(Trim(line(1)))

                            If Exclude_Time = "YES" Then
                                TimerLine = objStreamReader.ReadLine()
                                TimerLine = Trim(UCase(TimerLine))
                                line = Split(TimerLine, "=")
                                DPicker_StartTime = Trim(line(1))

                                TimerLine = objStreamReader.ReadLine()
                                TimerLine = Trim(UCase(TimerLine))
                                line = Split(TimerLine, "=")
                                DPicker_EndTime = Trim(line(1))
                            End If
                    End Select
                    If Days Then
                        line = Split(TimerLine, "=")
                        T_Days(I) = Trim(line(0))
                        I += 1
                    End If
                    If At Then
                        line = Split(TimerLine, "=")
                        ' Each [AT] entry sets the mode to "AT", so an [AT] list that comes after
                        ' [FREQUENTLY] overrides it.
                        RunAtOrFrequently = "AT"
                        T_AT(I) = Trim(line(0))
                        I += 1
                    End If
                Loop

                ' This runs only after the whole file is read. If no [FREQUENTLY] section was
                ' seen, IntervalMinutes keeps its default of 1.
                PerformTimerSetUp(TimerSetUpFileNameTxt, IntervalMinutes)
            Finally
                objStreamReader.Close()
                objStreamReader = Nothing
            End Try
        End If

    End Sub

    ''' <summary>
    ''' The interval arrives as a String and is converted to a number implicitly. For example, 5
    ''' minutes gives 5*60*1000 = 300000 ms. The timer is started only when the settings left the
    ''' checkbox ticked.
    ''' </summary>
    Private Sub PerformTimerSetUp(ByVal TimerSetUpFileNameTxt As String, ByVal IntervalMinutes As String)
        If TimerCheckBox.Checked Then
            TimerAutoProcess.Interval = (IntervalMinutes * 60) * 1000
            TimerAutoProcess.Enabled = True
        End If

    End Sub

    Private Sub BtnTransferData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnTransferData.Click

        ' The timer and controls are disabled so that no timer tick or second click starts a
        ' transfer while this one runs.
        TimerAutoProcess.Enabled = False
        BtnTransferData.Enabled = False
        TimerCheckBox.Enabled = False

        If FilesExistMapIsOk() Then
            ProcessShipment()

            If PackagesIsFieldMapped And System.IO.File.Exists(txt_Output_Path.Text & "\Package.DBF") Then
                ProcessPackage()
            End If

            If InvoiceIsFieldMapped And System.IO.File.Exists(txt_Output_Path.Text & "\Invoice.DBF") Then
                ProcessInvoice()
            End If

            ' The status label with the record count is updated only when an order text file is
            ' produced.
            If CreateOrderTxt.Checked = True Then
                CreateOrderTxtFile()
                CountLbl.Text = ""
                LblRecordProcess.Text = "Last transfer was " & Format(Now, "MMM dd, yyyy @ hh:mm tt") & " " & RecordCount & " record(s) was processed"
            End If
        Else

            MessageBox.Show("There was an error, make sure all exist " & vbCrLf & _
                vbCrLf & _
                "1. Shipment.DBF, Package.DBF or Invoice.DBF exist at the following directory " & txt_Output_Path.Text & vbCrLf & _
                "2. Shipment must be mapped " & vbCrLf & _
                "3. Check the Schema file " & vbCrLf & _
                "4. The file extension exist in the Schema " & vbCrLf & _
                "5. If Package been mapped make sure SHIPMENTID is mapped" & vbCrLf & _
                "6. If Invoice been mapped make sure SHIPMENTID is mapped" & vbCrLf & _
                "7. Delimeted exist" & vbCrLf & vbCrLf & _
                "process will terminate", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Clearing the checkbox stops automatic runs after a failed check, because the timer
            ' is restarted below only while it is checked.
            TimerCheckBox.Checked = False
        End If



        If TimerCheckBox.Checked Then
            TimerAutoProcess.Enabled = True
        End If
        BtnTransferData.Enabled = True
        TimerCheckBox.Enabled = True
        BtnTransferData.Focus()
    End Sub



    ''' <summary>
    ''' And binds tighter than Or, so a delimiter is required only for files not ending in XLS. For
    ''' example, "ship.csv" with a blank delimiter fails, while "ship.xls" passes. Or does not
    ''' short-circuit, so every test is evaluated.
    ''' </summary>
    Private Function FilesExistMapIsOk() As Boolean
        FilesExistMapIsOk = True

        ' Shipment
        If (Not ShipmentIsFieldMapped) Or _
            (Not System.IO.File.Exists(txt_Output_Path.Text & "\Shipment.DBF")) Or _
                (Trim(ShipmentFile_Name_and_Extention) = "") Or _
                    (UCase(Strings.Right(ShipmentFile_Name_and_Extention, 3)) <> "XLS") And (Trim(ShipmentDelimited) = "") Then
            FilesExistMapIsOk = False
        End If

        ' Package
        If PackagesIsFieldMapped Then
            ' Package and invoice are checked only when they are mapped. Each also needs the first
            ' entry of its DBF field array to be non-blank.
            If (Not System.IO.File.Exists(txt_Output_Path.Text & "\Package.DBF")) Or _
                (Trim(PackagesFile_Name_and_Extention) = "") Or (Trim(PackageDBF(0)) = "") Or _
                (UCase(Strings.Right(PackagesFile_Name_and_Extention, 3)) <> "XLS") And (Trim(PackagesDelimited = "")) Then
                FilesExistMapIsOk = False
            End If
        End If

        ' Invoice
        If InvoiceIsFieldMapped Then
            If (Not System.IO.File.Exists(txt_Output_Path.Text & "\Invoice.DBF")) Or _
                (Trim(InvoiceFile_Name_and_Extention) = "") Or (Trim(InvoiceDBF(0)) = "") Or _
                    (UCase(Strings.Right(InvoiceFile_Name_and_Extention, 3)) <> "XLS") And (Trim(InvoiceDelimited) = "") Then
                FilesExistMapIsOk = False
            End If
        End If
    End Function

End Class
