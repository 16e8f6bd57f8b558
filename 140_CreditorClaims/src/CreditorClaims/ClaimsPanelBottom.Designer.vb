Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ClaimsPanelBottom
    Inherits System.Windows.Forms.UserControl

    'Пользовательский элемент управления (UserControl) переопределяет метод Dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.tblMain = New System.Windows.Forms.TableLayoutPanel()
        Me.tblFirstRow = New System.Windows.Forms.TableLayoutPanel()
        Me.ucConfirmedNotPayedSum = New SumAndPercentsControl()
        Me.lblTotalSum = New System.Windows.Forms.Label()
        Me.iconCopyTotalSum = New System.Windows.Forms.PictureBox()
        Me.ucConfirmedPayedSum = New SumAndPercentsControl()
        Me.iconCopyConfirmedPayedSum = New System.Windows.Forms.PictureBox()
        Me.iconCopyConfirmedNotPayedSum = New System.Windows.Forms.PictureBox()
        Me.tblSecondRow = New System.Windows.Forms.TableLayoutPanel()
        Me.ucNotConfirmedNotPayedSum = New SumAndPercentsControl()
        Me.ucNotConfirmedPayedSum = New SumAndPercentsControl()
        Me.iconCopyNotConfirmedPayedSum = New System.Windows.Forms.PictureBox()
        Me.iconCopyNotConfirmedNotPayedSum = New System.Windows.Forms.PictureBox()
        Me.tblThirdRow = New System.Windows.Forms.TableLayoutPanel()
        Me.lblPlanningSum = New System.Windows.Forms.Label()
        Me.linkCopyAll = New System.Windows.Forms.LinkLabel()
        Me.lblTableHints = New System.Windows.Forms.Label()
        Me.ttHelp = New System.Windows.Forms.ToolTip(Me.components)
        Me.tblMain.SuspendLayout()
        Me.tblFirstRow.SuspendLayout()
        CType(Me.iconCopyTotalSum, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.iconCopyConfirmedPayedSum, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.iconCopyConfirmedNotPayedSum, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tblSecondRow.SuspendLayout()
        CType(Me.iconCopyNotConfirmedPayedSum, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.iconCopyNotConfirmedNotPayedSum, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tblThirdRow.SuspendLayout()
        Me.SuspendLayout()
        '
        'tblMain
        '
        Me.tblMain.AutoSize = True
        Me.tblMain.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tblMain.ColumnCount = 1
        Me.tblMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblMain.Controls.Add(Me.tblFirstRow, 0, 0)
        Me.tblMain.Controls.Add(Me.tblSecondRow, 0, 1)
        Me.tblMain.Controls.Add(Me.tblThirdRow, 0, 2)
        Me.tblMain.Controls.Add(Me.lblTableHints, 0, 3)
        Me.tblMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblMain.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.tblMain.Location = New System.Drawing.Point(0, 0)
        Me.tblMain.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.tblMain.Name = "tblMain"
        Me.tblMain.RowCount = 4
        Me.tblMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tblMain.Size = New System.Drawing.Size(1030, 88)
        Me.tblMain.TabIndex = 0
        '
        'tblFirstRow
        '
        Me.tblFirstRow.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tblFirstRow.AutoSize = True
        Me.tblFirstRow.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tblFirstRow.ColumnCount = 7
        Me.tblFirstRow.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tblFirstRow.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tblFirstRow.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tblFirstRow.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tblFirstRow.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tblFirstRow.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tblFirstRow.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblFirstRow.Controls.Add(Me.ucConfirmedNotPayedSum, 4, 0)
        Me.tblFirstRow.Controls.Add(Me.lblTotalSum, 0, 0)
        Me.tblFirstRow.Controls.Add(Me.iconCopyTotalSum, 1, 0)
        Me.tblFirstRow.Controls.Add(Me.ucConfirmedPayedSum, 2, 0)
        Me.tblFirstRow.Controls.Add(Me.iconCopyConfirmedPayedSum, 3, 0)
        Me.tblFirstRow.Controls.Add(Me.iconCopyConfirmedNotPayedSum, 5, 0)
        Me.tblFirstRow.Location = New System.Drawing.Point(0, 0)
        Me.tblFirstRow.Margin = New System.Windows.Forms.Padding(0)
        Me.tblFirstRow.Name = "tblFirstRow"
        Me.tblFirstRow.RowCount = 1
        Me.tblFirstRow.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblFirstRow.Size = New System.Drawing.Size(1030, 25)
        Me.tblFirstRow.TabIndex = 0
        '
        'ucConfirmedNotPayedSum
        '
        Me.ucConfirmedNotPayedSum.AutoSize = True
        Me.ucConfirmedNotPayedSum.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ucConfirmedNotPayedSum.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.ucConfirmedNotPayedSum.Location = New System.Drawing.Point(403, 0)
        Me.ucConfirmedNotPayedSum.Margin = New System.Windows.Forms.Padding(0)
        Me.ucConfirmedNotPayedSum.Name = "ucConfirmedNotPayedSum"
        Me.ucConfirmedNotPayedSum.PercentValue = 0.0R
        Me.ucConfirmedNotPayedSum.Size = New System.Drawing.Size(223, 21)
        Me.ucConfirmedNotPayedSum.SumDescription = ", не погашено"
        Me.ucConfirmedNotPayedSum.SumValue = 0.0R
        Me.ucConfirmedNotPayedSum.TabIndex = 4
        '
        'lblTotalSum
        '
        Me.lblTotalSum.AutoSize = True
        Me.lblTotalSum.Font = New System.Drawing.Font("Segoe UI", 13.25!, System.Drawing.FontStyle.Bold)
        Me.lblTotalSum.Location = New System.Drawing.Point(0, 0)
        Me.lblTotalSum.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.lblTotalSum.Name = "lblTotalSum"
        Me.lblTotalSum.Size = New System.Drawing.Size(150, 25)
        Me.lblTotalSum.TabIndex = 0
        Me.lblTotalSum.Text = "Итого: 0,00 руб."
        '
        'iconCopyTotalSum
        '
        Me.iconCopyTotalSum.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.iconCopyTotalSum.Cursor = System.Windows.Forms.Cursors.Hand
        Me.iconCopyTotalSum.Location = New System.Drawing.Point(157, 4)
        Me.iconCopyTotalSum.Margin = New System.Windows.Forms.Padding(4, 4, 4, 0)
        Me.iconCopyTotalSum.Name = "iconCopyTotalSum"
        Me.iconCopyTotalSum.Size = New System.Drawing.Size(16, 16)
        Me.iconCopyTotalSum.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.iconCopyTotalSum.TabIndex = 1
        Me.iconCopyTotalSum.TabStop = False
        Me.ttHelp.SetToolTip(Me.iconCopyTotalSum, "Копировать сумму")
        '
        'ucConfirmedPayedSum
        '
        Me.ucConfirmedPayedSum.AutoSize = True
        Me.ucConfirmedPayedSum.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ucConfirmedPayedSum.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.ucConfirmedPayedSum.Location = New System.Drawing.Point(177, 0)
        Me.ucConfirmedPayedSum.Margin = New System.Windows.Forms.Padding(0)
        Me.ucConfirmedPayedSum.Name = "ucConfirmedPayedSum"
        Me.ucConfirmedPayedSum.PercentValue = 0.0R
        Me.ucConfirmedPayedSum.Size = New System.Drawing.Size(202, 21)
        Me.ucConfirmedPayedSum.SumDescription = ", погашено"
        Me.ucConfirmedPayedSum.SumValue = 0.0R
        Me.ucConfirmedPayedSum.TabIndex = 2
        '
        'iconCopyConfirmedPayedSum
        '
        Me.iconCopyConfirmedPayedSum.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.iconCopyConfirmedPayedSum.Cursor = System.Windows.Forms.Cursors.Hand
        Me.iconCopyConfirmedPayedSum.Location = New System.Drawing.Point(383, 4)
        Me.iconCopyConfirmedPayedSum.Margin = New System.Windows.Forms.Padding(4, 4, 4, 0)
        Me.iconCopyConfirmedPayedSum.Name = "iconCopyConfirmedPayedSum"
        Me.iconCopyConfirmedPayedSum.Size = New System.Drawing.Size(16, 16)
        Me.iconCopyConfirmedPayedSum.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.iconCopyConfirmedPayedSum.TabIndex = 3
        Me.iconCopyConfirmedPayedSum.TabStop = False
        Me.ttHelp.SetToolTip(Me.iconCopyConfirmedPayedSum, "Копировать сумму")
        '
        'iconCopyConfirmedNotPayedSum
        '
        Me.iconCopyConfirmedNotPayedSum.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.iconCopyConfirmedNotPayedSum.Cursor = System.Windows.Forms.Cursors.Hand
        Me.iconCopyConfirmedNotPayedSum.Location = New System.Drawing.Point(630, 4)
        Me.iconCopyConfirmedNotPayedSum.Margin = New System.Windows.Forms.Padding(4, 4, 4, 0)
        Me.iconCopyConfirmedNotPayedSum.Name = "iconCopyConfirmedNotPayedSum"
        Me.iconCopyConfirmedNotPayedSum.Size = New System.Drawing.Size(16, 16)
        Me.iconCopyConfirmedNotPayedSum.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.iconCopyConfirmedNotPayedSum.TabIndex = 5
        Me.iconCopyConfirmedNotPayedSum.TabStop = False
        Me.ttHelp.SetToolTip(Me.iconCopyConfirmedNotPayedSum, "Копировать сумму")
        '
        'tblSecondRow
        '
        Me.tblSecondRow.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tblSecondRow.AutoSize = True
        Me.tblSecondRow.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tblSecondRow.ColumnCount = 5
        Me.tblSecondRow.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tblSecondRow.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tblSecondRow.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tblSecondRow.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tblSecondRow.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblSecondRow.Controls.Add(Me.ucNotConfirmedNotPayedSum, 2, 0)
        Me.tblSecondRow.Controls.Add(Me.ucNotConfirmedPayedSum, 0, 0)
        Me.tblSecondRow.Controls.Add(Me.iconCopyNotConfirmedPayedSum, 1, 0)
        Me.tblSecondRow.Controls.Add(Me.iconCopyNotConfirmedNotPayedSum, 3, 0)
        Me.tblSecondRow.Location = New System.Drawing.Point(0, 25)
        Me.tblSecondRow.Margin = New System.Windows.Forms.Padding(0)
        Me.tblSecondRow.Name = "tblSecondRow"
        Me.tblSecondRow.RowCount = 1
        Me.tblSecondRow.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblSecondRow.Size = New System.Drawing.Size(1030, 21)
        Me.tblSecondRow.TabIndex = 1
        '
        'ucNotConfirmedNotPayedSum
        '
        Me.ucNotConfirmedNotPayedSum.AutoSize = True
        Me.ucNotConfirmedNotPayedSum.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ucNotConfirmedNotPayedSum.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.ucNotConfirmedNotPayedSum.Location = New System.Drawing.Point(501, 0)
        Me.ucNotConfirmedNotPayedSum.Margin = New System.Windows.Forms.Padding(0)
        Me.ucNotConfirmedNotPayedSum.Name = "ucNotConfirmedNotPayedSum"
        Me.ucNotConfirmedNotPayedSum.PercentValue = 0.0R
        Me.ucNotConfirmedNotPayedSum.Size = New System.Drawing.Size(505, 21)
        Me.ucNotConfirmedNotPayedSum.SumDescription = ", не погашено с учётом неподтверждённых расходов"
        Me.ucNotConfirmedNotPayedSum.SumValue = 0.0R
        Me.ucNotConfirmedNotPayedSum.TabIndex = 5
        '
        'ucNotConfirmedPayedSum
        '
        Me.ucNotConfirmedPayedSum.AutoSize = True
        Me.ucNotConfirmedPayedSum.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ucNotConfirmedPayedSum.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.ucNotConfirmedPayedSum.Location = New System.Drawing.Point(0, 0)
        Me.ucNotConfirmedPayedSum.Margin = New System.Windows.Forms.Padding(0)
        Me.ucNotConfirmedPayedSum.Name = "ucNotConfirmedPayedSum"
        Me.ucNotConfirmedPayedSum.PercentValue = 0.0R
        Me.ucNotConfirmedPayedSum.Size = New System.Drawing.Size(477, 21)
        Me.ucNotConfirmedPayedSum.SumDescription = "погашено с учётом неподтверждённых расходов"
        Me.ucNotConfirmedPayedSum.SumValue = 0.0R
        Me.ucNotConfirmedPayedSum.TabIndex = 4
        '
        'iconCopyNotConfirmedPayedSum
        '
        Me.iconCopyNotConfirmedPayedSum.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.iconCopyNotConfirmedPayedSum.Cursor = System.Windows.Forms.Cursors.Hand
        Me.iconCopyNotConfirmedPayedSum.Location = New System.Drawing.Point(481, 4)
        Me.iconCopyNotConfirmedPayedSum.Margin = New System.Windows.Forms.Padding(4, 4, 4, 0)
        Me.iconCopyNotConfirmedPayedSum.Name = "iconCopyNotConfirmedPayedSum"
        Me.iconCopyNotConfirmedPayedSum.Size = New System.Drawing.Size(16, 16)
        Me.iconCopyNotConfirmedPayedSum.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.iconCopyNotConfirmedPayedSum.TabIndex = 2
        Me.iconCopyNotConfirmedPayedSum.TabStop = False
        Me.ttHelp.SetToolTip(Me.iconCopyNotConfirmedPayedSum, "Копировать сумму")
        '
        'iconCopyNotConfirmedNotPayedSum
        '
        Me.iconCopyNotConfirmedNotPayedSum.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.iconCopyNotConfirmedNotPayedSum.Cursor = System.Windows.Forms.Cursors.Hand
        Me.iconCopyNotConfirmedNotPayedSum.Location = New System.Drawing.Point(1010, 4)
        Me.iconCopyNotConfirmedNotPayedSum.Margin = New System.Windows.Forms.Padding(4, 4, 4, 0)
        Me.iconCopyNotConfirmedNotPayedSum.Name = "iconCopyNotConfirmedNotPayedSum"
        Me.iconCopyNotConfirmedNotPayedSum.Size = New System.Drawing.Size(16, 16)
        Me.iconCopyNotConfirmedNotPayedSum.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.iconCopyNotConfirmedNotPayedSum.TabIndex = 3
        Me.iconCopyNotConfirmedNotPayedSum.TabStop = False
        Me.ttHelp.SetToolTip(Me.iconCopyNotConfirmedNotPayedSum, "Копировать сумму")
        '
        'tblThirdRow
        '
        Me.tblThirdRow.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tblThirdRow.AutoSize = True
        Me.tblThirdRow.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tblThirdRow.ColumnCount = 3
        Me.tblThirdRow.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tblThirdRow.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tblThirdRow.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblThirdRow.Controls.Add(Me.lblPlanningSum, 0, 0)
        Me.tblThirdRow.Controls.Add(Me.linkCopyAll, 1, 0)
        Me.tblThirdRow.Location = New System.Drawing.Point(0, 46)
        Me.tblThirdRow.Margin = New System.Windows.Forms.Padding(0)
        Me.tblThirdRow.Name = "tblThirdRow"
        Me.tblThirdRow.RowCount = 1
        Me.tblThirdRow.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblThirdRow.Size = New System.Drawing.Size(1030, 21)
        Me.tblThirdRow.TabIndex = 2
        '
        'lblPlanningSum
        '
        Me.lblPlanningSum.AutoSize = True
        Me.lblPlanningSum.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblPlanningSum.ForeColor = System.Drawing.Color.Gray
        Me.lblPlanningSum.Location = New System.Drawing.Point(0, 0)
        Me.lblPlanningSum.Margin = New System.Windows.Forms.Padding(0)
        Me.lblPlanningSum.Name = "lblPlanningSum"
        Me.lblPlanningSum.Size = New System.Drawing.Size(221, 21)
        Me.lblPlanningSum.TabIndex = 0
        Me.lblPlanningSum.Text = "+ 0,00 руб. запланировано"
        '
        'linkCopyAll
        '
        Me.linkCopyAll.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(199, Byte), Integer), CType(CType(77, Byte), Integer), CType(CType(76, Byte), Integer))
        Me.linkCopyAll.AutoSize = True
        Me.linkCopyAll.DisabledLinkColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer))
        Me.linkCopyAll.LinkColor = System.Drawing.Color.FromArgb(CType(CType(199, Byte), Integer), CType(CType(77, Byte), Integer), CType(CType(76, Byte), Integer))
        Me.linkCopyAll.Location = New System.Drawing.Point(224, 0)
        Me.linkCopyAll.Name = "linkCopyAll"
        Me.linkCopyAll.Size = New System.Drawing.Size(131, 21)
        Me.linkCopyAll.TabIndex = 1
        Me.linkCopyAll.TabStop = True
        Me.linkCopyAll.Text = "Скопировать всё"
        Me.linkCopyAll.VisitedLinkColor = System.Drawing.Color.FromArgb(CType(CType(199, Byte), Integer), CType(CType(77, Byte), Integer), CType(CType(76, Byte), Integer))
        '
        'lblTableHints
        '
        Me.lblTableHints.AutoSize = True
        Me.lblTableHints.Location = New System.Drawing.Point(0, 67)
        Me.lblTableHints.Margin = New System.Windows.Forms.Padding(0)
        Me.lblTableHints.Name = "lblTableHints"
        Me.lblTableHints.Size = New System.Drawing.Size(483, 21)
        Me.lblTableHints.TabIndex = 3
        Me.lblTableHints.Text = "* Р - имеется связанный расход, З - имеется залоговое имущество"
        '
        'ClaimsPanelBottom
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Controls.Add(Me.tblMain)
        Me.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "UCCurRegistryClaimsPanelBottom"
        Me.Size = New System.Drawing.Size(1030, 88)
        Me.tblMain.ResumeLayout(False)
        Me.tblMain.PerformLayout()
        Me.tblFirstRow.ResumeLayout(False)
        Me.tblFirstRow.PerformLayout()
        CType(Me.iconCopyTotalSum, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.iconCopyConfirmedPayedSum, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.iconCopyConfirmedNotPayedSum, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tblSecondRow.ResumeLayout(False)
        Me.tblSecondRow.PerformLayout()
        CType(Me.iconCopyNotConfirmedPayedSum, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.iconCopyNotConfirmedNotPayedSum, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tblThirdRow.ResumeLayout(False)
        Me.tblThirdRow.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Private WithEvents tblMain As TableLayoutPanel
    Private WithEvents tblFirstRow As TableLayoutPanel
    Private WithEvents ucConfirmedNotPayedSum As SumAndPercentsControl
    Private WithEvents lblTotalSum As Label
    Private WithEvents iconCopyTotalSum As PictureBox
    Private WithEvents ucConfirmedPayedSum As SumAndPercentsControl
    Private WithEvents iconCopyConfirmedPayedSum As PictureBox
    Private WithEvents iconCopyConfirmedNotPayedSum As PictureBox
    Private WithEvents tblSecondRow As TableLayoutPanel
    Private WithEvents ucNotConfirmedNotPayedSum As SumAndPercentsControl
    Private WithEvents ucNotConfirmedPayedSum As SumAndPercentsControl
    Private WithEvents iconCopyNotConfirmedPayedSum As PictureBox
    Private WithEvents iconCopyNotConfirmedNotPayedSum As PictureBox
    Private WithEvents tblThirdRow As TableLayoutPanel
    Private WithEvents lblPlanningSum As Label
    Private WithEvents linkCopyAll As LinkLabel
    Private WithEvents lblTableHints As Label
    Private WithEvents ttHelp As ToolTip
End Class
End Namespace
