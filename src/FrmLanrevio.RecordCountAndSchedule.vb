' Decides whether a scheduled delivery should run now and counts shipment rows. Validate_Delivery
' first matches today against T_Days. It then either matches the current minute against T_AT, or,
' when Exclude_Time is YES, uses IsDayTime_D to block runs inside the picked window.
Option Strict Off
Option Explicit On
Imports System.Data.OleDb
Imports ADODB
Partial Public Class FrmLanrevio
	Inherits System.Windows.Forms.Form
	
	'--- the connection object to use with the Database file
	
    Private Function GetTheRecordCount(ByVal RTableName As String, ByVal RFilter As Long) As Integer
        Dim CountSQLExpr As String
        Dim RecCount As Integer
        Dim ExpRSADODB As ADODB.Recordset = New ADODB.Recordset
        Try

            ' RFilter is wrapped in quotes, so ShipmentID is compared as text, and the table name
            ' is joined in as given.
            CountSQLExpr = "SELECT Count(ShipmentID) as TheRecordCountForTable from " & RTableName & " Where ShipmentID ='" & RFilter & "';"

            ExpRSADODB = ConnDBF.Execute(CountSQLExpr)

            ' Count yields a single row holding the total. If any step throws, the message is
            ' shown and 0 is returned, since RecCount starts at 0.
            RecCount = ExpRSADODB.Fields("TheRecordCountForTable").Value

        Catch ex As Exception
            MessageBox.Show("Error # 20 " + ex.Message, "Error", _
                                 MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' The recordset is closed only when Execute opened one, so a failed query does not
            ' throw again here.
            If ExpRSADODB.State = ADODB.ObjectStateEnum.adStateOpen Then
                ExpRSADODB.Close()
            End If
        End Try


        Return RecCount
    End Function


    ''' <summary>
    ''' Returns 1 for a true field and 0 otherwise.
    ''' </summary>
    Private Function ConvertBToInt(ByVal ConvertBooleanField As Object) As Integer
        ' A null field counts as False.
        Return Convert.ToInt16(Not IsDBNull(ConvertBooleanField) AndAlso CBool(ConvertBooleanField))

    End Function

    Private Function Validate_Delivery() As Boolean
        Dim I As Integer
        Dim Run_Days As Boolean
        Dim Run_AT As Boolean


        Run_Days = False


        For I = 0 To 6
            ' DayOfWeek.ToString gives the English name, such as Monday, so T_Days must hold those
            ' names; case and outer spaces are ignored.
            If UCase(Trim(System.DateTime.Now.DayOfWeek.ToString())) = UCase(Trim(T_Days(I))) Then
                Run_Days = True
            End If
        Next

        If Run_Days And RunAtOrFrequently = "AT" Then
            ' T_AT needs at least 96 entries. The list writes 1:00 to 9:45 without a leading zero, so
            ' each entry is padded to "HH:mm". An exact minute match runs only when checked within
            ' that minute.
            For I = 0 To 95

                If Trim(Format(Now, "HH:mm")) = Trim(T_AT(I)).PadLeft(5, "0"c) Then

                    Run_AT = True
                End If

            Next
        ElseIf Run_Days = True Then
            ' Run_AT starts False, so an Exclude_Time value other than NO or YES never runs.
            If Exclude_Time = "NO" Then
                Run_AT = True
            ElseIf Exclude_Time = "YES" Then
                If IsDayTime_D(DPicker_StartTime, DPicker_EndTime) = False Then
                    Run_AT = True
                End If
            End If
        End If

        Return Run_AT

    End Function

    Private Function IsDayTime_D(ByVal start_Time_D As DateTime, ByVal end_Time_D As DateTime) As Boolean
        ' With start before end, the result is True only inside the inclusive tick range.
        ' Otherwise the range wraps, and the result is True at or after start or at or before end.
        If start_Time_D < end_Time_D Then
            If System.DateTime.Now.TimeOfDay.Ticks >= New TimeSpan(start_Time_D.Ticks).Ticks AndAlso _
                System.DateTime.Now.TimeOfDay.Ticks <= New TimeSpan(end_Time_D.Ticks).Ticks Then
                Return True
            End If
        Else
            If Not (System.DateTime.Now.TimeOfDay.Ticks < New TimeSpan(start_Time_D.Ticks).Ticks AndAlso _
                    System.DateTime.Now.TimeOfDay.Ticks > New TimeSpan(end_Time_D.Ticks).Ticks) Then
                Return True
            End If
        End If

        Return False
    End Function


End Class
