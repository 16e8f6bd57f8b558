Namespace CreditorClaims
    Partial Class DeptorsPropertyForm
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

#Region "Windows Form Designer generated code "
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container
            Me.tabMain = New System.Windows.Forms.TabControl
            Me.tabpageMain = New System.Windows.Forms.TabPage
            Me.btnReturn = New System.Windows.Forms.Button
            Me.lblReturn = New System.Windows.Forms.Label
            Me.cmbGroups = New System.Windows.Forms.ComboBox
            Me.Label5 = New System.Windows.Forms.Label
            Me.txtNote = New System.Windows.Forms.TextBox
            Me.Label4 = New System.Windows.Forms.Label
            Me.txtOwner = New System.Windows.Forms.TextBox
            Me.Label3 = New System.Windows.Forms.Label
            Me.txtPriceEstimation = New System.Windows.Forms.TextBox
            Me.Label12 = New System.Windows.Forms.Label
            Me.txtPricePermanent = New System.Windows.Forms.TextBox
            Me.Label10 = New System.Windows.Forms.Label
            Me.txtPriceBalance = New System.Windows.Forms.TextBox
            Me.Label7 = New System.Windows.Forms.Label
            Me.txtName = New System.Windows.Forms.TextBox
            Me.Label2 = New System.Windows.Forms.Label
            Me.txtNumber = New System.Windows.Forms.TextBox
            Me.Label1 = New System.Windows.Forms.Label
            Me.panMain = New System.Windows.Forms.Panel
            Me.btnCancel = New System.Windows.Forms.Button
            Me.btnOk = New System.Windows.Forms.Button
            Me.tolValidation = New System.Windows.Forms.ToolTip(Me.components)
            Me.tabMain.SuspendLayout()
            Me.tabpageMain.SuspendLayout()
            Me.panMain.SuspendLayout()
            Me.SuspendLayout()
            '
            'tabMain
            '
            Me.tabMain.Controls.Add(Me.tabpageMain)
            Me.tabMain.Dock = System.Windows.Forms.DockStyle.Fill
            Me.tabMain.ItemSize = New System.Drawing.Size(52, 20)
            Me.tabMain.Location = New System.Drawing.Point(4, 4)
            Me.tabMain.Name = "tabMain"
            Me.tabMain.SelectedIndex = 0
            Me.tabMain.Size = New System.Drawing.Size(620, 411)
            Me.tabMain.TabIndex = 0
            '
            'tabpageMain
            '
            Me.tabpageMain.Controls.Add(Me.btnReturn)
            Me.tabpageMain.Controls.Add(Me.lblReturn)
            Me.tabpageMain.Controls.Add(Me.cmbGroups)
            Me.tabpageMain.Controls.Add(Me.Label5)
            Me.tabpageMain.Controls.Add(Me.txtNote)
            Me.tabpageMain.Controls.Add(Me.Label4)
            Me.tabpageMain.Controls.Add(Me.txtOwner)
            Me.tabpageMain.Controls.Add(Me.Label3)
            Me.tabpageMain.Controls.Add(Me.txtPriceEstimation)
            Me.tabpageMain.Controls.Add(Me.Label12)
            Me.tabpageMain.Controls.Add(Me.txtPricePermanent)
            Me.tabpageMain.Controls.Add(Me.Label10)
            Me.tabpageMain.Controls.Add(Me.txtPriceBalance)
            Me.tabpageMain.Controls.Add(Me.Label7)
            Me.tabpageMain.Controls.Add(Me.txtName)
            Me.tabpageMain.Controls.Add(Me.Label2)
            Me.tabpageMain.Controls.Add(Me.txtNumber)
            Me.tabpageMain.Controls.Add(Me.Label1)
            Me.tabpageMain.Location = New System.Drawing.Point(4, 24)
            Me.tabpageMain.Name = "tabpageMain"
            Me.tabpageMain.Size = New System.Drawing.Size(612, 383)
            Me.tabpageMain.TabIndex = 0
            Me.tabpageMain.Text = " Общие "
            '
            'btnReturn
            '
            Me.btnReturn.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.btnReturn.Enabled = False
            Me.btnReturn.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.btnReturn.Location = New System.Drawing.Point(504, 288)
            Me.btnReturn.Name = "btnReturn"
            Me.btnReturn.Size = New System.Drawing.Size(96, 24)
            Me.btnReturn.TabIndex = 17
            Me.btnReturn.Text = "Возвратить"
            '
            'lblReturn
            '
            Me.lblReturn.Enabled = False
            Me.lblReturn.Location = New System.Drawing.Point(7, 288)
            Me.lblReturn.Name = "lblReturn"
            Me.lblReturn.Size = New System.Drawing.Size(144, 21)
            Me.lblReturn.TabIndex = 15
            Me.lblReturn.Text = "Возвращено:"
            Me.lblReturn.TextAlign = System.Drawing.ContentAlignment.MiddleRight
            '
            'cmbGroups
            '
            Me.cmbGroups.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cmbGroups.Enabled = False
            Me.cmbGroups.Location = New System.Drawing.Point(160, 288)
            Me.cmbGroups.Name = "cmbGroups"
            Me.cmbGroups.Size = New System.Drawing.Size(336, 21)
            Me.cmbGroups.TabIndex = 16
            '
            'Label5
            '
            Me.Label5.ForeColor = System.Drawing.SystemColors.GrayText
            Me.Label5.Location = New System.Drawing.Point(8, 219)
            Me.Label5.Name = "Label5"
            Me.Label5.Size = New System.Drawing.Size(144, 53)
            Me.Label5.TabIndex = 13
            Me.Label5.Text = "Основание нахождения имущества у третьего лица"
            Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
            '
            'txtNote
            '
            Me.txtNote.AcceptsReturn = True
            Me.txtNote.AcceptsTab = True
            Me.txtNote.Location = New System.Drawing.Point(160, 200)
            Me.txtNote.Multiline = True
            Me.txtNote.Name = "txtNote"
            Me.txtNote.ScrollBars = System.Windows.Forms.ScrollBars.Both
            Me.txtNote.Size = New System.Drawing.Size(440, 73)
            Me.txtNote.TabIndex = 14
            '
            'Label4
            '
            Me.Label4.Location = New System.Drawing.Point(8, 200)
            Me.Label4.Name = "Label4"
            Me.Label4.Size = New System.Drawing.Size(144, 21)
            Me.Label4.TabIndex = 12
            Me.Label4.Text = "Примечание:"
            Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
            '
            'txtOwner
            '
            Me.txtOwner.Location = New System.Drawing.Point(160, 168)
            Me.txtOwner.Name = "txtOwner"
            Me.txtOwner.Size = New System.Drawing.Size(338, 21)
            Me.txtOwner.TabIndex = 11
            '
            'Label3
            '
            Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
            Me.Label3.Location = New System.Drawing.Point(16, 168)
            Me.Label3.Name = "Label3"
            Me.Label3.Size = New System.Drawing.Size(136, 21)
            Me.Label3.TabIndex = 10
            Me.Label3.Text = "Третье лицо:"
            Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
            '
            'txtPriceEstimation
            '
            Me.txtPriceEstimation.Location = New System.Drawing.Point(160, 132)
            Me.txtPriceEstimation.Name = "txtPriceEstimation"
            Me.txtPriceEstimation.Size = New System.Drawing.Size(128, 21)
            Me.txtPriceEstimation.TabIndex = 9
            Me.txtPriceEstimation.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
            '
            'Label12
            '
            Me.Label12.Location = New System.Drawing.Point(8, 136)
            Me.Label12.Name = "Label12"
            Me.Label12.Size = New System.Drawing.Size(144, 14)
            Me.Label12.TabIndex = 8
            Me.Label12.Text = "Рыночная стоимость: "
            Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
            '
            'txtPricePermanent
            '
            Me.txtPricePermanent.Location = New System.Drawing.Point(160, 104)
            Me.txtPricePermanent.Name = "txtPricePermanent"
            Me.txtPricePermanent.Size = New System.Drawing.Size(128, 21)
            Me.txtPricePermanent.TabIndex = 7
            Me.txtPricePermanent.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
            '
            'Label10
            '
            Me.Label10.Location = New System.Drawing.Point(4, 108)
            Me.Label10.Name = "Label10"
            Me.Label10.Size = New System.Drawing.Size(148, 14)
            Me.Label10.TabIndex = 6
            Me.Label10.Text = "Остаточная стоимость: "
            Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
            '
            'txtPriceBalance
            '
            Me.txtPriceBalance.Location = New System.Drawing.Point(160, 76)
            Me.txtPriceBalance.Name = "txtPriceBalance"
            Me.txtPriceBalance.Size = New System.Drawing.Size(128, 21)
            Me.txtPriceBalance.TabIndex = 5
            Me.txtPriceBalance.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
            '
            'Label7
            '
            Me.Label7.AutoSize = True
            Me.Label7.Location = New System.Drawing.Point(1, 80)
            Me.Label7.Name = "Label7"
            Me.Label7.Size = New System.Drawing.Size(154, 13)
            Me.Label7.TabIndex = 4
            Me.Label7.Text = "Первоначальная стоимость: "
            Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
            '
            'txtName
            '
            Me.txtName.Location = New System.Drawing.Point(160, 40)
            Me.txtName.Name = "txtName"
            Me.txtName.Size = New System.Drawing.Size(336, 21)
            Me.txtName.TabIndex = 3
            '
            'Label2
            '
            Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
            Me.Label2.Location = New System.Drawing.Point(10, 40)
            Me.Label2.Name = "Label2"
            Me.Label2.Size = New System.Drawing.Size(144, 21)
            Me.Label2.TabIndex = 2
            Me.Label2.Text = "Наименование:"
            Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
            '
            'txtNumber
            '
            Me.txtNumber.Location = New System.Drawing.Point(160, 8)
            Me.txtNumber.Name = "txtNumber"
            Me.txtNumber.Size = New System.Drawing.Size(80, 21)
            Me.txtNumber.TabIndex = 1
            '
            'Label1
            '
            Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
            Me.Label1.Location = New System.Drawing.Point(10, 8)
            Me.Label1.Name = "Label1"
            Me.Label1.Size = New System.Drawing.Size(144, 21)
            Me.Label1.TabIndex = 0
            Me.Label1.Text = "Порядковый номер:"
            Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
            '
            'panMain
            '
            Me.panMain.Controls.Add(Me.btnCancel)
            Me.panMain.Controls.Add(Me.btnOk)
            Me.panMain.Dock = System.Windows.Forms.DockStyle.Bottom
            Me.panMain.Location = New System.Drawing.Point(4, 415)
            Me.panMain.Name = "panMain"
            Me.panMain.Size = New System.Drawing.Size(620, 36)
            Me.panMain.TabIndex = 18
            '
            'btnCancel
            '
            Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.btnCancel.Location = New System.Drawing.Point(524, 8)
            Me.btnCancel.Name = "btnCancel"
            Me.btnCancel.Size = New System.Drawing.Size(96, 24)
            Me.btnCancel.TabIndex = 10
            Me.btnCancel.Text = "Отмена"
            '
            'btnOk
            '
            Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.btnOk.Location = New System.Drawing.Point(420, 8)
            Me.btnOk.Name = "btnOk"
            Me.btnOk.Size = New System.Drawing.Size(96, 24)
            Me.btnOk.TabIndex = 9
            Me.btnOk.Text = "ОК"
            '
            'FormDeptorsPropertyProps
            '
            Me.AcceptButton = Me.btnOk
            Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
            Me.CancelButton = Me.btnCancel
            Me.ClientSize = New System.Drawing.Size(628, 455)
            Me.Controls.Add(Me.tabMain)
            Me.Controls.Add(Me.panMain)
            Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "FormDeptorsPropertyProps"
            Me.Padding = New System.Windows.Forms.Padding(4)
            Me.ShowInTaskbar = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.Text = "Имущество, находящееся у третьих лиц"
            Me.tabMain.ResumeLayout(False)
            Me.tabpageMain.ResumeLayout(False)
            Me.tabpageMain.PerformLayout()
            Me.panMain.ResumeLayout(False)
            Me.ResumeLayout(False)

        End Sub
#End Region

        'Required for Windows Form Designer support
        Friend WithEvents tabMain As System.Windows.Forms.TabControl
        Friend WithEvents tabpageMain As System.Windows.Forms.TabPage
        Friend WithEvents panMain As System.Windows.Forms.Panel
        Friend WithEvents btnCancel As System.Windows.Forms.Button
        Friend WithEvents btnOk As System.Windows.Forms.Button
        Friend WithEvents Label1 As System.Windows.Forms.Label
        Friend WithEvents tolValidation As System.Windows.Forms.ToolTip
        Friend WithEvents Label2 As System.Windows.Forms.Label
        Friend WithEvents txtPriceEstimation As System.Windows.Forms.TextBox
        Friend WithEvents Label12 As System.Windows.Forms.Label
        Friend WithEvents txtPricePermanent As System.Windows.Forms.TextBox
        Friend WithEvents Label10 As System.Windows.Forms.Label
        Friend WithEvents txtPriceBalance As System.Windows.Forms.TextBox
        Friend WithEvents Label7 As System.Windows.Forms.Label
        Friend WithEvents Label3 As System.Windows.Forms.Label
        Friend WithEvents Label4 As System.Windows.Forms.Label
        Friend WithEvents txtName As System.Windows.Forms.TextBox
        Friend WithEvents txtNumber As System.Windows.Forms.TextBox
        Friend WithEvents txtOwner As System.Windows.Forms.TextBox
        Friend WithEvents txtNote As System.Windows.Forms.TextBox
        Friend WithEvents Label5 As System.Windows.Forms.Label
        Friend WithEvents cmbGroups As System.Windows.Forms.ComboBox
        Friend WithEvents btnReturn As System.Windows.Forms.Button
        Friend WithEvents lblReturn As System.Windows.Forms.Label
    End Class
End Namespace
