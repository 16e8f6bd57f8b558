' Runs a COM-visible WinForms dialog around an embedded web page and registers itself as the
' page's script object, so the page's JavaScript can call the public interface methods. The
' constructor stores the debtor and procedure ids, loads the saved financial-analysis conclusions
' and then opens the parameters page. The page calls GetFAPersonParamsExternal, which returns one
' JSON object with the debtor's name, dependents, worker category, regional living-wage sums and
' deposit amount. That call caches the regional living-wage JSON in _LivingWageDeptor, which
' GetLivingWageAfterChangeWorkerCategory reuses later. On OK the page model is read back, the
' debtor's pensioner and employable flags are brought in line with it, and the dialog closes; a
' link label summarises the two stored conclusions and opens their editor.
Imports System.Web.Script.Serialization
Imports OBVEVO.Data
Imports OBVEVO.Domain
Imports OBVEVO.Domain.FA
Imports OBVEVO.Domain.ManagerProcedure
Imports OBVEVO.WebForms
Imports OBVEVO.WebForms.Interfaces
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.FA
Imports OBVEVO.WebForms.Interfaces.BrowsersParams
Imports Newtonsoft.Json
Imports GARTARO.Data.CS.FA.BO
Imports GARTARO.Data.CS.FA.Controllers
Imports GARTARO.Data.CS.FA.Forms
Imports OBVEVO.Data.BO
Imports OBVEVO.UIBase
Imports OBVEVO.Common
Imports Interop.Datamart
Namespace CreditorClaims
''' <summary>
''' The WebBrowser control accepts only a COM-visible object as ObjectForScripting, so without this
''' attribute the page's calls to window.external would not reach these methods.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)>
Public Class PersonFinancialParamsForm
    Implements IExternalPersonParamsFinanaliz

    ''' <summary>
    ''' Идентификатор анализируемой компании
    ''' </summary>
    Private mLegalEntityId As Guid
    ''' <summary>
    ''' Идентификатор ПФУ
    ''' </summary>
    Private mManProcId As Guid
    '''<summary>
    ''' Идентификатор головной процедуры (Заявление о банкротстве)
    ''' </summary>
    Private parentId As Guid


    ''' <summary>
    ''' Holds the raw JSON of regional living-wage sums. It is filled only by
    ''' GetFAPersonParamsExternal and stays empty until that call, and
    ''' GetLivingWageAfterChangeWorkerCategory returns an empty string while it is empty.
    ''' </summary>
    Private _LivingWageDeptor As String = String.Empty

    ''' <summary>
    ''' Сведения о проведении анализа финансового состояния должника в отчете АУ
    ''' </summary>
    Private infoAboutFA As InfoAboutFADebtorPhysicalModel

    ''' <summary>
    ''' Holds the page model JSON captured by the OK handler; it stays Nothing if the dialog closes
    ''' any other way or the script returns nothing.
    ''' </summary>
    Public _paramsModelJson As String

    ''' <summary>
    ''' Returns the current conclusions. The link handler replaces the object after a successful
    ''' edit, so later reads see the edited version.
    ''' </summary>
    Public ReadOnly Property GetInfoAboutFA As InfoAboutFADebtorPhysicalModel
        Get
            Return infoAboutFA
        End Get
    End Property

    ''' <summary>
    ''' Инициализация формы для КУ
    ''' </summary>
    Public Sub New(debtorId As Guid, manProcId As Guid, parentId As Guid)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        WebBrowserFinanalizPerson.ObjectForScripting = Me

        Me.mLegalEntityId = debtorId
        Me.mManProcId = manProcId
        ' The stored parent id is the value DefineParentId derives from the argument, not the
        ' argument itself; it is used only to fetch settings for the conclusions editor.
        Me.parentId = BO.ManagerProcedureBO.DefineParentId(parentId)
        ' Loaded before navigation because the Load handler builds the link label from this
        ' object.
        Me.infoAboutFA = InfoAboutFADebtorPhysicalController.GetInfoByManProcOrDefault(manProcId)

        ' Navigation comes last, after every field is set, because the page's script calls back
        ' into this object and needs the ids.
        NavigateToParamsPage()
    End Sub

    ''' <summary>
    ''' Page callback: it stores the results for the procedure first and only then sends the print
    ''' statistic to Datamart.
    ''' </summary>
    Public Sub SaveResults(finanalizResults As Результаты)
        Storage.StoreForManProcId(DB.g_Connection, mManProcId, finanalizResults)
        DMStatisticSender.Instance.SendStatisticByManprocId(DB.g_Connection, mManProcId, DMStatisticSections.PrintFinanaliz, Nothing)
    End Sub


    ''' <summary>
    ''' Открывает страницу финанализа
    ''' </summary>
    Sub NavigateToParamsPage()
        WebBrowserFinanalizPerson.Navigate(Helpers.PathHelper.FaPersonParamsIndexPath)
    End Sub


    ''' <summary>
    ''' Page callback. It reads the first Deptor row, so it needs the debtor record to exist, and
    ''' returns JSON with the keys fio, workerCategory, livingWageAngagedVal, fioAndBirthDateFromSC,
    ''' livingWageChildVal and aboutDeposit.
    ''' </summary>
    Public Function GetFAPersonParamsExternal() As String Implements IExternalPersonParamsFinanaliz.GetFAPersonParamsExternal
        'Внешний метод для вызова из JavaScript html-страницы

        '---Получение данных---
        Dim dbtRow = BO.DeptorBO.GetById(mLegalEntityId).Deptor(0)

        ' Name columns that are null in the row become empty strings before FullName joins them.
        Dim shortFio = StringUtils.FullName(BO.ManagerProcedureBO.CheckDBNull(dbtRow, "first_name", String.Empty),
                                    BO.ManagerProcedureBO.CheckDBNull(dbtRow, "middle_name", String.Empty),
                                    BO.ManagerProcedureBO.CheckDBNull(dbtRow, "last_name", String.Empty))

        Dim textJson = dbtRow.json
        Dim fioAndBirthDateFromSC As New List(Of Object)
        Dim js As New JavaScriptSerializer()
        Dim fullLivingWageDependentsCount = 0
        Dim halfLivingWageDependentsCount = 0
        ' Dependents come from the debtor's stored JSON; when there is no JSON or no "dependents"
        ' key, the list stays empty and both counters stay zero.
        If Not String.IsNullOrEmpty(textJson) Then
            Dim model = js.DeserializeObject(textJson)
            If model.ContainsKey("dependents") Then
                Dim arr = CType(model("dependents"), Object())
                For Each dependent In arr
                    '---Заполнение поля ФИО и дата рождения из СЖ---
                    Dim fullName = dependent("lastName").ToString()
                    Dim firstName = dependent("firstName").ToString()
                    If Not String.IsNullOrEmpty(firstName) Then
                        fullName &= " " & firstName
                        fullName = fullName.Trim()
                    End If

                    Dim middleName = dependent("middleName").ToString()
                    If Not String.IsNullOrEmpty(middleName) Then
                        fullName &= " " & middleName
                        fullName = fullName.Trim()
                    End If

                    fioAndBirthDateFromSC.Add(New With {.fio = fullName, .birthDate = dependent("birthDate").ToString()})
                    ' A dependent with no livingWageType key counts as full. A value other than
                    ' the two literals counts toward neither counter.
                    If dependent.ContainsKey("livingWageType") Then
                        If dependent("livingWageType") = "полный" Then
                            fullLivingWageDependentsCount += 1
                        End If
                        If dependent("livingWageType") = "половина" Then
                            halfLivingWageDependentsCount += 1
                        End If
                    Else
                        fullLivingWageDependentsCount += 1
                    End If
                Next
            End If
        End If

        '---Расчет ВК----
        'Рабочий всегда
        Dim workerCategory = 2
        ' Category 1 when the row is flagged as pensioner, otherwise 2; the page uses the value
        ' for a select field.
        If dbtRow.is_pensioner Then
            'Пенсионер или рабочий
            workerCategory = 1
        End If

        Dim regionStr As String = String.Empty
        ' use_fact_region_for_living_wage selects region2 instead of region1; a null column leaves
        ' the region string empty.
        If Not dbtRow.use_fact_region_for_living_wage Then
            If Not dbtRow.Isregion1Null Then
                regionStr = dbtRow.region1
            End If
        Else
            If Not dbtRow.Isregion2Null Then
                regionStr = dbtRow.region2
            End If
        End If

        ' A region the list check does not recognise, empty text included, is replaced with the
        ' address from GetDeptorAddress, and the boolean picks the same address kind that the flag
        ' chose above.
        If Not RegionAddressHelper.RegionInListRegion(regionStr) Then
            If Not dbtRow.use_fact_region_for_living_wage Then
                regionStr = BO.DeptorBO.GetDeptorAddress(dbtRow.deptor_id, Nothing, False)
            Else
                regionStr = BO.DeptorBO.GetDeptorAddress(dbtRow.deptor_id, Nothing, True)
            End If
        End If

        Dim actualLivingWage As New LivingWageBridge

        Dim livingWageAngagedVal = String.Empty
        Dim livingWageChildVal = String.Empty
        ' Cached so that GetLivingWageAfterChangeWorkerCategory can choose a new sum without
        ' repeating the regional lookup.
        _LivingWageDeptor = actualLivingWage.GetLivingWageDeptor(regionStr)
        If _LivingWageDeptor <> String.Empty Then
            Dim livingWageDict = New JavaScriptSerializer().Deserialize(Of Dictionary(Of String, Object))(_LivingWageDeptor)

            If livingWageDict IsNot Nothing Then
                'Рабочий всегда
                If livingWageDict.ContainsKey("employable_sum") AndAlso livingWageDict("employable_sum") IsNot Nothing AndAlso workerCategory = 2 Then
                    livingWageAngagedVal = livingWageDict("employable_sum").ToString()
                End If
                'Пенсионер
                If livingWageDict.ContainsKey("pensioner_sum") AndAlso livingWageDict("pensioner_sum") IsNot Nothing AndAlso workerCategory = 1 Then
                    livingWageAngagedVal = livingWageDict("pensioner_sum").ToString()
                End If
                'Ребенок
                If livingWageDict.ContainsKey("infant_sum") AndAlso livingWageDict("infant_sum") IsNot Nothing AndAlso fioAndBirthDateFromSC.Count > 0 Then
                    livingWageChildVal = livingWageDict("infant_sum").ToString()
                End If
            End If
        End If

        ' aboutDeposit is filled only when info_about_deposit holds JSON whose
        ' TransferredToDeposit is above zero; otherwise it stays an empty string.
        Dim manProc = BO.ManagerProcedureBO.GetByManProcId(mManProcId).ManagerProcedure(0)
        Dim aboutDepositResult = String.Empty
        If Not String.IsNullOrEmpty(manProc.info_about_deposit) Then
            Dim depositInfo = JsonConvert.DeserializeObject(Of InfoAboutDeposit)(manProc.info_about_deposit)
            If depositInfo.TransferredToDeposit > 0D Then
                aboutDepositResult = depositInfo.TransferredToDeposit.ToString()
            End If
        End If

        '---Формирование ответа---
        Dim result = New With {
                    .fio = shortFio, 'Для титула
                    .workerCategory = workerCategory.ToString(), 'Тип поля select
                    .livingWageAngagedVal = livingWageAngagedVal, 'Прожиточный минимум (руб.)
                    .fioAndBirthDateFromSC = fioAndBirthDateFromSC.ToArray(),
                    .livingWageChildVal = livingWageChildVal,
                    .aboutDeposit = aboutDepositResult
        }

        ' The anonymous type is serialized with its property names as the JSON keys the page
        ' reads.
        Return js.Serialize(result)
    End Function

    ''' <summary>
    ''' Page callback when the user changes the category select. The string argument is converted
    ''' for comparison with the numeric literals, so "2" picks employable_sum and "1" picks
    ''' pensioner_sum; any other number, or an empty cache, returns an empty string.
    ''' </summary>
    Public Function GetLivingWageAfterChangeWorkerCategory(workerCategory As String) As String Implements IExternalPersonParamsFinanaliz.GetLivingWageAfterChangeWorkerCategory
        Dim livingWageWorkerCategoryVal = String.Empty

        If _LivingWageDeptor <> String.Empty Then
            Dim livingWageDict = New JavaScriptSerializer().Deserialize(Of Dictionary(Of String, Object))(_LivingWageDeptor)

            If livingWageDict IsNot Nothing Then
                'Рабочий
                If livingWageDict.ContainsKey("employable_sum") AndAlso livingWageDict("employable_sum") IsNot Nothing AndAlso workerCategory = 2 Then
                    livingWageWorkerCategoryVal = livingWageDict("employable_sum").ToString()
                End If
                'Пенсионер
                If livingWageDict.ContainsKey("pensioner_sum") AndAlso livingWageDict("pensioner_sum") IsNot Nothing AndAlso workerCategory = 1 Then
                    livingWageWorkerCategoryVal = livingWageDict("pensioner_sum").ToString()
                End If
            End If
        End If
        Return livingWageWorkerCategoryVal
    End Function

    ''' <summary>
    ''' Page callback that only records a Datamart statistic.
    ''' </summary>
    Public Sub OnCheckNotIncludedReport() Implements IExternalPersonParamsFinanaliz.OnCheckNotIncludedReport
        CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.FACheckNotIncludedReport, Nothing)
    End Sub

    Private Sub ButtonOk_Click(sender As Object, e As EventArgs) Handles ButtonOk.Click

        ' If the script returns Nothing, the dialog stays open and nothing is saved.
        Dim objJson = WebBrowserFinanalizPerson.Document.InvokeScript("GetFAPersonParamsModel")
        If objJson Is Nothing Then
            Return
        End If

        _paramsModelJson = objJson.ToString()

        Dim dict = New JavaScriptSerializer().Deserialize(Of Dictionary(Of String, Object))(_paramsModelJson)

        Dim UeDBDS = DeptorBO.GetById(mLegalEntityId)
        Dim UeDBRow = UeDBDS.Deptor(0)

        'пенсионер/работает
        If dict("workerCategory") = 1 AndAlso Not UeDBRow.is_pensioner Then
            UeDBRow.is_employable = False
            UeDBRow.is_pensioner = True
            BO.DeptorBO.Update(UeDBDS, BO.DeptorBO.NeedUseNewMethod(Launcher.Host.ContractNumber))
        ElseIf dict("workerCategory") = 2 AndAlso Not UeDBRow.is_employable Then
            UeDBRow.is_employable = True
            UeDBRow.is_pensioner = False
            BO.DeptorBO.Update(UeDBDS, BO.DeptorBO.NeedUseNewMethod(Launcher.Host.ContractNumber))
        End If

        ' This statistic is sent on every OK that reaches this point, whether or not the debtor
        ' was updated.
        Dim baseController = CType(AMABaseController.Instance, MainController)
        baseController.DoSendStatisticToDatamart(DMStatisticSections.FADocForOrganizations, Nothing)

        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub SetResultInLabel()
        ' Blue only when both conclusions have text; otherwise the link turns firebrick to show
        ' that something is still unanswered.
        linkResultFA.LinkColor = If(GetResultFA(), Color.Blue, Color.Firebrick)
        linkResultFA.Text = GetTextForLink()
    End Sub


    ''' <summary>
    ''' Each of the two points shows a question when its text is empty. Otherwise it checks for the
    ''' negative word in lower case first: "невозможно" contains "возможно" and "недостаточно"
    ''' contains "достаточно", so testing the positive form would match both.
    ''' </summary>
    Private Function GetTextForLink() As String
        Dim stringBuilder As New System.Text.StringBuilder()

        stringBuilder.AppendLine("1. Сведения о возможности или невозможности восстановления платежеспособности должника:")

        stringBuilder.Append("восстановить платежеспособность должника")
        If String.IsNullOrEmpty(GetInfoAboutFA.InfoAboutRestoringDebtor.TypeText) Then
            stringBuilder.Append(" ВОЗМОЖНО или НЕВОЗМОЖНО?")
        Else
            If GetInfoAboutFA.InfoAboutRestoringDebtor.TypeText.ToLower().Contains("невозможно") Then
                stringBuilder.Append(" НЕВОЗМОЖНО")
            Else
                stringBuilder.Append(" ВОЗМОЖНО")
            End If
        End If

        stringBuilder.AppendLine().AppendLine()
        stringBuilder.Append("2. Сведения о достаточности (недостаточности) имущества для покрытия судебных расходов и")
        stringBuilder.AppendLine(" расходов на выплату вознаграждения финансовому управляющему:")
        stringBuilder.Append("имущества должника для покрытия судебных расходов и расходов на выплату вознаграждения финансовому управляющему")
        If String.IsNullOrEmpty(GetInfoAboutFA.InfoSufficiencyCoverPayingRemunerationAU.TypeText) Then
            stringBuilder.Append(" ДОСТАТОЧНО или НЕДОСТАТОЧНО?")
        Else
            If GetInfoAboutFA.InfoSufficiencyCoverPayingRemunerationAU.TypeText.ToLower().Contains("недостаточно") Then
                stringBuilder.Append(" НЕДОСТАТОЧНО")
            Else
                stringBuilder.Append(" ДОСТАТОЧНО")
            End If
        End If

        Return stringBuilder.ToString()
    End Function

    ''' <summary>
    ''' True only when both TypeText values are non-empty, matching the two question cases in
    ''' GetTextForLink.
    ''' </summary>
    Private Function GetResultFA() As Boolean
        If String.IsNullOrEmpty(GetInfoAboutFA.InfoAboutRestoringDebtor.TypeText) Then
            Return False
        Else
            If String.IsNullOrEmpty(GetInfoAboutFA.InfoSufficiencyCoverPayingRemunerationAU.TypeText) Then
                Return False
            Else
                Return True
            End If
        End If
    End Function


    ''' <summary>
    ''' Runs after the constructor has loaded infoAboutFA, so the label reflects the saved
    ''' conclusions.
    ''' </summary>
    Private Sub FormFinanalizPersonParams_Load(sender As Object, e As EventArgs) Handles Me.Load
        SetResultInLabel()
    End Sub


    Private Sub linkResultFA_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkResultFA.LinkClicked
        ' The editor gets the settings for the parent procedure and the current conclusions and
        ' saves to the database itself. A Nothing result leaves the field and the label unchanged.
        Dim infoAboutFAModelSetting = InfoAboutFADebtorPhysicalController.GetSettingsForForm(parentId)
        Dim infoAboutFAResult = InfoAboutFADebtorPhysicalController.OpenFormWithSavingInDB(mManProcId, GetInfoAboutFA, infoAboutFAModelSetting, Me)
        If infoAboutFAResult IsNot Nothing Then
            infoAboutFA = infoAboutFAResult
            SetResultInLabel()
        End If
    End Sub
End Class
End Namespace
