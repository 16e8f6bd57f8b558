' Opens the arbitration-service browser form and the court case website for a manager's procedure.
' StatementPhysicalBankruptcy loads the procedure, court contact and manager rows and fills the
' shared ParamsVault singleton in a fixed order: clear, login and password, the caller's
' IArbitrActions data, then court and signer names. It then hands control to showForm, which stops
' on an old embedded browser and otherwise either opens a new form through the module-wide
' controller or shows the existing one again. The two Open methods build a URL from Settings and
' launch it, falling back to Internet Explorer when the shell call throws.
Imports System.Reflection
Imports System.Text
Imports System.Web
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Common.CS.BLL
Imports System.Web.Script.Serialization

Imports OBVEVO.Data.BO
Imports Newtonsoft.Json
Imports log4net

Imports Interop.Arbitr

Namespace OBVEVO.Interop
Public Module Arbitr
    ''' <summary>
    ''' One controller serves the whole module, so the browser form it owns outlives each call and
    ''' showForm can reuse it.
    ''' </summary>
    Private ca As New ArbitrActionController("ActionConfigArbitr.xml")
    Private Log As log4net.ILog = LogManager.GetLogger(GetType(OBVEVO.Interop.Arbitr))

    ''' <summary>
    ''' Помещает в параметры данные для авторизации.
    ''' </summary>
    ''' <param name="Manager">Строка из таблицы ManagerDS.ManagerRow</param>
    ''' <remarks></remarks>
    Public Sub AddAuthData(ByVal Manager As ManagerDS.ManagerRow)
        ' Each key is added only when its column holds a value, so a null login or password leaves
        ' no entry. Callers clear the vault first so an earlier manager's data is not kept.
        If Not Manager.Isarbitr_loginNull Then ParamsVault.Instance.AddData("ArbitrLogin", Manager.arbitr_login)
        If Not Manager.Isarbitr_passNull Then
            Dim pass As String
            pass = Manager.arbitr_pass
            ' An empty password is stored as an empty string without passing through
            ' DecriptString.
            If Not String.IsNullOrEmpty(pass) Then pass = Common.Util.DecriptString(pass)
            ParamsVault.Instance.AddData("ArbitrPassword", pass)
        End If
    End Sub

    Private Sub showForm(ByVal actionName As String)
        Dim wb As New System.Windows.Forms.WebBrowser()
        Dim browserMajor As Integer
        Try
            ' The WebBrowser is created only to read the installed engine version and is disposed
            ' at once, even if reading the version throws.
            browserMajor = wb.Version.Major
        Finally
            wb.Dispose()
        End Try
        If browserMajor <= 9 Then
            System.Windows.Forms.MessageBox.Show("Вы используете устаревшую версию браузера. Для того, чтобы использовать сервис, необходима версия не ранее IE10", "Помощник арбитражного управляющего", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
            Exit Sub
        End If


        ' A missing or disposed form is replaced by a new one opened with actionName. A live form
        ' is only shown again, and actionName is not applied to it.
        If ca.brwsrForm Is Nothing Then ca.OpenFormWithAction(actionName) : Return
        If ca.brwsrForm.IsDisposed Then
            ca.OpenFormWithAction(actionName)
        Else
            ca.brwsrForm.Show()
        End If
    End Sub

    Public Sub StatementPhysicalBankruptcy(ByVal manProcId As Guid, ByVal actionsBankruptcy As IArbitrActions)
        ' Only the first row of each lookup is used, so each lookup has to return at least one
        ' row.
        Dim manProcRow As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure(0)
        Dim contactRow As ContactDS.ContactRow = ContactBO.GetById(manProcRow.contact_id, Nothing, Nothing).Contact(0)

        ' Clearing before any AddData keeps values from a previous statement out of this one.
        ParamsVault.Instance.Clear()

        Dim managerRow As ManagerDS.ManagerRow = ManagerBO.GetById(manProcRow.manager_id).Manager(0)
        AddAuthData(managerRow)

        actionsBankruptcy.AddData()
        ParamsVault.Instance.AddData("CourtName", contactRow.lastname)
        ParamsVault.Instance.AddData("SignerName", StringUtils.FullName(managerRow.firstname, managerRow.middlename, managerRow.lastname))

        showForm("Заявление физического лица о его банкротстве.")

    End Sub

    Public Sub OpenPageOfActOnArbitr(ByVal verict_def_id As String)
        Dim linkApfau = New Text.StringBuilder
        linkApfau.Append(Common.Settings.Instance.ALinkArbitr)
        ' The id is appended without URL encoding or an added separator, so for id 123 the URL is
        ' the configured base followed directly by Card?number=123.
        linkApfau.Append("Card?number=")
        linkApfau.Append(verict_def_id)

        Dim link = linkApfau.ToString()
        Try
            Common.WinAPIWrapper.ShellExecute(link)
        Catch ex As Exception
            Log.Error(System.Convert.ToString("Ошибка при открытии дела на kad.arbitr.ru ") + link, ex)
            Process.Start("iexplore.exe", link)
            Exit Sub
        End Try

    End Sub

    Public Sub OpenArbitr()
        Dim link = New Text.StringBuilder
        link.Append(Common.Settings.Instance.ALinkArbitr)

        Try
            Common.WinAPIWrapper.ShellExecute(link.ToString())
        Catch ex As Exception
            Log.Error(System.Convert.ToString("Ошибка при открытии kad.arbitr.ru ") + link.ToString(), ex)
            Process.Start("iexplore.exe", link.ToString())
            Exit Sub
        End Try

    End Sub


End Module

End Namespace
