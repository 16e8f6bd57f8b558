Namespace ManagerProcedureForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ClaimQueueForm
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso ContainedComponents IsNot Nothing Then
                ContainedComponents.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Является обязательной для конструктора форм Windows Forms
    Private ContainedComponents As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.tlpQueues = New System.Windows.Forms.TableLayoutPanel()
        Me.linkQ4P4 = New System.Windows.Forms.LinkLabel()
        Me.lblQueue4 = New System.Windows.Forms.Label()
        Me.linkQ4P3 = New System.Windows.Forms.LinkLabel()
        Me.linkQ4P2 = New System.Windows.Forms.LinkLabel()
        Me.linkQ4P1 = New System.Windows.Forms.LinkLabel()
        Me.linkQ3P4 = New System.Windows.Forms.LinkLabel()
        Me.linkQ3P3 = New System.Windows.Forms.LinkLabel()
        Me.linkQ3P2 = New System.Windows.Forms.LinkLabel()
        Me.linkQ3P1 = New System.Windows.Forms.LinkLabel()
        Me.linkQ2P1 = New System.Windows.Forms.LinkLabel()
        Me.linkQ1P1 = New System.Windows.Forms.LinkLabel()
        Me.cmbClaimType = New System.Windows.Forms.ComboBox()
        Me.lblQueue3 = New System.Windows.Forms.Label()
        Me.tlpQueues.SuspendLayout()
        Me.SuspendLayout()
        '
        'tlpQueues
        '
        Me.tlpQueues.AutoSize = True
        Me.tlpQueues.ColumnCount = 1
        Me.tlpQueues.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpQueues.Controls.Add(Me.linkQ4P4, 0, 11)
        Me.tlpQueues.Controls.Add(Me.lblQueue4, 0, 7)
        Me.tlpQueues.Controls.Add(Me.linkQ4P3, 0, 10)
        Me.tlpQueues.Controls.Add(Me.linkQ4P2, 0, 9)
        Me.tlpQueues.Controls.Add(Me.linkQ4P1, 0, 8)
        Me.tlpQueues.Controls.Add(Me.linkQ3P4, 0, 6)
        Me.tlpQueues.Controls.Add(Me.linkQ3P3, 0, 5)
        Me.tlpQueues.Controls.Add(Me.linkQ3P2, 0, 4)
        Me.tlpQueues.Controls.Add(Me.linkQ3P1, 0, 3)
        Me.tlpQueues.Controls.Add(Me.linkQ2P1, 0, 1)
        Me.tlpQueues.Controls.Add(Me.linkQ1P1, 0, 0)
        Me.tlpQueues.Controls.Add(Me.cmbClaimType, 0, 12)
        Me.tlpQueues.Controls.Add(Me.lblQueue3, 0, 2)
        Me.tlpQueues.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpQueues.Location = New System.Drawing.Point(0, 0)
        Me.tlpQueues.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpQueues.Name = "tlpQueues"
        Me.tlpQueues.Padding = New System.Windows.Forms.Padding(10)
        Me.tlpQueues.RowCount = 13
        Me.tlpQueues.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpQueues.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpQueues.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpQueues.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpQueues.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpQueues.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpQueues.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpQueues.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpQueues.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpQueues.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpQueues.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpQueues.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpQueues.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpQueues.Size = New System.Drawing.Size(258, 284)
        Me.tlpQueues.TabIndex = 1
        '
        'linkQ4P4
        '
        Me.linkQ4P4.ActiveLinkColor = System.Drawing.Color.Blue
        Me.linkQ4P4.AutoSize = True
        Me.linkQ4P4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.linkQ4P4.LinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(111, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.linkQ4P4.Location = New System.Drawing.Point(30, 232)
        Me.linkQ4P4.Margin = New System.Windows.Forms.Padding(20, 2, 2, 2)
        Me.linkQ4P4.Name = "linkQ4P4"
        Me.linkQ4P4.Size = New System.Drawing.Size(216, 16)
        Me.linkQ4P4.TabIndex = 10
        Me.linkQ4P4.TabStop = True
        Me.linkQ4P4.Text = "Штрафные санкции"
        Me.linkQ4P4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.linkQ4P4.VisitedLinkColor = System.Drawing.Color.Blue
        '
        'lblQueue4
        '
        Me.lblQueue4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblQueue4.Location = New System.Drawing.Point(12, 152)
        Me.lblQueue4.Margin = New System.Windows.Forms.Padding(2)
        Me.lblQueue4.Name = "lblQueue4"
        Me.lblQueue4.Size = New System.Drawing.Size(234, 16)
        Me.lblQueue4.TabIndex = 14
        Me.lblQueue4.Text = "Четвёртая очередь"
        '
        'linkQ4P3
        '
        Me.linkQ4P3.ActiveLinkColor = System.Drawing.Color.Blue
        Me.linkQ4P3.AutoSize = True
        Me.linkQ4P3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.linkQ4P3.LinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(111, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.linkQ4P3.Location = New System.Drawing.Point(30, 212)
        Me.linkQ4P3.Margin = New System.Windows.Forms.Padding(20, 2, 2, 2)
        Me.linkQ4P3.Name = "linkQ4P3"
        Me.linkQ4P3.Size = New System.Drawing.Size(216, 16)
        Me.linkQ4P3.TabIndex = 9
        Me.linkQ4P3.TabStop = True
        Me.linkQ4P3.Text = "Мораторные проценты"
        Me.linkQ4P3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.linkQ4P3.VisitedLinkColor = System.Drawing.Color.Blue
        '
        'linkQ4P2
        '
        Me.linkQ4P2.ActiveLinkColor = System.Drawing.Color.Blue
        Me.linkQ4P2.AutoSize = True
        Me.linkQ4P2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.linkQ4P2.LinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(111, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.linkQ4P2.Location = New System.Drawing.Point(30, 192)
        Me.linkQ4P2.Margin = New System.Windows.Forms.Padding(20, 2, 2, 2)
        Me.linkQ4P2.Name = "linkQ4P2"
        Me.linkQ4P2.Size = New System.Drawing.Size(216, 16)
        Me.linkQ4P2.TabIndex = 8
        Me.linkQ4P2.TabStop = True
        Me.linkQ4P2.Text = "Не обеспеченные залогом"
        Me.linkQ4P2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.linkQ4P2.VisitedLinkColor = System.Drawing.Color.Blue
        '
        'linkQ4P1
        '
        Me.linkQ4P1.ActiveLinkColor = System.Drawing.Color.Blue
        Me.linkQ4P1.AutoSize = True
        Me.linkQ4P1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.linkQ4P1.LinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(111, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.linkQ4P1.Location = New System.Drawing.Point(30, 172)
        Me.linkQ4P1.Margin = New System.Windows.Forms.Padding(20, 2, 2, 2)
        Me.linkQ4P1.Name = "linkQ4P1"
        Me.linkQ4P1.Size = New System.Drawing.Size(216, 16)
        Me.linkQ4P1.TabIndex = 7
        Me.linkQ4P1.TabStop = True
        Me.linkQ4P1.Text = "Обеспеченные залогом"
        Me.linkQ4P1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.linkQ4P1.VisitedLinkColor = System.Drawing.Color.Blue
        '
        'linkQ3P4
        '
        Me.linkQ3P4.ActiveLinkColor = System.Drawing.Color.Blue
        Me.linkQ3P4.AutoSize = True
        Me.linkQ3P4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.linkQ3P4.LinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(111, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.linkQ3P4.Location = New System.Drawing.Point(30, 132)
        Me.linkQ3P4.Margin = New System.Windows.Forms.Padding(20, 2, 2, 2)
        Me.linkQ3P4.Name = "linkQ3P4"
        Me.linkQ3P4.Size = New System.Drawing.Size(216, 16)
        Me.linkQ3P4.TabIndex = 6
        Me.linkQ3P4.TabStop = True
        Me.linkQ3P4.Text = "Штрафные санкции"
        Me.linkQ3P4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.linkQ3P4.VisitedLinkColor = System.Drawing.Color.Blue
        '
        'linkQ3P3
        '
        Me.linkQ3P3.ActiveLinkColor = System.Drawing.Color.Blue
        Me.linkQ3P3.AutoSize = True
        Me.linkQ3P3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.linkQ3P3.LinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(111, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.linkQ3P3.Location = New System.Drawing.Point(30, 112)
        Me.linkQ3P3.Margin = New System.Windows.Forms.Padding(20, 2, 2, 2)
        Me.linkQ3P3.Name = "linkQ3P3"
        Me.linkQ3P3.Size = New System.Drawing.Size(216, 16)
        Me.linkQ3P3.TabIndex = 5
        Me.linkQ3P3.TabStop = True
        Me.linkQ3P3.Text = "Мораторные проценты"
        Me.linkQ3P3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.linkQ3P3.VisitedLinkColor = System.Drawing.Color.Blue
        '
        'linkQ3P2
        '
        Me.linkQ3P2.ActiveLinkColor = System.Drawing.Color.Blue
        Me.linkQ3P2.AutoSize = True
        Me.linkQ3P2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.linkQ3P2.LinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(111, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.linkQ3P2.Location = New System.Drawing.Point(30, 92)
        Me.linkQ3P2.Margin = New System.Windows.Forms.Padding(20, 2, 2, 2)
        Me.linkQ3P2.Name = "linkQ3P2"
        Me.linkQ3P2.Size = New System.Drawing.Size(216, 16)
        Me.linkQ3P2.TabIndex = 4
        Me.linkQ3P2.TabStop = True
        Me.linkQ3P2.Text = "Не обеспеченные залогом"
        Me.linkQ3P2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.linkQ3P2.VisitedLinkColor = System.Drawing.Color.Blue
        '
        'linkQ3P1
        '
        Me.linkQ3P1.ActiveLinkColor = System.Drawing.Color.Blue
        Me.linkQ3P1.AutoSize = True
        Me.linkQ3P1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.linkQ3P1.LinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(111, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.linkQ3P1.Location = New System.Drawing.Point(30, 72)
        Me.linkQ3P1.Margin = New System.Windows.Forms.Padding(20, 2, 2, 2)
        Me.linkQ3P1.Name = "linkQ3P1"
        Me.linkQ3P1.Size = New System.Drawing.Size(216, 16)
        Me.linkQ3P1.TabIndex = 3
        Me.linkQ3P1.TabStop = True
        Me.linkQ3P1.Text = "Обеспеченные залогом"
        Me.linkQ3P1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.linkQ3P1.VisitedLinkColor = System.Drawing.Color.Blue
        '
        'linkQ2P1
        '
        Me.linkQ2P1.ActiveLinkColor = System.Drawing.Color.Blue
        Me.linkQ2P1.AutoSize = True
        Me.linkQ2P1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.linkQ2P1.LinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(111, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.linkQ2P1.Location = New System.Drawing.Point(12, 32)
        Me.linkQ2P1.Margin = New System.Windows.Forms.Padding(2)
        Me.linkQ2P1.Name = "linkQ2P1"
        Me.linkQ2P1.Size = New System.Drawing.Size(234, 16)
        Me.linkQ2P1.TabIndex = 2
        Me.linkQ2P1.TabStop = True
        Me.linkQ2P1.Text = "Вторая очередь"
        Me.linkQ2P1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.linkQ2P1.VisitedLinkColor = System.Drawing.Color.Blue
        '
        'linkQ1P1
        '
        Me.linkQ1P1.ActiveLinkColor = System.Drawing.Color.Blue
        Me.linkQ1P1.AutoSize = True
        Me.linkQ1P1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.linkQ1P1.LinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(111, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.linkQ1P1.Location = New System.Drawing.Point(12, 12)
        Me.linkQ1P1.Margin = New System.Windows.Forms.Padding(2)
        Me.linkQ1P1.Name = "linkQ1P1"
        Me.linkQ1P1.Size = New System.Drawing.Size(234, 16)
        Me.linkQ1P1.TabIndex = 1
        Me.linkQ1P1.TabStop = True
        Me.linkQ1P1.Text = "Первая очередь"
        Me.linkQ1P1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.linkQ1P1.VisitedLinkColor = System.Drawing.Color.Blue
        '
        'cmbClaimType
        '
        Me.cmbClaimType.DisplayMember = "Value"
        Me.cmbClaimType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbClaimType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbClaimType.FormattingEnabled = True
        Me.cmbClaimType.Location = New System.Drawing.Point(13, 253)
        Me.cmbClaimType.Name = "cmbClaimType"
        Me.cmbClaimType.Size = New System.Drawing.Size(232, 24)
        Me.cmbClaimType.TabIndex = 11
        Me.cmbClaimType.ValueMember = "Key"
        '
        'lblQueue3
        '
        Me.lblQueue3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblQueue3.Location = New System.Drawing.Point(12, 52)
        Me.lblQueue3.Margin = New System.Windows.Forms.Padding(2)
        Me.lblQueue3.Name = "lblQueue3"
        Me.lblQueue3.Size = New System.Drawing.Size(234, 16)
        Me.lblQueue3.TabIndex = 5
        Me.lblQueue3.Text = "Третья очередь"
        '
        'ClaimQueueForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ClientSize = New System.Drawing.Size(258, 284)
        Me.Controls.Add(Me.tlpQueues)
        Me.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormSelectQueueAndPart"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Регистрация требования"
        Me.tlpQueues.ResumeLayout(False)
        Me.tlpQueues.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents tlpQueues As TableLayoutPanel
    Friend WithEvents cmbClaimType As ComboBox
    Friend WithEvents lblQueue4 As Label
    Friend WithEvents lblQueue3 As Label
    Friend WithEvents linkQ1P1 As LinkLabel
    Friend WithEvents linkQ2P1 As LinkLabel
    Friend WithEvents linkQ3P4 As LinkLabel
    Friend WithEvents linkQ3P3 As LinkLabel
    Friend WithEvents linkQ3P2 As LinkLabel
    Friend WithEvents linkQ3P1 As LinkLabel
    Friend WithEvents linkQ4P4 As LinkLabel
    Friend WithEvents linkQ4P3 As LinkLabel
    Friend WithEvents linkQ4P2 As LinkLabel
    Friend WithEvents linkQ4P1 As LinkLabel
End Class
End Namespace
