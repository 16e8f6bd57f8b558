Namespace CreditorClaims
Partial Class DocumentTemplateForm
    Inherits System.Windows.Forms.Form

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Требуется для поддержки внешнего интерфейса.
    Private components As System.ComponentModel.IContainer

    'ПРИМЕЧАНИЕ. Следующая процедура является обязательной для Конструктора веб-форм Windows Forms
    'Можно изменять ее с помощью Конструктора веб-форм.  
    'Не следует изменять ее с помощью редактора исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(DocumentTemplateForm))
        Me.pnlMain = New System.Windows.Forms.Panel
        Me.pnlBottom = New System.Windows.Forms.Panel
        Me.cbBlanks = New System.Windows.Forms.ComboBox
        Me.tbComments = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.pnlTop = New System.Windows.Forms.Panel
        Me.cbMailType = New System.Windows.Forms.ComboBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.pbDocument = New System.Windows.Forms.PictureBox
        Me.cbCategory = New System.Windows.Forms.ComboBox
        Me.tbFileName = New System.Windows.Forms.TextBox
        Me.tbName = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.pnlCreateFile = New System.Windows.Forms.Panel
        Me.lnkLoad = New System.Windows.Forms.LinkLabel
        Me.tbBaseFileName = New System.Windows.Forms.TextBox
        Me.rbCreateFromFile = New System.Windows.Forms.RadioButton
        Me.rbCreateNew = New System.Windows.Forms.RadioButton
        Me.pnlCommon = New System.Windows.Forms.Panel
        Me.btnSaveAdnEdit = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.ttValidation = New System.Windows.Forms.ToolTip(Me.components)
        Me.pnlMain.SuspendLayout()
        Me.pnlBottom.SuspendLayout()
        Me.pnlTop.SuspendLayout()
        Me.pnlCreateFile.SuspendLayout()
        Me.pnlCommon.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlMain
        '
        Me.pnlMain.Controls.Add(Me.pnlBottom)
        Me.pnlMain.Controls.Add(Me.pnlTop)
        Me.pnlMain.Controls.Add(Me.pnlCreateFile)
        Me.pnlMain.Controls.Add(Me.pnlCommon)
        Me.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMain.Location = New System.Drawing.Point(0, 0)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(538, 447)
        Me.pnlMain.TabIndex = 0
        '
        'pnlBottom
        '
        Me.pnlBottom.Controls.Add(Me.cbBlanks)
        Me.pnlBottom.Controls.Add(Me.tbComments)
        Me.pnlBottom.Controls.Add(Me.Label4)
        Me.pnlBottom.Controls.Add(Me.Label5)
        Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBottom.Location = New System.Drawing.Point(0, 263)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(538, 152)
        Me.pnlBottom.TabIndex = 38
        '
        'cbBlanks
        '
        Me.cbBlanks.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbBlanks.Location = New System.Drawing.Point(10, 24)
        Me.cbBlanks.MaxDropDownItems = 20
        Me.cbBlanks.Name = "cbBlanks"
        Me.cbBlanks.Size = New System.Drawing.Size(400, 21)
        Me.cbBlanks.Sorted = True
        Me.cbBlanks.TabIndex = 40
        '
        'tbComments
        '
        Me.tbComments.AcceptsReturn = True
        Me.tbComments.AcceptsTab = True
        Me.tbComments.Location = New System.Drawing.Point(10, 74)
        Me.tbComments.MaxLength = 1024
        Me.tbComments.Multiline = True
        Me.tbComments.Name = "tbComments"
        Me.tbComments.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.tbComments.Size = New System.Drawing.Size(518, 70)
        Me.tbComments.TabIndex = 38
        Me.tbComments.Text = ""
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label4.Location = New System.Drawing.Point(10, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(144, 23)
        Me.Label4.TabIndex = 37
        Me.Label4.Text = "Печатать на бланке:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label5.Location = New System.Drawing.Point(10, 50)
        Me.Label5.Name = "Label5"
        Me.Label5.TabIndex = 39
        Me.Label5.Text = "Описание:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlTop
        '
        Me.pnlTop.Controls.Add(Me.cbMailType)
        Me.pnlTop.Controls.Add(Me.Label6)
        Me.pnlTop.Controls.Add(Me.pbDocument)
        Me.pnlTop.Controls.Add(Me.cbCategory)
        Me.pnlTop.Controls.Add(Me.tbFileName)
        Me.pnlTop.Controls.Add(Me.tbName)
        Me.pnlTop.Controls.Add(Me.Label1)
        Me.pnlTop.Controls.Add(Me.Label2)
        Me.pnlTop.Controls.Add(Me.Label3)
        Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTop.Location = New System.Drawing.Point(0, 0)
        Me.pnlTop.Name = "pnlTop"
        Me.pnlTop.Size = New System.Drawing.Size(538, 184)
        Me.pnlTop.TabIndex = 37
        '
        'cbMailType
        '
        Me.cbMailType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbMailType.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.cbMailType.ItemHeight = 13
        Me.cbMailType.Location = New System.Drawing.Point(112, 118)
        Me.cbMailType.Name = "cbMailType"
        Me.cbMailType.Size = New System.Drawing.Size(416, 21)
        Me.cbMailType.TabIndex = 43
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label6.Location = New System.Drawing.Point(112, 94)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(176, 23)
        Me.Label6.TabIndex = 44
        Me.Label6.Text = "Раздел делопроизводства:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pbDocument
        '
        Me.pbDocument.Image = CType(resources.GetObject("pbDocument.Image"), System.Drawing.Image)
        Me.pbDocument.Location = New System.Drawing.Point(10, 10)
        Me.pbDocument.Name = "pbDocument"
        Me.pbDocument.Size = New System.Drawing.Size(96, 96)
        Me.pbDocument.TabIndex = 42
        Me.pbDocument.TabStop = False
        '
        'cbCategory
        '
        Me.cbCategory.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbCategory.Location = New System.Drawing.Point(112, 69)
        Me.cbCategory.Name = "cbCategory"
        Me.cbCategory.Size = New System.Drawing.Size(416, 21)
        Me.cbCategory.TabIndex = 40
        '
        'tbFileName
        '
        Me.tbFileName.Location = New System.Drawing.Point(10, 160)
        Me.tbFileName.MaxLength = 512
        Me.tbFileName.Name = "tbFileName"
        Me.tbFileName.ReadOnly = True
        Me.tbFileName.Size = New System.Drawing.Size(518, 21)
        Me.tbFileName.TabIndex = 38
        Me.tbFileName.TabStop = False
        Me.tbFileName.Text = ""
        '
        'tbName
        '
        Me.tbName.Location = New System.Drawing.Point(112, 24)
        Me.tbName.MaxLength = 255
        Me.tbName.Name = "tbName"
        Me.tbName.Size = New System.Drawing.Size(416, 21)
        Me.tbName.TabIndex = 36
        Me.tbName.Text = ""
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label1.Location = New System.Drawing.Point(111, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(102, 23)
        Me.Label1.TabIndex = 37
        Me.Label1.Text = "Наименование:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label2.Location = New System.Drawing.Point(10, 136)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(126, 23)
        Me.Label2.TabIndex = 39
        Me.Label2.Text = "Название файла:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label3.Location = New System.Drawing.Point(112, 45)
        Me.Label3.Name = "Label3"
        Me.Label3.TabIndex = 41
        Me.Label3.Text = "Категория:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlCreateFile
        '
        Me.pnlCreateFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.pnlCreateFile.Controls.Add(Me.lnkLoad)
        Me.pnlCreateFile.Controls.Add(Me.tbBaseFileName)
        Me.pnlCreateFile.Controls.Add(Me.rbCreateFromFile)
        Me.pnlCreateFile.Controls.Add(Me.rbCreateNew)
        Me.pnlCreateFile.Location = New System.Drawing.Point(0, 190)
        Me.pnlCreateFile.Name = "pnlCreateFile"
        Me.pnlCreateFile.Size = New System.Drawing.Size(538, 74)
        Me.pnlCreateFile.TabIndex = 34
        '
        'lnkLoad
        '
        Me.lnkLoad.Location = New System.Drawing.Point(420, 48)
        Me.lnkLoad.Name = "lnkLoad"
        Me.lnkLoad.TabIndex = 3
        Me.lnkLoad.TabStop = True
        Me.lnkLoad.Text = "Загрузить..."
        Me.lnkLoad.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tbBaseFileName
        '
        Me.tbBaseFileName.Location = New System.Drawing.Point(10, 49)
        Me.tbBaseFileName.Name = "tbBaseFileName"
        Me.tbBaseFileName.ReadOnly = True
        Me.tbBaseFileName.Size = New System.Drawing.Size(400, 21)
        Me.tbBaseFileName.TabIndex = 2
        Me.tbBaseFileName.Text = ""
        '
        'rbCreateFromFile
        '
        Me.rbCreateFromFile.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbCreateFromFile.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.rbCreateFromFile.Location = New System.Drawing.Point(10, 24)
        Me.rbCreateFromFile.Name = "rbCreateFromFile"
        Me.rbCreateFromFile.Size = New System.Drawing.Size(150, 24)
        Me.rbCreateFromFile.TabIndex = 1
        Me.rbCreateFromFile.Text = "Создать из файла:"
        '
        'rbCreateNew
        '
        Me.rbCreateNew.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbCreateNew.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.rbCreateNew.Location = New System.Drawing.Point(10, 0)
        Me.rbCreateNew.Name = "rbCreateNew"
        Me.rbCreateNew.Size = New System.Drawing.Size(160, 24)
        Me.rbCreateNew.TabIndex = 0
        Me.rbCreateNew.Text = "Создать новый файл"
        '
        'pnlCommon
        '
        Me.pnlCommon.Controls.Add(Me.btnSaveAdnEdit)
        Me.pnlCommon.Controls.Add(Me.btnOK)
        Me.pnlCommon.Controls.Add(Me.btnCancel)
        Me.pnlCommon.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlCommon.Location = New System.Drawing.Point(0, 415)
        Me.pnlCommon.Name = "pnlCommon"
        Me.pnlCommon.Size = New System.Drawing.Size(538, 32)
        Me.pnlCommon.TabIndex = 1
        '
        'btnSaveAdnEdit
        '
        Me.btnSaveAdnEdit.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSaveAdnEdit.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnSaveAdnEdit.Location = New System.Drawing.Point(277, 4)
        Me.btnSaveAdnEdit.Name = "btnSaveAdnEdit"
        Me.btnSaveAdnEdit.Size = New System.Drawing.Size(124, 25)
        Me.btnSaveAdnEdit.TabIndex = 7
        Me.btnSaveAdnEdit.Text = "Сохранить и открыть"
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(149, 4)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(124, 25)
        Me.btnOK.TabIndex = 5
        Me.btnOK.Text = "Сохранить"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(408, 4)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(120, 25)
        Me.btnCancel.TabIndex = 6
        Me.btnCancel.Text = "Отмена"
        '
        'ttValidation
        '
        Me.ttValidation.ShowAlways = True
        '
        'FormDocumentTemplate
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(538, 447)
        Me.Controls.Add(Me.pnlMain)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(520, 330)
        Me.Name = "FormDocumentTemplate"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Шаблон документа"
        Me.pnlMain.ResumeLayout(False)
        Me.pnlBottom.ResumeLayout(False)
        Me.pnlTop.ResumeLayout(False)
        Me.pnlCreateFile.ResumeLayout(False)
        Me.pnlCommon.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlMain As System.Windows.Forms.Panel
    Friend WithEvents pnlCommon As System.Windows.Forms.Panel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents ttValidation As System.Windows.Forms.ToolTip
    Friend WithEvents btnSaveAdnEdit As System.Windows.Forms.Button
    Friend WithEvents pnlCreateFile As System.Windows.Forms.Panel
    Friend WithEvents rbCreateNew As System.Windows.Forms.RadioButton
    Friend WithEvents tbBaseFileName As System.Windows.Forms.TextBox
    Friend WithEvents lnkLoad As System.Windows.Forms.LinkLabel
    Friend WithEvents rbCreateFromFile As System.Windows.Forms.RadioButton
    Friend WithEvents pnlTop As System.Windows.Forms.Panel
    Friend WithEvents pbDocument As System.Windows.Forms.PictureBox
    Friend WithEvents cbCategory As System.Windows.Forms.ComboBox
    Friend WithEvents tbFileName As System.Windows.Forms.TextBox
    Friend WithEvents tbName As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents pnlBottom As System.Windows.Forms.Panel
    Friend WithEvents cbBlanks As System.Windows.Forms.ComboBox
    Friend WithEvents tbComments As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents cbMailType As System.Windows.Forms.ComboBox
End Class
End Namespace
