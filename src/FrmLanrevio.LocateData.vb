' Reads an input file row by row and passes each row as a delimited string to the shipment,
' packages or invoice loader chosen by ProcessFile. Non-XLS files are read line by line; XLS files
' are read through Excel automation, with each row's cells joined by commas. The DBF connection is
' opened before any reading and closed in the outer Finally, together with the reader. Any caught
' error clears MoveFileToBackup and shows a numbered message.
Imports System.IO
Imports ADODB

Partial Public Class FrmLanrevio
    Inherits System.Windows.Forms.Form

    Private Sub LocateData(ByVal ProcessFile As String, ByVal f_name As String, ByVal TheFileNameAndExtention As String, ByVal First_row_contains_column_names As String, ByVal RemoveChar As String)
        Dim TextLine As String
        Dim objReader As New System.IO.StreamReader(f_name, System.Text.Encoding.Default)

        OpenDBFConnection()

        Try
            ' The choice uses only the last three characters, case-insensitive: "a.XLS" takes the
            ' Excel path, while "a.xlsx" ends in "LSX" and is read as text.
            If UCase(Microsoft.VisualBasic.Right(TheFileNameAndExtention, 3)) <> "XLS" Then
                '---OPEN TEXT FILE AND DISPATCH DATA TO THE APPROPRIATE DBF FILE
                Me.RecordCount = 0
                Do While objReader.Peek() <> -1
                    ' The header line is discarded but still counted, so with a header and 3 data
                    ' lines the label ends at 4.
                    If First_row_contains_column_names = "YES" And Me.RecordCount = 0 Then
                        objReader.ReadLine()
                        Me.RecordCount += 1
                    Else
                        ' Interlocked.Increment returns the incremented value, so the label
                        ' already includes the line about to be read.
                        CountLbl.Text = CStr(System.Threading.Interlocked.Increment(Me.RecordCount))
                        TextLine = objReader.ReadLine()
                        If ProcessFile = "Shipment" Then
                            ' Text rows use each type's own delimiter field, but Excel rows below
                            ' always use a comma.
                            LoadDataToShipmentDBF(TextLine, Me.ShipmentDelimited, RemoveChar)
                        ElseIf ProcessFile = "Packages" Then
                            LoadDataToPackagesDBF(TextLine, Me.PackagesDelimited, RemoveChar)
                        Else
                            LoadDataToInvoiceDBF(TextLine, Me.InvoiceDelimited, RemoveChar)
                        End If
                    End If
                Loop
            Else
                '---OPEN EXCEL FILE AND DISPATCH DATA TO THE APPROPRIATE DBF FILE
                Dim oXL As Excel.Application
                Dim oSheet As Excel.Worksheet
                Dim oRng As Excel.Range
                Dim intLoop1 As Integer
                Dim intCount As Integer

                oXL = New Excel.Application
                Dim ErrMsg As String

                intCount = 0
                Try
                    ' As in text files, "YES" skips the first row as a header.
                    oXL.Workbooks.Open(f_name)
                    ' intCount is the 1-based row index into UsedRange: 1, or 2 when the header is
                    ' skipped. With 10 used rows and a header, rows 2 to 10 are loaded.
                    intCount = intCount + 1
                    If First_row_contains_column_names = "YES" Then intCount = intCount + 1
                    oSheet = oXL.Sheets(1)
                    oRng = oSheet.UsedRange

                    Do Until intCount = oRng.Rows.Count + 1
                        intLoop1 = 1
                        For intLoop1 = 1 To oRng.Columns.Count
                            ' Column 1 starts a new TextLine, which replaces the previous row's
                            ' text.
                            If intLoop1 = 1 Then
                                TextLine = oRng.Cells(intCount, intLoop1).Value
                            Else
                                TextLine = TextLine & "," & oRng.Cells(intCount, intLoop1).Value
                            End If
                        Next

                        If ProcessFile = "Shipment" Then
                            LoadDataToShipmentDBF(TextLine, ",", RemoveChar)
                        ElseIf ProcessFile = "Packages" Then
                            LoadDataToPackagesDBF(TextLine, ",", RemoveChar)
                        Else
                            LoadDataToInvoiceDBF(TextLine, ",", RemoveChar)
                        End If

                        intCount = intCount + 1
                    Loop
                Catch ex As Exception
                    Me.MoveFileToBackup = False
                    ErrMsg = "Error # 3, " & ex.Message
                    MessageBox.Show(ErrMsg, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Finally
                    ' Excel is quitting in Finally, so it closes on both success and error.
                    oXL.Quit()
                    oXL = Nothing
                End Try
            End If
        Catch ex As Exception
            Dim ErrMsg As String
            Me.MoveFileToBackup = False
            ErrMsg = "Error # 4, " & ex.Message
            MessageBox.Show(ErrMsg, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Runs for both paths, releasing the reader and the connection from OpenDBFConnection.
            objReader.Close()
            objReader = Nothing
            ConnDBF.Close()
            ConnDBF = Nothing
        End Try

    End Sub

End Class
