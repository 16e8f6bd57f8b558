Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BalanceDatePicker
    Inherits System.Windows.Forms.UserControl

    'Пользовательский элемент управления (UserControl) переопределяет метод Dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                If linkCurrentDate IsNot Nothing Then RemoveHandler linkCurrentDate.TextChanged, AddressOf linkCurrentDate_TextChanged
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
        Me.tblBalanceDate = New System.Windows.Forms.TableLayoutPanel()
        Me.linkFirst = New System.Windows.Forms.LinkLabel()
        Me.linkPrevMonth = New System.Windows.Forms.LinkLabel()
        Me.linkPrevDay = New System.Windows.Forms.LinkLabel()
        Me.linkCurrentDate = New OBVEVO.Common.LinkDatePicker()
        Me.linkNextDay = New System.Windows.Forms.LinkLabel()
        Me.linkNextMonth = New System.Windows.Forms.LinkLabel()
        Me.linkLast = New System.Windows.Forms.LinkLabel()
        Me.tooltip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.tblBalanceDate.SuspendLayout()
        Me.SuspendLayout()
        '
        'tblBalanceDate
        '
        Me.tblBalanceDate.ColumnCount = 7
        Me.tblBalanceDate.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tblBalanceDate.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tblBalanceDate.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tblBalanceDate.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tblBalanceDate.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tblBalanceDate.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tblBalanceDate.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tblBalanceDate.Controls.Add(Me.linkFirst, 0, 0)
        Me.tblBalanceDate.Controls.Add(Me.linkPrevMonth, 1, 0)
        Me.tblBalanceDate.Controls.Add(Me.linkPrevDay, 2, 0)
        Me.tblBalanceDate.Controls.Add(Me.linkCurrentDate, 3, 0)
        Me.tblBalanceDate.Controls.Add(Me.linkNextDay, 4, 0)
        Me.tblBalanceDate.Controls.Add(Me.linkNextMonth, 5, 0)
        Me.tblBalanceDate.Controls.Add(Me.linkLast, 6, 0)
        Me.tblBalanceDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblBalanceDate.Location = New System.Drawing.Point(0, 0)
        Me.tblBalanceDate.Name = "tblBalanceDate"
        Me.tblBalanceDate.RowCount = 1
        Me.tblBalanceDate.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblBalanceDate.Size = New System.Drawing.Size(181, 18)
        Me.tblBalanceDate.TabIndex = 0
        '
        'linkFirst
        '
        Me.linkFirst.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.linkFirst.AutoSize = True
        Me.linkFirst.Location = New System.Drawing.Point(0, 0)
        Me.linkFirst.Margin = New System.Windows.Forms.Padding(0)
        Me.linkFirst.MinimumSize = New System.Drawing.Size(18, 18)
        Me.linkFirst.Name = "linkFirst"
        Me.linkFirst.Size = New System.Drawing.Size(18, 18)
        Me.linkFirst.TabIndex = 0
        Me.linkFirst.TabStop = True
        Me.linkFirst.Text = "|<"
        Me.tooltip1.SetToolTip(Me.linkFirst, "в начало")
        '
        'linkPrevMonth
        '
        Me.linkPrevMonth.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.linkPrevMonth.AutoSize = True
        Me.linkPrevMonth.Location = New System.Drawing.Point(18, 0)
        Me.linkPrevMonth.Margin = New System.Windows.Forms.Padding(0)
        Me.linkPrevMonth.Name = "linkPrevMonth"
        Me.linkPrevMonth.Size = New System.Drawing.Size(23, 18)
        Me.linkPrevMonth.TabIndex = 1
        Me.linkPrevMonth.TabStop = True
        Me.linkPrevMonth.Text = "<<"
        Me.tooltip1.SetToolTip(Me.linkPrevMonth, "на месяц назад")
        '
        'linkPrevDay
        '
        Me.linkPrevDay.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.linkPrevDay.AutoSize = True
        Me.linkPrevDay.Location = New System.Drawing.Point(41, 0)
        Me.linkPrevDay.Margin = New System.Windows.Forms.Padding(0)
        Me.linkPrevDay.Name = "linkPrevDay"
        Me.linkPrevDay.Size = New System.Drawing.Size(15, 18)
        Me.linkPrevDay.TabIndex = 2
        Me.linkPrevDay.TabStop = True
        Me.linkPrevDay.Text = "<"
        Me.tooltip1.SetToolTip(Me.linkPrevDay, "на день назад")
        '
        'linkCurrentDate
        '
        Me.linkCurrentDate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.linkCurrentDate.AutoSize = True
        Me.linkCurrentDate.DateFormat = "dd.MM.yyyy"
        Me.linkCurrentDate.DateTimeVal = New Date(CType(0, Long))
        Me.linkCurrentDate.LinkArea = New System.Windows.Forms.LinkArea(0, 10)
        Me.linkCurrentDate.Location = New System.Drawing.Point(56, 0)
        Me.linkCurrentDate.Margin = New System.Windows.Forms.Padding(0)
        Me.linkCurrentDate.Name = "linkCurrentDate"
        Me.linkCurrentDate.PostfixText = ""
        Me.linkCurrentDate.PrefixText = ""
        Me.linkCurrentDate.Size = New System.Drawing.Size(58, 18)
        Me.linkCurrentDate.TabIndex = 3
        Me.linkCurrentDate.TabStop = True
        Me.linkCurrentDate.Text = "01.01.0001"
        Me.linkCurrentDate.UseCompatibleTextRendering = True
        '
        'linkNextDay
        '
        Me.linkNextDay.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.linkNextDay.AutoSize = True
        Me.linkNextDay.Location = New System.Drawing.Point(117, 0)
        Me.linkNextDay.Name = "linkNextDay"
        Me.linkNextDay.Size = New System.Drawing.Size(15, 18)
        Me.linkNextDay.TabIndex = 4
        Me.linkNextDay.TabStop = True
        Me.linkNextDay.Text = ">"
        Me.tooltip1.SetToolTip(Me.linkNextDay, "на день вперёд")
        '
        'linkNextMonth
        '
        Me.linkNextMonth.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.linkNextMonth.AutoSize = True
        Me.linkNextMonth.Location = New System.Drawing.Point(135, 0)
        Me.linkNextMonth.Margin = New System.Windows.Forms.Padding(0)
        Me.linkNextMonth.Name = "linkNextMonth"
        Me.linkNextMonth.Size = New System.Drawing.Size(23, 18)
        Me.linkNextMonth.TabIndex = 5
        Me.linkNextMonth.TabStop = True
        Me.linkNextMonth.Text = ">>"
        Me.tooltip1.SetToolTip(Me.linkNextMonth, "на месяц вперёд")
        '
        'linkLast
        '
        Me.linkLast.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.linkLast.AutoSize = True
        Me.linkLast.Location = New System.Drawing.Point(158, 0)
        Me.linkLast.Margin = New System.Windows.Forms.Padding(0)
        Me.linkLast.Name = "linkLast"
        Me.linkLast.Size = New System.Drawing.Size(18, 18)
        Me.linkLast.TabIndex = 6
        Me.linkLast.TabStop = True
        Me.linkLast.Text = ">|"
        Me.tooltip1.SetToolTip(Me.linkLast, "в конец")
        '
        'UCBalanceDate
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.tblBalanceDate)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Margin = New System.Windows.Forms.Padding(0)
        Me.Name = "UCBalanceDate"
        Me.Size = New System.Drawing.Size(181, 18)
        Me.tblBalanceDate.ResumeLayout(False)
        Me.tblBalanceDate.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents tblBalanceDate As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents linkFirst As System.Windows.Forms.LinkLabel
    Friend WithEvents linkPrevMonth As System.Windows.Forms.LinkLabel
    Friend WithEvents linkPrevDay As System.Windows.Forms.LinkLabel
    Friend WithEvents linkNextDay As System.Windows.Forms.LinkLabel
    Friend WithEvents linkNextMonth As System.Windows.Forms.LinkLabel
    Friend WithEvents linkLast As System.Windows.Forms.LinkLabel
    Friend WithEvents tooltip1 As System.Windows.Forms.ToolTip
    Friend WithEvents linkCurrentDate As OBVEVO.Common.LinkDatePicker
End Class
End Namespace
