' Connects a deals-analysis web page, hosted in a WebBrowser, to the desktop application. The page
' calls DealsExternalBridge through ObjectForScripting. The bridge forwards those calls to
' DealsReportBuilder, which loads and stores the deals JSON on the current manager-procedure
' record and opens document forms chosen by procedure type. LoadDealsJson must run on a builder
' before SaveDealsJson or ShowFictitiousBankruptcyDoc, because it fills the proc and
' managerProcRow fields that those methods read and update. DealsBrowserForm sizes itself for the
' screen DPI, loads the page, and asks the page to save its JSON when the form closes.
' DebtorDocScanAdapter moves a debtor's scan list between stored JSON and DocumentScanList
' objects, and ListViewItemComparer sorts list rows by the text of one column.
Imports System.Web.Script.Serialization
Imports OBVEVO.Analytics
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Domain.Deals
Imports OBVEVO.Domain.Search
Imports OBVEVO.Domain.DocumentScans
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms.Interfaces
Imports OBVEVO.WebForms.Helpers
Imports Interop.Datamart
Imports log4net
Imports Newtonsoft.Json
Imports GARTARO.FileStore.Core.Interfaces

Namespace CreditorClaims

    ''' <summary>
    ''' Maps the current procedure type to the identifier pairs used to look up a document template,
    ''' and keeps the procedure dataset and row loaded by LoadDealsJson for later calls on the same
    ''' instance. Each instance holds its own copy of that row, so a save only sees data loaded
    ''' through the same builder.
    ''' </summary>
    Public Class DealsReportBuilder

        ''' <summary>
        ''' Логгирование.
        ''' </summary>
        Private ReadOnly m_logger As ILog = LogManager.GetLogger(GetType(DealsReportBuilder))

        ''' <summary>
        ''' запись информации ManagerProcedureDS.ManagerProcedureRow. модуль анализа сделок
        ''' </summary>
        Private managerProcRow As ManagerProcedureDS.ManagerProcedureRow

        ''' <summary>
        ''' запись информации ManagerProcedureDS. модуль анализа сделок
        ''' </summary>
        Private proc As ManagerProcedureDS

        ''' <summary>
        ''' id заявление должника о признании
        ''' недействительной сделки в процедурах КП, ОД, ВУ
        ''' </summary>
        Private MeetingDeactivationDebtorDealGroupId As New Guid("{00002878-0000-0000-0000-000000000000}")

        ''' <summary>
        ''' id заявление должника о признании
        ''' недействительной сделки в процедурах РД, РИ, УД
        ''' </summary>
        Private VDDeactivationDebtorDealGroupId As New Guid("{0000289F-0000-0000-0000-000000000000}")

        ''' <summary>
        ''' id заявление кредитора о признании недействительной сделки в процедурах КП, ОД, ВУ
        '''в пользу кредитора
        ''' </summary>
        Private ProfDeactivationCreditorDealGroupId As New Guid("{000001E6-0000-0000-0000-000000000000}")

        ''' <summary>
        ''' id заявление кредитора о признании недействительной сделки в процедуре РД
        '''в пользу кредитора
        ''' </summary>
        Private VDDeactivationCreditorDealGroupId As New Guid("{000001E7-0000-0000-0000-000000000000}")

        ''' <summary>
        ''' id заявление кредитора о признании недействительной сделки в процедурах РИ, УД
        '''в пользу кредитора
        ''' </summary>
        Private RIDeactivationCreditorDealGroupId As New Guid("{000001E8-0000-0000-0000-000000000000}")

        ''' <summary>
        ''' id заявление кредитора о признании недействительной сделки в процедурах КП, ОД, ВУ
        '''в пользу должника
        ''' </summary>
        Private ProfDeactivationCreditorDealGroupId_p2 As New Guid("{000001E9-0000-0000-0000-000000000000}")

        ''' <summary>
        ''' id заявление кредитора о признании недействительной сделки в процедуре РД
        '''в пользу должника
        ''' </summary>
        Private VDDeactivationCreditorDealGroupId_p2 As New Guid("{000001EA-0000-0000-0000-000000000000}")

        ''' <summary>
        ''' id заявление кредитора о признании недействительной сделки в процедурах РИ, УД
        '''в пользу должника
        ''' </summary>
        Private RIDeactivationCreditorDealGroupId_p2 As New Guid("{000001EB-0000-0000-0000-000000000000}")

        ''' <summary>
        ''' id заявление кредитора о признании недействительной сделки в процедурах КП, ОД, ВУ
        '''в части невыполнения обязательств перед кредитором
        ''' </summary>
        Private ProfDeactivationCreditorDealGroupId_p3 As New Guid("{000001EC-0000-0000-0000-000000000000}")

        ''' <summary>
        ''' id заявление кредитора о признании недействительной сделки в процедуре РД
        '''в части невыполнения обязательств перед кредитором
        ''' </summary>
        Private VDDeactivationCreditorDealGroupId_p3 As New Guid("{000001ED-0000-0000-0000-000000000000}")

        ''' <summary>
        ''' id заявление кредитора о признании недействительной сделки в процедурах РИ, УД
        '''в части невыполнения обязательств перед кредитором
        ''' </summary>
        Private RIDeactivationCreditorDealGroupId_p3 As New Guid("{000001EE-0000-0000-0000-000000000000}")

        ''' <summary>
        ''' название в блоке генерация отчетов для иск заявления
        ''' </summary>
        Private m_messageText As String = String.Empty

        'Заявление о признании недействительными торгов
        Private _TradeDeactivationGroupId As New Guid("{00000536-0000-0000-0000-000000000000}")

        'Отчет конкурсного управляющего о ходе конкурсного производства
        Private OtchetKURefId As New Guid("{000004C0-0000-0000-0000-000000000000}")

        'Заявление о разрешении разногласий по результатам по результатам проведения открытых торгов по продаже имущества должника»
        Private RazrResult As New Guid("{00000520-0000-0000-0000-000000000000}")

        'Заявления в суд об оспаривании сделок и мероприятий (доступно на всех процедурах + реестр).
        Private ProfOsparivanie_p1 As New Guid("{00000482-0000-0000-0000-000000000000}")

        'Заявление конкурсного кредитора о взыскании убытков
        Private LossExtraction_p1 As New Guid("{00000494-0000-0000-0000-000000000000}")

        'Отчет о рыночной стоимости (доступно на всех процедурах + реестр).
        Private OtchetRyn As New Guid("{00000546-0000-0000-0000-000000000000}")

        'Заявление об оспаривании сделок и мероприятий (ВУ).
        Private VuOsparivanie_p1 As New Guid("{0000293B-0000-0000-0000-000000000000}")

        'Заявление о взыскании убытков (ВУ).
        Private VuLoss_p1 As New Guid("{0000293D-0000-0000-0000-000000000000}")

        'Заявление об оспаривании сделок и мероприятий (РД КУ).
        Private RdOsparivanie_p1 As New Guid("{00000483-0000-0000-0000-000000000000}")

        'Заявление о взыскании убытков(РД КУ).
        Private RdLoss_p1 As New Guid("{00000492-0000-0000-0000-000000000000}")

        'Отчет о рыночной стоимости (УД).
        Private UdOtchetRn As New Guid("{00000544-0000-0000-0000-000000000000}")

        ''' <summary>
        ''' начало
        ''' </summary>
        ''' <param name="troller">controller</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal troller As Form)

            ' The form becomes the owner of the document dialogs opened later. DealsExternalBridge
            ' passes Nothing from its parameterless constructor, and in that case the dialogs are
            ' shown with no explicit owner.
            m_Troller = troller

        End Sub

        ''' <summary>
        ''' Passed into every ActionDocumentForm created here. Only ShowFictitiousBankruptcyDoc also
        ''' uses it as the dialog owner; GenerateDealsReport shows its dialog with Nothing.
        ''' </summary>
        Private m_Troller As Form

        ''' <summary>
        ''' Возвращает текущие настройки АРМ АУ.
        ''' </summary>
        Public ReadOnly Property AMAState As WorkspaceState
            Get
                ' Reads the controller's state on every access, so the current procedure is always
                ' used. This throws if the instance is not an MainController.
                Return DirectCast(AMABaseController.Instance, MainController).AMAState
            End Get
        End Property

        ''' <summary>
        ''' Trace
        ''' </summary>
        ''' <param name="message">The message.</param>
        ''' <remarks></remarks>
        Public Sub LogScriptMessage(ByVal message As String)
            ' Every message from the page's script is written at Error level, prefixed with "Deals
            ' (js side)", whatever its severity on the page.
            m_logger.Error(String.Format("Deals (js side): {0}", message))
        End Sub


        ''' <summary>
        ''' Picks the document group of a claim to invalidate a deal in two steps. The outer Select
        ''' chooses one of three families by procedure: КП/ОД/ВУ, РД, or РИ/УД. The inner Select
        ''' chooses the creditor, debtor or unfulfilled-obligation variant, and any other preference
        ''' falls back to the debtor's claim. For example, DebtRestructuring with PreferenceP2
        ''' returns VDDeactivationCreditorDealGroupId_p2. A procedure outside these six matches no
        ''' case and returns Guid.Empty.
        ''' </summary>
        Private Function GetReportTypeIDByProcedure(ByVal ProcID As Guid, ByVal preference As CreditorPreference) As Guid

            Dim result As Guid
            Select Case ProcID
                Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew), DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtorNew), DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagementNew)

                    ' preference comes from an Integer supplied by the page and converted to the
                    ' enum. Any number that is not one of the three named members therefore lands
                    ' in Case Else.
                    Select Case preference
                        Case CreditorPreference.UnequalCounter    ' "в пользу кредитора"
                            result = Me.ProfDeactivationCreditorDealGroupId
                        Case CreditorPreference.PreferenceP2   ' "в пользу должника"
                            result = Me.ProfDeactivationCreditorDealGroupId_p2
                        Case CreditorPreference.PreferenceP3   ' "в части невыполнения обязательств перед кредитором"
                            result = Me.ProfDeactivationCreditorDealGroupId_p3
                        Case Else  'при открытии исх данных "заявление должника о признании недействительной сделки в рамках процедуры"
                            result = MeetingDeactivationDebtorDealGroupId
                    End Select
                Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring)
                    Select Case preference
                        Case CreditorPreference.UnequalCounter    ' "в пользу кредитора"
                            result = Me.VDDeactivationCreditorDealGroupId
                        Case CreditorPreference.PreferenceP2   ' "в пользу должника"
                            result = Me.VDDeactivationCreditorDealGroupId_p2
                        Case CreditorPreference.PreferenceP3   ' "в части невыполнения обязательств перед кредитором"
                            result = Me.VDDeactivationCreditorDealGroupId_p3
                        Case Else  'при открытии исх данных "заявление должника о признании недействительной сделки"
                            result = VDDeactivationDebtorDealGroupId
                    End Select
                ' Property realization and deceased debtor share one family. Their fallback is the
                ' same debtor group that debt restructuring uses, VDDeactivationDebtorDealGroupId.
                Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization), DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor)
                    Select Case preference
                        Case CreditorPreference.UnequalCounter    ' "в пользу кредитора"
                            result = Me.RIDeactivationCreditorDealGroupId
                        Case CreditorPreference.PreferenceP2   ' "в пользу должника"
                            result = Me.RIDeactivationCreditorDealGroupId_p2
                        Case CreditorPreference.PreferenceP3   ' "в части невыполнения обязательств перед кредитором"
                            result = Me.RIDeactivationCreditorDealGroupId_p3
                        Case Else  'при открытии исх данных "заявление должника о признании недействительной сделки"
                            result = VDDeactivationDebtorDealGroupId
                    End Select

            End Select
            ' Guid.Empty is returned unchanged when no case matched. If the later lookup then
            ' finds no rows, reading row 0 in GenerateDealsReport throws inside its Try and is
            ' shown as a missing template.
            Return result

        End Function


        ''' <summary>
        ''' Возвращает краткое обозначение процедуры.
        ''' </summary>
        ''' <param name="ProcID">proectId</param>
        ''' <returns>Название процедуры.</returns>
        Private Function GetReportTypeByProcedure(ByVal ProcID As Guid) As String
            ' The short code serves only as the analytics label in GenerateDealsReport. The empty
            ' string returned for any other procedure makes that method skip the analytics event.
            Select Case ProcID
                Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)
                    GetReportTypeByProcedure = "КП"
                Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtorNew)
                    GetReportTypeByProcedure = "ОД"
                Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagementNew)
                    GetReportTypeByProcedure = "ВУ"
                Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring)
                    GetReportTypeByProcedure = "РД"
                Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization)
                    GetReportTypeByProcedure = "РИ"
                Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor)
                    GetReportTypeByProcedure = "УД"
                Case Else
                    GetReportTypeByProcedure = String.Empty
            End Select
        End Function

        ''' <summary>
        ''' Supplies the second key that GenerateDealsReport passes to GetByDocumentIdAndActionID,
        ''' next to the group from GetReportTypeIDByProcedure. There is one fixed identifier per
        ''' procedure type, and Guid.Empty for any procedure not listed.
        ''' </summary>
        Private Function GetFictuousDocumentGroupID(ByVal ProcID As Guid) As Guid

            Dim result As Guid

            Select Case ProcID
                Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)
                    result = Me._TradeDeactivationGroupId
                Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtorNew)
                    result = Me.RazrResult
                Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagementNew)
                    result = Me.OtchetKURefId
                Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring)
                    result = Me.ProfOsparivanie_p1
                Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization)
                    result = Me.LossExtraction_p1
                Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor)
                    result = Me.OtchetRyn
            End Select

            Return result

        End Function

        ''' <summary>
        ''' Opens the document form for a claim to invalidate a deal. dealList is the deals JSON
        ''' from the page and is handed unchanged to ActionDocumentForm. cal_group_title is the
        ''' number the bridge receives as documentId, and it selects the claim variant. In the
        ''' observation procedure only an information message is shown.
        ''' </summary>
        Public Sub GenerateDealsReport(ByVal dealList As String, ByVal cal_group_title As Integer)

            Dim m_objs As JavaScriptSerializer = New JavaScriptSerializer()

            m_objs.MaxJsonLength = Int32.MaxValue
            ' The JSON deserialization and the procedure lookup run before the Try. A malformed
            ' dealList or a failed database read therefore propagates to the script caller instead
            ' of showing the template alert.
            Dim modelImp As Сделки = JsonConvert.DeserializeObject(Of Сделки)(dealList)
            Dim managerProcedure As ManagerProcedureDS = BO.ManagerProcedureBO.GetByManProcId(Me.AMAState.ManProcId)
            Try
                ' Observation is checked first, so no template lookup, dialog or analytics event
                ' happens for it.
                If Me.AMAState.ProcedureID = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew) Then
                    Alert.Info(DirectCast(Nothing, IWin32Window), "Формирование искового заявления по выбранному основанию недоступно в процедуре наблюдения в соответствии со ст. 66 Федерального закона «О несостоятельности (банкротстве)» от 26.10.2002 г. № 127-ФЗ")
                Else
                    Dim report_type_ID As Guid
                    Dim signature_by_Creditor_subject As Guid
                    Dim reportTypeByProc As String = Me.GetReportTypeByProcedure(Me.AMAState.ProcedureID)
                    ' The Integer is converted implicitly to CreditorPreference. A page value such
                    ' as 0 or 99 that matches none of the three named cases gives the debtor-claim
                    ' group of the procedure's family.
                    report_type_ID = Me.GetReportTypeIDByProcedure(Me.AMAState.ProcedureID, cal_group_title)
                    signature_by_Creditor_subject = Me.GetFictuousDocumentGroupID(Me.AMAState.ProcedureID)
                    'Где то неправильно заполнены настройки и нет жесткой привязки к документу. Он нашел несколько документов.
                    'В связи с этим приходится брать первый попавшийся.
                    Dim dsFictuousDocumentgroupValue As DocumentGroupValuesDS = BO.DocumentGroupValuesBO.GetByDocumentIdAndActionID(report_type_ID, signature_by_Creditor_subject)
                    ' Only the first row is read. An empty result makes this indexer throw, and
                    ' the Catch below reports that as a missing template.
                    Dim fictuousDocumentgroupValue As DocumentGroupValuesDS.DocumentGroupValuesRow = dsFictuousDocumentgroupValue.DocumentGroupValues(0)

                    ' The action and document ids handed to the form come from the found row, not
                    ' from the keys used in the search. The last argument carries the raw deals
                    ' JSON into the document form.
                    Dim reports As New ActionDocumentForm(Me.AMAState.ManProcId, fictuousDocumentgroupValue.action_id, fictuousDocumentgroupValue.document_id, m_Troller, True, Nothing, Nothing, dealList)
                    ' Shown modally with no owner. The analytics event below is sent after the
                    ' dialog closes, whatever the user did in it.
                    reports.ShowDialog(Nothing)

                    If Not String.IsNullOrEmpty(reportTypeByProc) Then
                        GoogleAnalytics.Instance.SendAction("Анализ сделок", "Заявление о признании недействительной сделки", reportTypeByProc)
                    End If
                End If
            Catch ex As Exception
                ' Every failure inside the Try, including a missing row or an error raised while
                ' the dialog runs, is reported with this same template message.
                Alert.[Error]("Не найден шаблон документа", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Save
        ''' </summary>
        ''' <param name="eEfrsbSetting">The json.</param>
        Public Sub SaveDealsJson(ByVal eEfrsbSetting As String)
            ' A null or empty string is ignored, so the stored JSON cannot be cleared through this
            ' method. managerProcRow and proc must already be set by LoadDealsJson; otherwise the
            ' assignment fails on a null row. The dataset loaded there is what gets passed to
            ' Update.
            If Not String.IsNullOrEmpty(eEfrsbSetting) Then
                managerProcRow.deal_json = eEfrsbSetting
                BO.ManagerProcedureBO.Update(proc, Nothing)
            End If
        End Sub

        ''' <summary>
        ''' вернуть контент
        ''' </summary>
        ''' <returns>данные собплош строкой, в формате json</returns>
        ''' <remarks></remarks>
        Public Function LoadDealsJson() As String
            ' Reloads the procedure record on every call and caches the dataset and its first row
            ' in fields, which SaveDealsJson and ShowFictitiousBankruptcyDoc read later. A result
            ' with no rows makes the indexer throw.
            proc = BO.ManagerProcedureBO.GetByManProcId(Me.AMAState.ManProcId)
            managerProcRow = proc.ManagerProcedure(0)
            ' A database NULL is returned as an empty JSON object, so the page gets parseable text
            ' instead of nothing.
            Return If((Not managerProcRow.Isdeal_jsonNull()), managerProcRow.deal_json, "{}")
        End Function

        ''' <summary>
        ''' Opens the conclusion document selected by documentId after checking whether any deals
        ''' are saved. It reads the deals from managerProcRow, so LoadDealsJson must have run on
        ''' this instance first. The document and action keys are adjusted by procedure type before
        ''' the template lookup. The label later sent to analytics is stored in m_messageText for
        ''' SendActivityToGoogleAnalitics.
        ''' </summary>
        Public Sub ShowFictitiousBankruptcyDoc(documentId As Integer)
            Dim deals As List(Of Сделки) = Nothing

            ' Both a database NULL and an empty string count as no saved deals. Otherwise the
            ' stored JSON is read as a BankrupsyModel, and its Сделки list supplies the deals.
            If Not managerProcRow.Isdeal_jsonNull AndAlso Not String.IsNullOrEmpty(managerProcRow.deal_json) Then
                Dim modelImp As BankrupsyModel = JsonConvert.DeserializeObject(Of BankrupsyModel)(managerProcRow.deal_json)
                deals = modelImp.Сделки
            Else
                deals = New List(Of Сделки)()
            End If

            ' With no deals the user may cancel. On OK the document still opens, but the analytics
            ' handler on btnOpen is not attached.
            If deals.Count = 0 Then
                Dim confirmMessageText As String = "Данные по сделкам не заполнены." & vbCr & vbLf & "Документ будет сформирован без информации о сделках"
                If Not Alert.OkCancel(DirectCast(Nothing, IWin32Window), confirmMessageText) Then
                    Return
                End If
            End If

            ' The page's integer id becomes the default document key. It is replaced only when the
            ' id is 10557 and the procedure is debt restructuring.
            Dim fictuousDocumentId As Guid = OBVEVO.Common.Util.ConvertIntToGuid(documentId)
            Dim fictuousActionId As Guid = Guid.Empty
            Dim reportTypeByProc As String = String.Empty

            ' Only 10557 and 10556 set the analytics label. Any other id leaves m_messageText as
            ' an earlier call left it, or empty if none did.
            If documentId = 10557 Then
                If Me.AMAState.ProcedureID = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring) Then
                    fictuousDocumentId = Me.VuOsparivanie_p1
                End If

                m_messageText = "Заключение о признаках фиктивного/преднамеренного банкротства (с формы)"
            ElseIf documentId = 10556 Then
                m_messageText = "Заключение об основаниях для оспаривания сделок (с формы)"
            End If

            ' The action key depends only on the procedure type. Property realization, debt
            ' restructuring and deceased debtor each get a fixed id, and every other procedure
            ' searches with Guid.Empty.
            If Me.AMAState.ProcedureID = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization) Then
                fictuousActionId = RdLoss_p1
            ElseIf Me.AMAState.ProcedureID = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring) Then
                fictuousActionId = RdOsparivanie_p1
            ElseIf Me.AMAState.ProcedureID = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor) Then
                fictuousActionId = UdOtchetRn
            End If

            Dim dsFictuousDocumentgroupValue As DocumentGroupValuesDS = BO.DocumentGroupValuesBO.GetByDocumentIdAndActionID(fictuousDocumentId, fictuousActionId)

            ' Unlike GenerateDealsReport, an empty lookup is checked here. It is reported as a
            ' missing activity for the document instead of throwing on row 0.
            If dsFictuousDocumentgroupValue.DocumentGroupValues.Count > 0 Then
                Dim fictuousDocumentgroupValue As DocumentGroupValuesDS.DocumentGroupValuesRow = dsFictuousDocumentgroupValue.DocumentGroupValues(0)

                ' An empty string is passed where GenerateDealsReport passes the deals JSON, so
                ' this form gets no deals data through that argument.
                Dim reports As New ActionDocumentForm(Me.AMAState.ManProcId, fictuousDocumentgroupValue.action_id, fictuousDocumentgroupValue.document_id, m_Troller, True, Nothing, Nothing, "")
                ' The statistic is sent after the form is built and before it is shown. It is
                ' recorded even if the user then closes the dialog without acting.
                DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.CreateDeveloperMeeting, Nothing)

                ' The form is disposed when the modal dialog returns, whichever branch showed it.
                Using (reports)
                    ' The click handler is attached only when deals exist. It is removed in
                    ' Finally, so it is detached even if ShowDialog throws.
                    If deals.Count > 0 Then
                        Try
                            AddHandler reports.btnOpen.Click, AddressOf SendActivityToGoogleAnalitics
                            reports.ShowDialog(Me.m_Troller)
                        Finally
                            RemoveHandler reports.btnOpen.Click, AddressOf SendActivityToGoogleAnalitics
                        End Try
                    Else
                        reports.ShowDialog(Me.m_Troller)
                    End If
                End Using
            Else
                Alert.[Error]("Не найдено мероприятие по документу", New ArgumentException("Не найдено мероприятие по документу"))
            End If

        End Sub

        ''' <summary>
        ''' Handler for the document form's open button. It sends an analytics action labelled with
        ''' m_messageText and the current procedure's short name, and does nothing when no procedure
        ''' is selected. The label is read at click time, so it reflects the last value set by
        ''' ShowFictitiousBankruptcyDoc on this builder.
        ''' </summary>
        Private Sub SendActivityToGoogleAnalitics(sender As Object, e As EventArgs)

            Dim controller As MainController = DirectCast(AMABaseController.Instance, MainController)

            If Not controller.AMAState.ProcedureID = Guid.Empty Then
                Dim ProcName As String = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(controller.AMAState.ProcedureID, Nothing))
                Dim ReportTypeName As String = m_messageText
                GoogleAnalytics.Instance.SendAction("Анализ сделок", ReportTypeName, ProcName)
            End If
        End Sub

        ''' <summary>
        ''' True only for debt restructuring, property realization and deceased debtor. AMAState is
        ''' read again for each comparison, so the answer follows the procedure that is current at
        ''' call time.
        ''' </summary>
        Public Function IsPhysicsProcedureType() As Boolean
            Return Me.AMAState.ProcedureID = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring) OrElse Me.AMAState.ProcedureID = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization) OrElse Me.AMAState.ProcedureID = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor)
        End Function
    End Class

    ''' <summary>
    ''' The object exposed to the page's script through ObjectForScripting. Each member either
    ''' forwards to the single DealsReportBuilder created in the constructor or sends analytics
    ''' directly. Because that builder lives as long as the bridge, the row loaded by GetContent
    ''' stays available to later SaveReportToDb and OpenFictiousBankruptcyDoc calls from the same
    ''' page.
    ''' </summary>
    Public Class DealsExternalBridge
        Implements IDealsExternal
        Private _controller As DealsReportBuilder

        ''' <summary>
        ''' With no form, the builder has no owner to give the dialogs it opens.
        ''' </summary>
        Public Sub New()
            _controller = New DealsReportBuilder(Nothing)
        End Sub

        Public Sub New(troller As Form)
            _controller = New DealsReportBuilder(troller)
        End Sub

        Public Sub Trace(ByVal message As String) Implements IDealsExternal.Trace
            _controller.LogScriptMessage(message)
        End Sub

        Public Sub GenerateReportContent(ByVal dealList As String, ByVal documentId As Integer) Implements IDealsExternal.GenerateReportContent
            ' The page's documentId becomes the creditor-preference selector of
            ' GenerateDealsReport, not a document key.
            _controller.GenerateDealsReport(dealList, documentId)
        End Sub

        Public Sub SaveReportToDb(ByVal eefr As String) Implements IDealsExternal.SaveReportToDb
            _controller.SaveDealsJson(eefr)
        End Sub

        Public Function GetContent() As String Implements IDealsExternal.GetContent
            Return _controller.LoadDealsJson()
        End Function

        Public Sub OnCreateNewDeal() Implements IDealsExternal.OnCreateNewDeal
            ' Creating a deal is the only page event in this class that also records a Datamart
            ' statistic. The DirectCast throws if the controller instance is not a MainController.
            DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.CreateDeal, Nothing)
            GoogleAnalytics.Instance.SendAction("Анализ сделок", "Сделки", "Добавление сделки")
        End Sub

        Public Sub OnEditDeal() Implements IDealsExternal.OnEditDeal
            GoogleAnalytics.Instance.SendAction("Анализ сделок", "Сделки", "Редактирование сделки")
        End Sub

        Public Sub OnDeleteDeal() Implements IDealsExternal.OnDeleteDeal
            GoogleAnalytics.Instance.SendAction("Анализ сделок", "Сделки", "Удаление сделки")
        End Sub

        Public Sub OnDeleteDeals(count As Integer) Implements IDealsExternal.OnDeleteDeals
            ' Sends one analytics action per deleted deal, so deleting N deals at once is counted
            ' like N single deletes. A count of zero or less sends nothing.
            For i As Integer = 1 To count
                GoogleAnalytics.Instance.SendAction("Анализ сделок", "Сделки", "Удаление сделки")
            Next
        End Sub

        Public Sub OnSettlementsForDeal() Implements IDealsExternal.OnSettlementsForDeal
            GoogleAnalytics.Instance.SendAction("Анализ сделок", "Сделки", "Расчеты по сделке")
        End Sub

        Public Sub OpenFictiousBankruptcyDoc(ByVal documentId As Integer) Implements IDealsExternal.OpenFictiousBankruptcyDoc
            _controller.ShowFictitiousBankruptcyDoc(documentId)
        End Sub

        ''' <summary>
        ''' Проверяет, действительно ли следует выводить информацию по физикам в Analysis
        ''' </summary>
        ''' <returns></returns>
        Public Function IsPhysicsProcedure() As Boolean Implements IDealsExternal.IsPhysicsProcedure
            Return _controller.IsPhysicsProcedureType()
        End Function


        ''' <summary>
        ''' Возвращяет конфиг с открытыми настройками поиска. Для автоподстановки ИНН/ОГРН/название и т.д.
        ''' </summary>
        ''' <returns></returns>
        Public Function GetSearchOptions() As String Implements IDealsExternal.GetSearchOptions

            ' Builds the company-search settings for the page's autocompletion and returns them as
            ' JSON. Any failure outside the license read returns settings with empty strings and
            ' both flags False, so the page still gets a serializable object.
            Try
                Dim searchToken As String = String.Empty
                Dim searchAvailable As Boolean = True
                ' A failed license read marks the search as unavailable. A URL is still built,
                ' with an empty token.
                Try
                    'solution of task 52634-32
                    searchToken = LicenseManager2.CurrentLicense.license_id
                Catch ex As Exception
                    searchAvailable = False
                End Try
                Dim analyticVer As String = Settings.Instance.PRODUCT_VERSION_FULL
                ' %QUERY is kept literally in the URL as a placeholder, and every options filter
                ' is sent empty. The token and version are inserted as they are, without URL
                ' encoding.
                Dim searchUrl As String = $"{Settings.Instance.ALinkAnalytics}/rest/company?auth_token={searchToken}&query=%QUERY&limit=40&offset=0&ver={analyticVer}&options[category]=&options[region]=&options[city]=&options[street]=&options[ogrn]=&options[inn]=&options[okpo]=&options[bik]=&options[kpp]=&options[court]="

                ' Support counts as active while the support end date is the current local time or
                ' later.
                Dim supportIsActive As Boolean = WorkspaceState.MaxSupportDate >= Date.Now
                Dim searchOptions As SearchSettings = New SearchSettings With {
                    .Token = searchToken,
                    .SearchUrl = searchUrl,
                    .SupportIsActive = supportIsActive,
                    .SearchAvailable = searchAvailable,
                    .Version = analyticVer
                }
                Return JsonConvert.SerializeObject(searchOptions)
            Catch ex As Exception
                Return JsonConvert.SerializeObject(New SearchSettings With {
                                        .Token = String.Empty,
                                        .SearchUrl = String.Empty,
                                        .SupportIsActive = False,
                                        .SearchAvailable = False,
                                        .Version = String.Empty
                                        })
            End Try
        End Function

    End Class

    Partial Public Class DealsBrowserForm

        ''' <summary>
        ''' Builds the form around a WebBrowser that hosts the deals page. It sizes the client area
        ''' for the screen DPI and connects the page to DealsExternalBridge before navigating.
        ''' </summary>
        Public Sub New()

            ' Требуется для конструктора форм Windows Forms
            InitializeComponent()
            '
            'Инициализация
            '
            Dim tmpWidth As Integer = 700
            Dim tmpLengh As Integer = 1230
            Using g As Graphics = CreateGraphics()
                Dim dpi As Integer = CInt(g.DpiX)
                ' The size grows only above 96 DPI; lower settings keep the base 1230 by 700. For
                ' example, at 144 DPI mult is 1.5 and the client area becomes 1845 by 1050.
                Dim mult As Double = 1.0
                If dpi > 96 Then
                    mult = dpi / 96.0
                End If

                tmpWidth = CInt(tmpWidth * mult)
                tmpLengh = CInt(tmpLengh * mult)
            End Using

            ' Size takes width first, so tmpLengh holds the width and tmpWidth the height.
            Me.ClientSize = New Size(tmpLengh, tmpWidth)
            Me.MaximizeBox = True

            Me.MinimizeBox = False
            ' A fixed dialog border prevents resizing by dragging, although the maximize box stays
            ' enabled.
            Me.FormBorderStyle = FormBorderStyle.FixedDialog
            Me.StartPosition = FormStartPosition.CenterParent

            ' The bridge is assigned before Navigate so that the page's script can reach it
            ' through window.external. This form is passed to it as the owner of the dialogs it
            ' opens.
            WebBrowser1.ObjectForScripting = New DealsExternalBridge(Me)
            WebBrowser1.ScriptErrorsSuppressed = True
            WebBrowser1.IsWebBrowserContextMenuEnabled = False
            WebBrowser1.AllowWebBrowserDrop = False
            WebBrowser1.Navigate(PathHelper.DealsIndex)

        End Sub

        ''' <summary>
        ''' If a page is loaded, runs its SaveJsonToDataBase script function while the form closes.
        ''' The script's result is not read, and closing is never cancelled here.
        ''' </summary>
        Private Sub DealsBrowserForm_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing

            Dim htmlDoc As HtmlDocument = WebBrowser1.Document
            If htmlDoc IsNot Nothing Then
                htmlDoc.InvokeScript("SaveJsonToDataBase")
            End If

        End Sub
    End Class

    ''' <summary>
    ''' Converts between DocumentScanList and the JSON string stored for each debtor. It also
    ''' returns storage paths and forwards scan-added events as Datamart statistics.
    ''' </summary>
    Public Class DebtorDocScanAdapter : Implements IDebtorDocScanBridge

        Private m_log As ILog = LogManager.GetLogger(GetType(DebtorDocScanAdapter))

        Public Function GetDebtorFolderPath(debitorId As Guid, caseBookId As Guid) As String Implements IDebtorDocScanBridge.GetDebtorFolderPath
            Return BO.FileStorageBO.GetDebtorFolderPath(debitorId, caseBookId, Nothing)
        End Function

        Public Function GetDebtorDocumentScanList(debitorId As Guid) As DocumentScanList Implements IDebtorDocScanBridge.GetDebtorDocumentScanList
            Try
                ' Read failures and unparseable JSON are logged and turned into an empty list, as
                ' is an empty stored string. Callers get a list object rather than an exception.
                Dim scanList = BO.DeptorBO.GetPersonalDocumentsJSON(debitorId, Nothing, Nothing)
                If Not String.IsNullOrEmpty(scanList) Then
                    Return JsonConvert.DeserializeObject(Of DocumentScanList)(scanList)
                End If
            Catch ex As Exception
                m_log.Error($"Произошла ошибка при загрузке данных о сканах документов должника (ИД: {debitorId}).", ex)
            End Try
            Return New DocumentScanList()
        End Function

        Public Sub SaveDebtorDocumentScanList(debitorId As Guid, scanList As DocumentScanList) Implements IDebtorDocScanBridge.SaveDebtorDocumentScanList
            Try
                Dim scanListStr As String = Nothing
                ' A Nothing list is stored as Nothing rather than as JSON text.
                If scanList IsNot Nothing Then
                    scanListStr = JsonConvert.SerializeObject(scanList)
                End If
                BO.DeptorBO.SavePersonalDocumentsJSON(scanListStr, debitorId, Nothing, Nothing)
            Catch ex As Exception
                m_log.Error($"Произошла ошибка при сохранении списка документов должника (ИД: {debitorId}).", ex)
                ' Unlike loading, a failed save is rethrown after logging, so the caller learns
                ' that the scans were not stored.
                Throw
            End Try
        End Sub

        Public Function GetCurrentFMPath() As String Implements IDebtorDocScanBridge.GetCurrentFMPath
            Return Settings.Instance.AConnectedFMRoot
        End Function

        ''' <summary>
        ''' Отправка статистики о том, что был добавлен сканированный документ паспорта
        ''' </summary>
        Public Sub SendStatisticsAddPassport() Implements IDebtorDocScanBridge.SendStatisticsAddPassport
            SendStatistic(DMStatisticSections.AddDebtorPassportDocument)
        End Sub

        Public Sub SendStatisticsAddINN() Implements IDebtorDocScanBridge.SendStatisticsAddINN
            SendStatistic(DMStatisticSections.DebtorAddINNScan)
        End Sub

        Public Sub SendStatisticsAddSNILS() Implements IDebtorDocScanBridge.SendStatisticsAddSNILS
            SendStatistic(DMStatisticSections.DebtorAddSNILSScan)
        End Sub

        ''' <summary>
        ''' Отправляет статистику в Datamart
        ''' </summary>
        ''' <param name="section">Раздел Datamart на основе которого строится статистика</param>
        Private Sub SendStatistic(section As DMStatisticSections)
            Dim amaController = TryCast(AMABaseController.Instance, MainController)
            ' Does nothing when the controller does not implement MainController.
            amaController?.DoSendStatisticToDatamart(section, Nothing)
        End Sub
    End Class

    ''' <summary>
    ''' Compares ListView rows by the text of the SortColumn subitem, ignoring case, with Order
    ''' choosing the direction. With the default SortOrder.None every pair compares as equal.
    ''' </summary>
    Public Class ListViewItemComparer
        Implements IComparer

        Private col As Integer
        Private m_order As SortOrder
        Private comparer As CaseInsensitiveComparer

        Public Sub New()

            col = 0
            m_order = SortOrder.None
            comparer = New CaseInsensitiveComparer()

        End Sub

        Private Function IComparer_Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim returnVal As Integer

            Dim listviewX As ListViewItem = DirectCast(x, ListViewItem)
            Dim listviewY As ListViewItem = DirectCast(y, ListViewItem)

            ' Both arguments must be ListViewItems with at least SortColumn + 1 subitems;
            ' otherwise the cast or the SubItems index throws. For example, column 2 needs three
            ' subitems.
            Dim compareResult = comparer.Compare(listviewX.SubItems(col).Text, listviewY.SubItems(col).Text)

            If m_order = SortOrder.Ascending Then
                returnVal = compareResult
            ElseIf m_order = SortOrder.Descending Then
                ' Negating reverses the direction. Comparing "b" with "A" gives a positive result
                ' in ascending order and a negative one in descending order.
                returnVal = -compareResult
            Else
                returnVal = 0
            End If

            Return returnVal
        End Function

        ''' <summary>
        ''' A new SortColumn or Order takes effect only on the next sort, because the comparer does
        ''' not start one itself.
        ''' </summary>
        Public Property SortColumn() As Integer
            Get
                Return col
            End Get
            Set(ByVal Value As Integer)
                col = Value
            End Set
        End Property

        Public Property Order() As SortOrder
            Get
                Return m_order
            End Get
            Set(ByVal Value As SortOrder)
                m_order = Value
            End Set
        End Property
    End Class
End Namespace
