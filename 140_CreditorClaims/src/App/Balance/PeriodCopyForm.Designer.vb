Namespace App.Balance
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PeriodCopyForm
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents panMain As System.Windows.Forms.Panel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnCopy As System.Windows.Forms.Button
    Friend WithEvents txtPeriodFrom As System.Windows.Forms.TextBox
    Friend WithEvents comboPeriod As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents rbtFromEnd As System.Windows.Forms.RadioButton
    Friend WithEvents rbtFromBegin As System.Windows.Forms.RadioButton
    Friend WithEvents rbtToBegin As System.Windows.Forms.RadioButton
    Friend WithEvents rbtToEnd As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblCombo As System.Windows.Forms.Label

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnCopy = New System.Windows.Forms.Button()
        Me.panMain = New System.Windows.Forms.Panel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.txtPeriodFrom = New System.Windows.Forms.TextBox()
        Me.comboPeriod = New System.Windows.Forms.ComboBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lblCombo = New System.Windows.Forms.Label()
        Me.rbtFromEnd = New System.Windows.Forms.RadioButton()
        Me.rbtFromBegin = New System.Windows.Forms.RadioButton()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.rbtToEnd = New System.Windows.Forms.RadioButton()
        Me.rbtToBegin = New System.Windows.Forms.RadioButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.panMain.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCopy
        '
        Me.btnCopy.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCopy.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnCopy.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCopy.Location = New System.Drawing.Point(206, 5)
        Me.btnCopy.Name = "btnCopy"
        Me.btnCopy.Size = New System.Drawing.Size(96, 24)
        Me.btnCopy.TabIndex = 60
        Me.btnCopy.Text = "ОК"
        '
        'panMain
        '
        Me.panMain.Controls.Add(Me.btnCancel)
        Me.panMain.Controls.Add(Me.btnCopy)
        Me.panMain.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panMain.Location = New System.Drawing.Point(0, 180)
        Me.panMain.Name = "panMain"
        Me.panMain.Size = New System.Drawing.Size(414, 36)
        Me.panMain.TabIndex = 4
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(310, 5)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 70
        Me.btnCancel.Text = "Отмена"
        '
        'txtPeriodFrom
        '
        Me.txtPeriodFrom.Enabled = False
        Me.txtPeriodFrom.Location = New System.Drawing.Point(24, 48)
        Me.txtPeriodFrom.MaxLength = 255
        Me.txtPeriodFrom.Name = "txtPeriodFrom"
        Me.txtPeriodFrom.Size = New System.Drawing.Size(184, 21)
        Me.txtPeriodFrom.TabIndex = 1
        Me.txtPeriodFrom.Text = ""
        '
        'comboPeriod
        '
        Me.comboPeriod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboPeriod.Location = New System.Drawing.Point(24, 132)
        Me.comboPeriod.Name = "comboPeriod"
        Me.comboPeriod.Size = New System.Drawing.Size(184, 21)
        Me.comboPeriod.TabIndex = 3
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lblCombo)
        Me.GroupBox1.Controls.Add(Me.rbtFromEnd)
        Me.GroupBox1.Controls.Add(Me.rbtFromBegin)
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox1.Location = New System.Drawing.Point(12, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(392, 76)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Копирование из"
        '
        'lblCombo
        '
        Me.lblCombo.AutoSize = True
        Me.lblCombo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblCombo.Location = New System.Drawing.Point(12, 20)
        Me.lblCombo.Name = "lblCombo"
        Me.lblCombo.Size = New System.Drawing.Size(53, 17)
        Me.lblCombo.TabIndex = 0
        Me.lblCombo.Text = "Период:"
        Me.lblCombo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'rbtFromEnd
        '
        Me.rbtFromEnd.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtFromEnd.Location = New System.Drawing.Point(224, 44)
        Me.rbtFromEnd.Name = "rbtFromEnd"
        Me.rbtFromEnd.Size = New System.Drawing.Size(120, 24)
        Me.rbtFromEnd.TabIndex = 2
        Me.rbtFromEnd.Text = "Конец периода"
        '
        'rbtFromBegin
        '
        Me.rbtFromBegin.Checked = True
        Me.rbtFromBegin.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtFromBegin.Location = New System.Drawing.Point(224, 20)
        Me.rbtFromBegin.Name = "rbtFromBegin"
        Me.rbtFromBegin.Size = New System.Drawing.Size(128, 24)
        Me.rbtFromBegin.TabIndex = 1
        Me.rbtFromBegin.TabStop = True
        Me.rbtFromBegin.Text = "Начало периода"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.rbtToEnd)
        Me.GroupBox3.Controls.Add(Me.rbtToBegin)
        Me.GroupBox3.Controls.Add(Me.Label1)
        Me.GroupBox3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox3.Location = New System.Drawing.Point(12, 92)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(392, 76)
        Me.GroupBox3.TabIndex = 2
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Копирование в"
        '
        'rbtToEnd
        '
        Me.rbtToEnd.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtToEnd.Location = New System.Drawing.Point(224, 48)
        Me.rbtToEnd.Name = "rbtToEnd"
        Me.rbtToEnd.Size = New System.Drawing.Size(128, 16)
        Me.rbtToEnd.TabIndex = 2
        Me.rbtToEnd.TabStop = True
        Me.rbtToEnd.Text = "Конец периода"
        '
        'rbtToBegin
        '
        Me.rbtToBegin.Checked = True
        Me.rbtToBegin.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtToBegin.Location = New System.Drawing.Point(224, 24)
        Me.rbtToBegin.Name = "rbtToBegin"
        Me.rbtToBegin.Size = New System.Drawing.Size(144, 16)
        Me.rbtToBegin.TabIndex = 1
        Me.rbtToBegin.TabStop = True
        Me.rbtToBegin.Text = "Начало периода"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(53, 17)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Период:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PeriodCopyForm
        '
        Me.AcceptButton = Me.btnCopy
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(414, 216)
        Me.Controls.Add(Me.txtPeriodFrom)
        Me.Controls.Add(Me.comboPeriod)
        Me.Controls.Add(Me.panMain)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBox3)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormFinanalizDataCopy"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Копирование данных"
        Me.panMain.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
