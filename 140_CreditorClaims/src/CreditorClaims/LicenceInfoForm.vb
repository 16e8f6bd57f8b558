' Shows a summary of one licence: the holder's names, a serialized customer package built from
' them, the debtor limit, a registration status line and the login of the matching manager. The
' form must be built with a LicenseInfo, which Load reads to fill each field. The two buttons copy
' the package text to the clipboard or write it to a text file the user chooses. The manager login
' is looked up in the database by display name; failures there are logged and leave the login box
' empty.
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Common

Namespace CreditorClaims
Public Class LicenceInfoForm
    Private licenseInfo As LicenseInfo
    Private Shared log As log4net.ILog = log4net.LogManager.GetLogger(GetType(LicenceManagerForm))

    Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        OBVEVO.Analytics.GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

    ''' <summary>
    ''' Use this constructor; with the parameterless one licenseInfo stays Nothing and Load fails on
    ''' its first read.
    ''' </summary>
    Public Sub New(ByVal info As LicenseInfo)
        Me.New()

        licenseInfo = info

    End Sub

    ''' <summary>
    ''' Returns the login of the first user of the first manager whose built name equals
    ''' managerName, or an empty string when the database is not Ok, no name matches, the match has
    ''' no users, or any call throws.
    ''' </summary>
    Private Function GetManagerLogin(ByVal managerName As String) As String
        Try
            If DB.GetStatusDB() = DB.StatusDB.Ok Then
                Dim managers As ManagerDS = ManagerBO.GetAll(Nothing)
                For Each managerRow As ManagerDS.ManagerRow In managers.Manager
                    Dim name As String = ManagerBO.GetManagerName(managerRow, False)
                    If managerName = name Then
                        Dim users As UserDS = UserBO.GetByManagerId(managerRow.manager_id)
                        If users.User.Count > 0 Then
                            Return users.User(0).login
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            log.Error(ex)
        End Try

        Return String.Empty
    End Function

    Private Sub LicenceInfoForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtLastName.Text = Me.licenseInfo.LastName
        txtMiddleName.Text = Me.licenseInfo.MiddleName
        txtFirstName.Text = Me.licenseInfo.FirstName
        txtCustomerPackage.Text = LicenseKeys.SerializeLicenseHolder(LicenseManager2.AddManager(Me.licenseInfo.LastName, Me.licenseInfo.MiddleName, Me.licenseInfo.FirstName, Me.licenseInfo.ElrolorNumber, True))
        ' A limit of zero means unlimited, so the fixed text replaces the number.
        txtMaxDeptors.Text = IIf(Me.licenseInfo.MaxDebtors = 0, "НЕОГРАНИЧЕНО", Me.licenseInfo.MaxDebtors.ToString())

        If Me.licenseInfo.IsRegistered Then
            If Me.licenseInfo.IsTrial Then
                ' A trial key is shown as valid for 45 days after KeyDate, so a key dated day 0
                ' shows day 45.
                lblStatus.Text = String.Format("Статус: ключ регистрации годен до {0:d}", Me.licenseInfo.KeyDate.AddDays(45))
            Else
                Dim status As String = String.Empty
                ' A support year at or before the unset marker's year means support was never
                ' activated, so expiry is not checked.
                If Me.licenseInfo.SupportDate.Year <= LicenseInfo.UnsetDate.Year Then
                    status = String.Format("Статус: зарегистрирован, поддержка не активирована")
                Else
                    If Me.licenseInfo.IsSupportExpired Then
                        status = String.Format("Статус: зарегистрирован, поддержка ЗАКОНЧЕНА")
                    Else
                        status = String.Format("Статус: зарегистрирован, обновления до {0:d}", Me.licenseInfo.SupportDate)
                    End If
                End If
                lblStatus.Text = status
            End If
        Else
            lblStatus.Text = "Статус: ожидание ключа регистрации"
        End If

        txtLogin.Text = GetManagerLogin(Me.licenseInfo.DisplayName)
    End Sub

    Private Sub btnCPToClipboard_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCPToClipboard.Click
        ' Passing True keeps the text on the clipboard after the application exits.
        System.Windows.Forms.Clipboard.SetDataObject(Me.txtCustomerPackage.Text, True)
    End Sub

    Private Sub btnCPToFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCPToFile.Click
        Try

            Me.SaveFileDialog.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            Me.SaveFileDialog.FileName = "Запрос на регистрацию"
            If Me.SaveFileDialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                Dim writer As System.IO.StreamWriter = System.IO.File.CreateText(Me.SaveFileDialog.FileName)
                Try
                    writer.Write(Me.txtCustomerPackage.Text)
                Finally
                    writer.Close()
                End Try
            End If
        Catch ex As Exception
            log.Error("Ошибка сохранения данных в файл", ex)
            Alert.Warning(Me, "Ошибка сохранения данных в файл")
        End Try
    End Sub


End Class
End Namespace
