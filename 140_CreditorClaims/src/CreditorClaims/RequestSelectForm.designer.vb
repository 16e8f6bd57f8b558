Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RequestSelectForm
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
        Me.components = New System.ComponentModel.Container()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.lblRecepient = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmbRecepients = New System.Windows.Forms.ComboBox()
        Me.cmbMailOuts = New System.Windows.Forms.ComboBox()
        Me.pvMailOut = New OBVEVO.Common.PointValidate()
        Me.ttValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 6
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.btnOk, 3, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.btnCancel, 4, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.lblRecepient, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label1, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.cmbRecepients, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.cmbMailOuts, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.pvMailOut, 5, 3)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 8
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(437, 161)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'btnOk
        '
        Me.btnOk.Location = New System.Drawing.Point(258, 125)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(75, 23)
        Me.btnOk.TabIndex = 0
        Me.btnOk.Text = "ОК"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(339, 125)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Отмена"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'lblRecepient
        '
        Me.lblRecepient.AutoSize = True
        Me.lblRecepient.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblRecepient.Location = New System.Drawing.Point(3, 23)
        Me.lblRecepient.Margin = New System.Windows.Forms.Padding(3)
        Me.lblRecepient.Name = "lblRecepient"
        Me.lblRecepient.Padding = New System.Windows.Forms.Padding(3)
        Me.lblRecepient.Size = New System.Drawing.Size(75, 19)
        Me.lblRecepient.TabIndex = 2
        Me.lblRecepient.Text = "Получатель:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Location = New System.Drawing.Point(3, 58)
        Me.Label1.Margin = New System.Windows.Forms.Padding(3)
        Me.Label1.Name = "Label1"
        Me.Label1.Padding = New System.Windows.Forms.Padding(3)
        Me.Label1.Size = New System.Drawing.Size(75, 21)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Исходящее:"
        '
        'cmbRecepients
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.cmbRecepients, 4)
        Me.cmbRecepients.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbRecepients.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRecepients.DropDownWidth = 600
        Me.cmbRecepients.ItemHeight = 13
        Me.cmbRecepients.Location = New System.Drawing.Point(84, 23)
        Me.cmbRecepients.MaxDropDownItems = 10
        Me.cmbRecepients.Name = "cmbRecepients"
        Me.cmbRecepients.Size = New System.Drawing.Size(330, 19)
        Me.cmbRecepients.TabIndex = 4
        '
        'cmbMailOuts
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.cmbMailOuts, 4)
        Me.cmbMailOuts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbMailOuts.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMailOuts.Location = New System.Drawing.Point(84, 58)
        Me.cmbMailOuts.Name = "cmbMailOuts"
        Me.cmbMailOuts.Size = New System.Drawing.Size(330, 21)
        Me.cmbMailOuts.TabIndex = 5
        '
        'pvMailOut
        '
        Me.pvMailOut.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pvMailOut.Location = New System.Drawing.Point(420, 58)
        Me.pvMailOut.Name = "pvMailOut"
        Me.pvMailOut.Size = New System.Drawing.Size(14, 21)
        Me.pvMailOut.TabIndex = 7
        '
        'FormRequestSelect
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(437, 161)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormRequestSelect"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Подставить данные из запроса"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblRecepient As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmbRecepients As System.Windows.Forms.ComboBox
    Friend WithEvents cmbMailOuts As System.Windows.Forms.ComboBox
    Friend WithEvents pvMailOut As OBVEVO.Common.PointValidate
    Friend WithEvents ttValidation As System.Windows.Forms.ToolTip
End Class
End Namespace
