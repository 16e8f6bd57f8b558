Namespace ManagerProcedureForms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DbSettingsForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DbSettingsForm))
        Me.lblDbPath = New System.Windows.Forms.Label()
        Me.LinkChangeDataBasePath = New System.Windows.Forms.LinkLabel()
        Me.lblDbName = New System.Windows.Forms.Label()
        Me.lblDbServer = New System.Windows.Forms.Label()
        Me.txtDbPath = New System.Windows.Forms.TextBox()
        Me.cbSSL = New System.Windows.Forms.CheckBox()
        Me.txtDbPassword = New System.Windows.Forms.TextBox()
        Me.lblDbPassword = New System.Windows.Forms.Label()
        Me.txtDbUser = New System.Windows.Forms.TextBox()
        Me.lblDbUser = New System.Windows.Forms.Label()
        Me.txtDbPort = New System.Windows.Forms.TextBox()
        Me.lblDbPort = New System.Windows.Forms.Label()
        Me.txtDbServer = New System.Windows.Forms.TextBox()
        Me.txtDbName = New System.Windows.Forms.TextBox()
        Me.btnCancelDbSettings = New System.Windows.Forms.Button()
        Me.btnSaveDbSettings = New System.Windows.Forms.Button()
        Me.btnCheckDbConnection = New System.Windows.Forms.Button()
        Me.lblDbTypeList = New System.Windows.Forms.Label()
        Me.DbTypeList = New System.Windows.Forms.ComboBox()
        Me.lblDbStatusValue = New System.Windows.Forms.Label()
        Me.lblDbStatus = New System.Windows.Forms.Label()
        Me.tlpMain = New System.Windows.Forms.TableLayoutPanel()
        Me.tlpButtons = New System.Windows.Forms.TableLayoutPanel()
        Me.tlpHeader = New System.Windows.Forms.TableLayoutPanel()
        Me.tlpMASettings = New System.Windows.Forms.TableLayoutPanel()
        Me.tlpDbType = New System.Windows.Forms.TableLayoutPanel()
        Me.tlpDbStatus = New System.Windows.Forms.TableLayoutPanel()
        Me.tlpPGSettings = New System.Windows.Forms.TableLayoutPanel()
        Me.tlpMain.SuspendLayout()
        Me.tlpButtons.SuspendLayout()
        Me.tlpHeader.SuspendLayout()
        Me.tlpMASettings.SuspendLayout()
        Me.tlpDbType.SuspendLayout()
        Me.tlpDbStatus.SuspendLayout()
        Me.tlpPGSettings.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblDbPath
        '
        Me.lblDbPath.AutoSize = True
        Me.lblDbPath.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDbPath.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblDbPath.Location = New System.Drawing.Point(5, 5)
        Me.lblDbPath.Margin = New System.Windows.Forms.Padding(5)
        Me.lblDbPath.Name = "lblDbPath"
        Me.lblDbPath.Size = New System.Drawing.Size(389, 13)
        Me.lblDbPath.TabIndex = 0
        Me.lblDbPath.Text = "Путь до базы данных:"
        Me.lblDbPath.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LinkChangeDataBasePath
        '
        Me.LinkChangeDataBasePath.AutoSize = True
        Me.LinkChangeDataBasePath.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LinkChangeDataBasePath.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.LinkChangeDataBasePath.Location = New System.Drawing.Point(404, 28)
        Me.LinkChangeDataBasePath.Margin = New System.Windows.Forms.Padding(5)
        Me.LinkChangeDataBasePath.Name = "LinkChangeDataBasePath"
        Me.LinkChangeDataBasePath.Size = New System.Drawing.Size(80, 22)
        Me.LinkChangeDataBasePath.TabIndex = 2
        Me.LinkChangeDataBasePath.TabStop = True
        Me.LinkChangeDataBasePath.Text = "Изменить..."
        Me.LinkChangeDataBasePath.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDbName
        '
        Me.lblDbName.AutoSize = True
        Me.lblDbName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDbName.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblDbName.Location = New System.Drawing.Point(5, 69)
        Me.lblDbName.Margin = New System.Windows.Forms.Padding(5)
        Me.lblDbName.Name = "lblDbName"
        Me.lblDbName.Size = New System.Drawing.Size(208, 22)
        Me.lblDbName.TabIndex = 2
        Me.lblDbName.Text = "Наименование базы данных:"
        Me.lblDbName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDbServer
        '
        Me.lblDbServer.AutoSize = True
        Me.lblDbServer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDbServer.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblDbServer.Location = New System.Drawing.Point(5, 5)
        Me.lblDbServer.Margin = New System.Windows.Forms.Padding(5)
        Me.lblDbServer.Name = "lblDbServer"
        Me.lblDbServer.Size = New System.Drawing.Size(208, 22)
        Me.lblDbServer.TabIndex = 3
        Me.lblDbServer.Text = "Сервер:"
        Me.lblDbServer.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtDbPath
        '
        Me.txtDbPath.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtDbPath.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.txtDbPath.Location = New System.Drawing.Point(7, 28)
        Me.txtDbPath.Margin = New System.Windows.Forms.Padding(7, 5, 5, 5)
        Me.txtDbPath.Name = "txtDbPath"
        Me.txtDbPath.Size = New System.Drawing.Size(387, 22)
        Me.txtDbPath.TabIndex = 1
        '
        'cbSSL
        '
        Me.cbSSL.AutoSize = True
        Me.cbSSL.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.cbSSL.Location = New System.Drawing.Point(8, 165)
        Me.cbSSL.Margin = New System.Windows.Forms.Padding(8, 5, 5, 5)
        Me.cbSSL.Name = "cbSSL"
        Me.cbSSL.Size = New System.Drawing.Size(43, 17)
        Me.cbSSL.TabIndex = 8
        Me.cbSSL.Text = "SSL"
        Me.cbSSL.UseVisualStyleBackColor = True
        '
        'txtDbPassword
        '
        Me.txtDbPassword.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtDbPassword.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.txtDbPassword.Location = New System.Drawing.Point(223, 133)
        Me.txtDbPassword.Margin = New System.Windows.Forms.Padding(5)
        Me.txtDbPassword.Name = "txtDbPassword"
        Me.txtDbPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtDbPassword.Size = New System.Drawing.Size(261, 22)
        Me.txtDbPassword.TabIndex = 7
        '
        'lblDbPassword
        '
        Me.lblDbPassword.AutoSize = True
        Me.lblDbPassword.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDbPassword.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblDbPassword.Location = New System.Drawing.Point(5, 133)
        Me.lblDbPassword.Margin = New System.Windows.Forms.Padding(5)
        Me.lblDbPassword.Name = "lblDbPassword"
        Me.lblDbPassword.Size = New System.Drawing.Size(208, 22)
        Me.lblDbPassword.TabIndex = 6
        Me.lblDbPassword.Text = "Пароль:"
        Me.lblDbPassword.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtDbUser
        '
        Me.txtDbUser.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtDbUser.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.txtDbUser.Location = New System.Drawing.Point(223, 101)
        Me.txtDbUser.Margin = New System.Windows.Forms.Padding(5)
        Me.txtDbUser.Name = "txtDbUser"
        Me.txtDbUser.Size = New System.Drawing.Size(261, 22)
        Me.txtDbUser.TabIndex = 6
        '
        'lblDbUser
        '
        Me.lblDbUser.AutoSize = True
        Me.lblDbUser.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDbUser.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblDbUser.Location = New System.Drawing.Point(5, 101)
        Me.lblDbUser.Margin = New System.Windows.Forms.Padding(5)
        Me.lblDbUser.Name = "lblDbUser"
        Me.lblDbUser.Size = New System.Drawing.Size(208, 22)
        Me.lblDbUser.TabIndex = 5
        Me.lblDbUser.Text = "Пользователь:"
        Me.lblDbUser.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtDbPort
        '
        Me.txtDbPort.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtDbPort.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.txtDbPort.Location = New System.Drawing.Point(223, 37)
        Me.txtDbPort.Margin = New System.Windows.Forms.Padding(5)
        Me.txtDbPort.Name = "txtDbPort"
        Me.txtDbPort.Size = New System.Drawing.Size(261, 22)
        Me.txtDbPort.TabIndex = 4
        '
        'lblDbPort
        '
        Me.lblDbPort.AutoSize = True
        Me.lblDbPort.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDbPort.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblDbPort.Location = New System.Drawing.Point(5, 37)
        Me.lblDbPort.Margin = New System.Windows.Forms.Padding(5)
        Me.lblDbPort.Name = "lblDbPort"
        Me.lblDbPort.Size = New System.Drawing.Size(208, 22)
        Me.lblDbPort.TabIndex = 4
        Me.lblDbPort.Text = "Порт:"
        Me.lblDbPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtDbServer
        '
        Me.txtDbServer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtDbServer.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.txtDbServer.Location = New System.Drawing.Point(223, 5)
        Me.txtDbServer.Margin = New System.Windows.Forms.Padding(5)
        Me.txtDbServer.Name = "txtDbServer"
        Me.txtDbServer.Size = New System.Drawing.Size(261, 22)
        Me.txtDbServer.TabIndex = 3
        '
        'txtDbName
        '
        Me.txtDbName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtDbName.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.txtDbName.Location = New System.Drawing.Point(223, 69)
        Me.txtDbName.Margin = New System.Windows.Forms.Padding(5)
        Me.txtDbName.Name = "txtDbName"
        Me.txtDbName.Size = New System.Drawing.Size(261, 22)
        Me.txtDbName.TabIndex = 5
        '
        'btnCancelDbSettings
        '
        Me.btnCancelDbSettings.Location = New System.Drawing.Point(414, 10)
        Me.btnCancelDbSettings.Margin = New System.Windows.Forms.Padding(10, 10, 20, 10)
        Me.btnCancelDbSettings.Name = "btnCancelDbSettings"
        Me.btnCancelDbSettings.Size = New System.Drawing.Size(75, 23)
        Me.btnCancelDbSettings.TabIndex = 11
        Me.btnCancelDbSettings.Text = "Отмена"
        Me.btnCancelDbSettings.UseVisualStyleBackColor = True
        '
        'btnSaveDbSettings
        '
        Me.btnSaveDbSettings.Location = New System.Drawing.Point(319, 10)
        Me.btnSaveDbSettings.Margin = New System.Windows.Forms.Padding(5, 10, 5, 10)
        Me.btnSaveDbSettings.Name = "btnSaveDbSettings"
        Me.btnSaveDbSettings.Size = New System.Drawing.Size(80, 23)
        Me.btnSaveDbSettings.TabIndex = 10
        Me.btnSaveDbSettings.Text = "Сохранить"
        Me.btnSaveDbSettings.UseVisualStyleBackColor = True
        '
        'btnCheckDbConnection
        '
        Me.btnCheckDbConnection.Location = New System.Drawing.Point(10, 10)
        Me.btnCheckDbConnection.Margin = New System.Windows.Forms.Padding(10)
        Me.btnCheckDbConnection.Name = "btnCheckDbConnection"
        Me.btnCheckDbConnection.Size = New System.Drawing.Size(236, 23)
        Me.btnCheckDbConnection.TabIndex = 9
        Me.btnCheckDbConnection.Text = "Проверить подключение к базе данных"
        Me.btnCheckDbConnection.UseVisualStyleBackColor = True
        '
        'lblDbTypeList
        '
        Me.lblDbTypeList.AutoSize = True
        Me.lblDbTypeList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDbTypeList.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblDbTypeList.Location = New System.Drawing.Point(5, 5)
        Me.lblDbTypeList.Margin = New System.Windows.Forms.Padding(5)
        Me.lblDbTypeList.Name = "lblDbTypeList"
        Me.lblDbTypeList.Size = New System.Drawing.Size(208, 22)
        Me.lblDbTypeList.TabIndex = 1
        Me.lblDbTypeList.Text = "Тип базы данных:"
        Me.lblDbTypeList.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'DbTypeList
        '
        Me.DbTypeList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DbTypeList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DbTypeList.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.DbTypeList.FormattingEnabled = True
        Me.DbTypeList.Location = New System.Drawing.Point(223, 5)
        Me.DbTypeList.Margin = New System.Windows.Forms.Padding(5)
        Me.DbTypeList.Name = "DbTypeList"
        Me.DbTypeList.Size = New System.Drawing.Size(261, 22)
        Me.DbTypeList.TabIndex = 0
        '
        'lblDbStatusValue
        '
        Me.lblDbStatusValue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDbStatusValue.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblDbStatusValue.Location = New System.Drawing.Point(223, 5)
        Me.lblDbStatusValue.Margin = New System.Windows.Forms.Padding(5)
        Me.lblDbStatusValue.MaximumSize = New System.Drawing.Size(261, 0)
        Me.lblDbStatusValue.MinimumSize = New System.Drawing.Size(0, 30)
        Me.lblDbStatusValue.Name = "lblDbStatusValue"
        Me.lblDbStatusValue.Size = New System.Drawing.Size(261, 30)
        Me.lblDbStatusValue.TabIndex = 1
        Me.lblDbStatusValue.Text = "[Состояние базы данных]"
        Me.lblDbStatusValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDbStatus
        '
        Me.lblDbStatus.AutoSize = True
        Me.lblDbStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDbStatus.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblDbStatus.Location = New System.Drawing.Point(5, 5)
        Me.lblDbStatus.Margin = New System.Windows.Forms.Padding(5)
        Me.lblDbStatus.Name = "lblDbStatus"
        Me.lblDbStatus.Size = New System.Drawing.Size(208, 30)
        Me.lblDbStatus.TabIndex = 0
        Me.lblDbStatus.Text = "Состояние базы данных:"
        Me.lblDbStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tlpMain
        '
        Me.tlpMain.AutoSize = True
        Me.tlpMain.ColumnCount = 1
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.Controls.Add(Me.tlpButtons, 0, 1)
        Me.tlpMain.Controls.Add(Me.tlpHeader, 0, 0)
        Me.tlpMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMain.Location = New System.Drawing.Point(0, 0)
        Me.tlpMain.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpMain.Name = "tlpMain"
        Me.tlpMain.RowCount = 2
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.Size = New System.Drawing.Size(509, 326)
        Me.tlpMain.TabIndex = 15
        '
        'tlpButtons
        '
        Me.tlpButtons.AutoSize = True
        Me.tlpButtons.ColumnCount = 3
        Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpButtons.Controls.Add(Me.btnCheckDbConnection, 0, 0)
        Me.tlpButtons.Controls.Add(Me.btnSaveDbSettings, 1, 0)
        Me.tlpButtons.Controls.Add(Me.btnCancelDbSettings, 2, 0)
        Me.tlpButtons.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpButtons.Location = New System.Drawing.Point(0, 283)
        Me.tlpButtons.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpButtons.Name = "tlpButtons"
        Me.tlpButtons.RowCount = 1
        Me.tlpButtons.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tlpButtons.Size = New System.Drawing.Size(509, 43)
        Me.tlpButtons.TabIndex = 0
        '
        'tlpHeader
        '
        Me.tlpHeader.AutoSize = True
        Me.tlpHeader.ColumnCount = 1
        Me.tlpHeader.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpHeader.Controls.Add(Me.tlpMASettings, 0, 1)
        Me.tlpHeader.Controls.Add(Me.tlpDbType, 0, 0)
        Me.tlpHeader.Controls.Add(Me.tlpDbStatus, 0, 3)
        Me.tlpHeader.Controls.Add(Me.tlpPGSettings, 0, 2)
        Me.tlpHeader.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpHeader.Location = New System.Drawing.Point(10, 10)
        Me.tlpHeader.Margin = New System.Windows.Forms.Padding(10)
        Me.tlpHeader.Name = "tlpHeader"
        Me.tlpHeader.RowCount = 4
        Me.tlpHeader.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpHeader.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpHeader.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpHeader.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpHeader.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpHeader.Size = New System.Drawing.Size(489, 263)
        Me.tlpHeader.TabIndex = 1
        '
        'tlpMASettings
        '
        Me.tlpMASettings.AutoSize = True
        Me.tlpMASettings.ColumnCount = 2
        Me.tlpMASettings.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMASettings.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpMASettings.Controls.Add(Me.LinkChangeDataBasePath, 1, 1)
        Me.tlpMASettings.Controls.Add(Me.txtDbPath, 0, 1)
        Me.tlpMASettings.Controls.Add(Me.lblDbPath, 0, 0)
        Me.tlpMASettings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMASettings.Location = New System.Drawing.Point(0, 37)
        Me.tlpMASettings.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpMASettings.Name = "tlpMASettings"
        Me.tlpMASettings.RowCount = 2
        Me.tlpMASettings.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMASettings.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMASettings.Size = New System.Drawing.Size(489, 55)
        Me.tlpMASettings.TabIndex = 1
        Me.tlpMASettings.Visible = False
        '
        'tlpDbType
        '
        Me.tlpDbType.AutoSize = True
        Me.tlpDbType.ColumnCount = 2
        Me.tlpDbType.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpDbType.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpDbType.Controls.Add(Me.lblDbTypeList, 0, 0)
        Me.tlpDbType.Controls.Add(Me.DbTypeList, 1, 0)
        Me.tlpDbType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpDbType.Location = New System.Drawing.Point(0, 0)
        Me.tlpDbType.Margin = New System.Windows.Forms.Padding(0, 0, 0, 5)
        Me.tlpDbType.Name = "tlpDbType"
        Me.tlpDbType.RowCount = 1
        Me.tlpDbType.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpDbType.Size = New System.Drawing.Size(489, 32)
        Me.tlpDbType.TabIndex = 0
        '
        'tlpDbStatus
        '
        Me.tlpDbStatus.AutoSize = True
        Me.tlpDbStatus.ColumnCount = 2
        Me.tlpDbStatus.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpDbStatus.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpDbStatus.Controls.Add(Me.lblDbStatus, 0, 0)
        Me.tlpDbStatus.Controls.Add(Me.lblDbStatusValue, 1, 0)
        Me.tlpDbStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpDbStatus.Location = New System.Drawing.Point(0, 223)
        Me.tlpDbStatus.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpDbStatus.Name = "tlpDbStatus"
        Me.tlpDbStatus.RowCount = 1
        Me.tlpDbStatus.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpDbStatus.Size = New System.Drawing.Size(489, 40)
        Me.tlpDbStatus.TabIndex = 1
        '
        'tlpPGSettings
        '
        Me.tlpPGSettings.AutoSize = True
        Me.tlpPGSettings.ColumnCount = 2
        Me.tlpPGSettings.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpPGSettings.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpPGSettings.Controls.Add(Me.cbSSL, 0, 5)
        Me.tlpPGSettings.Controls.Add(Me.lblDbPassword, 0, 4)
        Me.tlpPGSettings.Controls.Add(Me.txtDbPassword, 1, 4)
        Me.tlpPGSettings.Controls.Add(Me.lblDbUser, 0, 3)
        Me.tlpPGSettings.Controls.Add(Me.txtDbUser, 1, 3)
        Me.tlpPGSettings.Controls.Add(Me.lblDbName, 0, 2)
        Me.tlpPGSettings.Controls.Add(Me.txtDbName, 1, 2)
        Me.tlpPGSettings.Controls.Add(Me.lblDbPort, 0, 1)
        Me.tlpPGSettings.Controls.Add(Me.txtDbPort, 1, 1)
        Me.tlpPGSettings.Controls.Add(Me.txtDbServer, 1, 0)
        Me.tlpPGSettings.Controls.Add(Me.lblDbServer, 0, 0)
        Me.tlpPGSettings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpPGSettings.Location = New System.Drawing.Point(0, 92)
        Me.tlpPGSettings.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpPGSettings.Name = "tlpPGSettings"
        Me.tlpPGSettings.RowCount = 6
        Me.tlpPGSettings.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpPGSettings.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpPGSettings.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpPGSettings.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpPGSettings.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpPGSettings.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpPGSettings.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpPGSettings.Size = New System.Drawing.Size(489, 131)
        Me.tlpPGSettings.TabIndex = 2
        '
        'DbSettingsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(509, 326)
        Me.Controls.Add(Me.tlpMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormDBSettings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Настройка подключения к базе данных"
        Me.tlpMain.ResumeLayout(False)
        Me.tlpMain.PerformLayout()
        Me.tlpButtons.ResumeLayout(False)
        Me.tlpHeader.ResumeLayout(False)
        Me.tlpHeader.PerformLayout()
        Me.tlpMASettings.ResumeLayout(False)
        Me.tlpMASettings.PerformLayout()
        Me.tlpDbType.ResumeLayout(False)
        Me.tlpDbType.PerformLayout()
        Me.tlpDbStatus.ResumeLayout(False)
        Me.tlpDbStatus.PerformLayout()
        Me.tlpPGSettings.ResumeLayout(False)
        Me.tlpPGSettings.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblDbPath As Label
    Friend WithEvents LinkChangeDataBasePath As LinkLabel
    Friend WithEvents lblDbName As Label
    Friend WithEvents lblDbServer As Label
    Friend WithEvents lblDbPassword As Label
    Friend WithEvents lblDbUser As Label
    Friend WithEvents lblDbPort As Label
    Friend WithEvents txtDbPassword As TextBox
    Friend WithEvents txtDbUser As TextBox
    Friend WithEvents txtDbPort As TextBox
    Friend WithEvents txtDbServer As TextBox
    Friend WithEvents txtDbName As TextBox
    Friend WithEvents btnSaveDbSettings As Button
    Friend WithEvents btnCheckDbConnection As Button
    Friend WithEvents lblDbTypeList As Label
    Friend WithEvents DbTypeList As ComboBox
    Friend WithEvents lblDbStatus As Label
    Friend WithEvents lblDbStatusValue As Label
    Friend WithEvents txtDbPath As TextBox
    Friend WithEvents btnCancelDbSettings As Button
    Friend WithEvents cbSSL As CheckBox
    Friend WithEvents tlpMain As TableLayoutPanel
    Friend WithEvents tlpButtons As TableLayoutPanel
    Friend WithEvents tlpHeader As TableLayoutPanel
    Friend WithEvents tlpDbType As TableLayoutPanel
    Friend WithEvents tlpMASettings As TableLayoutPanel
    Friend WithEvents tlpPGSettings As TableLayoutPanel
    Friend WithEvents tlpDbStatus As TableLayoutPanel
End Class
End Namespace
