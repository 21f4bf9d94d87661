Imports ADODB 
Imports System.Windows.Forms.Form
Imports System.Threading
Imports System.IO
Imports System.Drawing.Printing
Imports Excel = Microsoft.Office.Interop.Excel 

Partial Public Class FrmLanrevio
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "
#End Region


    ''' <summary>
    ''' Runs on a single-threaded apartment thread, which Windows Forms and the COM-based ADODB and
    ''' Excel interop objects imported here require; Application.Run shows the form and keeps the
    ''' message loop going until the form closes.
    ''' </summary>
    <STAThread()> Shared Sub Main()

        Application.Run(New FrmLanrevio())

    End Sub

    Public Sub New()
        ' The base Form is built first so that InitializeComponent can add controls to it and set
        ' its properties.
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call


    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The container is disposed only on an explicit Dispose call, not from the finalizer path.
        ' The timer is created with Me.components as its container, so disposing the container
        ' also stops and releases TimerAutoProcess.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents LblRecordProcess As System.Windows.Forms.Label
    ''' <summary>
    ''' The designer sets a 60000 ms interval, one tick a minute.
    ''' </summary>
    Friend WithEvents TimerAutoProcess As System.Windows.Forms.Timer
    Friend WithEvents TimerCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents CountLbl As System.Windows.Forms.Label
    Friend WithEvents BtnTransferData As System.Windows.Forms.Button
    Friend WithEvents txt_Output_Path As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txt_Input_Path As System.Windows.Forms.TextBox
    Dim UserMadeSomeChanges As Boolean = False
    ''' <summary>
    ''' A single connection object is created along with the form, and every use of ConnDBF in this
    ''' form shares it.
    ''' </summary>
    Dim ConnDBF As ADODB.Connection = New ADODB.ConnectionClass
    ''' <summary>
    ''' These hold uppercased YES or NO. An empty setting becomes NO when loaded.
    ''' </summary>
    Dim RunProcess, RunTheProcessAt As String, Shipment_First_row_contains_column_names As String = "NO"
    Dim Packages_First_row_contains_column_names As String = "NO", Invoice_First_row_contains_column_names As String = "NO"
    Dim ShipmentFile_Name_and_Extention, ShipmentDelimited As String, ShipmentRemoveChar As String = "", PackagesRemoveChar As String = ""
    Dim InvoiceRemoveChar As String = "", PackagesFile_Name_and_Extention, PackagesDelimited, InvoiceFile_Name_and_Extention As String
    Dim InvoiceDelimited As String
    ''' <summary>
    ''' Bounds are highest indexes, so these hold 145, 22 and 15 elements.
    ''' </summary>
    Dim ShipmentDBF(144), PackageDBF(21), InvoiceDBF(14) As String
    Dim RecordCount, MDeleteOldShipment As Integer
    Dim MoveFileToBackup As Boolean = True
    Dim ShipmentCopyOriginalFiles As String = "", PackagesCopyOriginalFiles As String = ""
    Dim InvoiceCopyOriginalFiles As String = "", ShipmentFiles_in_backup, PackagesFiles_in_backup, InvoiceFiles_in_backup As String
    Dim ShipmentDeleteOriginalFiles As String = "NO", PackagesDeleteOriginalFiles As String = "NO", InvoiceDeleteOriginalFiles As String = "NO"
    Dim ShipmentIsFieldMapped As Boolean = False, PackagesIsFieldMapped As Boolean = False, InvoiceIsFieldMapped As Boolean = False
    Dim OrderTxtDelimitedChar As String = ","
    ''' <summary>
    ''' Evaluated once when the form is created, so it keeps that day's date if the form stays open
    ''' past midnight.
    ''' </summary>
    Dim RenameOrderTxt As String = "Order.txt", Append_To_OrderTxt As String = "NO", OrderTxtDate As String = Format(Now(), "MM/dd/yyyy")
    Dim Version_Control As String = "5"
    ''' <summary>
    ''' As with the arrays above, these bounds are highest indexes, so T_Days holds 8 elements and
    ''' T_AT holds 97.
    ''' </summary>
    Dim T_Days(7) As String
    Dim T_AT(96) As String
    Dim RunAtOrFrequently, Exclude_Time, DPicker_StartTime, DPicker_EndTime As String
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents CreateOrderTxt As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Shared, so it has one value for the whole program and can be read without a form instance.
    ''' The click handler sets it back to TimerSetting.txt before every setup dialog, which
    ''' overwrites any value set elsewhere.
    ''' </summary>
    Public Shared TimerSetUpFileName As String = "TimerSetting.txt"
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox


    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FrmLanrevio))
        Me.LblRecordProcess = New System.Windows.Forms.Label
        Me.TimerAutoProcess = New System.Windows.Forms.Timer(Me.components)
        Me.TimerCheckBox = New System.Windows.Forms.CheckBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.CountLbl = New System.Windows.Forms.Label
        Me.BtnTransferData = New System.Windows.Forms.Button
        Me.txt_Output_Path = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.txt_Input_Path = New System.Windows.Forms.TextBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.CreateOrderTxt = New System.Windows.Forms.CheckBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.Panel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'LblRecordProcess
        '
        Me.LblRecordProcess.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblRecordProcess.ForeColor = System.Drawing.Color.ForestGreen
        Me.LblRecordProcess.Location = New System.Drawing.Point(16, 161)
        Me.LblRecordProcess.Name = "LblRecordProcess"
        Me.LblRecordProcess.Size = New System.Drawing.Size(448, 18)
        Me.LblRecordProcess.TabIndex = 19
        Me.LblRecordProcess.Text = "Num"
        '
        'TimerAutoProcess
        '
        Me.TimerAutoProcess.Interval = 60000
        '
        'TimerCheckBox
        '
        Me.TimerCheckBox.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TimerCheckBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TimerCheckBox.ForeColor = System.Drawing.Color.SteelBlue
        Me.TimerCheckBox.Location = New System.Drawing.Point(10, 27)
        Me.TimerCheckBox.Name = "TimerCheckBox"
        Me.TimerCheckBox.Size = New System.Drawing.Size(168, 22)
        Me.TimerCheckBox.TabIndex = 13
        Me.TimerCheckBox.Text = "Process the file(s)"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(19, 119)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(92, 19)
        Me.Label2.TabIndex = 17
        Me.Label2.Text = "Destination"
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.CountLbl)
        Me.Panel1.Location = New System.Drawing.Point(8, 183)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(456, 32)
        Me.Panel1.TabIndex = 11
        '
        'CountLbl
        '
        Me.CountLbl.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CountLbl.Location = New System.Drawing.Point(8, 8)
        Me.CountLbl.Name = "CountLbl"
        Me.CountLbl.Size = New System.Drawing.Size(440, 16)
        Me.CountLbl.TabIndex = 2
        Me.CountLbl.Text = "0"
        Me.CountLbl.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'BtnTransferData
        '
        Me.BtnTransferData.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BtnTransferData.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnTransferData.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnTransferData.Location = New System.Drawing.Point(152, 295)
        Me.BtnTransferData.Name = "BtnTransferData"
        Me.BtnTransferData.Size = New System.Drawing.Size(160, 32)
        Me.BtnTransferData.TabIndex = 1
        Me.BtnTransferData.Text = "Transfer  data"
        '
        'txt_Output_Path
        '
        Me.txt_Output_Path.BackColor = System.Drawing.Color.Gainsboro
        Me.txt_Output_Path.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_Output_Path.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.txt_Output_Path.Location = New System.Drawing.Point(123, 116)
        Me.txt_Output_Path.Name = "txt_Output_Path"
        Me.txt_Output_Path.ReadOnly = True
        Me.txt_Output_Path.Size = New System.Drawing.Size(330, 24)
        Me.txt_Output_Path.TabIndex = 12
        Me.txt_Output_Path.Text = ""
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(19, 87)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(92, 20)
        Me.Label1.TabIndex = 16
        Me.Label1.Text = "Source File"
        '
        'txt_Input_Path
        '
        Me.txt_Input_Path.BackColor = System.Drawing.Color.Gainsboro
        Me.txt_Input_Path.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_Input_Path.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.txt_Input_Path.Location = New System.Drawing.Point(123, 84)
        Me.txt_Input_Path.Name = "txt_Input_Path"
        Me.txt_Input_Path.ReadOnly = True
        Me.txt_Input_Path.Size = New System.Drawing.Size(330, 24)
        Me.txt_Input_Path.TabIndex = 10
        Me.txt_Input_Path.Text = ""
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.CreateOrderTxt)
        Me.GroupBox1.Controls.Add(Me.TimerCheckBox)
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.ForeColor = System.Drawing.Color.Olive
        Me.GroupBox1.Location = New System.Drawing.Point(8, 224)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(456, 56)
        Me.GroupBox1.TabIndex = 21
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Automatically"
        '
        'CreateOrderTxt
        '
        Me.CreateOrderTxt.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CreateOrderTxt.Enabled = False
        Me.CreateOrderTxt.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CreateOrderTxt.ForeColor = System.Drawing.Color.MidnightBlue
        Me.CreateOrderTxt.Location = New System.Drawing.Point(298, 27)
        Me.CreateOrderTxt.Name = "CreateOrderTxt"
        Me.CreateOrderTxt.Size = New System.Drawing.Size(142, 24)
        Me.CreateOrderTxt.TabIndex = 14
        Me.CreateOrderTxt.Text = "Create order.txt"
        '
        'GroupBox2
        '
        Me.GroupBox2.Location = New System.Drawing.Point(8, 281)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(456, 56)
        Me.GroupBox2.TabIndex = 22
        Me.GroupBox2.TabStop = False
        '
        'GroupBox3
        '
        Me.GroupBox3.Location = New System.Drawing.Point(8, 64)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(456, 88)
        Me.GroupBox3.TabIndex = 23
        Me.GroupBox3.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.SystemColors.ActiveBorder
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(472, 64)
        Me.PictureBox1.TabIndex = 24
        Me.PictureBox1.TabStop = False
        '
        'FrmLanrevio
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.ActiveBorder
        Me.ClientSize = New System.Drawing.Size(470, 347)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txt_Output_Path)
        Me.Controls.Add(Me.txt_Input_Path)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.BtnTransferData)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.LblRecordProcess)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "FrmLanrevio"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Lanrevio v.08.07.07"
        Me.Panel1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub


    ''' <summary>
    ''' Click fires after the box has already toggled, so Checked here is the new state: ticked
    ''' opens the schedule setup, unticked stops it.
    ''' </summary>
    Private Sub TimerCheckBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerCheckBox.Click

        If TimerCheckBox.Checked = True Then
            Dim TimerSetupForm As New FrmTimerSetup
            ' A Windows Forms timer keeps ticking while a modal dialog is open, so it is stopped
            ' first to keep a scheduled run from starting during setup.
            TimerAutoProcess.Enabled = False
            ' Resetting the name here makes the dialog and the file check below use the default
            ' settings file, whatever an earlier run left in the shared field.
            TimerSetUpFileName = "TimerSetting.txt"
            TimerSetupForm.ShowDialog()
            ' A form shown with ShowDialog is hidden when it closes but not disposed, so it is
            ' freed here once the dialog returns.
            TimerSetupForm.Dispose()
            ' Whether the schedule is loaded depends only on the settings file existing beside the
            ' executable, not on how the dialog was closed.
            If System.IO.File.Exists(Application.StartupPath & "\" & TimerSetUpFileName) = True Then
                ' The same file name that was just checked is passed on, so the loader reads the
                ' file that was confirmed to exist beside the executable.
                LoadTheTimerSetting(TimerSetUpFileName)
            Else
                ' With no settings file there is no schedule, so the box is unticked to match the
                ' stopped timer.
                TimerAutoProcess.Enabled = False
                ' Setting Checked in code raises CheckedChanged but not Click, so this line does
                ' not re-enter the handler and call DisableTimer.
                TimerCheckBox.Checked = False
            End If
        Else
            ' Reached when the user unticks the box. The current shared file name is handed to
            ' DisableTimer, so it works on the same settings file that the setup dialog uses.
            DisableTimer(TimerSetUpFileName)
            Exit Sub
        End If

    End Sub
End Class
