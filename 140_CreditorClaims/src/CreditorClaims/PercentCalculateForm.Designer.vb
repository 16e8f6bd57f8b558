Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PercentCalculateForm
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

    Friend WithEvents tipValidation As System.Windows.Forms.ToolTip
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents DatePicker3 As OBVEVO.Common.DatePicker
    Friend WithEvents lblExcludeDate As System.Windows.Forms.Label
    Friend WithEvents DatePicker1 As OBVEVO.Common.DatePicker
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtPercRate As System.Windows.Forms.TextBox
    Friend WithEvents lblPercRate As System.Windows.Forms.Label
    Friend WithEvents txtDateBeginPeriod As System.Windows.Forms.TextBox
    Friend WithEvents txtDateEndPeriod As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents txtClaim As System.Windows.Forms.TextBox
    Friend WithEvents txtPaid As System.Windows.Forms.TextBox
    Friend WithEvents txtClaimSum As System.Windows.Forms.TextBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.tipValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.DatePicker1 = New OBVEVO.Common.DatePicker()
        Me.txtDateEndPeriod = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.DatePicker3 = New OBVEVO.Common.DatePicker()
        Me.txtDateBeginPeriod = New System.Windows.Forms.TextBox()
        Me.lblExcludeDate = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtClaim = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtPercRate = New System.Windows.Forms.TextBox()
        Me.lblPercRate = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtPaid = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtClaimSum = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'tipValidation
        '
        Me.tipValidation.AutoPopDelay = 5000
        Me.tipValidation.InitialDelay = 500
        Me.tipValidation.ReshowDelay = 500
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.DatePicker1)
        Me.GroupBox1.Controls.Add(Me.txtDateEndPeriod)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.DatePicker3)
        Me.GroupBox1.Controls.Add(Me.txtDateBeginPeriod)
        Me.GroupBox1.Controls.Add(Me.lblExcludeDate)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 136)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(352, 64)
        Me.GroupBox1.TabIndex = 217
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Период начисления процентов"
        '
        'DatePicker1
        '
        Me.DatePicker1.DateFormat = OBVEVO.Common.Util.DateFormat.ddMMyyyy
        Me.DatePicker1.Location = New System.Drawing.Point(324, 24)
        Me.DatePicker1.Name = "DatePicker1"
        Me.DatePicker1.Size = New System.Drawing.Size(16, 16)
        Me.DatePicker1.TabIndex = 216
        '
        'txtDateEndPeriod
        '
        Me.txtDateEndPeriod.Location = New System.Drawing.Point(220, 24)
        Me.txtDateEndPeriod.MaxLength = 10
        Me.txtDateEndPeriod.Name = "txtDateEndPeriod"
        Me.txtDateEndPeriod.TabIndex = 215
        Me.txtDateEndPeriod.Text = ""
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(192, 28)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(22, 17)
        Me.Label1.TabIndex = 214
        Me.Label1.Text = "По:"
        '
        'DatePicker3
        '
        Me.DatePicker3.DateFormat = OBVEVO.Common.Util.DateFormat.ddMMyyyy
        Me.DatePicker3.Location = New System.Drawing.Point(148, 24)
        Me.DatePicker3.Name = "DatePicker3"
        Me.DatePicker3.Size = New System.Drawing.Size(16, 16)
        Me.DatePicker3.TabIndex = 213
        '
        'txtDateBeginPeriod
        '
        Me.txtDateBeginPeriod.Location = New System.Drawing.Point(44, 24)
        Me.txtDateBeginPeriod.MaxLength = 10
        Me.txtDateBeginPeriod.Name = "txtDateBeginPeriod"
        Me.txtDateBeginPeriod.TabIndex = 212
        Me.txtDateBeginPeriod.Text = ""
        '
        'lblExcludeDate
        '
        Me.lblExcludeDate.AutoSize = True
        Me.lblExcludeDate.Location = New System.Drawing.Point(16, 28)
        Me.lblExcludeDate.Name = "lblExcludeDate"
        Me.lblExcludeDate.Size = New System.Drawing.Size(15, 17)
        Me.lblExcludeDate.TabIndex = 211
        Me.lblExcludeDate.Text = "С:"
        '
        'Label7
        '
        Me.Label7.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label7.Location = New System.Drawing.Point(292, 20)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(28, 17)
        Me.Label7.TabIndex = 220
        Me.Label7.Text = "руб."
        '
        'txtClaim
        '
        Me.txtClaim.Location = New System.Drawing.Point(188, 16)
        Me.txtClaim.MaxLength = 18
        Me.txtClaim.Name = "txtClaim"
        Me.txtClaim.ReadOnly = True
        Me.txtClaim.TabIndex = 219
        Me.txtClaim.Text = "0,00"
        Me.txtClaim.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label4.Location = New System.Drawing.Point(18, 16)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(109, 17)
        Me.Label4.TabIndex = 218
        Me.Label4.Text = "Размер требования:"
        '
        'txtPercRate
        '
        Me.txtPercRate.Location = New System.Drawing.Point(188, 104)
        Me.txtPercRate.MaxLength = 8
        Me.txtPercRate.Name = "txtPercRate"
        Me.txtPercRate.TabIndex = 222
        Me.txtPercRate.Text = ""
        Me.txtPercRate.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblPercRate
        '
        Me.lblPercRate.AutoSize = True
        Me.lblPercRate.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblPercRate.Location = New System.Drawing.Point(18, 104)
        Me.lblPercRate.Name = "lblPercRate"
        Me.lblPercRate.Size = New System.Drawing.Size(108, 17)
        Me.lblPercRate.TabIndex = 221
        Me.lblPercRate.Text = "Процентная ставка:"
        '
        'Label2
        '
        Me.Label2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label2.Location = New System.Drawing.Point(292, 48)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(28, 17)
        Me.Label2.TabIndex = 225
        Me.Label2.Text = "руб."
        '
        'txtPaid
        '
        Me.txtPaid.Location = New System.Drawing.Point(188, 44)
        Me.txtPaid.MaxLength = 18
        Me.txtPaid.Name = "txtPaid"
        Me.txtPaid.ReadOnly = True
        Me.txtPaid.TabIndex = 224
        Me.txtPaid.Text = "0,00"
        Me.txtPaid.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label3.Location = New System.Drawing.Point(18, 44)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(106, 17)
        Me.Label3.TabIndex = 223
        Me.Label3.Text = "Размер погашений:"
        '
        'Label5
        '
        Me.Label5.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label5.Location = New System.Drawing.Point(292, 76)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(28, 17)
        Me.Label5.TabIndex = 228
        Me.Label5.Text = "руб."
        '
        'txtClaimSum
        '
        Me.txtClaimSum.Location = New System.Drawing.Point(188, 72)
        Me.txtClaimSum.MaxLength = 18
        Me.txtClaimSum.Name = "txtClaimSum"
        Me.txtClaimSum.ReadOnly = True
        Me.txtClaimSum.TabIndex = 227
        Me.txtClaimSum.Text = "0,00"
        Me.txtClaimSum.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label6.Location = New System.Drawing.Point(18, 72)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(125, 17)
        Me.Label6.TabIndex = 226
        Me.Label6.Text = "Сумма задолженности:"
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(156, 215)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(96, 24)
        Me.btnOK.TabIndex = 229
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(262, 215)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 230
        Me.btnCancel.Text = "Отмена"
        '
        'FormPercentCalculate
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(366, 247)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtClaimSum)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtPaid)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtPercRate)
        Me.Controls.Add(Me.lblPercRate)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtClaim)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.GroupBox1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormPercentCalculate"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Начисление процентов"
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
