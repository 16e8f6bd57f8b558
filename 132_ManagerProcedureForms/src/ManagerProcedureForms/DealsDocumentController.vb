' Serves the deals-analysis page: it loads and saves the page's deals JSON in the ManagerProcedure
' row of the current procedure, and opens document dialogs chosen by procedure type and by claim
' category or document code. LoadDealsJson fetches and caches the dataset and its first row.
' SaveDealsJson and OpenDocument then work on that cached row, so LoadDealsJson has to run before
' either of them. GenerateReport maps the procedure and category to an action id and an object id
' through the private lookup functions, finds the matching document group row and shows
' ActionEditForm with the page's JSON. Analytics events are sent after the report dialog closes,
' or from the open button of the dialog that OpenDocument shows.
Imports System.Web.Script.Serialization
Imports log4net
Imports Newtonsoft.Json
Imports Interop.Datamart
Imports OBVEVO.Analytics
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.Deals
Imports OBVEVO.UIBase

Namespace ManagerProcedureForms
  ''' <summary>
  ''' Обработка вызовов со страницы анализа сделок
  ''' </summary>
  Public Class DealsDocumentController
    ''' <summary>
    ''' Error messages forwarded from the page script through LogJsError go to this logger.
    ''' </summary>
    Private ReadOnly log As ILog = log4net.LogManager.GetLogger(GetType(DealsDocumentController))

#Region "Fields"

    ''' <summary>
    ''' Cached row and its owning dataset, filled only by LoadDealsJson; they stay Nothing until
    ''' that call has happened.
    ''' </summary>
    Dim _manPro As ManagerProcedureDS.ManagerProcedureRow
    ''' <summary>
    ''' Kept alongside the row because SaveDealsJson writes the whole dataset back, not the single
    ''' row.
    ''' </summary>
    Dim _manProDs As ManagerProcedureDS

#End Region

#Region "Добавление"

#Region "Software"

#Region "Константы"

    ''' <summary>
    ''' Action ids picked by ConvertFromIntToActionIdSelectedTypeOfProc when the claim category
    ''' matches none of the three explicit cases; DPO serves the three procedures of the first
    ''' group, FBU serves the other three.
    ''' </summary>
    Private ReadOnly ACTION_ID_BANKRUPSY_FICTIOUS_DPO As Guid = New Guid("{00002878-0000-0000-0000-000000000000}")
    Private ReadOnly ACTION_ID_BANKRUPSY_FICTIOUS_FBU As Guid = New Guid("{0000289F-0000-0000-0000-000000000000}")

    ''' <summary>
    ''' The KP/OD/VU prefix follows the claim category (UnequalCounter, PreferenceP2, PreferenceP3),
    ''' and the FU/VU/FVU suffix follows the procedure group in
    ''' ConvertFromIntToActionIdSelectedTypeOfProc.
    ''' </summary>
    Private ReadOnly ACTION_ID_DEALS_KP_FU As Guid = New Guid("{000001E6-0000-0000-0000-000000000000}")
    Private ReadOnly ACTION_ID_DEALS_KP_VU As Guid = New Guid("{000001E7-0000-0000-0000-000000000000}")
    Private ReadOnly ACTION_ID_DEALS_KP_FVU As Guid = New Guid("{000001E8-0000-0000-0000-000000000000}")

    Private ReadOnly ACTION_ID_DEALS_OD_FU As Guid = New Guid("{000001E9-0000-0000-0000-000000000000}")
    Private ReadOnly ACTION_ID_DEALS_OD_VU As Guid = New Guid("{000001EA-0000-0000-0000-000000000000}")
    Private ReadOnly ACTION_ID_DEALS_OD_FVU As Guid = New Guid("{000001EB-0000-0000-0000-000000000000}")

    Private ReadOnly ACTION_ID_DEALS_VU_FU As Guid = New Guid("{000001EC-0000-0000-0000-000000000000}")
    Private ReadOnly ACTION_ID_DEALS_VU_VU As Guid = New Guid("{000001ED-0000-0000-0000-000000000000}")
    Private ReadOnly ACTION_ID_DEALS_VU_FVU As Guid = New Guid("{000001EE-0000-0000-0000-000000000000}")

    ''' <summary>
    ''' Analytics action text for Button2_Click, set by OpenDocument from the document code; for any
    ''' other code it keeps its earlier value, or stays empty.
    ''' </summary>
    Private _logAction As String = String.Empty

#End Region

#Region "Настройки"

    ''' <summary>
    ''' Object ids returned by GetObjectIdTypeOfProc for the three procedures of the first group;
    ''' the 2 variants below cover the other three procedure types.
    ''' </summary>
    Dim ACTION_ID_DEALS_RD As Guid = New Guid("{00000536-0000-0000-0000-000000000000}")
    Dim ACTION_ID_DEALS_RI As Guid = New Guid("{000004C0-0000-0000-0000-000000000000}")
    Dim ACTION_ID_DEALS_UD As Guid = New Guid("{00000520-0000-0000-0000-000000000000}")

    Dim ACTION_ID_DEALS_RD2 As Guid = New Guid("{00000482-0000-0000-0000-000000000000}")
    Dim ACTION_ID_DEALS_RI2 As Guid = New Guid("{00000494-0000-0000-0000-000000000000}")
    Dim ACTION_ID_DEALS_UD2 As Guid = New Guid("{00000546-0000-0000-0000-000000000000}")

    ''' <summary>
    ''' Action id that OpenDocument uses in place of document 10557 during debt restructuring; the
    ''' PREDN id is not read in this class.
    ''' </summary>
    Dim ACTION_ID_DeemFICT As Guid = New Guid("{0000293B-0000-0000-0000-000000000000}")
    Dim ACTION_ID_DeemPREDN As Guid = New Guid("{0000293D-0000-0000-0000-000000000000}")

    ''' <summary>
    ''' Object ids that OpenDocument uses for the three procedure types also listed in
    ''' IsPhysicsProcedureKind.
    ''' </summary>
    Dim ACTION_ID_DEALS_RD3 As Guid = New Guid("{00000483-0000-0000-0000-000000000000}")
    Dim ACTION_ID_DEALS_RI3 As Guid = New Guid("{00000492-0000-0000-0000-000000000000}")
    Dim ACTION_ID_DEALS_UD3 As Guid = New Guid("{00000544-0000-0000-0000-000000000000}")

#End Region

#End Region

#End Region

    ''' <summary>
    ''' Parent for the dialogs this class shows; it is Nothing when DealsBridge is built with its
    ''' parameterless constructor.
    ''' </summary>
    Dim _framework As Form

    Public Sub New(ByVal owner As Form)
      _framework = owner
    End Sub

    ''' <summary>
    ''' Read from the controller singleton on every access, so each method sees the procedure that
    ''' is current at that moment rather than a copy.
    ''' </summary>
    Public ReadOnly Property AMAState As WorkspaceState
      Get
        Return CType(AMABaseController.Instance, MainController).AMAState
      End Get
    End Property

    ''' <summary>
    ''' The prefix separates page-script errors from errors logged by the host code.
    ''' </summary>
    Public Sub LogJsError(ByVal message As String)
      log.Error(String.Format("Deals (js side): {0}", message))
    End Sub


#Region "Методы"

    ''' <summary>
    ''' Метод запускает формирование документа и передает все сделки
    ''' </summary>
    ''' <param name="contentJson">Данные сделок в виде JSON</param>
    ''' <param name="category">Вид заявления</param>
    Public Sub GenerateReport(ByVal contentJson As String, ByVal category As Integer)
      ' Neither this result nor manproDTS is read further down; the dialog gets the raw
      ' contentJson string instead.
      Dim lst = JsonConvert.DeserializeObject(Of Сделки)(contentJson)
      Dim manproDTS = BO.ManagerProcedureBO.GetByManProcId(AMAState.ManProcId)


      Try
        ' In the observation procedure the method stops with an information alert and shows no
        ' dialog and sends no analytics.
        If (AMAState.ProcedureID = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew)) Then
          OBVEVO.Common.Alert.Info(Nothing, "Формирование искового заявления по выбранному основанию недоступно в процедуре наблюдения в соответствии со ст. 66 Федерального закона «О несостоятельности (банкротстве)» от 26.10.2002 г. № 127-ФЗ")
          Return
        End If

        ' The Integer category is converted implicitly to ClaimCategory here.
        Dim actionID As Guid = ConvertFromIntToActionIdSelectedTypeOfProc(AMAState.ProcedureID, category)
        Dim objectID As Guid = GetObjectIdTypeOfProc(AMAState.ProcedureID)
        Dim logAction As String = GetLogAction(AMAState.ProcedureID)


        ' An unmatched procedure produces Guid.Empty ids; with no rows, indexing row 0 throws, and
        ' the catch below reports a missing template.
        Dim groupRow As DocumentGroupValuesDS.DocumentGroupValuesRow = BO.DocumentGroupValuesBO.GetByDocumentIdAndActionID(actionID, objectID).DocumentGroupValues(0)
        Dim docForm As New ActionEditForm(AMAState.ManProcId, groupRow.action_id, groupRow.document_id, _framework, True, Nothing, Nothing, contentJson)

        ' Modal and blocking, so the analytics event is sent only after the user closes the
        ' dialog.
        docForm.ShowDialog()

        ' Procedure types without a short label in GetLogAction send no event.
        If (Not String.IsNullOrEmpty(logAction)) Then
          GoogleAnalytics.Instance().SendAction("Анализ сделок", "Заявление о признании недействительной сделки", logAction)
        End If

      Catch ex As Exception
        ' Every exception in this block ends here, including ones raised inside the dialog, and
        ' all of them are shown with the same missing-template message.
        OBVEVO.Common.Alert.Error("Не найден шаблон документа", ex, Nothing)
      End Try
    End Sub

    ''' <summary>
    ''' Сохраняет данные о сделках в БД в виде JSON
    ''' </summary>
    ''' <param name="json">Строка данных</param>
    Public Sub SaveDealsJson(ByVal json As String)
      ' Null or empty input leaves the stored value unchanged; a precondition is that
      ' LoadDealsJson has already filled _manPro and _manProDs.
      If (Not String.IsNullOrEmpty(json)) Then
        _manPro.deal_json = json
        BO.ManagerProcedureBO.Update(_manProDs, Nothing)
      End If
    End Sub

    ''' <summary>
    ''' Метод возвращает содержание из БД в виде JSON 
    ''' </summary>
    ''' <returns></returns>
    Public Function LoadDealsJson() As String
      ' Reloads on every call and replaces the cached row; indexing row 0 throws if the procedure
      ' has no row.
      _manProDs = BO.ManagerProcedureBO.GetByManProcId(AMAState.ManProcId)
      _manPro = _manProDs.ManagerProcedure(0)

      If (Not _manPro.Isdeal_jsonNull) Then
        Return _manPro.deal_json
      Else
        ' A null column gives the page an empty JSON object instead of null.
        Return "{}"
      End If


    End Function

    ''' <summary>
    ''' Открывает форму формирования заключения по сделкам
    ''' </summary>
    ''' <param name="docCode">Код документа</param>
    Public Sub OpenDocument(ByVal docCode As Integer)

      Dim _deals As List(Of Сделки) = Nothing

      ' Uses the row cached by LoadDealsJson, so the page must have loaded its content first; the
      ' stored JSON is read as a BankrupsyModel and its Сделки list is taken.
      If (Not _manPro.Isdeal_jsonNull) AndAlso (Not String.IsNullOrEmpty(_manPro.deal_json)) Then
        _deals = JsonConvert.DeserializeObject(Of BankrupsyModel)(_manPro.deal_json).Сделки
      Else
        _deals = New List(Of Сделки)
      End If

      ' With no deals, the user can still go on after confirming; Cancel ends the method before
      ' any lookup.
      If (_deals.Count = 0) AndAlso
        (Not OBVEVO.Common.Alert.OkCancel(Nothing, "Данные по сделкам не заполнены." & vbCrLf & "Документ будет сформирован без информации о сделках")) Then
        ' Не заполнены и вобще не хотят указывать
        Return
      End If

      ' The document code becomes the default action id; only code 10557 in debt restructuring
      ' replaces it below.
      Dim ActionId As Guid = OBVEVO.Common.Util.ConvertIntToGuid(docCode)
      Dim ObjectId As Guid = Guid.Empty
      Dim NumId As String = String.Empty

      ' Example: code 10557 in DebtRestructuring gives ActionId = ACTION_ID_DeemFICT and ObjectId
      ' = ACTION_ID_DEALS_RD3 from the branch below.
      If (docCode = 10557) Then
        If AMAState.ProcedureID = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring) Then
          ActionId = ACTION_ID_DeemFICT
        End If
        _logAction = "Заключение о признаках фиктивного/преднамеренного банкротства (с формы)"
      ElseIf (docCode = 10556) Then
        _logAction = "Заключение об основаниях для оспаривания сделок (с формы)"
      End If


      ' Object ids are set only for these three procedure types; any other type keeps Guid.Empty.
      If (AMAState.ProcedureID = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization)) Then
        ObjectId = ACTION_ID_DEALS_RI3
      ElseIf AMAState.ProcedureID = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring) Then
        ObjectId = ACTION_ID_DEALS_RD3
      ElseIf (AMAState.ProcedureID = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor)) Then
        ObjectId = ACTION_ID_DEALS_UD3
      End If


      ' An empty result takes the error branch at the end instead of throwing.
      Dim groupValues As DocumentGroupValuesDS = BO.DocumentGroupValuesBO.GetByDocumentIdAndActionID(ActionId, ObjectId)
      If groupValues.DocumentGroupValues.Count > 0 Then

        Dim dgvr As DocumentGroupValuesDS.DocumentGroupValuesRow = groupValues.DocumentGroupValues(0)
        ' The dialog gets an empty JSON string, unlike the one GenerateReport opens.
        Dim docForm As New ActionEditForm(AMAState.ManProcId, dgvr.action_id, dgvr.document_id, _framework, True, Nothing,
                                Nothing, "")
        ' The Datamart statistic is sent when the dialog is about to open, whether or not the user
        ' then presses its open button.
        CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.OpenFictiousBankruptcyDoc, Nothing)

        ' The Using block disposes the dialog after it closes, on both branches.
        Using docForm
          ' The open button reports to analytics only when deals exist; the handler is removed in
          ' Finally so it is not left attached if ShowDialog throws.
          If (_deals.Count > 0) Then
            Try
              AddHandler docForm.btnOpen.Click,
                AddressOf Button2_Click
              docForm.ShowDialog(_framework)
            Finally
              RemoveHandler docForm.btnOpen.Click, AddressOf Button2_Click
            End Try
          Else
            docForm.ShowDialog(_framework)
          End If
        End Using

      Else
        ' Reached when no document group row matches the action and object ids.
        OBVEVO.Common.Alert.Error("Не найдено мероприятие по документу", New ArgumentException("Не найдено мероприятие по документу"), Nothing)
      End If
    End Sub
    ''' <summary>
    ''' Отправка статистики при открытии документа
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Button2_Click(ByVal sender As Object, ByVal e As EventArgs)
      Dim amaController = CType(AMABaseController.Instance, MainController)
      ' Nothing is sent when no procedure is selected.
      If amaController.AMAState.ProcedureID = Guid.Empty Then Return
      Dim procName = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(amaController.AMAState.ProcedureID, Nothing))
      Dim docName = _logAction
      ' The procedure's short name is the label and _logAction is the action, so it reflects the
      ' last document code OpenDocument handled.
      GoogleAnalytics.Instance().SendAction("Анализ сделок", docName, procName)

    End Sub

    ''' <summary>
    ''' Проверка на физические лица. Для уточнения при формировании заключения
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsPhysicsProcedureKind() As Boolean
      ' True only for these three procedure types; DealsBridge exposes the result to the page.
      Return (AMAState.ProcedureID = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring) OrElse
        AMAState.ProcedureID = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization) OrElse
        AMAState.ProcedureID = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor))
    End Function


    ''' <summary>
    ''' Настройка вида объекта относительно процедуры
    ''' </summary>
    ''' <param name="procId">ид процедуры</param>
    ''' <returns>ид объекта</returns>
    ''' <remarks></remarks>
    Private Function GetObjectIdTypeOfProc(ByVal procId As Guid) As Guid

      ' Example: DebtRestructuring returns ACTION_ID_DEALS_RD2, and an unlisted type such as
      ' observation falls through to Guid.Empty.
      If (procId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)) Then
        Return ACTION_ID_DEALS_RD
      ElseIf (procId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtorNew)) Then
        Return ACTION_ID_DEALS_UD
      ElseIf (procId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagementNew)) Then
        Return ACTION_ID_DEALS_RI
      ElseIf (procId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring)) Then
        Return ACTION_ID_DEALS_RD2
      ElseIf (procId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization)) Then
        Return ACTION_ID_DEALS_RI2
      ElseIf (procId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor)) Then
        Return ACTION_ID_DEALS_UD2
      End If

      Return Guid.Empty

    End Function

#End Region


    ''' <summary>
    ''' Определяет мероприятие документа по процедуре и виду заявления
    ''' </summary>
    ''' <param name="docId">ид процедуры</param>
    ''' <param name="category">вид заявления</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ConvertFromIntToActionIdSelectedTypeOfProc(ByVal docId As Guid,
                                                                ByVal category As ClaimCategory) As Guid

      ' Nothing for a Guid is Guid.Empty, and that value is returned when the procedure matches
      ' none of the cases.
      Dim newId As Guid = Nothing

      Select Case (docId)
        ' Select Case compares docId with each GetGuid result in order; the procedures are grouped
        ' here, so the same category gives a different action id in each group.
        Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew),
             DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtorNew),
             DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagementNew)

          Select Case category
            Case ClaimCategory.UnequalCounter
              newId = ACTION_ID_DEALS_KP_FU
            ' Example: DebtRestructuring with PreferenceP2 ends up in the second group below and
            ' returns ACTION_ID_DEALS_OD_VU.
            Case ClaimCategory.PreferenceP2
              newId = ACTION_ID_DEALS_OD_FU
            Case ClaimCategory.PreferenceP3
              newId = ACTION_ID_DEALS_VU_FU
            ' Any other category value, including ones outside the named cases, selects the
            ' fictitious-bankruptcy action.
            Case Else
              newId = ACTION_ID_BANKRUPSY_FICTIOUS_DPO
          End Select

        Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring)

          Select Case category
            Case ClaimCategory.UnequalCounter
              newId = ACTION_ID_DEALS_KP_VU
            Case ClaimCategory.PreferenceP2
              newId = ACTION_ID_DEALS_OD_VU
            Case ClaimCategory.PreferenceP3
              newId = ACTION_ID_DEALS_VU_VU
            Case Else
              newId = ACTION_ID_BANKRUPSY_FICTIOUS_FBU
          End Select

        Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization),
             DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor)

          Select Case category
            Case ClaimCategory.UnequalCounter
              newId = ACTION_ID_DEALS_KP_FVU
            Case ClaimCategory.PreferenceP2
              newId = ACTION_ID_DEALS_OD_FVU
            Case ClaimCategory.PreferenceP3
              newId = ACTION_ID_DEALS_VU_FVU
            Case Else
              newId = ACTION_ID_BANKRUPSY_FICTIOUS_FBU
          End Select

      End Select

      Return newId

    End Function

    ''' <summary>
    ''' Возвращает сокращенное название процедуры для статистики
    ''' </summary>
    ''' <param name="docId">ид процедуры</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetLogAction(ByVal docId As Guid) As String

      ' One short label for each of the six procedures handled by the other lookups;
      ' GenerateReport skips analytics when the result is empty.
      Select Case (docId)
        Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)
          Return "КП"
        Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtorNew)
          Return "ОД"
        Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagementNew)
          Return "ВУ"
        Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring)
          Return "РД"
        Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization)
          Return "РИ"
        Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor)
          Return "УД"
      End Select

      ' Reached for observation and any other unlisted procedure.
      Return String.Empty

    End Function

  End Class

End Namespace
