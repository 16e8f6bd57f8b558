Namespace CreditorClaims
Partial Class LookupsForm
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents btnEdit As System.Windows.Forms.Button
    Friend WithEvents btnNew As System.Windows.Forms.Button
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents lvIncomes As System.Windows.Forms.ListView
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents lvExpenses As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lvCommitment As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lvDebit As System.Windows.Forms.ListView
    Friend WithEvents TabPage6 As System.Windows.Forms.TabPage
    Friend WithEvents ColumnHeader6 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lvPassport As System.Windows.Forms.ListView
    Friend WithEvents TabPage7 As System.Windows.Forms.TabPage
    Friend WithEvents ColumnHeader7 As System.Windows.Forms.ColumnHeader
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents lvSuggestions As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader8 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lvCustomGroupName As System.Windows.Forms.ListView
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.btnEdit = New System.Windows.Forms.Button()
        Me.btnNew = New System.Windows.Forms.Button()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.lvIncomes = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.lvExpenses = New System.Windows.Forms.ListView()
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.lvDebit = New System.Windows.Forms.ListView()
        Me.ColumnHeader5 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.lvCommitment = New System.Windows.Forms.ListView()
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.TabPage6 = New System.Windows.Forms.TabPage()
        Me.lvPassport = New System.Windows.Forms.ListView()
        Me.ColumnHeader6 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.TabPage7 = New System.Windows.Forms.TabPage()
        Me.lvCustomGroupName = New System.Windows.Forms.ListView()
        Me.ColumnHeader7 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.lvSuggestions = New System.Windows.Forms.ListView()
        Me.ColumnHeader8 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage6.SuspendLayout()
        Me.TabPage7.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(8, 427)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "Закрыть"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.btnDelete)
        Me.Panel2.Controls.Add(Me.btnEdit)
        Me.Panel2.Controls.Add(Me.btnNew)
        Me.Panel2.Controls.Add(Me.btnCancel)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel2.Location = New System.Drawing.Point(454, 4)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(112, 456)
        Me.Panel2.TabIndex = 2
        '
        'btnDelete
        '
        Me.btnDelete.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnDelete.Location = New System.Drawing.Point(8, 84)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(96, 24)
        Me.btnDelete.TabIndex = 2
        Me.btnDelete.Text = "Удалить"
        '
        'btnEdit
        '
        Me.btnEdit.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnEdit.Location = New System.Drawing.Point(8, 56)
        Me.btnEdit.Name = "btnEdit"
        Me.btnEdit.Size = New System.Drawing.Size(96, 24)
        Me.btnEdit.TabIndex = 1
        Me.btnEdit.Text = "Свойства"
        '
        'btnNew
        '
        Me.btnNew.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnNew.Location = New System.Drawing.Point(8, 28)
        Me.btnNew.Name = "btnNew"
        Me.btnNew.Size = New System.Drawing.Size(96, 24)
        Me.btnNew.TabIndex = 0
        Me.btnNew.Text = "Добавить…"
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.TabControl1)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(4, 4)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(450, 456)
        Me.Panel3.TabIndex = 0
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage6)
        Me.TabControl1.Controls.Add(Me.TabPage7)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.ItemSize = New System.Drawing.Size(128, 20)
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Multiline = True
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(450, 456)
        Me.TabControl1.TabIndex = 2
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.lvIncomes)
        Me.TabPage1.Location = New System.Drawing.Point(4, 64)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(4)
        Me.TabPage1.Size = New System.Drawing.Size(442, 388)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = " Источники поступления "
        '
        'lvIncomes
        '
        Me.lvIncomes.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        Me.lvIncomes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvIncomes.FullRowSelect = True
        Me.lvIncomes.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvIncomes.HideSelection = False
        Me.lvIncomes.Location = New System.Drawing.Point(4, 4)
        Me.lvIncomes.MultiSelect = False
        Me.lvIncomes.Name = "lvIncomes"
        Me.lvIncomes.Size = New System.Drawing.Size(434, 380)
        Me.lvIncomes.TabIndex = 1
        Me.lvIncomes.UseCompatibleStateImageBehavior = False
        Me.lvIncomes.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Наименование"
        Me.ColumnHeader1.Width = 300
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.lvExpenses)
        Me.TabPage2.Location = New System.Drawing.Point(4, 24)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(4)
        Me.TabPage2.Size = New System.Drawing.Size(442, 428)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = " Виды расходов "
        Me.TabPage2.Visible = False
        '
        'lvExpenses
        '
        Me.lvExpenses.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader2})
        Me.lvExpenses.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvExpenses.FullRowSelect = True
        Me.lvExpenses.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvExpenses.HideSelection = False
        Me.lvExpenses.Location = New System.Drawing.Point(4, 4)
        Me.lvExpenses.MultiSelect = False
        Me.lvExpenses.Name = "lvExpenses"
        Me.lvExpenses.Size = New System.Drawing.Size(434, 420)
        Me.lvExpenses.TabIndex = 2
        Me.lvExpenses.UseCompatibleStateImageBehavior = False
        Me.lvExpenses.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Наименование"
        Me.ColumnHeader2.Width = 300
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.lvDebit)
        Me.TabPage5.Location = New System.Drawing.Point(4, 24)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Padding = New System.Windows.Forms.Padding(4)
        Me.TabPage5.Size = New System.Drawing.Size(442, 428)
        Me.TabPage5.TabIndex = 4
        Me.TabPage5.Text = " Цели расходов "
        Me.TabPage5.Visible = False
        '
        'lvDebit
        '
        Me.lvDebit.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader5})
        Me.lvDebit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvDebit.FullRowSelect = True
        Me.lvDebit.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvDebit.HideSelection = False
        Me.lvDebit.Location = New System.Drawing.Point(4, 4)
        Me.lvDebit.MultiSelect = False
        Me.lvDebit.Name = "lvDebit"
        Me.lvDebit.Size = New System.Drawing.Size(434, 420)
        Me.lvDebit.TabIndex = 2
        Me.lvDebit.UseCompatibleStateImageBehavior = False
        Me.lvDebit.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader5
        '
        Me.ColumnHeader5.Text = "Наименование"
        Me.ColumnHeader5.Width = 300
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.lvCommitment)
        Me.TabPage3.Location = New System.Drawing.Point(4, 44)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(442, 408)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = " Виды обязательств "
        '
        'lvCommitment
        '
        Me.lvCommitment.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvCommitment.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader3})
        Me.lvCommitment.FullRowSelect = True
        Me.lvCommitment.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvCommitment.HideSelection = False
        Me.lvCommitment.Location = New System.Drawing.Point(4, 4)
        Me.lvCommitment.MultiSelect = False
        Me.lvCommitment.Name = "lvCommitment"
        Me.lvCommitment.Size = New System.Drawing.Size(430, 460)
        Me.lvCommitment.TabIndex = 2
        Me.lvCommitment.UseCompatibleStateImageBehavior = False
        Me.lvCommitment.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Наименование"
        Me.ColumnHeader3.Width = 300
        '
        'TabPage6
        '
        Me.TabPage6.Controls.Add(Me.lvPassport)
        Me.TabPage6.Location = New System.Drawing.Point(4, 44)
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.Padding = New System.Windows.Forms.Padding(4)
        Me.TabPage6.Size = New System.Drawing.Size(442, 408)
        Me.TabPage6.TabIndex = 6
        Me.TabPage6.Text = " Документы физических лиц "
        '
        'lvPassport
        '
        Me.lvPassport.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader6})
        Me.lvPassport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvPassport.FullRowSelect = True
        Me.lvPassport.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvPassport.HideSelection = False
        Me.lvPassport.Location = New System.Drawing.Point(4, 4)
        Me.lvPassport.MultiSelect = False
        Me.lvPassport.Name = "lvPassport"
        Me.lvPassport.Size = New System.Drawing.Size(434, 400)
        Me.lvPassport.TabIndex = 2
        Me.lvPassport.UseCompatibleStateImageBehavior = False
        Me.lvPassport.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader6
        '
        Me.ColumnHeader6.Text = "Наименование"
        Me.ColumnHeader6.Width = 300
        '
        'TabPage7
        '
        Me.TabPage7.Controls.Add(Me.lvCustomGroupName)
        Me.TabPage7.Location = New System.Drawing.Point(4, 44)
        Me.TabPage7.Name = "TabPage7"
        Me.TabPage7.Padding = New System.Windows.Forms.Padding(4)
        Me.TabPage7.Size = New System.Drawing.Size(442, 408)
        Me.TabPage7.TabIndex = 6
        Me.TabPage7.Text = "Группы имущества"
        '
        'lvCustomGroupName
        '
        Me.lvCustomGroupName.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader7})
        Me.lvCustomGroupName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvCustomGroupName.FullRowSelect = True
        Me.lvCustomGroupName.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvCustomGroupName.HideSelection = False
        Me.lvCustomGroupName.Location = New System.Drawing.Point(4, 4)
        Me.lvCustomGroupName.MultiSelect = False
        Me.lvCustomGroupName.Name = "lvCustomGroupName"
        Me.lvCustomGroupName.Size = New System.Drawing.Size(434, 400)
        Me.lvCustomGroupName.TabIndex = 2
        Me.lvCustomGroupName.UseCompatibleStateImageBehavior = False
        Me.lvCustomGroupName.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader7
        '
        Me.ColumnHeader7.Text = "Наименование"
        Me.ColumnHeader7.Width = 300
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.lvSuggestions)
        Me.TabPage4.Location = New System.Drawing.Point(4, 64)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage4.Size = New System.Drawing.Size(442, 388)
        Me.TabPage4.TabIndex = 7
        Me.TabPage4.Text = "Предложение ВУ"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'lvSuggestions
        '
        Me.lvSuggestions.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader8})
        Me.lvSuggestions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvSuggestions.FullRowSelect = True
        Me.lvSuggestions.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvSuggestions.HideSelection = False
        Me.lvSuggestions.Location = New System.Drawing.Point(3, 3)
        Me.lvSuggestions.MultiSelect = False
        Me.lvSuggestions.Name = "lvSuggestions"
        Me.lvSuggestions.Size = New System.Drawing.Size(436, 382)
        Me.lvSuggestions.TabIndex = 3
        Me.lvSuggestions.UseCompatibleStateImageBehavior = False
        Me.lvSuggestions.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader8
        '
        Me.ColumnHeader8.Text = "Наименование"
        Me.ColumnHeader8.Width = 300
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "Наименование"
        Me.ColumnHeader4.Width = 300
        '
        'FormLookups
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(570, 468)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel2)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormLookups"
        Me.Padding = New System.Windows.Forms.Padding(4, 4, 4, 8)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Справочники"
        Me.Panel2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage6.ResumeLayout(False)
        Me.TabPage7.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
