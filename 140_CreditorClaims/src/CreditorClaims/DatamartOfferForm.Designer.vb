Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DatamartOfferForm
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
    Me.tblDescription = New System.Windows.Forms.TableLayoutPanel()
    Me.cbDatamartOffert = New System.Windows.Forms.CheckBox()
    Me.lblDescription = New System.Windows.Forms.Label()
    Me.linkOffert = New System.Windows.Forms.LinkLabel()
    Me.GroupBox1 = New System.Windows.Forms.GroupBox()
    Me.btnCancel = New System.Windows.Forms.Button()
    Me.btnSave = New System.Windows.Forms.Button()
    Me.tblDescription.SuspendLayout()
    Me.GroupBox1.SuspendLayout()
    Me.SuspendLayout()
    '
    'tblDescription
    '
    Me.tblDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.tblDescription.AutoSize = True
    Me.tblDescription.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
    Me.tblDescription.ColumnCount = 1
    Me.tblDescription.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
    Me.tblDescription.Controls.Add(Me.cbDatamartOffert, 0, 2)
    Me.tblDescription.Controls.Add(Me.lblDescription, 0, 0)
    Me.tblDescription.Controls.Add(Me.linkOffert, 0, 1)
    Me.tblDescription.Location = New System.Drawing.Point(13, 13)
    Me.tblDescription.Name = "tblDescription"
    Me.tblDescription.RowCount = 3
    Me.tblDescription.RowStyles.Add(New System.Windows.Forms.RowStyle())
    Me.tblDescription.RowStyles.Add(New System.Windows.Forms.RowStyle())
    Me.tblDescription.RowStyles.Add(New System.Windows.Forms.RowStyle())
    Me.tblDescription.Size = New System.Drawing.Size(500, 111)
    Me.tblDescription.TabIndex = 0
    '
    'cbDatamartOffert
    '
    Me.cbDatamartOffert.AutoSize = True
    Me.cbDatamartOffert.CheckAlign = System.Drawing.ContentAlignment.TopLeft
    Me.cbDatamartOffert.Location = New System.Drawing.Point(3, 60)
    Me.cbDatamartOffert.Name = "cbDatamartOffert"
    Me.cbDatamartOffert.Padding = New System.Windows.Forms.Padding(0, 5, 0, 0)
    Me.cbDatamartOffert.Size = New System.Drawing.Size(444, 48)
    Me.cbDatamartOffert.TabIndex = 3
    Me.cbDatamartOffert.Text = "Я согласен (согласна) с условиями публичной оферты на заключение соглашения" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "о взаимодейств" &
    "ии при использовании информационной системы" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & """Витрина данных LORDATEC"" по процедуре"
    Me.cbDatamartOffert.TextAlign = System.Drawing.ContentAlignment.TopLeft
    Me.cbDatamartOffert.UseVisualStyleBackColor = True
    '
    'lblDescription
    '
    Me.lblDescription.AutoSize = True
    Me.lblDescription.Location = New System.Drawing.Point(3, 0)
    Me.lblDescription.Name = "lblDescription"
    Me.lblDescription.Size = New System.Drawing.Size(447, 39)
    Me.lblDescription.TabIndex = 0
    Me.lblDescription.Text = "В ходе передачи данные будут размещаться на сайте datashowcase.example, где покупатель LORDATEC сам" &
    "остоятельно сможет указывать пользователей (команду АУ), которым они будут досту" &
    "пны."
    '
    'linkOffert
    '
    Me.linkOffert.AutoSize = True
    Me.linkOffert.Cursor = System.Windows.Forms.Cursors.Hand
    Me.linkOffert.Location = New System.Drawing.Point(3, 39)
    Me.linkOffert.Name = "linkOffert"
    Me.linkOffert.Padding = New System.Windows.Forms.Padding(0, 5, 0, 0)
    Me.linkOffert.Size = New System.Drawing.Size(185, 18)
    Me.linkOffert.TabIndex = 1
    Me.linkOffert.TabStop = True
    Me.linkOffert.Text = "Открыть текст публичной оферты"
    '
    'GroupBox1
    '
    Me.GroupBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.GroupBox1.Controls.Add(Me.btnCancel)
    Me.GroupBox1.Controls.Add(Me.btnSave)
    Me.GroupBox1.Location = New System.Drawing.Point(-23, 133)
    Me.GroupBox1.Name = "GroupBox1"
    Me.GroupBox1.Size = New System.Drawing.Size(554, 66)
    Me.GroupBox1.TabIndex = 1
    Me.GroupBox1.TabStop = False
    '
    'btnCancel
    '
    Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.btnCancel.Location = New System.Drawing.Point(461, 16)
    Me.btnCancel.Name = "btnCancel"
    Me.btnCancel.Size = New System.Drawing.Size(75, 23)
    Me.btnCancel.TabIndex = 1
    Me.btnCancel.Text = "Отмена"
    Me.btnCancel.UseVisualStyleBackColor = True
    '
    'btnSave
    '
    Me.btnSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.btnSave.DialogResult = System.Windows.Forms.DialogResult.OK
    Me.btnSave.Location = New System.Drawing.Point(376, 16)
    Me.btnSave.Name = "btnSave"
    Me.btnSave.Size = New System.Drawing.Size(75, 23)
    Me.btnSave.TabIndex = 0
    Me.btnSave.Text = "Сохранить"
    Me.btnSave.UseVisualStyleBackColor = True
    '
    'FormDatamartOffert
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
    Me.CancelButton = Me.btnCancel
    Me.ClientSize = New System.Drawing.Size(525, 180)
    Me.Controls.Add(Me.GroupBox1)
    Me.Controls.Add(Me.tblDescription)
    Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
    Me.MaximizeBox = False
    Me.MaximumSize = New System.Drawing.Size(541, 219)
    Me.MinimizeBox = False
    Me.Name = "FormDatamartOffert"
    Me.ShowIcon = False
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "Передача данных на Витрину для показа выбранным АУ пользователям"
    Me.tblDescription.ResumeLayout(False)
    Me.tblDescription.PerformLayout()
    Me.GroupBox1.ResumeLayout(False)
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents tblDescription As System.Windows.Forms.TableLayoutPanel
  Friend WithEvents cbDatamartOffert As System.Windows.Forms.CheckBox
  Friend WithEvents lblDescription As System.Windows.Forms.Label
  Friend WithEvents linkOffert As System.Windows.Forms.LinkLabel
  Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
  Friend WithEvents btnCancel As System.Windows.Forms.Button
  Friend WithEvents btnSave As System.Windows.Forms.Button
End Class
End Namespace
