Partial Public Class FrmTimerSetup
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents LblRunProcess As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents BtnCancel As System.Windows.Forms.Button
    Friend WithEvents BtnOk As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents GrBoxRunEvery As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents ChkBoxExcludeTime As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents DPickerEndTime As System.Windows.Forms.DateTimePicker
    Friend WithEvents DPickerStartTime As System.Windows.Forms.DateTimePicker
    Friend WithEvents TxtBoxMints As System.Windows.Forms.TextBox
    Friend WithEvents LblMinute As System.Windows.Forms.Label
    Friend WithEvents GrBoxSelectRunTime As System.Windows.Forms.GroupBox
    Friend WithEvents CheckedListBox2 As System.Windows.Forms.CheckedListBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents RdBtnFrequently As System.Windows.Forms.RadioButton
    Friend WithEvents RdBtnAt As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents CheckedListBox1 As System.Windows.Forms.CheckedListBox
    Friend WithEvents Label3 As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FrmTimerSetup))
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.LblRunProcess = New System.Windows.Forms.Label
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.BtnCancel = New System.Windows.Forms.Button
        Me.BtnOk = New System.Windows.Forms.Button
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.GrBoxRunEvery = New System.Windows.Forms.GroupBox
        Me.GroupBox5 = New System.Windows.Forms.GroupBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.ChkBoxExcludeTime = New System.Windows.Forms.CheckBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.DPickerEndTime = New System.Windows.Forms.DateTimePicker
        Me.DPickerStartTime = New System.Windows.Forms.DateTimePicker
        Me.TxtBoxMints = New System.Windows.Forms.TextBox
        Me.LblMinute = New System.Windows.Forms.Label
        Me.GrBoxSelectRunTime = New System.Windows.Forms.GroupBox
        Me.CheckedListBox2 = New System.Windows.Forms.CheckedListBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.RdBtnFrequently = New System.Windows.Forms.RadioButton
        Me.RdBtnAt = New System.Windows.Forms.RadioButton
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.CheckedListBox1 = New System.Windows.Forms.CheckedListBox
        Me.Panel1.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GrBoxRunEvery.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GrBoxSelectRunTime.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.GroupBox4)
        Me.Panel1.Controls.Add(Me.GroupBox3)
        Me.Panel1.Controls.Add(Me.PictureBox1)
        Me.Panel1.Controls.Add(Me.GrBoxRunEvery)
        Me.Panel1.Controls.Add(Me.GrBoxSelectRunTime)
        Me.Panel1.Controls.Add(Me.GroupBox2)
        Me.Panel1.Controls.Add(Me.GroupBox1)
        Me.Panel1.Location = New System.Drawing.Point(0, 1)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(472, 408)
        Me.Panel1.TabIndex = 2
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.LblRunProcess)
        Me.GroupBox4.Location = New System.Drawing.Point(8, 64)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(456, 45)
        Me.GroupBox4.TabIndex = 38
        Me.GroupBox4.TabStop = False
        '
        'LblRunProcess
        '
        Me.LblRunProcess.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblRunProcess.Location = New System.Drawing.Point(10, 14)
        Me.LblRunProcess.Name = "LblRunProcess"
        Me.LblRunProcess.Size = New System.Drawing.Size(152, 23)
        Me.LblRunProcess.TabIndex = 17
        Me.LblRunProcess.Text = "Run the process:"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.BtnCancel)
        Me.GroupBox3.Controls.Add(Me.BtnOk)
        Me.GroupBox3.Location = New System.Drawing.Point(8, 333)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(456, 63)
        Me.GroupBox3.TabIndex = 37
        Me.GroupBox3.TabStop = False
        '
        'BtnCancel
        '
        Me.BtnCancel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnCancel.Location = New System.Drawing.Point(338, 17)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.Size = New System.Drawing.Size(110, 35)
        Me.BtnCancel.TabIndex = 24
        Me.BtnCancel.Text = "Cancel"
        '
        'BtnOk
        '
        Me.BtnOk.CausesValidation = False
        Me.BtnOk.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BtnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.BtnOk.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnOk.Location = New System.Drawing.Point(8, 17)
        Me.BtnOk.Name = "BtnOk"
        Me.BtnOk.Size = New System.Drawing.Size(176, 35)
        Me.BtnOk.TabIndex = 23
        Me.BtnOk.Text = "Save Settings"
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.SystemColors.ActiveBorder
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(471, 64)
        Me.PictureBox1.TabIndex = 36
        Me.PictureBox1.TabStop = False
        '
        'GrBoxRunEvery
        '
        Me.GrBoxRunEvery.Controls.Add(Me.GroupBox5)
        Me.GrBoxRunEvery.Controls.Add(Me.TxtBoxMints)
        Me.GrBoxRunEvery.Controls.Add(Me.LblMinute)
        Me.GrBoxRunEvery.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GrBoxRunEvery.Location = New System.Drawing.Point(208, 176)
        Me.GrBoxRunEvery.Name = "GrBoxRunEvery"
        Me.GrBoxRunEvery.Size = New System.Drawing.Size(255, 155)
        Me.GrBoxRunEvery.TabIndex = 20
        Me.GrBoxRunEvery.TabStop = False
        Me.GrBoxRunEvery.Text = "Run Every"
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.Label3)
        Me.GroupBox5.Controls.Add(Me.ChkBoxExcludeTime)
        Me.GroupBox5.Controls.Add(Me.Label2)
        Me.GroupBox5.Controls.Add(Me.Label1)
        Me.GroupBox5.Controls.Add(Me.DPickerEndTime)
        Me.GroupBox5.Controls.Add(Me.DPickerStartTime)
        Me.GroupBox5.Location = New System.Drawing.Point(3, 52)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(248, 99)
        Me.GroupBox5.TabIndex = 26
        Me.GroupBox5.TabStop = False
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(113, 64)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(16, 23)
        Me.Label3.TabIndex = 31
        Me.Label3.Text = "-"
        '
        'ChkBoxExcludeTime
        '
        Me.ChkBoxExcludeTime.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ChkBoxExcludeTime.Location = New System.Drawing.Point(6, 16)
        Me.ChkBoxExcludeTime.Name = "ChkBoxExcludeTime"
        Me.ChkBoxExcludeTime.Size = New System.Drawing.Size(234, 24)
        Me.ChkBoxExcludeTime.TabIndex = 30
        Me.ChkBoxExcludeTime.Text = "Exclude the hours between"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(143, 42)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(88, 23)
        Me.Label2.TabIndex = 29
        Me.Label2.Text = "To"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(6, 42)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(96, 23)
        Me.Label1.TabIndex = 28
        Me.Label1.Text = "From"
        '
        'DPickerEndTime
        '
        Me.DPickerEndTime.CalendarFont = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DPickerEndTime.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DPickerEndTime.CustomFormat = "HH:mm"
        Me.DPickerEndTime.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DPickerEndTime.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.DPickerEndTime.Location = New System.Drawing.Point(139, 66)
        Me.DPickerEndTime.Name = "DPickerEndTime"
        Me.DPickerEndTime.ShowUpDown = True
        Me.DPickerEndTime.Size = New System.Drawing.Size(100, 26)
        Me.DPickerEndTime.TabIndex = 27
        Me.DPickerEndTime.Value = New Date(2008, 7, 8, 8, 0, 0, 0)
        '
        'DPickerStartTime
        '
        Me.DPickerStartTime.CalendarFont = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DPickerStartTime.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DPickerStartTime.CustomFormat = "HH:mm"
        Me.DPickerStartTime.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DPickerStartTime.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.DPickerStartTime.Location = New System.Drawing.Point(6, 66)
        Me.DPickerStartTime.Name = "DPickerStartTime"
        Me.DPickerStartTime.ShowUpDown = True
        Me.DPickerStartTime.Size = New System.Drawing.Size(100, 26)
        Me.DPickerStartTime.TabIndex = 26
        Me.DPickerStartTime.Value = New Date(2008, 7, 8, 0, 0, 0, 0)
        '
        'TxtBoxMints
        '
        Me.TxtBoxMints.Location = New System.Drawing.Point(11, 24)
        Me.TxtBoxMints.Name = "TxtBoxMints"
        Me.TxtBoxMints.Size = New System.Drawing.Size(125, 26)
        Me.TxtBoxMints.TabIndex = 24
        Me.TxtBoxMints.Text = ""
        '
        'LblMinute
        '
        Me.LblMinute.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblMinute.Location = New System.Drawing.Point(141, 28)
        Me.LblMinute.Name = "LblMinute"
        Me.LblMinute.Size = New System.Drawing.Size(75, 23)
        Me.LblMinute.TabIndex = 21
        Me.LblMinute.Text = "Minute(s)"
        '
        'GrBoxSelectRunTime
        '
        Me.GrBoxSelectRunTime.Controls.Add(Me.CheckedListBox2)
        Me.GrBoxSelectRunTime.Cursor = System.Windows.Forms.Cursors.Hand
        Me.GrBoxSelectRunTime.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GrBoxSelectRunTime.Location = New System.Drawing.Point(208, 176)
        Me.GrBoxSelectRunTime.Name = "GrBoxSelectRunTime"
        Me.GrBoxSelectRunTime.Size = New System.Drawing.Size(255, 157)
        Me.GrBoxSelectRunTime.TabIndex = 19
        Me.GrBoxSelectRunTime.TabStop = False
        Me.GrBoxSelectRunTime.Text = "Select Run Time"
        '
        'CheckedListBox2
        '
        Me.CheckedListBox2.Items.AddRange(New Object() {"1:00", "1:15", "1:30", "1:45", "2:00", "2:15", "2:30", "2:45", "3:00", "3:15", "3:30", "3:45", "4:00", "4:15", "4:30", "4:45", "5:00", "5:15", "5:30", "5:45", "6:00", "6:15", "6:30", "6:45", "7:00", "7:15", "7:30", "7:45", "8:00", "8:15", "8:30", "8:45", "9:00", "9:15", "9:30", "9:45", "10:00", "10:15", "10:30", "10:45", "11:00", "11:15", "11:30", "11:45", "12:00", "12:15", "12:30", "12:45", "13:00", "13:15", "13:30", "13:45", "14:00", "14:15", "14:30", "14:45", "15:00", "15:15", "15:30", "15:45", "16:00", "16:15", "16:30", "16:45", "17:00", "17:15", "17:30", "17:45", "18:00", "18:15", "18:30", "18:45", "19:00", "19:15", "19:30", "19:45", "20:00", "20:15", "20:30", "20:45", "21:00", "21:15", "21:30", "21:45", "22:00", "22:15", "22:30", "22:45", "23:00", "23:15", "23:30", "23:45", "00:00", "00:15", "00:30", "00:45"})
        Me.CheckedListBox2.Location = New System.Drawing.Point(8, 20)
        Me.CheckedListBox2.Name = "CheckedListBox2"
        Me.CheckedListBox2.Size = New System.Drawing.Size(240, 130)
        Me.CheckedListBox2.TabIndex = 10
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.RdBtnFrequently)
        Me.GroupBox2.Controls.Add(Me.RdBtnAt)
        Me.GroupBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.Location = New System.Drawing.Point(209, 113)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(255, 56)
        Me.GroupBox2.TabIndex = 18
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Run Type"
        '
        'RdBtnFrequently
        '
        Me.RdBtnFrequently.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RdBtnFrequently.Location = New System.Drawing.Point(130, 23)
        Me.RdBtnFrequently.Name = "RdBtnFrequently"
        Me.RdBtnFrequently.Size = New System.Drawing.Size(112, 24)
        Me.RdBtnFrequently.TabIndex = 3
        Me.RdBtnFrequently.Text = "Frequently"
        '
        'RdBtnAt
        '
        Me.RdBtnAt.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RdBtnAt.Location = New System.Drawing.Point(16, 23)
        Me.RdBtnAt.Name = "RdBtnAt"
        Me.RdBtnAt.Size = New System.Drawing.Size(64, 24)
        Me.RdBtnAt.TabIndex = 2
        Me.RdBtnAt.Text = "At"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.CheckedListBox1)
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(8, 112)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(192, 220)
        Me.GroupBox1.TabIndex = 17
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Day(s)"
        '
        'CheckedListBox1
        '
        Me.CheckedListBox1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CheckedListBox1.Items.AddRange(New Object() {"Sunday", "Monday", "Tuesday", "Wednesday", "Thursday", "Friday", "Saturday"})
        Me.CheckedListBox1.Location = New System.Drawing.Point(8, 40)
        Me.CheckedListBox1.Name = "CheckedListBox1"
        Me.CheckedListBox1.Size = New System.Drawing.Size(176, 172)
        Me.CheckedListBox1.TabIndex = 10
        '
        'FrmTimerSetup
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.ActiveBorder
        Me.ClientSize = New System.Drawing.Size(473, 411)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "FrmTimerSetup"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Timer Setup"
        Me.Panel1.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GrBoxRunEvery.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.GrBoxSelectRunTime.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
