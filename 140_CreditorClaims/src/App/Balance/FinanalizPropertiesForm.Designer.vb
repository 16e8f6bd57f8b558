Option Strict Off
Option Explicit On

Namespace App.Balance
Partial Class FinanalizPropertiesForm
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Обязательно для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура обязательна для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.txtName = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.mtbDateCreated = New System.Windows.Forms.MaskedTextBox
        Me.lblPeriodTitle = New System.Windows.Forms.Label
        Me.mtbDateStart = New System.Windows.Forms.MaskedTextBox
        Me.mtbDateFinish = New System.Windows.Forms.MaskedTextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.comboStep = New System.Windows.Forms.ComboBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.cbUnit = New System.Windows.Forms.ComboBox
        Me.tipValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.cbActive = New System.Windows.Forms.CheckBox
        Me.grpGenerate = New System.Windows.Forms.GroupBox
        Me.btnGenerateVUPlan = New System.Windows.Forms.Button
        Me.btnGenerateFictBankrupt = New System.Windows.Forms.Button
        Me.cbWithPictures = New System.Windows.Forms.CheckBox
        Me.btnGenerate = New System.Windows.Forms.Button
        Me.cbSave = New System.Windows.Forms.CheckBox
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOk = New System.Windows.Forms.Button
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.tabPropsGeneral = New System.Windows.Forms.TabPage
        Me.pbQuest = New System.Windows.Forms.PictureBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.txtRefinancingRate = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.btnDelPeriodBegin = New System.Windows.Forms.Button
        Me.btnAddPeriodBegin = New System.Windows.Forms.Button
        Me.btnDelPeriodEnd = New System.Windows.Forms.Button
        Me.btnAddPeriodEnd = New System.Windows.Forms.Button
        Me.lstPeriods = New System.Windows.Forms.ListBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.DatePicker1 = New OBVEVO.Common.DatePicker
        Me.DatePicker2 = New OBVEVO.Common.DatePicker
        Me.DatePicker3 = New OBVEVO.Common.DatePicker
        Me.Label9 = New System.Windows.Forms.Label
        Me.txtPeriodCount = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.tabResults = New System.Windows.Forms.TabPage
        Me.lblReportResult = New System.Windows.Forms.Label
        Me.ResultsOfFAUserControl = New GARTARO.Data.CS.FA.Controls.UCResultsOfFA
        Me.tipHelp = New System.Windows.Forms.ToolTip(Me.components)
        Me.grpGenerate.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.tabPropsGeneral.SuspendLayout()
        CType(Me.pbQuest, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabResults.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(140, 16)
        Me.txtName.MaxLength = 255
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(464, 21)
        Me.txtName.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 48)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(128, 16)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Составлен на дату:"
        '
        'mtbDateCreated
        '
        Me.mtbDateCreated.Location = New System.Drawing.Point(140, 44)
        Me.mtbDateCreated.Mask = "00/00/0000"
        Me.mtbDateCreated.Name = "mtbDateCreated"
        Me.mtbDateCreated.Size = New System.Drawing.Size(96, 21)
        Me.mtbDateCreated.TabIndex = 3
        Me.mtbDateCreated.ValidatingType = GetType(Date)
        '
        'lblPeriodTitle
        '
        Me.lblPeriodTitle.AutoSize = True
        Me.lblPeriodTitle.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblPeriodTitle.Location = New System.Drawing.Point(4, 124)
        Me.lblPeriodTitle.Name = "lblPeriodTitle"
        Me.lblPeriodTitle.Size = New System.Drawing.Size(246, 17)
        Me.lblPeriodTitle.TabIndex = 11
        Me.lblPeriodTitle.Text = "Отчетный период финансового анализа "
        '
        'mtbDateStart
        '
        Me.mtbDateStart.Location = New System.Drawing.Point(140, 148)
        Me.mtbDateStart.Mask = "00/00/0000"
        Me.mtbDateStart.Name = "mtbDateStart"
        Me.mtbDateStart.Size = New System.Drawing.Size(96, 21)
        Me.mtbDateStart.TabIndex = 14
        Me.mtbDateStart.ValidatingType = GetType(Date)
        '
        'mtbDateFinish
        '
        Me.mtbDateFinish.Location = New System.Drawing.Point(312, 148)
        Me.mtbDateFinish.Mask = "00/00/0000"
        Me.mtbDateFinish.Name = "mtbDateFinish"
        Me.mtbDateFinish.Size = New System.Drawing.Size(96, 21)
        Me.mtbDateFinish.TabIndex = 17
        Me.mtbDateFinish.ValidatingType = GetType(Date)
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(84, 152)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(46, 17)
        Me.Label4.TabIndex = 13
        Me.Label4.Text = "Начало:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(264, 152)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(40, 17)
        Me.Label5.TabIndex = 16
        Me.Label5.Text = "Конец:"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(440, 152)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(33, 17)
        Me.Label6.TabIndex = 19
        Me.Label6.Text = "Шаг: "
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comboStep
        '
        Me.comboStep.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboStep.Items.AddRange(New Object() {"1 квартал", "2 квартала", "3 квартала", "4 квартала"})
        Me.comboStep.Location = New System.Drawing.Point(476, 148)
        Me.comboStep.Name = "comboStep"
        Me.comboStep.Size = New System.Drawing.Size(128, 21)
        Me.comboStep.TabIndex = 20
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(288, 48)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(128, 16)
        Me.Label7.TabIndex = 5
        Me.Label7.Text = "Единица измерения:"
        '
        'cbUnit
        '
        Me.cbUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbUnit.Items.AddRange(New Object() {"руб.", "тыс. руб."})
        Me.cbUnit.Location = New System.Drawing.Point(420, 44)
        Me.cbUnit.MaxLength = 255
        Me.cbUnit.Name = "cbUnit"
        Me.cbUnit.Size = New System.Drawing.Size(116, 21)
        Me.cbUnit.TabIndex = 6
        '
        'tipValidation
        '
        Me.tipValidation.AutoPopDelay = 5000
        Me.tipValidation.InitialDelay = 500
        Me.tipValidation.ReshowDelay = 500
        '
        'cbActive
        '
        Me.cbActive.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbActive.Location = New System.Drawing.Point(140, 100)
        Me.cbActive.Name = "cbActive"
        Me.cbActive.Size = New System.Drawing.Size(320, 16)
        Me.cbActive.TabIndex = 10
        Me.cbActive.Text = "Учитывать данные этого анализа в документах"
        '
        'grpGenerate
        '
        Me.grpGenerate.Controls.Add(Me.btnGenerateVUPlan)
        Me.grpGenerate.Controls.Add(Me.btnGenerateFictBankrupt)
        Me.grpGenerate.Controls.Add(Me.cbWithPictures)
        Me.grpGenerate.Controls.Add(Me.btnGenerate)
        Me.grpGenerate.Controls.Add(Me.cbSave)
        Me.grpGenerate.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpGenerate.Location = New System.Drawing.Point(8, 308)
        Me.grpGenerate.Name = "grpGenerate"
        Me.grpGenerate.Size = New System.Drawing.Size(596, 100)
        Me.grpGenerate.TabIndex = 29
        Me.grpGenerate.TabStop = False
        Me.grpGenerate.Text = "Генерация документов"
        '
        'btnGenerateVUPlan
        '
        Me.btnGenerateVUPlan.BackColor = System.Drawing.SystemColors.Control
        Me.btnGenerateVUPlan.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnGenerateVUPlan.Location = New System.Drawing.Point(320, 68)
        Me.btnGenerateVUPlan.Name = "btnGenerateVUPlan"
        Me.btnGenerateVUPlan.Size = New System.Drawing.Size(264, 24)
        Me.btnGenerateVUPlan.TabIndex = 24
        Me.btnGenerateVUPlan.Text = "План внешнего управления"
        '
        'btnGenerateFictBankrupt
        '
        Me.btnGenerateFictBankrupt.BackColor = System.Drawing.SystemColors.Control
        Me.btnGenerateFictBankrupt.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnGenerateFictBankrupt.Location = New System.Drawing.Point(320, 40)
        Me.btnGenerateFictBankrupt.Name = "btnGenerateFictBankrupt"
        Me.btnGenerateFictBankrupt.Size = New System.Drawing.Size(264, 24)
        Me.btnGenerateFictBankrupt.TabIndex = 23
        Me.btnGenerateFictBankrupt.Text = "Заключение о фиктивном банкротстве"
        '
        'cbWithPictures
        '
        Me.cbWithPictures.Checked = True
        Me.cbWithPictures.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbWithPictures.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbWithPictures.Location = New System.Drawing.Point(12, 24)
        Me.cbWithPictures.Name = "cbWithPictures"
        Me.cbWithPictures.Size = New System.Drawing.Size(240, 16)
        Me.cbWithPictures.TabIndex = 0
        Me.cbWithPictures.Text = "Показать графики"
        '
        'btnGenerate
        '
        Me.btnGenerate.BackColor = System.Drawing.SystemColors.Control
        Me.btnGenerate.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnGenerate.Location = New System.Drawing.Point(320, 12)
        Me.btnGenerate.Name = "btnGenerate"
        Me.btnGenerate.Size = New System.Drawing.Size(264, 24)
        Me.btnGenerate.TabIndex = 22
        Me.btnGenerate.Text = "Документ финанализа"
        '
        'cbSave
        '
        Me.cbSave.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbSave.Location = New System.Drawing.Point(12, 48)
        Me.cbSave.Name = "cbSave"
        Me.cbSave.Size = New System.Drawing.Size(240, 16)
        Me.cbSave.TabIndex = 1
        Me.cbSave.Text = "Сохранить в файловом хранилище"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(524, 8)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Отмена"
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.Location = New System.Drawing.Point(420, 8)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(96, 24)
        Me.btnOk.TabIndex = 0
        Me.btnOk.Text = "ОК"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnCancel)
        Me.Panel1.Controls.Add(Me.btnOk)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(4, 444)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(620, 36)
        Me.Panel1.TabIndex = 22
        '
        'GroupBox1
        '
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox1.Location = New System.Drawing.Point(12, 128)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(592, 4)
        Me.GroupBox1.TabIndex = 12
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "GroupBox1"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.tabPropsGeneral)
        Me.TabControl1.Controls.Add(Me.tabResults)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(4, 4)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(620, 440)
        Me.TabControl1.TabIndex = 23
        '
        'tabPropsGeneral
        '
        Me.tabPropsGeneral.Controls.Add(Me.pbQuest)
        Me.tabPropsGeneral.Controls.Add(Me.Label10)
        Me.tabPropsGeneral.Controls.Add(Me.txtRefinancingRate)
        Me.tabPropsGeneral.Controls.Add(Me.Label3)
        Me.tabPropsGeneral.Controls.Add(Me.btnDelPeriodBegin)
        Me.tabPropsGeneral.Controls.Add(Me.btnAddPeriodBegin)
        Me.tabPropsGeneral.Controls.Add(Me.btnDelPeriodEnd)
        Me.tabPropsGeneral.Controls.Add(Me.btnAddPeriodEnd)
        Me.tabPropsGeneral.Controls.Add(Me.lstPeriods)
        Me.tabPropsGeneral.Controls.Add(Me.Label1)
        Me.tabPropsGeneral.Controls.Add(Me.txtName)
        Me.tabPropsGeneral.Controls.Add(Me.Label2)
        Me.tabPropsGeneral.Controls.Add(Me.mtbDateCreated)
        Me.tabPropsGeneral.Controls.Add(Me.DatePicker1)
        Me.tabPropsGeneral.Controls.Add(Me.Label7)
        Me.tabPropsGeneral.Controls.Add(Me.cbUnit)
        Me.tabPropsGeneral.Controls.Add(Me.cbActive)
        Me.tabPropsGeneral.Controls.Add(Me.mtbDateFinish)
        Me.tabPropsGeneral.Controls.Add(Me.mtbDateStart)
        Me.tabPropsGeneral.Controls.Add(Me.lblPeriodTitle)
        Me.tabPropsGeneral.Controls.Add(Me.grpGenerate)
        Me.tabPropsGeneral.Controls.Add(Me.comboStep)
        Me.tabPropsGeneral.Controls.Add(Me.DatePicker2)
        Me.tabPropsGeneral.Controls.Add(Me.DatePicker3)
        Me.tabPropsGeneral.Controls.Add(Me.GroupBox1)
        Me.tabPropsGeneral.Controls.Add(Me.Label6)
        Me.tabPropsGeneral.Controls.Add(Me.Label5)
        Me.tabPropsGeneral.Controls.Add(Me.Label9)
        Me.tabPropsGeneral.Controls.Add(Me.txtPeriodCount)
        Me.tabPropsGeneral.Controls.Add(Me.Label8)
        Me.tabPropsGeneral.Controls.Add(Me.Label4)
        Me.tabPropsGeneral.Location = New System.Drawing.Point(4, 22)
        Me.tabPropsGeneral.Name = "tabPropsGeneral"
        Me.tabPropsGeneral.Size = New System.Drawing.Size(612, 414)
        Me.tabPropsGeneral.TabIndex = 0
        Me.tabPropsGeneral.Text = "Общие"
        '
        'pbQuest
        '
        Me.pbQuest.Location = New System.Drawing.Point(262, 76)
        Me.pbQuest.Name = "pbQuest"
        Me.pbQuest.Size = New System.Drawing.Size(16, 16)
        Me.pbQuest.TabIndex = 30
        Me.pbQuest.TabStop = False
        '
        'Label10
        '
        Me.Label10.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label10.Location = New System.Drawing.Point(240, 76)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(16, 16)
        Me.Label10.TabIndex = 9
        Me.Label10.Text = "%"
        '
        'txtRefinancingRate
        '
        Me.txtRefinancingRate.Location = New System.Drawing.Point(188, 72)
        Me.txtRefinancingRate.MaxLength = 8
        Me.txtRefinancingRate.Name = "txtRefinancingRate"
        Me.txtRefinancingRate.Size = New System.Drawing.Size(48, 21)
        Me.txtRefinancingRate.TabIndex = 8
        Me.txtRefinancingRate.Text = ""
        Me.txtRefinancingRate.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label3
        '
        Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label3.Location = New System.Drawing.Point(8, 76)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(176, 16)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Ставка рефинансирования:"
        '
        'btnDelPeriodBegin
        '
        Me.btnDelPeriodBegin.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnDelPeriodBegin.Location = New System.Drawing.Point(468, 180)
        Me.btnDelPeriodBegin.Name = "btnDelPeriodBegin"
        Me.btnDelPeriodBegin.Size = New System.Drawing.Size(120, 23)
        Me.btnDelPeriodBegin.TabIndex = 24
        Me.btnDelPeriodBegin.Text = "Удалить период"
        '
        'btnAddPeriodBegin
        '
        Me.btnAddPeriodBegin.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnAddPeriodBegin.Location = New System.Drawing.Point(340, 180)
        Me.btnAddPeriodBegin.Name = "btnAddPeriodBegin"
        Me.btnAddPeriodBegin.Size = New System.Drawing.Size(120, 23)
        Me.btnAddPeriodBegin.TabIndex = 23
        Me.btnAddPeriodBegin.Text = "Добавить период"
        '
        'btnDelPeriodEnd
        '
        Me.btnDelPeriodEnd.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnDelPeriodEnd.Location = New System.Drawing.Point(468, 272)
        Me.btnDelPeriodEnd.Name = "btnDelPeriodEnd"
        Me.btnDelPeriodEnd.Size = New System.Drawing.Size(120, 23)
        Me.btnDelPeriodEnd.TabIndex = 28
        Me.btnDelPeriodEnd.Text = "Удалить период"
        '
        'btnAddPeriodEnd
        '
        Me.btnAddPeriodEnd.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnAddPeriodEnd.Location = New System.Drawing.Point(340, 272)
        Me.btnAddPeriodEnd.Name = "btnAddPeriodEnd"
        Me.btnAddPeriodEnd.Size = New System.Drawing.Size(120, 23)
        Me.btnAddPeriodEnd.TabIndex = 27
        Me.btnAddPeriodEnd.Text = "Добавить период"
        '
        'lstPeriods
        '
        Me.lstPeriods.Location = New System.Drawing.Point(140, 176)
        Me.lstPeriods.Name = "lstPeriods"
        Me.lstPeriods.Size = New System.Drawing.Size(188, 121)
        Me.lstPeriods.TabIndex = 22
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label1.Location = New System.Drawing.Point(8, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(128, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Наименование: "
        '
        'DatePicker1
        '
        Me.DatePicker1.DateFormat = OBVEVO.Common.Util.DateFormat.NumberMonthYear
        Me.DatePicker1.Location = New System.Drawing.Point(240, 44)
        Me.DatePicker1.Name = "DatePicker1"
        Me.DatePicker1.Size = New System.Drawing.Size(16, 16)
        Me.DatePicker1.TabIndex = 4
        '
        'DatePicker2
        '
        Me.DatePicker2.DateFormat = OBVEVO.Common.Util.DateFormat.NumberMonthYear
        Me.DatePicker2.Location = New System.Drawing.Point(240, 148)
        Me.DatePicker2.Name = "DatePicker2"
        Me.DatePicker2.Size = New System.Drawing.Size(16, 16)
        Me.DatePicker2.TabIndex = 15
        '
        'DatePicker3
        '
        Me.DatePicker3.DateFormat = OBVEVO.Common.Util.DateFormat.NumberMonthYear
        Me.DatePicker3.Location = New System.Drawing.Point(412, 148)
        Me.DatePicker3.Name = "DatePicker3"
        Me.DatePicker3.Size = New System.Drawing.Size(16, 16)
        Me.DatePicker3.TabIndex = 18
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label9.Location = New System.Drawing.Point(356, 232)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(104, 17)
        Me.Label9.TabIndex = 25
        Me.Label9.Text = "Количество шагов:"
        '
        'txtPeriodCount
        '
        Me.txtPeriodCount.Location = New System.Drawing.Point(476, 228)
        Me.txtPeriodCount.MaxLength = 255
        Me.txtPeriodCount.Name = "txtPeriodCount"
        Me.txtPeriodCount.ReadOnly = True
        Me.txtPeriodCount.Size = New System.Drawing.Size(96, 21)
        Me.txtPeriodCount.TabIndex = 26
        Me.txtPeriodCount.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(44, 176)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(83, 17)
        Me.Label8.TabIndex = 21
        Me.Label8.Text = "Шаги периода:"
        '
        'tabResults
        '
        Me.tabResults.Controls.Add(Me.lblReportResult)
        Me.tabResults.Controls.Add(Me.ResultsOfFAUserControl)
        Me.tabResults.Location = New System.Drawing.Point(4, 22)
        Me.tabResults.Name = "tabResults"
        Me.tabResults.Size = New System.Drawing.Size(612, 414)
        Me.tabResults.TabIndex = 1
        Me.tabResults.Text = "Результаты"
        Me.tabResults.UseVisualStyleBackColor = True
        '
        'lblReportResult
        '
        Me.lblReportResult.AutoSize = True
        Me.lblReportResult.Location = New System.Drawing.Point(23, 8)
        Me.lblReportResult.Name = "lblReportResult"
        Me.lblReportResult.Size = New System.Drawing.Size(133, 13)
        Me.lblReportResult.TabIndex = 1
        Me.lblReportResult.Text = "Результаты для отчёта АУ:"
        '
        'ResultsOfFAUserControl
        '
        Me.ResultsOfFAUserControl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.ResultsOfFAUserControl.Location = New System.Drawing.Point(26, 29)
        Me.ResultsOfFAUserControl.Name = "ResultsOfFAUserControl"
        Me.ResultsOfFAUserControl.Size = New System.Drawing.Size(566, 362)
        Me.ResultsOfFAUserControl.TabIndex = 0
        '
        'FormFinanalizProps
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(628, 484)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Panel1)
        Me.DockPadding.All = 4
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormFinanalizProps"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Свойства финанализа"
        Me.grpGenerate.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.tabPropsGeneral.ResumeLayout(False)
        CType(Me.pbQuest, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabResults.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents mtbDateCreated As System.Windows.Forms.MaskedTextBox
    Friend WithEvents DatePicker1 As OBVEVO.Common.DatePicker
    Friend WithEvents mtbDateStart As System.Windows.Forms.MaskedTextBox
    Friend WithEvents mtbDateFinish As System.Windows.Forms.MaskedTextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents DatePicker2 As OBVEVO.Common.DatePicker
    Friend WithEvents DatePicker3 As OBVEVO.Common.DatePicker
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents comboStep As System.Windows.Forms.ComboBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents tipValidation As System.Windows.Forms.ToolTip
    Friend WithEvents cbUnit As System.Windows.Forms.ComboBox
    Friend WithEvents lblPeriodTitle As System.Windows.Forms.Label
    Friend WithEvents cbActive As System.Windows.Forms.CheckBox
    Friend WithEvents cbSave As System.Windows.Forms.CheckBox
    Friend WithEvents btnGenerate As System.Windows.Forms.Button
    Friend WithEvents grpGenerate As System.Windows.Forms.GroupBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cbWithPictures As System.Windows.Forms.CheckBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents tabPropsGeneral As System.Windows.Forms.TabPage
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents lstPeriods As System.Windows.Forms.ListBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtPeriodCount As System.Windows.Forms.TextBox
    Friend WithEvents btnDelPeriodBegin As System.Windows.Forms.Button
    Friend WithEvents btnAddPeriodBegin As System.Windows.Forms.Button
    Friend WithEvents btnDelPeriodEnd As System.Windows.Forms.Button
    Friend WithEvents btnAddPeriodEnd As System.Windows.Forms.Button
    Friend WithEvents btnGenerateFictBankrupt As System.Windows.Forms.Button
    Friend WithEvents btnGenerateVUPlan As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtRefinancingRate As System.Windows.Forms.TextBox
    Friend WithEvents pbQuest As System.Windows.Forms.PictureBox
    Friend WithEvents tipHelp As System.Windows.Forms.ToolTip
    Friend WithEvents tabResults As System.Windows.Forms.TabPage
    Public WithEvents ResultsOfFAUserControl As GARTARO.Data.CS.FA.Controls.UCResultsOfFA
    Friend WithEvents lblReportResult As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
End Class
End Namespace
