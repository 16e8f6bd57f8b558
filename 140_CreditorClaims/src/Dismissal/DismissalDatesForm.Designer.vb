Namespace Dismissal
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DismissalDatesForm
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.Label2 = New System.Windows.Forms.Label
        Me.mtbOrderDate = New System.Windows.Forms.MaskedTextBox
        Me.DatePicker1 = New OBVEVO.Common.DatePicker
        Me.mtbNotificationDate = New System.Windows.Forms.MaskedTextBox
        Me.dtPicker = New OBVEVO.Common.DatePicker
        Me.lblNotification_Date = New System.Windows.Forms.Label
        Me.btnOk = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.tipValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label2.Location = New System.Drawing.Point(9, 68)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(159, 13)
        Me.Label2.TabIndex = 128
        Me.Label2.Text = "Дата приказа об увольнении:"
        '
        'mtbOrderDate
        '
        Me.mtbOrderDate.Location = New System.Drawing.Point(9, 84)
        Me.mtbOrderDate.Mask = "00/00/0000"
        Me.mtbOrderDate.Name = "mtbOrderDate"
        Me.mtbOrderDate.Size = New System.Drawing.Size(96, 21)
        Me.mtbOrderDate.TabIndex = 125
        Me.mtbOrderDate.ValidatingType = GetType(Date)
        '
        'DatePicker1
        '
        Me.DatePicker1.DateFormat = OBVEVO.Common.Util.DateFormat.ShortDate
        Me.DatePicker1.Location = New System.Drawing.Point(109, 85)
        Me.DatePicker1.Name = "DatePicker1"
        Me.DatePicker1.Size = New System.Drawing.Size(16, 16)
        Me.DatePicker1.TabIndex = 126
        '
        'mtbNotificationDate
        '
        Me.mtbNotificationDate.Location = New System.Drawing.Point(9, 28)
        Me.mtbNotificationDate.Mask = "00/00/0000"
        Me.mtbNotificationDate.Name = "mtbNotificationDate"
        Me.mtbNotificationDate.Size = New System.Drawing.Size(96, 21)
        Me.mtbNotificationDate.TabIndex = 123
        Me.mtbNotificationDate.ValidatingType = GetType(Date)
        '
        'dtPicker
        '
        Me.dtPicker.DateFormat = OBVEVO.Common.Util.DateFormat.ShortDate
        Me.dtPicker.Location = New System.Drawing.Point(109, 29)
        Me.dtPicker.Name = "dtPicker"
        Me.dtPicker.Size = New System.Drawing.Size(16, 16)
        Me.dtPicker.TabIndex = 124
        '
        'lblNotification_Date
        '
        Me.lblNotification_Date.AutoSize = True
        Me.lblNotification_Date.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblNotification_Date.Location = New System.Drawing.Point(9, 9)
        Me.lblNotification_Date.Name = "lblNotification_Date"
        Me.lblNotification_Date.Size = New System.Drawing.Size(247, 13)
        Me.lblNotification_Date.TabIndex = 127
        Me.lblNotification_Date.Text = "Дата ознакомления с приказом об увольнении:"
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.Location = New System.Drawing.Point(164, 118)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(96, 24)
        Me.btnOk.TabIndex = 129
        Me.btnOk.Text = "ОК"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(268, 118)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 130
        Me.btnCancel.Text = "Отмена"
        '
        'tipValidation
        '
        Me.tipValidation.ShowAlways = True
        '
        'FormFiredWorkers
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(372, 149)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.mtbOrderDate)
        Me.Controls.Add(Me.DatePicker1)
        Me.Controls.Add(Me.mtbNotificationDate)
        Me.Controls.Add(Me.dtPicker)
        Me.Controls.Add(Me.lblNotification_Date)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormFiredWorkers"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Заполните данные об увольнении сотрудника(-ов)"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents mtbOrderDate As System.Windows.Forms.MaskedTextBox
    Friend WithEvents DatePicker1 As OBVEVO.Common.DatePicker
    Friend WithEvents mtbNotificationDate As System.Windows.Forms.MaskedTextBox
    Friend WithEvents dtPicker As OBVEVO.Common.DatePicker
    Friend WithEvents lblNotification_Date As System.Windows.Forms.Label
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents tipValidation As System.Windows.Forms.ToolTip
End Class
End Namespace
