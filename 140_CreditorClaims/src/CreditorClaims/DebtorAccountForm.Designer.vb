Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DebtorAccountForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.txtCloseDate1 = New System.Windows.Forms.TextBox()
        Me.dtpCloseDate1 = New OBVEVO.Common.DatePicker()
        Me.txtCloseDate2 = New System.Windows.Forms.TextBox()
        Me.dtpCloseDate2 = New OBVEVO.Common.DatePicker()
        Me.txtCloseDate3 = New System.Windows.Forms.TextBox()
        Me.dtpCloseDate3 = New OBVEVO.Common.DatePicker()
        Me.txtCloseDate6 = New System.Windows.Forms.TextBox()
        Me.dtpCloseDate6 = New OBVEVO.Common.DatePicker()
        Me.txtCloseDate5 = New System.Windows.Forms.TextBox()
        Me.dtpCloseDate5 = New OBVEVO.Common.DatePicker()
        Me.txtCloseDate4 = New System.Windows.Forms.TextBox()
        Me.dtpCloseDate4 = New OBVEVO.Common.DatePicker()
        Me.txtCloseDate9 = New System.Windows.Forms.TextBox()
        Me.dtpCloseDate9 = New OBVEVO.Common.DatePicker()
        Me.txtCloseDate8 = New System.Windows.Forms.TextBox()
        Me.dtpCloseDate8 = New OBVEVO.Common.DatePicker()
        Me.txtCloseDate7 = New System.Windows.Forms.TextBox()
        Me.dtpCloseDate7 = New OBVEVO.Common.DatePicker()
        Me.txtCloseDate10 = New System.Windows.Forms.TextBox()
        Me.dtpCloseDate10 = New OBVEVO.Common.DatePicker()
        Me.txtAccount1 = New System.Windows.Forms.TextBox()
        Me.txtAccount2 = New System.Windows.Forms.TextBox()
        Me.txtAccount4 = New System.Windows.Forms.TextBox()
        Me.txtAccount3 = New System.Windows.Forms.TextBox()
        Me.txtAccount8 = New System.Windows.Forms.TextBox()
        Me.txtAccount7 = New System.Windows.Forms.TextBox()
        Me.txtAccount6 = New System.Windows.Forms.TextBox()
        Me.txtAccount5 = New System.Windows.Forms.TextBox()
        Me.txtAccount10 = New System.Windows.Forms.TextBox()
        Me.txtAccount9 = New System.Windows.Forms.TextBox()
        Me.chbIsClose1 = New System.Windows.Forms.CheckBox()
        Me.chbIsClose2 = New System.Windows.Forms.CheckBox()
        Me.chbIsClose4 = New System.Windows.Forms.CheckBox()
        Me.chbIsClose3 = New System.Windows.Forms.CheckBox()
        Me.chbIsClose6 = New System.Windows.Forms.CheckBox()
        Me.chbIsClose5 = New System.Windows.Forms.CheckBox()
        Me.chbIsClose8 = New System.Windows.Forms.CheckBox()
        Me.chbIsClose7 = New System.Windows.Forms.CheckBox()
        Me.chbIsClose10 = New System.Windows.Forms.CheckBox()
        Me.chbIsClose9 = New System.Windows.Forms.CheckBox()
        Me.tipValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnDelete1 = New System.Windows.Forms.Button()
        Me.btnDelete2 = New System.Windows.Forms.Button()
        Me.btnDelete3 = New System.Windows.Forms.Button()
        Me.btnDelete6 = New System.Windows.Forms.Button()
        Me.btnDelete5 = New System.Windows.Forms.Button()
        Me.btnDelete4 = New System.Windows.Forms.Button()
        Me.btnDelete9 = New System.Windows.Forms.Button()
        Me.btnDelete8 = New System.Windows.Forms.Button()
        Me.btnDelete7 = New System.Windows.Forms.Button()
        Me.btnDelete10 = New System.Windows.Forms.Button()
        Me.linkBank10 = New OBVEVO.UIBase.UCObjectPicker()
        Me.linkBank9 = New OBVEVO.UIBase.UCObjectPicker()
        Me.linkBank8 = New OBVEVO.UIBase.UCObjectPicker()
        Me.linkBank7 = New OBVEVO.UIBase.UCObjectPicker()
        Me.linkBank6 = New OBVEVO.UIBase.UCObjectPicker()
        Me.linkBank5 = New OBVEVO.UIBase.UCObjectPicker()
        Me.linkBank4 = New OBVEVO.UIBase.UCObjectPicker()
        Me.linkBank3 = New OBVEVO.UIBase.UCObjectPicker()
        Me.linkBank2 = New OBVEVO.UIBase.UCObjectPicker()
        Me.linkBank1 = New OBVEVO.UIBase.UCObjectPicker()
        Me.Column4 = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Panel1.SuspendLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(563, 8)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 42
        Me.btnCancel.Text = "Отмена"
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.Location = New System.Drawing.Point(459, 8)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(96, 24)
        Me.btnOk.TabIndex = 41
        Me.btnOk.Text = "ОК"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnCancel)
        Me.Panel1.Controls.Add(Me.btnOk)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(4, 298)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(663, 36)
        Me.Panel1.TabIndex = 201
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.DataGridView1.AllowUserToResizeColumns = False
        Me.DataGridView1.AllowUserToResizeRows = False
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.DataGridView1.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.DataGridView1.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DataGridView1.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.DataGridView1.BackgroundColor = System.Drawing.SystemColors.ButtonFace
        Me.DataGridView1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataGridView1.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column1, Me.Column2, Me.Column3, Me.Column4})
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView1.DefaultCellStyle = DataGridViewCellStyle3
        Me.DataGridView1.Dock = System.Windows.Forms.DockStyle.Top
        Me.DataGridView1.Enabled = False
        Me.DataGridView1.Location = New System.Drawing.Point(4, 4)
        Me.DataGridView1.MultiSelect = False
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        Me.DataGridView1.RowHeadersVisible = False
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.DataGridView1.RowsDefaultCellStyle = DataGridViewCellStyle4
        Me.DataGridView1.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.DataGridView1.Size = New System.Drawing.Size(663, 19)
        Me.DataGridView1.TabIndex = 202
        '
        'txtCloseDate1
        '
        Me.txtCloseDate1.Location = New System.Drawing.Point(476, 30)
        Me.txtCloseDate1.MaxLength = 50
        Me.txtCloseDate1.Name = "txtCloseDate1"
        Me.txtCloseDate1.Size = New System.Drawing.Size(99, 21)
        Me.txtCloseDate1.TabIndex = 3
        Me.txtCloseDate1.Tag = "0"
        '
        'dtpCloseDate1
        '
        Me.dtpCloseDate1.DateFormat = OBVEVO.Common.Util.DateFormat.Read
        Me.dtpCloseDate1.Location = New System.Drawing.Point(577, 31)
        Me.dtpCloseDate1.Name = "dtpCloseDate1"
        Me.dtpCloseDate1.Size = New System.Drawing.Size(16, 16)
        Me.dtpCloseDate1.TabIndex = 4
        Me.dtpCloseDate1.Tag = "0"
        '
        'txtCloseDate2
        '
        Me.txtCloseDate2.Location = New System.Drawing.Point(476, 57)
        Me.txtCloseDate2.MaxLength = 50
        Me.txtCloseDate2.Name = "txtCloseDate2"
        Me.txtCloseDate2.Size = New System.Drawing.Size(99, 21)
        Me.txtCloseDate2.TabIndex = 7
        Me.txtCloseDate2.Tag = "1"
        '
        'dtpCloseDate2
        '
        Me.dtpCloseDate2.DateFormat = OBVEVO.Common.Util.DateFormat.Read
        Me.dtpCloseDate2.Location = New System.Drawing.Point(577, 59)
        Me.dtpCloseDate2.Name = "dtpCloseDate2"
        Me.dtpCloseDate2.Size = New System.Drawing.Size(16, 16)
        Me.dtpCloseDate2.TabIndex = 8
        Me.dtpCloseDate2.Tag = "1"
        '
        'txtCloseDate3
        '
        Me.txtCloseDate3.Location = New System.Drawing.Point(476, 84)
        Me.txtCloseDate3.MaxLength = 50
        Me.txtCloseDate3.Name = "txtCloseDate3"
        Me.txtCloseDate3.Size = New System.Drawing.Size(99, 21)
        Me.txtCloseDate3.TabIndex = 11
        Me.txtCloseDate3.Tag = "2"
        '
        'dtpCloseDate3
        '
        Me.dtpCloseDate3.DateFormat = OBVEVO.Common.Util.DateFormat.Read
        Me.dtpCloseDate3.Location = New System.Drawing.Point(577, 86)
        Me.dtpCloseDate3.Name = "dtpCloseDate3"
        Me.dtpCloseDate3.Size = New System.Drawing.Size(16, 16)
        Me.dtpCloseDate3.TabIndex = 12
        Me.dtpCloseDate3.Tag = "2"
        '
        'txtCloseDate6
        '
        Me.txtCloseDate6.Location = New System.Drawing.Point(476, 165)
        Me.txtCloseDate6.MaxLength = 50
        Me.txtCloseDate6.Name = "txtCloseDate6"
        Me.txtCloseDate6.Size = New System.Drawing.Size(99, 21)
        Me.txtCloseDate6.TabIndex = 23
        Me.txtCloseDate6.Tag = "5"
        '
        'dtpCloseDate6
        '
        Me.dtpCloseDate6.DateFormat = OBVEVO.Common.Util.DateFormat.Read
        Me.dtpCloseDate6.Location = New System.Drawing.Point(577, 167)
        Me.dtpCloseDate6.Name = "dtpCloseDate6"
        Me.dtpCloseDate6.Size = New System.Drawing.Size(16, 16)
        Me.dtpCloseDate6.TabIndex = 24
        Me.dtpCloseDate6.Tag = "5"
        '
        'txtCloseDate5
        '
        Me.txtCloseDate5.Location = New System.Drawing.Point(476, 138)
        Me.txtCloseDate5.MaxLength = 50
        Me.txtCloseDate5.Name = "txtCloseDate5"
        Me.txtCloseDate5.Size = New System.Drawing.Size(99, 21)
        Me.txtCloseDate5.TabIndex = 19
        Me.txtCloseDate5.Tag = "4"
        '
        'dtpCloseDate5
        '
        Me.dtpCloseDate5.DateFormat = OBVEVO.Common.Util.DateFormat.Read
        Me.dtpCloseDate5.Location = New System.Drawing.Point(577, 140)
        Me.dtpCloseDate5.Name = "dtpCloseDate5"
        Me.dtpCloseDate5.Size = New System.Drawing.Size(16, 16)
        Me.dtpCloseDate5.TabIndex = 20
        Me.dtpCloseDate5.Tag = "4"
        '
        'txtCloseDate4
        '
        Me.txtCloseDate4.Location = New System.Drawing.Point(476, 111)
        Me.txtCloseDate4.MaxLength = 50
        Me.txtCloseDate4.Name = "txtCloseDate4"
        Me.txtCloseDate4.Size = New System.Drawing.Size(99, 21)
        Me.txtCloseDate4.TabIndex = 15
        Me.txtCloseDate4.Tag = "3"
        '
        'dtpCloseDate4
        '
        Me.dtpCloseDate4.DateFormat = OBVEVO.Common.Util.DateFormat.Read
        Me.dtpCloseDate4.Location = New System.Drawing.Point(577, 113)
        Me.dtpCloseDate4.Name = "dtpCloseDate4"
        Me.dtpCloseDate4.Size = New System.Drawing.Size(16, 16)
        Me.dtpCloseDate4.TabIndex = 16
        Me.dtpCloseDate4.Tag = "3"
        '
        'txtCloseDate9
        '
        Me.txtCloseDate9.Location = New System.Drawing.Point(476, 246)
        Me.txtCloseDate9.MaxLength = 50
        Me.txtCloseDate9.Name = "txtCloseDate9"
        Me.txtCloseDate9.Size = New System.Drawing.Size(99, 21)
        Me.txtCloseDate9.TabIndex = 35
        Me.txtCloseDate9.Tag = "8"
        '
        'dtpCloseDate9
        '
        Me.dtpCloseDate9.DateFormat = OBVEVO.Common.Util.DateFormat.Read
        Me.dtpCloseDate9.Location = New System.Drawing.Point(577, 248)
        Me.dtpCloseDate9.Name = "dtpCloseDate9"
        Me.dtpCloseDate9.Size = New System.Drawing.Size(16, 16)
        Me.dtpCloseDate9.TabIndex = 36
        Me.dtpCloseDate9.Tag = "8"
        '
        'txtCloseDate8
        '
        Me.txtCloseDate8.Location = New System.Drawing.Point(476, 219)
        Me.txtCloseDate8.MaxLength = 50
        Me.txtCloseDate8.Name = "txtCloseDate8"
        Me.txtCloseDate8.Size = New System.Drawing.Size(99, 21)
        Me.txtCloseDate8.TabIndex = 31
        Me.txtCloseDate8.Tag = "7"
        '
        'dtpCloseDate8
        '
        Me.dtpCloseDate8.DateFormat = OBVEVO.Common.Util.DateFormat.Read
        Me.dtpCloseDate8.Location = New System.Drawing.Point(577, 221)
        Me.dtpCloseDate8.Name = "dtpCloseDate8"
        Me.dtpCloseDate8.Size = New System.Drawing.Size(16, 16)
        Me.dtpCloseDate8.TabIndex = 32
        Me.dtpCloseDate8.Tag = "7"
        '
        'txtCloseDate7
        '
        Me.txtCloseDate7.Location = New System.Drawing.Point(476, 192)
        Me.txtCloseDate7.MaxLength = 50
        Me.txtCloseDate7.Name = "txtCloseDate7"
        Me.txtCloseDate7.Size = New System.Drawing.Size(99, 21)
        Me.txtCloseDate7.TabIndex = 27
        Me.txtCloseDate7.Tag = "6"
        '
        'dtpCloseDate7
        '
        Me.dtpCloseDate7.DateFormat = OBVEVO.Common.Util.DateFormat.Read
        Me.dtpCloseDate7.Location = New System.Drawing.Point(577, 194)
        Me.dtpCloseDate7.Name = "dtpCloseDate7"
        Me.dtpCloseDate7.Size = New System.Drawing.Size(16, 16)
        Me.dtpCloseDate7.TabIndex = 28
        Me.dtpCloseDate7.Tag = "6"
        '
        'txtCloseDate10
        '
        Me.txtCloseDate10.Location = New System.Drawing.Point(476, 273)
        Me.txtCloseDate10.MaxLength = 50
        Me.txtCloseDate10.Name = "txtCloseDate10"
        Me.txtCloseDate10.Size = New System.Drawing.Size(99, 21)
        Me.txtCloseDate10.TabIndex = 39
        Me.txtCloseDate10.Tag = "9"
        '
        'dtpCloseDate10
        '
        Me.dtpCloseDate10.DateFormat = OBVEVO.Common.Util.DateFormat.Read
        Me.dtpCloseDate10.Location = New System.Drawing.Point(577, 275)
        Me.dtpCloseDate10.Name = "dtpCloseDate10"
        Me.dtpCloseDate10.Size = New System.Drawing.Size(16, 16)
        Me.dtpCloseDate10.TabIndex = 40
        Me.dtpCloseDate10.Tag = "9"
        '
        'txtAccount1
        '
        Me.txtAccount1.Location = New System.Drawing.Point(291, 30)
        Me.txtAccount1.MaxLength = 20
        Me.txtAccount1.Name = "txtAccount1"
        Me.txtAccount1.Size = New System.Drawing.Size(178, 21)
        Me.txtAccount1.TabIndex = 2
        Me.txtAccount1.Tag = "0"
        '
        'txtAccount2
        '
        Me.txtAccount2.Location = New System.Drawing.Point(291, 57)
        Me.txtAccount2.MaxLength = 20
        Me.txtAccount2.Name = "txtAccount2"
        Me.txtAccount2.Size = New System.Drawing.Size(178, 21)
        Me.txtAccount2.TabIndex = 6
        Me.txtAccount2.Tag = "1"
        '
        'txtAccount4
        '
        Me.txtAccount4.Location = New System.Drawing.Point(291, 111)
        Me.txtAccount4.MaxLength = 20
        Me.txtAccount4.Name = "txtAccount4"
        Me.txtAccount4.Size = New System.Drawing.Size(178, 21)
        Me.txtAccount4.TabIndex = 14
        Me.txtAccount4.Tag = "3"
        '
        'txtAccount3
        '
        Me.txtAccount3.Location = New System.Drawing.Point(291, 84)
        Me.txtAccount3.MaxLength = 20
        Me.txtAccount3.Name = "txtAccount3"
        Me.txtAccount3.Size = New System.Drawing.Size(178, 21)
        Me.txtAccount3.TabIndex = 10
        Me.txtAccount3.Tag = "2"
        '
        'txtAccount8
        '
        Me.txtAccount8.Location = New System.Drawing.Point(291, 219)
        Me.txtAccount8.MaxLength = 20
        Me.txtAccount8.Name = "txtAccount8"
        Me.txtAccount8.Size = New System.Drawing.Size(178, 21)
        Me.txtAccount8.TabIndex = 30
        Me.txtAccount8.Tag = "7"
        '
        'txtAccount7
        '
        Me.txtAccount7.Location = New System.Drawing.Point(291, 192)
        Me.txtAccount7.MaxLength = 20
        Me.txtAccount7.Name = "txtAccount7"
        Me.txtAccount7.Size = New System.Drawing.Size(178, 21)
        Me.txtAccount7.TabIndex = 26
        Me.txtAccount7.Tag = "6"
        '
        'txtAccount6
        '
        Me.txtAccount6.Location = New System.Drawing.Point(291, 165)
        Me.txtAccount6.MaxLength = 20
        Me.txtAccount6.Name = "txtAccount6"
        Me.txtAccount6.Size = New System.Drawing.Size(178, 21)
        Me.txtAccount6.TabIndex = 22
        Me.txtAccount6.Tag = "5"
        '
        'txtAccount5
        '
        Me.txtAccount5.Location = New System.Drawing.Point(291, 138)
        Me.txtAccount5.MaxLength = 20
        Me.txtAccount5.Name = "txtAccount5"
        Me.txtAccount5.Size = New System.Drawing.Size(178, 21)
        Me.txtAccount5.TabIndex = 18
        Me.txtAccount5.Tag = "4"
        '
        'txtAccount10
        '
        Me.txtAccount10.Location = New System.Drawing.Point(291, 273)
        Me.txtAccount10.MaxLength = 20
        Me.txtAccount10.Name = "txtAccount10"
        Me.txtAccount10.Size = New System.Drawing.Size(178, 21)
        Me.txtAccount10.TabIndex = 38
        Me.txtAccount10.Tag = "9"
        '
        'txtAccount9
        '
        Me.txtAccount9.Location = New System.Drawing.Point(291, 246)
        Me.txtAccount9.MaxLength = 20
        Me.txtAccount9.Name = "txtAccount9"
        Me.txtAccount9.Size = New System.Drawing.Size(178, 21)
        Me.txtAccount9.TabIndex = 34
        Me.txtAccount9.Tag = "8"
        '
        'chbIsClose1
        '
        Me.chbIsClose1.Enabled = False
        Me.chbIsClose1.Location = New System.Drawing.Point(609, 34)
        Me.chbIsClose1.Name = "chbIsClose1"
        Me.chbIsClose1.Size = New System.Drawing.Size(15, 14)
        Me.chbIsClose1.TabIndex = 0
        Me.chbIsClose1.Tag = "0"
        Me.chbIsClose1.UseVisualStyleBackColor = True
        '
        'chbIsClose2
        '
        Me.chbIsClose2.Enabled = False
        Me.chbIsClose2.Location = New System.Drawing.Point(609, 61)
        Me.chbIsClose2.Name = "chbIsClose2"
        Me.chbIsClose2.Size = New System.Drawing.Size(15, 14)
        Me.chbIsClose2.TabIndex = 0
        Me.chbIsClose2.Tag = "1"
        Me.chbIsClose2.UseVisualStyleBackColor = True
        '
        'chbIsClose4
        '
        Me.chbIsClose4.Enabled = False
        Me.chbIsClose4.Location = New System.Drawing.Point(609, 115)
        Me.chbIsClose4.Name = "chbIsClose4"
        Me.chbIsClose4.Size = New System.Drawing.Size(15, 14)
        Me.chbIsClose4.TabIndex = 0
        Me.chbIsClose4.Tag = "3"
        Me.chbIsClose4.UseVisualStyleBackColor = True
        '
        'chbIsClose3
        '
        Me.chbIsClose3.Enabled = False
        Me.chbIsClose3.Location = New System.Drawing.Point(609, 88)
        Me.chbIsClose3.Name = "chbIsClose3"
        Me.chbIsClose3.Size = New System.Drawing.Size(15, 14)
        Me.chbIsClose3.TabIndex = 0
        Me.chbIsClose3.Tag = "2"
        Me.chbIsClose3.UseVisualStyleBackColor = True
        '
        'chbIsClose6
        '
        Me.chbIsClose6.Enabled = False
        Me.chbIsClose6.Location = New System.Drawing.Point(609, 169)
        Me.chbIsClose6.Name = "chbIsClose6"
        Me.chbIsClose6.Size = New System.Drawing.Size(15, 14)
        Me.chbIsClose6.TabIndex = 0
        Me.chbIsClose6.Tag = "5"
        Me.chbIsClose6.UseVisualStyleBackColor = True
        '
        'chbIsClose5
        '
        Me.chbIsClose5.Enabled = False
        Me.chbIsClose5.Location = New System.Drawing.Point(609, 142)
        Me.chbIsClose5.Name = "chbIsClose5"
        Me.chbIsClose5.Size = New System.Drawing.Size(15, 14)
        Me.chbIsClose5.TabIndex = 0
        Me.chbIsClose5.Tag = "4"
        Me.chbIsClose5.UseVisualStyleBackColor = True
        '
        'chbIsClose8
        '
        Me.chbIsClose8.Enabled = False
        Me.chbIsClose8.Location = New System.Drawing.Point(609, 223)
        Me.chbIsClose8.Name = "chbIsClose8"
        Me.chbIsClose8.Size = New System.Drawing.Size(15, 14)
        Me.chbIsClose8.TabIndex = 0
        Me.chbIsClose8.Tag = "7"
        Me.chbIsClose8.UseVisualStyleBackColor = True
        '
        'chbIsClose7
        '
        Me.chbIsClose7.Enabled = False
        Me.chbIsClose7.Location = New System.Drawing.Point(609, 196)
        Me.chbIsClose7.Name = "chbIsClose7"
        Me.chbIsClose7.Size = New System.Drawing.Size(15, 14)
        Me.chbIsClose7.TabIndex = 0
        Me.chbIsClose7.Tag = "6"
        Me.chbIsClose7.UseVisualStyleBackColor = True
        '
        'chbIsClose10
        '
        Me.chbIsClose10.Enabled = False
        Me.chbIsClose10.Location = New System.Drawing.Point(609, 277)
        Me.chbIsClose10.Name = "chbIsClose10"
        Me.chbIsClose10.Size = New System.Drawing.Size(15, 14)
        Me.chbIsClose10.TabIndex = 0
        Me.chbIsClose10.Tag = "9"
        Me.chbIsClose10.UseVisualStyleBackColor = True
        '
        'chbIsClose9
        '
        Me.chbIsClose9.Enabled = False
        Me.chbIsClose9.Location = New System.Drawing.Point(609, 250)
        Me.chbIsClose9.Name = "chbIsClose9"
        Me.chbIsClose9.Size = New System.Drawing.Size(15, 14)
        Me.chbIsClose9.TabIndex = 0
        Me.chbIsClose9.Tag = "8"
        Me.chbIsClose9.UseVisualStyleBackColor = True
        '
        'btnDelete1
        '
        Me.btnDelete1.BackColor = System.Drawing.Color.Transparent
        Me.btnDelete1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.btnDelete1.FlatAppearance.BorderSize = 0
        Me.btnDelete1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDelete1.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnDelete1.Location = New System.Drawing.Point(642, 28)
        Me.btnDelete1.Name = "btnDelete1"
        Me.btnDelete1.Size = New System.Drawing.Size(21, 21)
        Me.btnDelete1.TabIndex = 43
        Me.btnDelete1.Tag = "0"
        Me.btnDelete1.UseVisualStyleBackColor = False
        Me.btnDelete1.Visible = False
        '
        'btnDelete2
        '
        Me.btnDelete2.BackColor = System.Drawing.Color.Transparent
        Me.btnDelete2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.btnDelete2.FlatAppearance.BorderSize = 0
        Me.btnDelete2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDelete2.Location = New System.Drawing.Point(642, 55)
        Me.btnDelete2.Name = "btnDelete2"
        Me.btnDelete2.Size = New System.Drawing.Size(21, 21)
        Me.btnDelete2.TabIndex = 44
        Me.btnDelete2.Tag = "1"
        Me.btnDelete2.UseVisualStyleBackColor = False
        Me.btnDelete2.Visible = False
        '
        'btnDelete3
        '
        Me.btnDelete3.BackColor = System.Drawing.Color.Transparent
        Me.btnDelete3.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.btnDelete3.FlatAppearance.BorderSize = 0
        Me.btnDelete3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDelete3.Location = New System.Drawing.Point(642, 83)
        Me.btnDelete3.Name = "btnDelete3"
        Me.btnDelete3.Size = New System.Drawing.Size(21, 21)
        Me.btnDelete3.TabIndex = 45
        Me.btnDelete3.Tag = "2"
        Me.btnDelete3.UseVisualStyleBackColor = False
        Me.btnDelete3.Visible = False
        '
        'btnDelete6
        '
        Me.btnDelete6.BackColor = System.Drawing.Color.Transparent
        Me.btnDelete6.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.btnDelete6.FlatAppearance.BorderSize = 0
        Me.btnDelete6.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDelete6.Location = New System.Drawing.Point(642, 165)
        Me.btnDelete6.Name = "btnDelete6"
        Me.btnDelete6.Size = New System.Drawing.Size(21, 21)
        Me.btnDelete6.TabIndex = 48
        Me.btnDelete6.Tag = "5"
        Me.btnDelete6.UseVisualStyleBackColor = False
        Me.btnDelete6.Visible = False
        '
        'btnDelete5
        '
        Me.btnDelete5.BackColor = System.Drawing.Color.Transparent
        Me.btnDelete5.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.btnDelete5.FlatAppearance.BorderSize = 0
        Me.btnDelete5.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDelete5.Location = New System.Drawing.Point(642, 137)
        Me.btnDelete5.Name = "btnDelete5"
        Me.btnDelete5.Size = New System.Drawing.Size(21, 21)
        Me.btnDelete5.TabIndex = 47
        Me.btnDelete5.Tag = "4"
        Me.btnDelete5.UseVisualStyleBackColor = False
        Me.btnDelete5.Visible = False
        '
        'btnDelete4
        '
        Me.btnDelete4.BackColor = System.Drawing.Color.Transparent
        Me.btnDelete4.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.btnDelete4.FlatAppearance.BorderSize = 0
        Me.btnDelete4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDelete4.Location = New System.Drawing.Point(642, 110)
        Me.btnDelete4.Name = "btnDelete4"
        Me.btnDelete4.Size = New System.Drawing.Size(21, 21)
        Me.btnDelete4.TabIndex = 46
        Me.btnDelete4.Tag = "3"
        Me.btnDelete4.UseVisualStyleBackColor = False
        Me.btnDelete4.Visible = False
        '
        'btnDelete9
        '
        Me.btnDelete9.BackColor = System.Drawing.Color.Transparent
        Me.btnDelete9.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.btnDelete9.FlatAppearance.BorderSize = 0
        Me.btnDelete9.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDelete9.Location = New System.Drawing.Point(642, 246)
        Me.btnDelete9.Name = "btnDelete9"
        Me.btnDelete9.Size = New System.Drawing.Size(21, 21)
        Me.btnDelete9.TabIndex = 51
        Me.btnDelete9.Tag = "8"
        Me.btnDelete9.UseVisualStyleBackColor = False
        Me.btnDelete9.Visible = False
        '
        'btnDelete8
        '
        Me.btnDelete8.BackColor = System.Drawing.Color.Transparent
        Me.btnDelete8.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.btnDelete8.FlatAppearance.BorderSize = 0
        Me.btnDelete8.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDelete8.Location = New System.Drawing.Point(642, 218)
        Me.btnDelete8.Name = "btnDelete8"
        Me.btnDelete8.Size = New System.Drawing.Size(21, 21)
        Me.btnDelete8.TabIndex = 50
        Me.btnDelete8.Tag = "7"
        Me.btnDelete8.UseVisualStyleBackColor = False
        Me.btnDelete8.Visible = False
        '
        'btnDelete7
        '
        Me.btnDelete7.BackColor = System.Drawing.Color.Transparent
        Me.btnDelete7.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.btnDelete7.FlatAppearance.BorderSize = 0
        Me.btnDelete7.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDelete7.Location = New System.Drawing.Point(642, 191)
        Me.btnDelete7.Name = "btnDelete7"
        Me.btnDelete7.Size = New System.Drawing.Size(21, 21)
        Me.btnDelete7.TabIndex = 49
        Me.btnDelete7.Tag = "6"
        Me.btnDelete7.UseVisualStyleBackColor = False
        Me.btnDelete7.Visible = False
        '
        'btnDelete10
        '
        Me.btnDelete10.BackColor = System.Drawing.Color.Transparent
        Me.btnDelete10.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.btnDelete10.FlatAppearance.BorderSize = 0
        Me.btnDelete10.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDelete10.Location = New System.Drawing.Point(642, 272)
        Me.btnDelete10.Name = "btnDelete10"
        Me.btnDelete10.Size = New System.Drawing.Size(21, 21)
        Me.btnDelete10.TabIndex = 52
        Me.btnDelete10.Tag = "9"
        Me.btnDelete10.UseVisualStyleBackColor = False
        Me.btnDelete10.Visible = False
        '
        'linkBank10
        '
        Me.linkBank10.BackColor = System.Drawing.Color.Transparent
        Me.linkBank10.Location = New System.Drawing.Point(6, 272)
        Me.linkBank10.Margin = New System.Windows.Forms.Padding(2)
        Me.linkBank10.Name = "linkBank10"
        Me.linkBank10.Size = New System.Drawing.Size(280, 24)
        Me.linkBank10.TabIndex = 37
        Me.linkBank10.Tag = "9"
        '
        'linkBank9
        '
        Me.linkBank9.BackColor = System.Drawing.Color.Transparent
        Me.linkBank9.Location = New System.Drawing.Point(6, 245)
        Me.linkBank9.Margin = New System.Windows.Forms.Padding(2)
        Me.linkBank9.Name = "linkBank9"
        Me.linkBank9.Size = New System.Drawing.Size(280, 24)
        Me.linkBank9.TabIndex = 33
        Me.linkBank9.Tag = "8"
        '
        'linkBank8
        '
        Me.linkBank8.BackColor = System.Drawing.Color.Transparent
        Me.linkBank8.Location = New System.Drawing.Point(6, 218)
        Me.linkBank8.Margin = New System.Windows.Forms.Padding(2)
        Me.linkBank8.Name = "linkBank8"
        Me.linkBank8.Size = New System.Drawing.Size(280, 24)
        Me.linkBank8.TabIndex = 29
        Me.linkBank8.Tag = "7"
        '
        'linkBank7
        '
        Me.linkBank7.BackColor = System.Drawing.Color.Transparent
        Me.linkBank7.Location = New System.Drawing.Point(6, 191)
        Me.linkBank7.Margin = New System.Windows.Forms.Padding(2)
        Me.linkBank7.Name = "linkBank7"
        Me.linkBank7.Size = New System.Drawing.Size(280, 24)
        Me.linkBank7.TabIndex = 25
        Me.linkBank7.Tag = "6"
        '
        'linkBank6
        '
        Me.linkBank6.BackColor = System.Drawing.Color.Transparent
        Me.linkBank6.Location = New System.Drawing.Point(6, 164)
        Me.linkBank6.Margin = New System.Windows.Forms.Padding(2)
        Me.linkBank6.Name = "linkBank6"
        Me.linkBank6.Size = New System.Drawing.Size(280, 24)
        Me.linkBank6.TabIndex = 21
        Me.linkBank6.Tag = "5"
        '
        'linkBank5
        '
        Me.linkBank5.BackColor = System.Drawing.Color.Transparent
        Me.linkBank5.Location = New System.Drawing.Point(6, 137)
        Me.linkBank5.Margin = New System.Windows.Forms.Padding(2)
        Me.linkBank5.Name = "linkBank5"
        Me.linkBank5.Size = New System.Drawing.Size(280, 24)
        Me.linkBank5.TabIndex = 17
        Me.linkBank5.Tag = "4"
        '
        'linkBank4
        '
        Me.linkBank4.BackColor = System.Drawing.Color.Transparent
        Me.linkBank4.Location = New System.Drawing.Point(6, 110)
        Me.linkBank4.Margin = New System.Windows.Forms.Padding(2)
        Me.linkBank4.Name = "linkBank4"
        Me.linkBank4.Size = New System.Drawing.Size(280, 24)
        Me.linkBank4.TabIndex = 13
        Me.linkBank4.Tag = "3"
        '
        'linkBank3
        '
        Me.linkBank3.BackColor = System.Drawing.Color.Transparent
        Me.linkBank3.Location = New System.Drawing.Point(6, 83)
        Me.linkBank3.Margin = New System.Windows.Forms.Padding(2)
        Me.linkBank3.Name = "linkBank3"
        Me.linkBank3.Size = New System.Drawing.Size(280, 24)
        Me.linkBank3.TabIndex = 9
        Me.linkBank3.Tag = "2"
        '
        'linkBank2
        '
        Me.linkBank2.BackColor = System.Drawing.Color.Transparent
        Me.linkBank2.Location = New System.Drawing.Point(6, 56)
        Me.linkBank2.Margin = New System.Windows.Forms.Padding(2)
        Me.linkBank2.Name = "linkBank2"
        Me.linkBank2.Size = New System.Drawing.Size(280, 24)
        Me.linkBank2.TabIndex = 5
        Me.linkBank2.Tag = "1"
        '
        'linkBank1
        '
        Me.linkBank1.BackColor = System.Drawing.Color.Transparent
        Me.linkBank1.Location = New System.Drawing.Point(6, 29)
        Me.linkBank1.Margin = New System.Windows.Forms.Padding(2)
        Me.linkBank1.Name = "linkBank1"
        Me.linkBank1.Size = New System.Drawing.Size(280, 24)
        Me.linkBank1.TabIndex = 1
        Me.linkBank1.Tag = "0"
        '
        'Column1
        '
        Me.Column1.FillWeight = 21.66655!
        Me.Column1.HeaderText = "Банк"
        Me.Column1.Name = "Column1"
        '
        'Column2
        '
        Me.Column2.FillWeight = 14.30287!
        Me.Column2.HeaderText = "Номер счета"
        Me.Column2.Name = "Column2"
        '
        'Column3
        '
        Me.Column3.FillWeight = 9.720743!
        Me.Column3.HeaderText = "Дата закрытия"
        Me.Column3.Name = "Column3"
        '
        'Column4
        '
        Me.Column4.FillWeight = 5.123056!
        Me.Column4.HeaderText = "Закрытый"
        Me.Column4.Name = "Column4"
        '
        'FormMailAccount
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.AutoSize = True
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(671, 338)
        Me.Controls.Add(Me.btnDelete10)
        Me.Controls.Add(Me.btnDelete9)
        Me.Controls.Add(Me.btnDelete8)
        Me.Controls.Add(Me.btnDelete7)
        Me.Controls.Add(Me.btnDelete6)
        Me.Controls.Add(Me.btnDelete5)
        Me.Controls.Add(Me.btnDelete4)
        Me.Controls.Add(Me.btnDelete3)
        Me.Controls.Add(Me.btnDelete2)
        Me.Controls.Add(Me.btnDelete1)
        Me.Controls.Add(Me.chbIsClose10)
        Me.Controls.Add(Me.chbIsClose9)
        Me.Controls.Add(Me.chbIsClose8)
        Me.Controls.Add(Me.chbIsClose7)
        Me.Controls.Add(Me.chbIsClose6)
        Me.Controls.Add(Me.chbIsClose5)
        Me.Controls.Add(Me.chbIsClose4)
        Me.Controls.Add(Me.chbIsClose3)
        Me.Controls.Add(Me.chbIsClose2)
        Me.Controls.Add(Me.chbIsClose1)
        Me.Controls.Add(Me.txtAccount10)
        Me.Controls.Add(Me.txtAccount9)
        Me.Controls.Add(Me.txtAccount8)
        Me.Controls.Add(Me.txtAccount7)
        Me.Controls.Add(Me.txtAccount6)
        Me.Controls.Add(Me.txtAccount5)
        Me.Controls.Add(Me.txtAccount4)
        Me.Controls.Add(Me.txtAccount3)
        Me.Controls.Add(Me.txtAccount2)
        Me.Controls.Add(Me.txtAccount1)
        Me.Controls.Add(Me.txtCloseDate10)
        Me.Controls.Add(Me.dtpCloseDate10)
        Me.Controls.Add(Me.txtCloseDate9)
        Me.Controls.Add(Me.dtpCloseDate9)
        Me.Controls.Add(Me.txtCloseDate8)
        Me.Controls.Add(Me.dtpCloseDate8)
        Me.Controls.Add(Me.txtCloseDate7)
        Me.Controls.Add(Me.dtpCloseDate7)
        Me.Controls.Add(Me.txtCloseDate6)
        Me.Controls.Add(Me.dtpCloseDate6)
        Me.Controls.Add(Me.txtCloseDate5)
        Me.Controls.Add(Me.dtpCloseDate5)
        Me.Controls.Add(Me.txtCloseDate4)
        Me.Controls.Add(Me.dtpCloseDate4)
        Me.Controls.Add(Me.txtCloseDate3)
        Me.Controls.Add(Me.dtpCloseDate3)
        Me.Controls.Add(Me.txtCloseDate2)
        Me.Controls.Add(Me.dtpCloseDate2)
        Me.Controls.Add(Me.txtCloseDate1)
        Me.Controls.Add(Me.dtpCloseDate1)
        Me.Controls.Add(Me.linkBank10)
        Me.Controls.Add(Me.linkBank9)
        Me.Controls.Add(Me.linkBank8)
        Me.Controls.Add(Me.linkBank7)
        Me.Controls.Add(Me.linkBank6)
        Me.Controls.Add(Me.linkBank5)
        Me.Controls.Add(Me.linkBank4)
        Me.Controls.Add(Me.linkBank3)
        Me.Controls.Add(Me.linkBank2)
        Me.Controls.Add(Me.linkBank1)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.DataGridView1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormMailAccount"
        Me.Padding = New System.Windows.Forms.Padding(4)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = ""
        Me.Text = "Информация о счетах"
        Me.Panel1.ResumeLayout(False)
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents linkBank1 As OBVEVO.UIBase.UCObjectPicker
    Friend WithEvents linkBank2 As OBVEVO.UIBase.UCObjectPicker
    Friend WithEvents linkBank3 As OBVEVO.UIBase.UCObjectPicker
    Friend WithEvents linkBank6 As OBVEVO.UIBase.UCObjectPicker
    Friend WithEvents linkBank5 As OBVEVO.UIBase.UCObjectPicker
    Friend WithEvents linkBank4 As OBVEVO.UIBase.UCObjectPicker
    Friend WithEvents linkBank9 As OBVEVO.UIBase.UCObjectPicker
    Friend WithEvents linkBank8 As OBVEVO.UIBase.UCObjectPicker
    Friend WithEvents linkBank7 As OBVEVO.UIBase.UCObjectPicker
    Friend WithEvents linkBank10 As OBVEVO.UIBase.UCObjectPicker
    Friend WithEvents txtCloseDate1 As System.Windows.Forms.TextBox
    Friend WithEvents dtpCloseDate1 As OBVEVO.Common.DatePicker
    Friend WithEvents txtCloseDate2 As System.Windows.Forms.TextBox
    Friend WithEvents dtpCloseDate2 As OBVEVO.Common.DatePicker
    Friend WithEvents txtCloseDate3 As System.Windows.Forms.TextBox
    Friend WithEvents dtpCloseDate3 As OBVEVO.Common.DatePicker
    Friend WithEvents txtCloseDate6 As System.Windows.Forms.TextBox
    Friend WithEvents dtpCloseDate6 As OBVEVO.Common.DatePicker
    Friend WithEvents txtCloseDate5 As System.Windows.Forms.TextBox
    Friend WithEvents dtpCloseDate5 As OBVEVO.Common.DatePicker
    Friend WithEvents txtCloseDate4 As System.Windows.Forms.TextBox
    Friend WithEvents dtpCloseDate4 As OBVEVO.Common.DatePicker
    Friend WithEvents txtCloseDate9 As System.Windows.Forms.TextBox
    Friend WithEvents dtpCloseDate9 As OBVEVO.Common.DatePicker
    Friend WithEvents txtCloseDate8 As System.Windows.Forms.TextBox
    Friend WithEvents dtpCloseDate8 As OBVEVO.Common.DatePicker
    Friend WithEvents txtCloseDate7 As System.Windows.Forms.TextBox
    Friend WithEvents dtpCloseDate7 As OBVEVO.Common.DatePicker
    Friend WithEvents txtCloseDate10 As System.Windows.Forms.TextBox
    Friend WithEvents dtpCloseDate10 As OBVEVO.Common.DatePicker
    Friend WithEvents txtAccount1 As System.Windows.Forms.TextBox
    Friend WithEvents txtAccount2 As System.Windows.Forms.TextBox
    Friend WithEvents txtAccount4 As System.Windows.Forms.TextBox
    Friend WithEvents txtAccount3 As System.Windows.Forms.TextBox
    Friend WithEvents txtAccount8 As System.Windows.Forms.TextBox
    Friend WithEvents txtAccount7 As System.Windows.Forms.TextBox
    Friend WithEvents txtAccount6 As System.Windows.Forms.TextBox
    Friend WithEvents txtAccount5 As System.Windows.Forms.TextBox
    Friend WithEvents txtAccount10 As System.Windows.Forms.TextBox
    Friend WithEvents txtAccount9 As System.Windows.Forms.TextBox
    Friend WithEvents chbIsClose1 As System.Windows.Forms.CheckBox
    Friend WithEvents chbIsClose2 As System.Windows.Forms.CheckBox
    Friend WithEvents chbIsClose4 As System.Windows.Forms.CheckBox
    Friend WithEvents chbIsClose3 As System.Windows.Forms.CheckBox
    Friend WithEvents chbIsClose6 As System.Windows.Forms.CheckBox
    Friend WithEvents chbIsClose5 As System.Windows.Forms.CheckBox
    Friend WithEvents chbIsClose8 As System.Windows.Forms.CheckBox
    Friend WithEvents chbIsClose7 As System.Windows.Forms.CheckBox
    Friend WithEvents chbIsClose10 As System.Windows.Forms.CheckBox
    Friend WithEvents chbIsClose9 As System.Windows.Forms.CheckBox
    Friend WithEvents btnDelete1 As System.Windows.Forms.Button
    Friend WithEvents tipValidation As System.Windows.Forms.ToolTip
    Friend WithEvents btnDelete2 As System.Windows.Forms.Button
    Friend WithEvents btnDelete3 As System.Windows.Forms.Button
    Friend WithEvents btnDelete6 As System.Windows.Forms.Button
    Friend WithEvents btnDelete5 As System.Windows.Forms.Button
    Friend WithEvents btnDelete4 As System.Windows.Forms.Button
    Friend WithEvents btnDelete9 As System.Windows.Forms.Button
    Friend WithEvents btnDelete8 As System.Windows.Forms.Button
    Friend WithEvents btnDelete7 As System.Windows.Forms.Button
    Friend WithEvents btnDelete10 As System.Windows.Forms.Button
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column4 As System.Windows.Forms.DataGridViewCheckBoxColumn
End Class
End Namespace
