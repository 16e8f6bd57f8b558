Namespace CreditorClaims
    Partial Class AccountListForm
        Inherits System.Windows.Forms.Form

        Friend WithEvents btnDelete As System.Windows.Forms.Button
        Friend WithEvents btnEdit As System.Windows.Forms.Button
        Friend WithEvents btnNew As System.Windows.Forms.Button
        Friend WithEvents btnCancel As System.Windows.Forms.Button
        Friend WithEvents lblDeptorAccountGroupNotFound As System.Windows.Forms.Label
        Friend WithEvents btnAssignDeptorAccountGroup As System.Windows.Forms.Button
        Friend WithEvents pnlCreateDebtorAccountGroup As System.Windows.Forms.Panel
        Friend WithEvents colAccountName As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents colAccountCurrentRemainder As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents colAccountIsShow As System.Windows.Forms.DataGridViewCheckBoxColumn
        Friend WithEvents colGetRow As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents dgvAccounts As System.Windows.Forms.DataGridView
        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub
        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
            Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
            Me.btnDelete = New System.Windows.Forms.Button()
            Me.btnEdit = New System.Windows.Forms.Button()
            Me.btnNew = New System.Windows.Forms.Button()
            Me.btnCancel = New System.Windows.Forms.Button()
            Me.lblDeptorAccountGroupNotFound = New System.Windows.Forms.Label()
            Me.btnAssignDeptorAccountGroup = New System.Windows.Forms.Button()
            Me.pnlCreateDebtorAccountGroup = New System.Windows.Forms.Panel()
            Me.dgvAccounts = New System.Windows.Forms.DataGridView()
            Me.colAccountName = New System.Windows.Forms.DataGridViewTextBoxColumn()
            Me.colAccountCurrentRemainder = New System.Windows.Forms.DataGridViewTextBoxColumn()
            Me.colAccountIsShow = New System.Windows.Forms.DataGridViewCheckBoxColumn()
            Me.colGetRow = New System.Windows.Forms.DataGridViewTextBoxColumn()
            Me.pnlCreateDebtorAccountGroup.SuspendLayout()
            CType(Me.dgvAccounts, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'btnDelete
            '
            Me.btnDelete.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.btnDelete.Location = New System.Drawing.Point(458, 192)
            Me.btnDelete.Name = "btnDelete"
            Me.btnDelete.Size = New System.Drawing.Size(96, 24)
            Me.btnDelete.TabIndex = 4
            Me.btnDelete.Text = "Удалить"
            '
            'btnEdit
            '
            Me.btnEdit.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.btnEdit.Location = New System.Drawing.Point(458, 160)
            Me.btnEdit.Name = "btnEdit"
            Me.btnEdit.Size = New System.Drawing.Size(96, 24)
            Me.btnEdit.TabIndex = 3
            Me.btnEdit.Text = "Свойства"
            '
            'btnNew
            '
            Me.btnNew.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.btnNew.Location = New System.Drawing.Point(458, 128)
            Me.btnNew.Name = "btnNew"
            Me.btnNew.Size = New System.Drawing.Size(96, 24)
            Me.btnNew.TabIndex = 2
            Me.btnNew.Text = "Добавить…"
            '
            'btnCancel
            '
            Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.btnCancel.Location = New System.Drawing.Point(458, 57)
            Me.btnCancel.Name = "btnCancel"
            Me.btnCancel.Size = New System.Drawing.Size(96, 24)
            Me.btnCancel.TabIndex = 1
            Me.btnCancel.Text = "Закрыть"
            '
            'lblDeptorAccountGroupNotFound
            '
            Me.lblDeptorAccountGroupNotFound.Dock = System.Windows.Forms.DockStyle.Fill
            Me.lblDeptorAccountGroupNotFound.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
            Me.lblDeptorAccountGroupNotFound.Location = New System.Drawing.Point(0, 0)
            Me.lblDeptorAccountGroupNotFound.Name = "lblDeptorAccountGroupNotFound"
            Me.lblDeptorAccountGroupNotFound.Size = New System.Drawing.Size(561, 49)
            Me.lblDeptorAccountGroupNotFound.TabIndex = 5
            Me.lblDeptorAccountGroupNotFound.Text = "У вас нет учётной группы средств должника ""Основной"", поэтому вы не увидите движен" & _
                "ий по основному счету должника. Создайте её либо назначьте одну из существующих п" & _
                "ользовательских групп." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
            '
            'btnAssignDeptorAccountGroup
            '
            Me.btnAssignDeptorAccountGroup.Location = New System.Drawing.Point(458, 239)
            Me.btnAssignDeptorAccountGroup.Name = "btnAssignDeptorAccountGroup"
            Me.btnAssignDeptorAccountGroup.Size = New System.Drawing.Size(96, 39)
            Me.btnAssignDeptorAccountGroup.TabIndex = 7
            Me.btnAssignDeptorAccountGroup.Text = "Назначить основной"
            Me.btnAssignDeptorAccountGroup.UseVisualStyleBackColor = True
            Me.btnAssignDeptorAccountGroup.Visible = False
            '
            'pnlCreateDebtorAccountGroup
            '
            Me.pnlCreateDebtorAccountGroup.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.pnlCreateDebtorAccountGroup.Controls.Add(Me.lblDeptorAccountGroupNotFound)
            Me.pnlCreateDebtorAccountGroup.Location = New System.Drawing.Point(2, 2)
            Me.pnlCreateDebtorAccountGroup.Name = "pnlCreateDebtorAccountGroup"
            Me.pnlCreateDebtorAccountGroup.Size = New System.Drawing.Size(561, 49)
            Me.pnlCreateDebtorAccountGroup.TabIndex = 8
            '
            'dgvAccounts
            '
            Me.dgvAccounts.AllowUserToAddRows = False
            Me.dgvAccounts.AllowUserToDeleteRows = False
            Me.dgvAccounts.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
            Me.dgvAccounts.BackgroundColor = System.Drawing.SystemColors.Window
            Me.dgvAccounts.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
            Me.dgvAccounts.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
            DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
            DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
            DataGridViewCellStyle1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
            DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
            DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
            DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
            DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
            Me.dgvAccounts.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
            Me.dgvAccounts.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
            Me.dgvAccounts.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colAccountName, Me.colAccountCurrentRemainder, Me.colAccountIsShow, Me.colGetRow})
            Me.dgvAccounts.Location = New System.Drawing.Point(4, 57)
            Me.dgvAccounts.MultiSelect = False
            Me.dgvAccounts.Name = "dgvAccounts"
            Me.dgvAccounts.RowHeadersVisible = False
            Me.dgvAccounts.RowTemplate.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
            Me.dgvAccounts.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
            Me.dgvAccounts.Size = New System.Drawing.Size(448, 268)
            Me.dgvAccounts.TabIndex = 9
            '
            'colAccountName
            '
            Me.colAccountName.DataPropertyName = "Name"
            Me.colAccountName.FillWeight = 85.0!
            Me.colAccountName.HeaderText = "Наименование"
            Me.colAccountName.Name = "colAccountName"
            Me.colAccountName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
            '
            'colAccountCurrentRemainder
            '
            Me.colAccountCurrentRemainder.DataPropertyName = "CurrentRemainder"
            DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
            Me.colAccountCurrentRemainder.DefaultCellStyle = DataGridViewCellStyle2
            Me.colAccountCurrentRemainder.FillWeight = 70.0!
            Me.colAccountCurrentRemainder.HeaderText = "Текущий остаток"
            Me.colAccountCurrentRemainder.Name = "colAccountCurrentRemainder"
            Me.colAccountCurrentRemainder.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
            '
            'colAccountIsShow
            '
            Me.colAccountIsShow.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
            Me.colAccountIsShow.DataPropertyName = "IsShowInAccountingSummary"
            Me.colAccountIsShow.HeaderText = "Отображать в разделе ""Движение средств"""
            Me.colAccountIsShow.Name = "colAccountIsShow"
            Me.colAccountIsShow.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
            '
            'colGetRow
            '
            Me.colGetRow.DataPropertyName = "GetRow"
            Me.colGetRow.HeaderText = "GetRow"
            Me.colGetRow.Name = "colGetRow"
            Me.colGetRow.ReadOnly = True
            Me.colGetRow.Visible = False
            '
            'AccountListForm
            '
            Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
            Me.CancelButton = Me.btnCancel
            Me.ClientSize = New System.Drawing.Size(564, 336)
            Me.Controls.Add(Me.dgvAccounts)
            Me.Controls.Add(Me.pnlCreateDebtorAccountGroup)
            Me.Controls.Add(Me.btnAssignDeptorAccountGroup)
            Me.Controls.Add(Me.btnDelete)
            Me.Controls.Add(Me.btnEdit)
            Me.Controls.Add(Me.btnNew)
            Me.Controls.Add(Me.btnCancel)
            Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "FormAccountList"
            Me.Padding = New System.Windows.Forms.Padding(4, 8, 4, 8)
            Me.ShowInTaskbar = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.Text = "Список учётных групп"
            Me.pnlCreateDebtorAccountGroup.ResumeLayout(False)
            CType(Me.dgvAccounts, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)

        End Sub

    End Class
End Namespace
