' A dialog that hosts a financial-analysis web page for one debtor in a WebBrowser, exposing
' itself to page script through ObjectForScripting, which needs the ComVisible class. The page
' pulls the debtor's parameters as JSON from GetFAPersonParamsExternal. That call also caches the
' living-wage JSON, which GetLivingWageAfterChangeWorkerCategory later reuses, so it must run
' first. On OK the form reads the page's model back by script, writes any change of pensioner or
' employable status to the debtor record, sends a statistic and closes. A link label summarises
' the saved analysis conclusions and opens their editor.
Imports System.Text
Imports System.Web.Script.Serialization
Imports GARTARO.Data.CS.FA.Controllers
Imports Interop
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Domain.DebtorFamily
Imports OBVEVO.Domain.FA
Imports OBVEVO.Domain.ManagerProcedure
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.FA

Namespace ManagerProcedureForms
<System.Runtime.InteropServices.ComVisibleAttribute(True)> _
Public Class PersonFinancialAnalysisForm
    Inherits System.Windows.Forms.Form
    Implements IExternalPersonParamsFinanaliz

    Public Sub New(deptorId As Guid, _manProcId As Guid, manProcParentId As Guid)
        'This call is required by the designer.
        InitializeComponent()
        ' Set before navigating, so script on the loaded page can already call back into this
        ' form.
        WebBrowserFinanalizPerson.ObjectForScripting = Me
        'Add any initialization after the InitializeComponent() call.

        m_DeptorId = deptorId

        m_ManProcId = _manProcId

        ' Stores the parent procedure id as returned by DefineParentId; it later selects the
        ' editor settings in linkResultFA_LinkClicked.
        m_ManProcParentId = BO.ManagerProcedureBO.DefineParentId(manProcParentId)
        _InfoAboutFADebtorPhysicalModel = InfoAboutFADebtorPhysicalController.GetInfoByManProcOrDefault(_manProcId)


        ' Navigation comes last, after the ids and the conclusions model are in place for the
        ' page's callbacks.
        NavigateToParamsPage()
    End Sub

    Public Sub SaveAndSendResults(resultsFinanaliz As Результаты)
        ' Results are stored for this procedure before the save statistic is sent.
        Global.GARTARO.Data.CS.FA.BO.Storage.StoreForManProcId(DB.g_Connection, m_ManProcId, resultsFinanaliz)
        Interop.Datamart.DMStatisticSender.Instance.SendStatisticByManprocId(DB.g_Connection, m_ManProcId, Interop.Datamart.DMStatisticSections.FormResultsOfFASave, Nothing)
    End Sub

    Public Sub NavigateToParamsPage()
        Me.WebBrowserFinanalizPerson.Navigate(PathHelper.FaPersonParamsIndexPath)
    End Sub

    Public Function GetFAPersonParamsExternal() As String Implements IExternalPersonParamsFinanaliz.GetFAPersonParamsExternal
        Dim dsDeptor As DeptorDS = BO.DeptorBO.GetById(m_DeptorId)
        Dim dtrDeptor As DeptorDS.DeptorRow = dsDeptor.Deptor(0)
        ' Missing name parts read as empty strings before the full name is built.
        Dim debtor As String = StringUtils.FullName(BO.ManagerProcedureBO.CheckDBNull(dtrDeptor, "first_name", String.Empty), BO.ManagerProcedureBO.CheckDBNull(dtrDeptor, "middle_name", String.Empty), BO.ManagerProcedureBO.CheckDBNull(dtrDeptor, "last_name", String.Empty))
        Dim result = String.Empty

        Dim json = dtrDeptor.json
        Dim criditorsList As New List(Of Object)

        Dim serializer = New JavaScriptSerializer()

        Dim childsWithOutBenefit As Integer = 0
        Dim childsWithBenefit As Integer = 0

        Dim DebtorFamilyMembers As IList(Of DebtorFamilyModel) _
            = (New Global.GARTARO.Debtor.Main.DebtorFamily.Data.DebtorFamilyDAO(DB.g_Connection)).GetDependentsByDebtorId(dtrDeptor.deptor_id, Nothing)

        If DebtorFamilyMembers.Count > 0 Then
            ' criditorsList collects the debtor's dependents, each as a name plus birth date.
            For Each item In DebtorFamilyMembers
                Dim name As String = StringUtils.FullName(item.Firstname, item.Middlename, item.Lastname)
                ' The null-conditional gives Nothing when there is no passport, so the birth date
                ' becomes "" instead of throwing.
                Dim birthDate As Date? = item.Passport?.BirthDate
                Dim birthday As String = If(birthDate.HasValue, birthDate.Value.ToString("dd.MM.yyyy"), "")
                criditorsList.Add(New With {.fio = name, .birthDate = birthday})
                If item.LivingWageType = LivingWageTypes.Full Then
                    childsWithOutBenefit = childsWithOutBenefit + 1
                ElseIf (item.LivingWageType = LivingWageTypes.Half) Then
                    childsWithBenefit = childsWithBenefit + 1
                End If
            Next
        End If

        ' 2 means employable and 1 means pensioner; the same codes are used by the page and by
        ' ButtonOk_Click.
        Dim workerCategory As Integer = 2

        If dtrDeptor.is_pensioner Then
            workerCategory = 1
        End If

        Dim region As String = String.Empty

        'Проверяем, выставлен ли флаг "Использовать для определения размера прожиточного минимума фактический адрес регистрации"
        'Если нет, то используем регион из ПОСТОЯННОГО адреса регистрации (в поле дела)
        If Not dtrDeptor.use_fact_region_for_living_wage Then
            If Not dtrDeptor.Isregion1Null() Then
                region = dtrDeptor.region1
            End If
        Else
        'Если ДА, то используем регион из АКТУАЛЬНОГО адреса регистрации
            If Not dtrDeptor.Isregion2Null() Then
                region = dtrDeptor.region2
            End If
        End If

        ' An empty region, or one the helper does not recognise, is replaced by one looked up from
        ' the debtor's address. The flag picks the actual or the permanent address, as in the step
        ' above.
        If Not RegionAddressHelper.RegionInListRegion(region) Then
            If Not dtrDeptor.use_fact_region_for_living_wage Then
                region = BO.DeptorBO.GetDeptorAddress(dtrDeptor.deptor_id, Nothing, False)
            Else
                region = BO.DeptorBO.GetDeptorAddress(dtrDeptor.deptor_id, Nothing, True)
            End If
        End If

        Dim objIlwDeptor = New LivingWageBridge
        Dim livingWage As String = String.Empty
        Dim livingWageForChild As String = String.Empty
        ' Kept in the field so GetLivingWageAfterChangeWorkerCategory can reuse it without another
        ' lookup.
        m_livingWageDeptor = objIlwDeptor.GetLivingWageDeptor(region)
        If m_livingWageDeptor <> String.Empty Then
            Dim values As Dictionary(Of String, Object) = New JavaScriptSerializer().Deserialize(Of Dictionary(Of String, Object))(m_livingWageDeptor)
            If values IsNot Nothing Then
                ' Only the sum that matches workerCategory is taken. For a pensioner with two
                ' dependents and all three keys present, livingWage is pensioner_sum and
                ' livingWageForChild is infant_sum.
                If values.ContainsKey("employable_sum") AndAlso values("employable_sum") IsNot Nothing AndAlso workerCategory = 2 Then
                    livingWage = values("employable_sum").ToString()
                End If
                If values.ContainsKey("pensioner_sum") AndAlso values("pensioner_sum") IsNot Nothing AndAlso workerCategory = 1 Then
                    livingWage = values("pensioner_sum").ToString()
                End If
            
                ' The child rate is sent only when at least one dependent was found.
                If values.ContainsKey("infant_sum") AndAlso values("infant_sum") IsNot Nothing AndAlso criditorsList.Count > 0 Then
                    livingWageForChild = values("infant_sum").ToString()
                End If
            End If
        End If

        'Получение средств доверительного управляющего
        Dim manProc As ManagerProcedureDS.ManagerProcedureRow = BO.ManagerProcedureBO.GetByManProcId(m_ManProcId).ManagerProcedure(0)
        Dim Deposite As String = String.Empty
        If Not String.IsNullOrEmpty(manProc.info_about_deposit) Then
            Dim info As InfoAboutDeposit = Newtonsoft.Json.JsonConvert.DeserializeObject(Of InfoAboutDeposit)(manProc.info_about_deposit)
            ' A deposit of zero or less is sent as an empty string, as is a procedure with no
            ' deposit JSON.
            If info.TransferredToDeposit > 0 Then
                Deposite = info.TransferredToDeposit.ToString()
            End If
        End If

        ' The property names are the keys the page reads: name, category, wage, dependents,
        ' child wage, deposit.
        Dim objFinanalizPerson As Object = New With {.fio = debtor, .workerCategory = workerCategory.ToString(), .livingWageAngagedVal = livingWage, .fioAndBirthDateFromSC = criditorsList.ToArray(), .livingWageChildVal = livingWageForChild, .aboutDeposit = Deposite}

        result = serializer.Serialize(objFinanalizPerson)
        Return result
    End Function

    ''' <summary>
    ''' Called from the page when the category changes. "2" parses to 2 and gives employable_sum,
    ''' "1" gives pensioner_sum, and any other number gives "". A non-numeric string throws on
    ''' CType. Before GetFAPersonParamsExternal has cached the JSON, the field is empty and the
    ''' result is "".
    ''' </summary>
    Public Function GetLivingWageAfterChangeWorkerCategory(workerCategory As String) As String Implements IExternalPersonParamsFinanaliz.GetLivingWageAfterChangeWorkerCategory
        Dim livingWage As String = String.Empty
        If (m_livingWageDeptor <> String.Empty) Then
            Dim values As Dictionary(Of String, Object) = New JavaScriptSerializer().Deserialize(Of Dictionary(Of String, Object))(m_livingWageDeptor)
            If (values IsNot Nothing) Then
                If (values.ContainsKey("employable_sum") AndAlso values("employable_sum") IsNot Nothing AndAlso CType(workerCategory, Double) = 2) Then
                    livingWage = values("employable_sum").ToString()
                End If
                If (values.ContainsKey("pensioner_sum") AndAlso values("pensioner_sum") IsNot Nothing AndAlso CType(workerCategory, Double) = 1) Then
                    livingWage = values("pensioner_sum").ToString()
                End If
            End If
        End If

        Return livingWage
    End Function

    Public Sub OnCheckNotIncludedReport() Implements IExternalPersonParamsFinanaliz.OnCheckNotIncludedReport
        ' The statistic goes through the shared controller instance, which must be a
        ' MainController for the cast to succeed.
        CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.FACheckNotIncludedReport, Nothing)
    End Sub

    Private Sub ButtonOk_Click(sender As Object, e As EventArgs) Handles ButtonOk.Click
        ' If the script returns Nothing the handler does nothing, so the dialog stays open.
        Dim objFinanalizPerson As Object = Me.WebBrowserFinanalizPerson.Document.InvokeScript("GetFAPersonParamsModel")
        If objFinanalizPerson Is Nothing Then
        Else
            ' The raw JSON is kept in the public _modelJson field after the dialog closes.
            _modelJson = objFinanalizPerson.ToString()
            Dim jsonFinanalizPerson As Dictionary(Of String, Object) = New JavaScriptSerializer().Deserialize(Of Dictionary(Of String, Object))(_modelJson)
            Dim dsDeptor As DeptorDS = BO.DeptorBO.GetById(m_DeptorId)
            Dim DeptorRow As DeptorDS.DeptorRow = dsDeptor.Deptor(0)

            ' The record is written only when the chosen category differs from the stored flags,
            ' and each branch sets both flags so they stay opposite. A missing "workerCategory"
            ' key throws.
            If jsonFinanalizPerson("workerCategory") = 1 AndAlso DeptorRow.is_pensioner = False Then
                DeptorRow.is_employable = False
                DeptorRow.is_pensioner = True
                BO.DeptorBO.Update(dsDeptor, BO.DeptorBO.NeedUseNewMethod(Launcher.Host.ContractNumber))
            ElseIf jsonFinanalizPerson("workerCategory") = 2 AndAlso DeptorRow.is_employable = False Then
                DeptorRow.is_employable = True
                DeptorRow.is_pensioner = False
                BO.DeptorBO.Update(dsDeptor, BO.DeptorBO.NeedUseNewMethod(Launcher.Host.ContractNumber))
            End If

            CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.Финансовый_анализ, Nothing)
            ' Setting DialogResult before Close lets the caller see OK.
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub ShowFaDebtorPhysicalInfoResults()
        ' Blue means both conclusions are filled in, and Firebrick means at least one is missing.
        linkResultFA.LinkColor = If(FaDebtorPhysicalInfoResultsIsSet(), Drawing.Color.Blue, Drawing.Color.Firebrick)
        linkResultFA.Text = FaDebtorPhysicalInfoResultsText()
    End Sub

    Private Function FaDebtorPhysicalInfoResultsText() As String
        Dim sb As New StringBuilder()
        sb.AppendLine("1. Сведения о возможности или невозможности восстановления платежеспособности должника:")
        sb.Append("восстановить платежеспособность должника")
        ' An empty text shows the question. The negative word is checked first because "возможно"
        ' is part of "невозможно". "Невозможно восстановить" lowercases to contain "невозможно"
        ' and shows НЕВОЗМОЖНО, while any other non-empty text shows ВОЗМОЖНО.
        If String.IsNullOrEmpty(GetInfoAboutFA.InfoAboutRestoringDebtor.TypeText) Then
            sb.Append(" ВОЗМОЖНО или НЕВОЗМОЖНО?")
        ElseIf (GetInfoAboutFA.InfoAboutRestoringDebtor.TypeText).ToLower().Contains("невозможно") Then
            sb.Append(" НЕВОЗМОЖНО")
        Else
            sb.Append(" ВОЗМОЖНО")
        End If
        sb.AppendLine().AppendLine()

        sb.Append("2. Сведения о достаточности (недостаточности) имущества для покрытия судебных расходов и")
        sb.AppendLine(" расходов на выплату вознаграждения финансовому управляющему:")
        sb.Append("имущества должника для покрытия судебных расходов и расходов на выплату вознаграждения финансовому управляющему")
        If String.IsNullOrEmpty(GetInfoAboutFA.InfoSufficiencyCoverPayingRemunerationAU.TypeText) Then
            sb.Append(" ДОСТАТОЧНО или НЕДОСТАТОЧНО?")
        ElseIf GetInfoAboutFA.InfoSufficiencyCoverPayingRemunerationAU.TypeText.ToLower().Contains("недостаточно") Then
            sb.Append(" НЕДОСТАТОЧНО")
        Else
            sb.Append(" ДОСТАТОЧНО")
        End If
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' True only when both conclusion texts are non-empty.
    ''' </summary>
    Private Function FaDebtorPhysicalInfoResultsIsSet() As Boolean
        If (String.IsNullOrEmpty(GetInfoAboutFA.InfoAboutRestoringDebtor.TypeText)) Then
            Return False
        End If
        If (String.IsNullOrEmpty(GetInfoAboutFA.InfoSufficiencyCoverPayingRemunerationAU.TypeText)) Then
            Return False
        End If
        Return True
    End Function

    Private Sub FormFinanalizPersonParams_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ShowFaDebtorPhysicalInfoResults()
    End Sub

    Private Sub linkResultFA_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkResultFA.LinkClicked
        Dim settingsForm = InfoAboutFADebtorPhysicalController.GetSettingsForForm(m_ManProcParentId)
        ' The editor saves to the database itself. A Nothing result keeps the current model and
        ' label unchanged.
        Dim model = InfoAboutFADebtorPhysicalController.OpenFormWithSavingInDB(m_ManProcId, GetInfoAboutFA, settingsForm, Me)
        If model IsNot Nothing Then
            _InfoAboutFADebtorPhysicalModel = model
            ShowFaDebtorPhysicalInfoResults()
        End If
    End Sub

    Private m_DeptorId As Guid
    Private m_ManProcId As Guid
    Private m_ManProcParentId As Guid
    ''' <summary>
    ''' Starts empty so the living-wage lookup by category returns "" until
    ''' GetFAPersonParamsExternal fills it.
    ''' </summary>
    Private m_livingWageDeptor As String = String.Empty
    Private _InfoAboutFADebtorPhysicalModel As InfoAboutFADebtorPhysicalModel
    ''' <summary>
    ''' Returns the current conclusions model, which the link editor can replace.
    ''' </summary>
    Public ReadOnly Property GetInfoAboutFA As InfoAboutFADebtorPhysicalModel
        Get
            Return _InfoAboutFADebtorPhysicalModel
        End Get
    End Property
    Public _modelJson As String

End Class
End Namespace
