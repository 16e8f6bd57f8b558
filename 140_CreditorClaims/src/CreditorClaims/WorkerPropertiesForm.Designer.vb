Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WorkerPropertiesForm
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

    Private components As System.ComponentModel.IContainer

    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOk = New System.Windows.Forms.Button
        Me.tipValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.txtMiddleName = New System.Windows.Forms.TextBox
        Me.lblMName = New System.Windows.Forms.Label
        Me.txtFirstName = New System.Windows.Forms.TextBox
        Me.lblFName = New System.Windows.Forms.Label
        Me.txtLastName = New System.Windows.Forms.TextBox
        Me.lblLName = New System.Windows.Forms.Label
        Me.txtPosition = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblNotification_Date = New System.Windows.Forms.Label
        Me.txtNotification_Date = New System.Windows.Forms.TextBox
        Me.dtPicker = New OBVEVO.Common.DatePicker
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.txtOrder_Number = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtOrder_Date = New System.Windows.Forms.TextBox
        Me.DatePicker1 = New OBVEVO.Common.DatePicker
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.pageMain = New System.Windows.Forms.TabPage
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.btnContinue = New System.Windows.Forms.Button
        Me.cbIsMemberAssembly = New System.Windows.Forms.CheckBox
        Me.GroupBox1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.pageMain.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(248, 5)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 11
        Me.btnCancel.Text = "Отмена"
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.Location = New System.Drawing.Point(148, 5)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(96, 24)
        Me.btnOk.TabIndex = 10
        Me.btnOk.Text = "ОК"
        '
        'tipValidation
        '
        Me.tipValidation.ShowAlways = True
        '
        'txtMiddleName
        '
        Me.txtMiddleName.Location = New System.Drawing.Point(112, 56)
        Me.txtMiddleName.MaxLength = 50
        Me.txtMiddleName.Name = "txtMiddleName"
        Me.txtMiddleName.Size = New System.Drawing.Size(228, 21)
        Me.txtMiddleName.TabIndex = 2
        Me.txtMiddleName.WordWrap = False
        '
        'lblMName
        '
        Me.lblMName.AutoSize = True
        Me.lblMName.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblMName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblMName.Location = New System.Drawing.Point(8, 56)
        Me.lblMName.Name = "lblMName"
        Me.lblMName.Size = New System.Drawing.Size(69, 13)
        Me.lblMName.TabIndex = 110
        Me.lblMName.Text = "Отчество: "
        '
        'txtFirstName
        '
        Me.txtFirstName.Location = New System.Drawing.Point(112, 32)
        Me.txtFirstName.MaxLength = 50
        Me.txtFirstName.Name = "txtFirstName"
        Me.txtFirstName.Size = New System.Drawing.Size(228, 21)
        Me.txtFirstName.TabIndex = 1
        Me.txtFirstName.WordWrap = False
        '
        'lblFName
        '
        Me.lblFName.AutoSize = True
        Me.lblFName.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblFName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblFName.Location = New System.Drawing.Point(8, 32)
        Me.lblFName.Name = "lblFName"
        Me.lblFName.Size = New System.Drawing.Size(36, 13)
        Me.lblFName.TabIndex = 108
        Me.lblFName.Text = "Имя: "
        '
        'txtLastName
        '
        Me.txtLastName.Location = New System.Drawing.Point(112, 8)
        Me.txtLastName.MaxLength = 255
        Me.txtLastName.Name = "txtLastName"
        Me.txtLastName.Size = New System.Drawing.Size(228, 21)
        Me.txtLastName.TabIndex = 0
        Me.txtLastName.WordWrap = False
        '
        'lblLName
        '
        Me.lblLName.AutoSize = True
        Me.lblLName.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblLName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblLName.Location = New System.Drawing.Point(8, 8)
        Me.lblLName.Name = "lblLName"
        Me.lblLName.Size = New System.Drawing.Size(63, 13)
        Me.lblLName.TabIndex = 106
        Me.lblLName.Text = "Фамилия: "
        '
        'txtPosition
        '
        Me.txtPosition.Location = New System.Drawing.Point(112, 96)
        Me.txtPosition.MaxLength = 50
        Me.txtPosition.Name = "txtPosition"
        Me.txtPosition.Size = New System.Drawing.Size(228, 21)
        Me.txtPosition.TabIndex = 3
        Me.txtPosition.WordWrap = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label1.Location = New System.Drawing.Point(8, 96)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(71, 13)
        Me.Label1.TabIndex = 112
        Me.Label1.Text = "Должность: "
        '
        'lblNotification_Date
        '
        Me.lblNotification_Date.AutoSize = True
        Me.lblNotification_Date.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblNotification_Date.Location = New System.Drawing.Point(8, 139)
        Me.lblNotification_Date.Name = "lblNotification_Date"
        Me.lblNotification_Date.Size = New System.Drawing.Size(195, 13)
        Me.lblNotification_Date.TabIndex = 114
        Me.lblNotification_Date.Text = "Дата ознакомления c уведомлением:"
        '
        'txtNotification_Date
        '
        Me.txtNotification_Date.Location = New System.Drawing.Point(221, 136)
        Me.txtNotification_Date.Name = "txtNotification_Date"
        Me.txtNotification_Date.Size = New System.Drawing.Size(96, 21)
        Me.txtNotification_Date.TabIndex = 4
        '
        'dtPicker
        '
        Me.dtPicker.DateFormat = OBVEVO.Common.Util.DateFormat.ShortFormat
        Me.dtPicker.Location = New System.Drawing.Point(320, 137)
        Me.dtPicker.Name = "dtPicker"
        Me.dtPicker.Size = New System.Drawing.Size(16, 16)
        Me.dtPicker.TabIndex = 5
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtOrder_Number)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.txtOrder_Date)
        Me.GroupBox1.Controls.Add(Me.DatePicker1)
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox1.Location = New System.Drawing.Point(0, 176)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(340, 59)
        Me.GroupBox1.TabIndex = 6
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Приказ об увольнении"
        '
        'txtOrder_Number
        '
        Me.txtOrder_Number.Location = New System.Drawing.Point(220, 26)
        Me.txtOrder_Number.MaxLength = 50
        Me.txtOrder_Number.Name = "txtOrder_Number"
        Me.txtOrder_Number.Size = New System.Drawing.Size(96, 21)
        Me.txtOrder_Number.TabIndex = 8
        Me.txtOrder_Number.WordWrap = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label3.Location = New System.Drawing.Point(176, 29)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(42, 13)
        Me.Label3.TabIndex = 125
        Me.Label3.Text = "Номер:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label2.Location = New System.Drawing.Point(8, 29)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(37, 13)
        Me.Label2.TabIndex = 122
        Me.Label2.Text = "Дата:"
        '
        'txtOrder_Date
        '
        Me.txtOrder_Date.Location = New System.Drawing.Point(48, 26)
        Me.txtOrder_Date.Name = "txtOrder_Date"
        Me.txtOrder_Date.Size = New System.Drawing.Size(96, 21)
        Me.txtOrder_Date.TabIndex = 6
        '
        'DatePicker1
        '
        Me.DatePicker1.DateFormat = OBVEVO.Common.Util.DateFormat.ShortFormat
        Me.DatePicker1.Location = New System.Drawing.Point(148, 27)
        Me.DatePicker1.Name = "DatePicker1"
        Me.DatePicker1.Size = New System.Drawing.Size(16, 16)
        Me.DatePicker1.TabIndex = 7
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.pageMain)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(350, 288)
        Me.TabControl1.TabIndex = 124
        '
        'pageMain
        '
        Me.pageMain.Controls.Add(Me.cbIsMemberAssembly)
        Me.pageMain.Controls.Add(Me.txtMiddleName)
        Me.pageMain.Controls.Add(Me.txtNotification_Date)
        Me.pageMain.Controls.Add(Me.dtPicker)
        Me.pageMain.Controls.Add(Me.lblMName)
        Me.pageMain.Controls.Add(Me.txtFirstName)
        Me.pageMain.Controls.Add(Me.lblNotification_Date)
        Me.pageMain.Controls.Add(Me.lblFName)
        Me.pageMain.Controls.Add(Me.txtLastName)
        Me.pageMain.Controls.Add(Me.lblLName)
        Me.pageMain.Controls.Add(Me.GroupBox1)
        Me.pageMain.Controls.Add(Me.txtPosition)
        Me.pageMain.Controls.Add(Me.Label1)
        Me.pageMain.Location = New System.Drawing.Point(4, 22)
        Me.pageMain.Name = "pageMain"
        Me.pageMain.Size = New System.Drawing.Size(342, 262)
        Me.pageMain.TabIndex = 0
        Me.pageMain.Text = "Общие"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnContinue)
        Me.Panel1.Controls.Add(Me.btnOk)
        Me.Panel1.Controls.Add(Me.btnCancel)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 272)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(350, 36)
        Me.Panel1.TabIndex = 125
        '
        'btnContinue
        '
        Me.btnContinue.Location = New System.Drawing.Point(7, 4)
        Me.btnContinue.Name = "btnContinue"
        Me.btnContinue.Size = New System.Drawing.Size(119, 25)
        Me.btnContinue.TabIndex = 9
        Me.btnContinue.Text = "Продолжить ввод"
        Me.btnContinue.UseVisualStyleBackColor = True
        '
        'cbIsMemberAssembly
        '
        Me.cbIsMemberAssembly.AutoSize = True
        Me.cbIsMemberAssembly.Location = New System.Drawing.Point(11, 242)
        Me.cbIsMemberAssembly.Name = "cbIsMemberAssembly"
        Me.cbIsMemberAssembly.Size = New System.Drawing.Size(124, 17)
        Me.cbIsMemberAssembly.TabIndex = 115
        Me.cbIsMemberAssembly.Text = "Участник собрания работников"
        Me.cbIsMemberAssembly.UseVisualStyleBackColor = True
        '
        'FormWorkerProps
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(350, 324)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormWorkerProps"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Свойства работника"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.pageMain.ResumeLayout(False)
        Me.pageMain.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnContinue As System.Windows.Forms.Button
    Friend WithEvents txtMiddleName As System.Windows.Forms.TextBox
    Friend WithEvents lblMName As System.Windows.Forms.Label
    Friend WithEvents txtFirstName As System.Windows.Forms.TextBox
    Friend WithEvents lblFName As System.Windows.Forms.Label
    Friend WithEvents txtLastName As System.Windows.Forms.TextBox
    Friend WithEvents lblLName As System.Windows.Forms.Label
    Friend WithEvents tipValidation As System.Windows.Forms.ToolTip
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents dtPicker As OBVEVO.Common.DatePicker
    Friend WithEvents txtNotification_Date As System.Windows.Forms.TextBox
    Friend WithEvents lblNotification_Date As System.Windows.Forms.Label
    Friend WithEvents txtPosition As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtOrder_Date As System.Windows.Forms.TextBox
    Friend WithEvents DatePicker1 As OBVEVO.Common.DatePicker
    Friend WithEvents txtOrder_Number As System.Windows.Forms.TextBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents pageMain As System.Windows.Forms.TabPage
    Friend WithEvents cbIsMemberAssembly As System.Windows.Forms.CheckBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
End Class
End Namespace
