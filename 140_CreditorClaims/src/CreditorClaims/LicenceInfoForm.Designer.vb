Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LicenceInfoForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.pnlPage2 = New System.Windows.Forms.Panel
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtCustomerPackage = New System.Windows.Forms.RichTextBox()
        Me.lblStatus = New System.Windows.Forms.Label
        Me.btnCPToClipboard = New System.Windows.Forms.Button
        Me.txtMiddleName = New System.Windows.Forms.TextBox
        Me.txtLogin = New System.Windows.Forms.TextBox
        Me.txtFirstName = New System.Windows.Forms.TextBox
        Me.txtLastName = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblLogin = New System.Windows.Forms.Label
        Me.lblImportTable = New System.Windows.Forms.Label
        Me.lblTables = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnCPToFile = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.pnlBottom = New System.Windows.Forms.Panel
        Me.SaveFileDialog = New System.Windows.Forms.SaveFileDialog()
        Me.txtMaxDeptors = New System.Windows.Forms.TextBox()
        Me.pnlPage2.SuspendLayout()
        Me.pnlBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlPage2
        '
        Me.pnlPage2.BackColor = System.Drawing.SystemColors.Control
        Me.pnlPage2.Controls.Add(Me.txtMaxDeptors)
        Me.pnlPage2.Controls.Add(Me.Label3)
        Me.pnlPage2.Controls.Add(Me.txtCustomerPackage)
        Me.pnlPage2.Controls.Add(Me.lblStatus)
        Me.pnlPage2.Controls.Add(Me.btnCPToClipboard)
        Me.pnlPage2.Controls.Add(Me.txtLogin)
        Me.pnlPage2.Controls.Add(Me.txtMiddleName)
        Me.pnlPage2.Controls.Add(Me.txtFirstName)
        Me.pnlPage2.Controls.Add(Me.txtLastName)
        Me.pnlPage2.Controls.Add(Me.Label1)
        Me.pnlPage2.Controls.Add(Me.lblLogin)
        Me.pnlPage2.Controls.Add(Me.lblImportTable)
        Me.pnlPage2.Controls.Add(Me.lblTables)
        Me.pnlPage2.Controls.Add(Me.Label2)
        Me.pnlPage2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlPage2.Location = New System.Drawing.Point(0, 0)
        Me.pnlPage2.Name = "pnlPage2"
        Me.pnlPage2.Size = New System.Drawing.Size(479, 336)
        Me.pnlPage2.TabIndex = 0
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label3.Location = New System.Drawing.Point(12, 132)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(111, 17)
        Me.Label3.TabIndex = 11
        Me.Label3.Text = "Число предприятий:"
        '
        'txtCustomerPackage
        '
        Me.txtCustomerPackage.BackColor = System.Drawing.SystemColors.Control
        Me.txtCustomerPackage.Location = New System.Drawing.Point(16, 180)
        Me.txtCustomerPackage.Name = "txtCustomerPackage"
        Me.txtCustomerPackage.ReadOnly = True
        Me.txtCustomerPackage.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.txtCustomerPackage.Size = New System.Drawing.Size(452, 148)
        Me.txtCustomerPackage.TabIndex = 3
        Me.txtCustomerPackage.Text = ""
        '
        'lblStatus
        '
        Me.lblStatus.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblStatus.Location = New System.Drawing.Point(12, 8)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(456, 20)
        Me.lblStatus.TabIndex = 0
        '
        'btnCPToClipboard
        '
        Me.btnCPToClipboard.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCPToClipboard.Location = New System.Drawing.Point(12, 4)
        Me.btnCPToClipboard.Name = "btnCPToClipboard"
        Me.btnCPToClipboard.Size = New System.Drawing.Size(224, 24)
        Me.btnCPToClipboard.TabIndex = 10
        Me.btnCPToClipboard.Text = "Скопировать в буфер"
        Me.btnCPToClipboard.Visible = False
        '
        'txtMiddleName
        '
        Me.txtMiddleName.Location = New System.Drawing.Point(124, 80)
        Me.txtMiddleName.MaxLength = 50
        Me.txtMiddleName.Name = "txtMiddleName"
        Me.txtMiddleName.ReadOnly = True
        Me.txtMiddleName.Size = New System.Drawing.Size(344, 21)
        Me.txtMiddleName.TabIndex = 2
        Me.txtMiddleName.Text = ""
        '
        'txtLogin
        '
        Me.txtLogin.Location = New System.Drawing.Point(124, 104)
        Me.txtLogin.MaxLength = 50
        Me.txtLogin.Name = "txtLogin"
        Me.txtLogin.ReadOnly = True
        Me.txtLogin.Size = New System.Drawing.Size(344, 21)
        Me.txtLogin.TabIndex = 2
        Me.txtLogin.Text = ""
        '
        'txtFirstName
        '
        Me.txtFirstName.Location = New System.Drawing.Point(124, 56)
        Me.txtFirstName.MaxLength = 50
        Me.txtFirstName.Name = "txtFirstName"
        Me.txtFirstName.ReadOnly = True
        Me.txtFirstName.Size = New System.Drawing.Size(344, 21)
        Me.txtFirstName.TabIndex = 1
        Me.txtFirstName.Text = ""
        '
        'txtLastName
        '
        Me.txtLastName.Location = New System.Drawing.Point(124, 32)
        Me.txtLastName.MaxLength = 50
        Me.txtLastName.Name = "txtLastName"
        Me.txtLastName.ReadOnly = True
        Me.txtLastName.Size = New System.Drawing.Size(344, 21)
        Me.txtLastName.TabIndex = 0
        Me.txtLastName.Text = ""
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label1.Location = New System.Drawing.Point(12, 84)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(56, 17)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Отчество:"
        '
        'lblLogin
        '
        Me.lblLogin.AutoSize = True
        Me.lblLogin.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblLogin.Location = New System.Drawing.Point(12, 108)
        Me.lblLogin.Name = "Label1"
        Me.lblLogin.Size = New System.Drawing.Size(56, 17)
        Me.lblLogin.TabIndex = 5
        Me.lblLogin.Text = "Логин:"
        '
        'lblImportTable
        '
        Me.lblImportTable.AutoSize = True
        Me.lblImportTable.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblImportTable.Location = New System.Drawing.Point(12, 36)
        Me.lblImportTable.Name = "lblImportTable"
        Me.lblImportTable.Size = New System.Drawing.Size(55, 17)
        Me.lblImportTable.TabIndex = 1
        Me.lblImportTable.Text = "Фамилия:"
        '
        'lblTables
        '
        Me.lblTables.AutoSize = True
        Me.lblTables.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblTables.Location = New System.Drawing.Point(12, 60)
        Me.lblTables.Name = "lblTables"
        Me.lblTables.Size = New System.Drawing.Size(29, 17)
        Me.lblTables.TabIndex = 3
        Me.lblTables.Text = "Имя:"
        '
        'Label2
        '
        Me.Label2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label2.Location = New System.Drawing.Point(12, 160)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(208, 20)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Текст запроса на регистрацию:"
        '
        'btnCPToFile
        '
        Me.btnCPToFile.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCPToFile.Location = New System.Drawing.Point(12, 8)
        Me.btnCPToFile.Name = "btnCPToFile"
        Me.btnCPToFile.Size = New System.Drawing.Size(216, 24)
        Me.btnCPToFile.TabIndex = 9
        Me.btnCPToFile.Text = "Сохранить в файл…"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(372, 8)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 24)
        Me.btnCancel.TabIndex = 0
        Me.btnCancel.Text = "Закрыть"
        '
        'pnlBottom
        '
        Me.pnlBottom.Controls.Add(Me.btnCancel)
        Me.pnlBottom.Controls.Add(Me.btnCPToFile)
        Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBottom.Location = New System.Drawing.Point(0, 336)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(479, 40)
        Me.pnlBottom.TabIndex = 1
        '
        'SaveFileDialog
        '
        Me.SaveFileDialog.DefaultExt = "txt"
        Me.SaveFileDialog.Filter = "Текстовые файлы (*.txt)|*.txt|Все файлы (*.*)|*.*"
        Me.SaveFileDialog.RestoreDirectory = True
        Me.SaveFileDialog.Title = "Сохранить в файле"
        '
        'txtMaxDeptors
        '
        Me.txtMaxDeptors.Location = New System.Drawing.Point(124, 128)
        Me.txtMaxDeptors.MaxLength = 50
        Me.txtMaxDeptors.Name = "txtMaxDeptors"
        Me.txtMaxDeptors.ReadOnly = True
        Me.txtMaxDeptors.Size = New System.Drawing.Size(344, 21)
        Me.txtMaxDeptors.TabIndex = 12
        Me.txtMaxDeptors.Text = ""
        '
        'FormLicenceInfo
        '
        Me.AcceptButton = Me.btnCancel
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(479, 376)
        Me.Controls.Add(Me.pnlPage2)
        Me.Controls.Add(Me.pnlBottom)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormLicenceInfo"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Информация о ключе"
        Me.pnlPage2.ResumeLayout(False)
        Me.pnlBottom.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnlPage2 As System.Windows.Forms.Panel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents pnlBottom As System.Windows.Forms.Panel
    Friend WithEvents lblImportTable As System.Windows.Forms.Label
    Friend WithEvents lblTables As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblLogin As System.Windows.Forms.Label
    Friend WithEvents txtLastName As System.Windows.Forms.TextBox
    Friend WithEvents txtFirstName As System.Windows.Forms.TextBox
    Friend WithEvents txtMiddleName As System.Windows.Forms.TextBox
    Friend WithEvents txtLogin As System.Windows.Forms.TextBox
    Friend WithEvents SaveFileDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents btnCPToClipboard As System.Windows.Forms.Button
    Friend WithEvents btnCPToFile As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents txtCustomerPackage As System.Windows.Forms.RichTextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtMaxDeptors As System.Windows.Forms.TextBox
End Class
End Namespace
