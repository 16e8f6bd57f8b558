Option Strict Off

Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Reports
Imports OBVEVO.UIBase
Imports OBVEVO.RecipientsSerialization
Imports OBVEVO.Domain.CreditorMeetings.Document

Namespace CreditorClaims

Partial Public Class ActionDocumentForm
    Inherits System.Windows.Forms.Form

    Private _actionStatusId As System.Guid


    ''' <summary>
    ''' Кэш для доступа к данным ПБУ
    ''' </summary>
    Private ReadOnly Property ProcedureCache() As ManagerProcedureDS
        Get
            ' The first read fixes the cache from the ids at that moment. Ids changed later are
            ' not reflected.
            If _managerProcedureData Is Nothing Then
                _managerProcedureData = ManagerProcedureBO.GetById(_managerId, _procedureId, ObjectId)
            End If
            Return _managerProcedureData
        End Get
    End Property

    ''' <summary>
    ''' Получение объекта состояний АУ 
    ''' </summary>
    Private ReadOnly Property AMAState() As WorkspaceState
        Get
            ' The cast throws if the controller instance does not implement MainController.
            Return CType(AMABaseController.Instance, MainController).AMAState
        End Get
    End Property

    ''' <summary>
    ''' Возвращает выбранный документ.
    ''' </summary>
    Public ReadOnly Property GetSelectedDocument() As DocumentDS.DocumentRow
        Get
            If _documentRow Is Nothing Then
                ' The null-conditional chain yields no value if _state, StateT or CurrentItemT is
                ' Nothing, and then the property returns Nothing.
                Dim currentId As Guid? = _state?.StateT?.CurrentItemT?.Id
                If Not currentId.HasValue Then Return Nothing
                ' The result is not stored in _documentRow, so every read repeats the lookup. It
                ' returns Nothing when the document has no row.
                Return DocumentBO.GetById(_state.StateT.CurrentItemT.Id).Document.FirstOrDefault()
            End If
            Return _documentRow
        End Get
    End Property

    ''' <summary>
    ''' Конструктор
    ''' </summary>
    ''' <param name="manProcId">Идентификатор процедуры АУ</param>
    ''' <param name="frm">Форма на форму редактирования</param>
    Public Sub New(ByVal manProcId As Guid, ByVal managerId As Guid, ByVal procId As Guid, ByRef frm As Windows.Forms.Form, Optional ByVal showPanelDocs As Boolean = True, Optional ByVal deptId As Guid = Nothing, Optional frmRefreshAction As Action(Of ActionDocumentForm) = Nothing, Optional ByVal actionArguments As String = "")
        ' This must run first, because it creates tabProps and ctlParamGrid, which ApplyDpiScaling
        ' reads.
        Me.New()

        ' This sets the layout's design DPI to 336. With AutoScaleMode.Dpi, controls are scaled by
        ' the screen DPI divided by this value, so on a 96 DPI screen the factor is about 0.29.
        Me.AutoScaleDimensions = New System.Drawing.SizeF(336.0!, 336.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi

        ApplyDpiScaling()

        ' An omitted optional Guid arrives as Guid.Empty, so the status then defaults to the id
        ' converted from 1.
        If deptId = Guid.Empty Then deptId = OBVEVO.Common.Util.ConvertLongToGuid(1)

        _managerProcedureId = manProcId
        ' ManagerProcedure(0) throws when no row exists for manProcId.
        Dim manProc = ManagerProcedureBO.GetByManProcId(_managerProcedureId).ManagerProcedure(0)
        _managerId = manProc.manager_id
        _procedureId = manProc.procedure_id
        ObjectId = manProc.deptor_id
        ' The arguments named managerId and procId are stored as the action id and the document
        ' id. The manager and procedure ids come from the looked-up row instead.
        _actionId = managerId
        DocumentId = procId
        _actionStatusId = deptId
        ' ObjectId must already be assigned at this point.
        IgnoreBuildings = OBVEVO.Data.BO.DeptorBO.IsBuilder(ObjectId, Nothing)

        ' MailSender is ReadOnly and only this constructor assigns it, so it stays Nothing when
        ' the other constructor is used. The same holds for _onCompleted and DealJson.
        MailSender = New MailOutManager(Me, manProcId)
        _allowEdit = showPanelDocs

        ParentForm = frm
        _onCompleted = frmRefreshAction
        DealJson = actionArguments
        ' This depends on _managerProcedureId, which was set above.
        _projectGroup = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(_managerProcedureId)
    End Sub

    ''' <summary>
    ''' Конструктор
    ''' </summary>
    ''' <param name="frm">Форма на форму редактирования</param>
    Public Sub New(ByVal dificationId As Guid, ByVal manProcId As Guid, ByVal managerId As Guid, ByVal procId As Guid, ByVal actionId As Guid, ByRef frm As Windows.Forms.Form, Optional ByVal showPanelDocs As Boolean = True, Optional ByVal deptId As Guid = Nothing)
        Me.New()

        Me.AutoScaleDimensions = New System.Drawing.SizeF(336.0!, 336.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi

        ApplyDpiScaling()

        ' The arguments shift here: dificationId is the manager, manProcId is the procedure,
        ' managerId is the object, procId is the action and actionId is the document.
        _managerId = dificationId
        _procedureId = manProcId
        ObjectId = managerId

        If deptId = Guid.Empty Then deptId = OBVEVO.Common.Util.ConvertLongToGuid(1)
        ' This must follow the three assignments above. It throws when the triple matches no row.
        _managerProcedureId = ManagerProcedureBO.GetById(_managerId, _procedureId, ObjectId).ManagerProcedure(0).manproc_id
        _actionId = procId
        DocumentId = actionId
        _actionStatusId = deptId

        IgnoreBuildings = OBVEVO.Data.BO.DeptorBO.IsBuilder(ObjectId, Nothing)
        _allowEdit = showPanelDocs

        ParentForm = frm
        ' This relies on _managerProcedureId, which was resolved on the line above.
        _projectGroup = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(_managerProcedureId)
    End Sub


    ''' <summary>
    ''' Multiplies the tab header size and the grid row heights by _dpiScale, and does nothing when
    ''' the factor is exactly 1.0. The first fixed header row must be a MyColumnManagerRow, or the
    ''' DirectCast throws.
    ''' </summary>
    Private Sub ApplyDpiScaling()
        If Not _dpiScale.Equals(1.0) Then
            'Меняем размеры закладочных плошадок.

            Dim width = tabProps.ItemSize.Width
            Dim height = tabProps.ItemSize.Height

            ' The tab size is scaled from its current value, so each further call multiplies it
            ' again. The grid heights always start from 30 and don't compound. With Option Strict
            ' Off the Double results round to whole pixels: at a factor of 1.25 a height of 30
            ' becomes 37.5, which rounds to 38.
            tabProps.ItemSize = New Size(width * _dpiScale, height * _dpiScale)



            'Store a reference to the card's ColumnManagerRow.
            Dim columnManagerRowHeight As MyColumnManagerRow = DirectCast(Me.ctlParamGrid.Grid.FixedHeaderRows(0), MyColumnManagerRow)

            'Set the height of the heading row.
            columnManagerRowHeight.Height = 30 * _dpiScale

            'Set the Height of each of the card's data rows.
            Me.ctlParamGrid.Grid.DataRowTemplate.Height = 30 * _dpiScale

        End If


    End Sub


    ''' <summary>
    ''' Rebuilds the recipient list from scratch on each call, court first and then the debtor when
    ''' allowed, and replaces mailOutList. When no props row is found, mailOutList is left as it
    ''' was.
    ''' </summary>
    Private Sub SaveRecipients()
        Dim propsRow = FindPropsRow(Nothing)
        If propsRow IsNot Nothing Then

            Dim mailList As New List(Of RecipientsModel)
            Dim model = RecipientsBuilder.CreateCourtSummaryModel(_managerProcedureId)
            ' A Nothing model is skipped, so the list can end up empty and yield an empty array.
            If model IsNot Nothing Then mailList.Add(model)

            'Если подставлять отправку документа на должника то добавляем должника
            If RecipientsBuilder.CanShowDocument(DocumentId, _procedureId) Then
                'Добавляем должника на почту
                Dim deptorModel = RecipientsBuilder.CreateDebtorSummaryModel(ObjectId)
                If deptorModel IsNot Nothing Then mailList.Add(deptorModel)
            End If

            _generationContext.mailOutList = mailList.ToArray()

            ' The summary shown in the grid is derived from the array just stored, so both stay in
            ' step.
            propsRow.value = RecipientsBuilder.GetRecipientsSummary(_generationContext.mailOutList)
        End If

        ' This runs even when no props row was found. It marks every Props row unchanged,
        ' including the value written above, so that value does not count as a pending edit.
        ' _generationContext must not be Nothing here.
        _generationContext.paramCache.Props.AcceptChanges()
    End Sub

    ''' <summary>
    ''' getParamNum must be a valid data row index in the grid. It picks the row whose value seeds
    ''' the dialog. For an empty collection the preselected id is Guid.Empty.
    ''' </summary>
    Public Sub ApplyGuidSelection(ByVal headerText As String, ByVal selectingIds As ICollection(Of Guid), getParamNum As Int32)
        Dim dlgHost = New MasterDialogs(Me._generationContext, Me._generator, _managerProcedureId, Me._managerId, Me._procedureId, Me.ObjectId, getParamNum, Me.ctlParamGrid.Grid.DataRows(getParamNum).Cells("value").Value, Me.ctlParamGrid.Grid, False)
        Dim selectedItem = selectingIds.ElementAtOrDefault(0)
        dlgHost.SetList(headerText, selectedItem, selectingIds)
        ' The dialog is closed right after the list is set, and then the parameter cells are
        ' revalidated against the new value.
        dlgHost.Dialog.Close()
        Me.ValidateParamCells()
    End Sub

    ''' <summary>
    ''' This has the same steps as ApplyGuidSelection, so a change to one should be weighed against
    ''' the other.
    ''' </summary>
    Public Sub ApplyGuidSelectionCopy(ByVal headerText As String, ByVal selectingIds As ICollection(Of Guid), getParamNum As Int32)
        Dim dlgHost = New MasterDialogs(Me._generationContext, Me._generator, _managerProcedureId, Me._managerId, Me._procedureId, Me.ObjectId, getParamNum, Me.ctlParamGrid.Grid.DataRows(getParamNum).Cells("value").Value, Me.ctlParamGrid.Grid, False)
        Dim selectedItem = selectingIds.ElementAtOrDefault(0)
        dlgHost.SetList(headerText, selectedItem, selectingIds)
        dlgHost.Dialog.Close()
        Me.ValidateParamCells()
    End Sub

    Public Sub ApplyPrintMemberSelection(ByVal headerText As String, ByVal selectingModels As IList(Of PrintMemberInfo), getParamNum As Int32)
        Dim dlgHost = New MasterDialogs(Me._generationContext, Me._generator, _managerProcedureId, Me._managerId, Me._procedureId, Me.ObjectId, getParamNum, Me.ctlParamGrid.Grid.DataRows(getParamNum).Cells("value").Value, Me.ctlParamGrid.Grid, False)
        ' Unlike the Guid variants, this throws on an empty list instead of preselecting a
        ' default.
        Dim selectedItem = selectingModels(0)
        dlgHost.SetList(headerText, selectedItem, selectingModels)
        dlgHost.Dialog.Close()
        Me.ValidateParamCells()
    End Sub


    ''' <summary>
    ''' Returns a new array on each call. Several of these ids also appear in the group checks
    ''' below, so editing this list does not change them.
    ''' </summary>
    Private Function GetDocumentTypeIds() As Guid()
        Return {New Guid("{00000032-0000-0000-0000-000000000000}"),   'Назначение заседания комитета кредиторов
                New Guid("{00000036-0000-0000-0000-000000000000}"),   'Назначение внеочередного заседания комитета кредиторов
                New Guid("{0000004C-0000-0000-0000-000000000000}"),   'Рассмотрение отчета утвержденного арбитражным управляющим
                New Guid("{000000BA-0000-0000-0000-000000000000}"),   'Внесение изменений в реестр требований кредиторов
                New Guid("{000000BB-0000-0000-0000-000000000000}"),   'Подготовка повторных документов
                New Guid("{000000CF-0000-0000-0000-000000000000}"),   'Сообщение конкурсному кредитору документов перечисленных в п. 5 ст. 12 Закона о банкротстве
                New Guid("{000000D0-0000-0000-0000-000000000000}"),   'Сообщение собранию кредиторов документов финансово-экономического состояния должника
                New Guid("{000000DD-0000-0000-0000-000000000000}"),   'Сообщение конкурсному кредитору документов финансового анализа
                New Guid("{000001AD-0000-0000-0000-000000000000}"),   'Сообщение конкурсному кредитору отчета о своей деятельности
                New Guid("{000001AE-0000-0000-0000-000000000000}"),   'Сообщение собранию кредиторов отчета о своей деятельности
                New Guid("{000001B1-0000-0000-0000-000000000000}"),   'Сообщение собранию кредиторов отчета о своей деятельности
                New Guid("{000001B2-0000-0000-0000-000000000000}"),   'Сообщение собранию кредиторов отчета о своей деятельности
                New Guid("{000001B3-0000-0000-0000-000000000000}"),   'Сообщение собранию кредиторов отчета о своей деятельности
                New Guid("{000001B4-0000-0000-0000-000000000000}"),   'Сообщение собранию кредиторов отчета о своей деятельности
                New Guid("{000001BC-0000-0000-0000-000000000000}"),   'Сообщение кредитору текста обращения
                New Guid("{000001CD-0000-0000-0000-000000000000}"),   'Сообщение в комитет кредиторов документов финансового анализа
                New Guid("{0000006B-0000-0000-0000-000000000000}"),   'Рассмотрение Плана внешнего управления
                New Guid("{0000006C-0000-0000-0000-000000000000}"),   'Рассмотрение отчета временного управляющего
                New Guid("{000000A3-0000-0000-0000-000000000000}"),   'Ходатайство о продлении отсрочки исполнения обязанностей по подаче заявления о признании должника банкротом
                New Guid("{000001BF-0000-0000-0000-000000000000}")}   'Объединение заявлений по делу

    End Function

    ''' <summary>
    ''' Код действий после которых необходимо поменять состояние АУ
    ''' </summary>
    Private Function IsCurrentItemInGroupOne() As Boolean
        'проверяем что событие произошло на закладке состояний АУ после отбора кредиторов
        If _state Is Nothing OrElse _state.StateT Is Nothing OrElse _state.StateT.CurrentItemT Is Nothing Then Return False
        ' Matching is by exact id, and each call builds a new array.
        Dim commandId As Guid = _state.StateT.CurrentItemT.Id

        'Оповещение и сообщение в комитет не попадают под код, так как там разный порядок открытия диалогов.
        Return {New Guid("{0000004C-0000-0000-0000-000000000000}"),   'Рассмотрение отчета утвержденного арбитражным управляющим
                New Guid("{0000006D-0000-0000-0000-000000000000}"),   'Подготовка документов на собрание кредиторов
                New Guid("{00000032-0000-0000-0000-000000000000}"),   'Назначение заседания комитета кредиторов
                New Guid("{0000006B-0000-0000-0000-000000000000}"),   'Рассмотрение Плана внешнего управления
                New Guid("{000001CD-0000-0000-0000-000000000000}"),   'Сообщение в комитет кредиторов документов финансового анализа
                New Guid("{000001B3-0000-0000-0000-000000000000}"),   'Сообщение собранию кредиторов отчета о своей деятельности
                New Guid("{000001B4-0000-0000-0000-000000000000}")}.Contains(commandId)   'Сообщение собранию кредиторов отчета о своей деятельности
    End Function

    ''' <summary>
    ''' Код действий после которых мы не меняем состояние АУ, состояние меняем при работе с актом
    ''' </summary>
    Private Function IsCurrentItemInGroupTwo() As Boolean
        ' Returns False when there is no current item, the same as the other group checks.
        If _state Is Nothing OrElse _state.StateT Is Nothing OrElse _state.StateT.CurrentItemT Is Nothing Then Return False
        Dim commandId As Guid = _state.StateT.CurrentItemT.Id
        Return {New Guid("{000001B7-0000-0000-0000-000000000000}"),   'Сообщение собранию кредиторов проекта плана реструктуризации долгов
                New Guid("{000000D8-0000-0000-0000-000000000000}")}.Contains(commandId)  'Сообщение собранию кредиторов плана реструктуризации долгов гражданина
    End Function

    ''' <summary>
    ''' Возвращает стоит ли показывать панель дополнительных кнопок.
    ''' </summary>
    Private Function IsCurrentItemInGroupThree() As Boolean
        If _state Is Nothing OrElse _state.StateT Is Nothing OrElse _state.StateT.CurrentItemT Is Nothing Then Return False
        Dim commandId As Guid = _state.StateT.CurrentItemT.Id

        ' Several ids carry the same label. Each must stay listed, because only the exact id is
        ' matched.
        Return {New Guid("{000000D9-0000-0000-0000-000000000000}"),   'Сообщение в Министерство финансов РФ документов, перечисленных в п. 5 ст. 12 Закона о банкротстве
                New Guid("{000028F3-0000-0000-0000-000000000000}"),   'Сообщение в Министерство финансов РФ документов, перечисленных в п. 5 ст. 12 Закона о банкротстве
                New Guid("{0000286F-0000-0000-0000-000000000000}"),   'Сообщение в Министерство финансов РФ документов, перечисленных в п. 5 ст. 12 Закона о банкротстве
                New Guid("{000028E1-0000-0000-0000-000000000000}"),   'Сообщение в Министерство финансов РФ документов, перечисленных в п. 5 ст. 12 Закона о банкротстве
                New Guid("{000028FE-0000-0000-0000-000000000000}")}.Contains(commandId)   'Сообщение в Министерство финансов РФ документов, перечисленных в п. 5 ст. 12 Закона о банкротстве
    End Function

    ''' <summary>
    ''' Возвращает стоит ли показывать панель дополнительных кнопок.
    ''' </summary>
    Private Function IsCurrentItemInGroupFour() As Boolean
        If _state Is Nothing OrElse _state.StateT Is Nothing OrElse _state.StateT.CurrentItemT Is Nothing Then Return False
        Dim commandId As Guid = _state.StateT.CurrentItemT.Id

        ' Every id here is also in GetDocumentTypeIds.
        Return {New Guid("{000000BA-0000-0000-0000-000000000000}"),  'Внесение изменений в реестр требований кредиторов
                New Guid("{000000BB-0000-0000-0000-000000000000}"),   'Подготовка повторных документов
                New Guid("{000000CF-0000-0000-0000-000000000000}"),   'Сообщение конкурсному кредитору документов перечисленных в п. 5 ст. 12 Закона о банкротстве
                New Guid("{000001BC-0000-0000-0000-000000000000}"),  'Сообщение кредитору текста обращения
                New Guid("{000000DD-0000-0000-0000-000000000000}")}.Contains(commandId)   'Сообщение конкурсному кредитору документов финансового анализа
    End Function

    ''' <summary>
    ''' Возвращает стоит ли скрывать отправку в первую очередь
    ''' </summary>
    Private Function IsIoManagerProcedure() As Boolean
        ' Returns False when no row exists for the procedure.
        Dim managerProcedure As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(_managerProcedureId).ManagerProcedure.FirstOrDefault
        If managerProcedure IsNot Nothing Then
            Return managerProcedure.is_iomanager
        End If
        Return False
    End Function

    Private Function HasTypeOneAccount() As Boolean
        ' True if any account row has type 1, and False for a debtor with no accounts. The loop
        ' does not stop at the first match.
        Dim deptorAccounts As DeptorAccountDS = DeptorAccountBO.GetByDeptorId(ObjectId)
        Dim hasAccount As Boolean = False
        If deptorAccounts.DeptorAccount.Count > 0 Then
            For Each deptorAccount As DeptorAccountDS.DeptorAccountRow In deptorAccounts.DeptorAccount
                ' Rows with a null account_type are skipped before account_type is read.
                If deptorAccount.Isaccount_typeNull = False Then
                    If deptorAccount.account_type = 1 Then
                        hasAccount = True
                    End If
                End If
            Next
        End If
        Return hasAccount
    End Function


    ''' <summary>
    ''' Возвращает Нужно ли возвращать шаблон письма отказа кредитору вместо шаблона письма о разъяснении
    ''' </summary>
    Private Function IsSpecialDocumentType() As Boolean
        Dim need As Boolean = False
        ' True only for the three ids converted from 10610, 10613 and 10614.
        If DocumentId = OBVEVO.Common.Util.ConvertLongToGuid(10610) Or DocumentId = OBVEVO.Common.Util.ConvertLongToGuid(10613) Or DocumentId = OBVEVO.Common.Util.ConvertLongToGuid(10614) Then
            need = True
        End If
        Return need
    End Function

    ''' <summary>
    ''' The groups are not exclusive. The id ending in 1D0 is in both this group and group six, so
    ''' an item can satisfy more than one check.
    ''' </summary>
    Private Function IsCurrentItemInGroupFive() As Boolean
        Dim state As Boolean = True
        ' The initial True is never returned: either this line returns False or the Contains
        ' result replaces it.
        If _state Is Nothing OrElse _state.StateT Is Nothing OrElse _state.StateT.CurrentItemT Is Nothing Then Return False
        Dim commandId As Guid = _state.StateT.CurrentItemT.Id
        state = New Guid() {New Guid("{0000009E-0000-0000-0000-000000000000}"),  'Включение в реестр требований кредиторов 
                                                         New Guid("{000001C6-0000-0000-0000-000000000000}"),   'Находка
                                                         New Guid("{000001C5-0000-0000-0000-000000000000}"),   'Не выявлено имущество, подлежащее продаже
                                                         New Guid("{000001CA-0000-0000-0000-000000000000}"),   'Сообщение об освобождении от ответственности за непроведение собрания кредиторов
                                                         New Guid("{000001CC-0000-0000-0000-000000000000}"),   'Сообщение об освобождении от ответственности за неподачу заявления должника в соответствии с пунктом 4 статьи 213.4 Закона о банкротстве
                                                         New Guid("{000001D0-0000-0000-0000-000000000000}"),   'Сообщение об освобождении от ответственности за непризнание должника банкротом
                                                         New Guid("{000001C9-0000-0000-0000-000000000000}"),   'Сообщение об освобождении от ответственности за упразднение комитета кредиторов
                                                         New Guid("{000001CB-0000-0000-0000-000000000000}"),   'Сообщение об освобождении от ответственности за неподачу заявления об уточнении сведений относительно платежеспособности гражданина в случае, предусмотренном пунктом 4 статьи 213.4 Закона о банкротстве
                                                         New Guid("{000028CC-0000-0000-0000-000000000000}"),   'Сообщение об освобождении от ответственности за неподачу заявления должника в соответствии с пунктом 4.2 статьи 213.4 Закона о банкротстве
                                                         New Guid("{000001B0-0000-0000-0000-000000000000}"),   'Сообщение заявителю содержания заявления об уточнении сведений относительно платежеспособности гражданина-должника в случае оставления без движения заявления об утверждении плана реструктуризации долгов гражданина-должника
                                                         New Guid("{000001AC-0000-0000-0000-000000000000}"),   'Сообщение заявителю содержания заявления должника в случае оставления без движения заявления об утверждении плана реструктуризации долгов гражданина-должника
                                                         New Guid("{0000290E-0000-0000-0000-000000000000}"),   'Сообщение заявителю содержания заявления должника в случае оставления без движения заявления об утверждении плана реструктуризации долгов гражданина-должника
                                                         New Guid("{0000292E-0000-0000-0000-000000000000}"),   'Сообщение заявителю содержания заявления должника в случае оставления без движения заявления об утверждении плана реструктуризации долгов гражданина-должника
                                                         New Guid("{000001DB-0000-0000-0000-000000000000}"),   'Сообщение об освобождении от ответственности за неподачу заявления должника в соответствии с пунктом 9 статьи 213.4 Закона о банкротстве
                                                         New Guid("{000001A8-0000-0000-0000-000000000000}"),   'Ходатайство об отстранении арбитражного управляющего
                                                         New Guid("{00000052-0000-0000-0000-000000000000}"),   'Ходатайство об освобождении арбитражного управляющего
                                                         New Guid("{00000033-0000-0000-0000-000000000000}"),   'Ходатайство о назначении нового арбитражного управляющего
                                                         New Guid("{0000002F-0000-0000-0000-000000000000}"),   'Ходатайство об утверждении арбитражного управляющего
                                                         New Guid("{000001A9-0000-0000-0000-000000000000}"),  'Сообщение гражданину-должнику в случае оставления без движения заявления об утверждении плана реструктуризации долгов гражданина
                                                         New Guid("{000001AF-0000-0000-0000-000000000000}"),   'Сообщение заявителю содержания заявления должника в случае оставления без движения заявления об утверждении плана реструктуризации долгов гражданина-должника
                                                         New Guid("{000001A7-0000-0000-0000-000000000000}"),   'Сообщение названным в заявлении лицам о признании должника банкротом
                                                         New Guid("{000001D7-0000-0000-0000-000000000000}"),   'Сообщение заявителю содержания заявления об уточнении сведений относительно платежеспособности гражданина-должника в случае оставления без движения заявления об утверждении плана реструктуризации долгов гражданина-должника
                                                         New Guid("{0000290C-0000-0000-0000-000000000000}"),   'Сообщение заявителю содержания заявления должника в случае оставления без движения заявления об утверждении плана реструктуризации долгов гражданина-должника
                                                         New Guid("{0000292C-0000-0000-0000-000000000000}"),   'Сообщение заявителю содержания заявления должника в случае оставления без движения заявления об утверждении плана реструктуризации долгов гражданина-должника
                                                         New Guid("{000001D6-0000-0000-0000-000000000000}"),   'Сообщение заявителю содержания заявления об уточнении сведений относительно платежеспособности гражданина-должника в случае оставления без движения заявления об утверждении плана реструктуризации долгов гражданина-должника
                                                         New Guid("{0000019D-0000-0000-0000-000000000000}"),   'Сообщение собранию кредиторов, плана реструктуризации долгов гражданна
                                                         New Guid("{000001DC-0000-0000-0000-000000000000}")}.Contains(commandId) 'Сообщение об освобождении от ответственности за неподачу заявления об уточнении сведений относительно платежеспособности гражданина в случаях, предусмотренных пунктом 9 статьи 213.4 Закона о банкротстве
        Return state
    End Function

    ''' <summary>
    ''' Shares an id with group five, so callers checking groups in sequence see the first match.
    ''' </summary>
    Private Function IsCurrentItemInGroupSix() As Boolean
        Dim state As Boolean = True
        If _state Is Nothing OrElse _state.StateT Is Nothing OrElse _state.StateT.CurrentItemT Is Nothing Then Return False
        Dim commandId As Guid = _state.StateT.CurrentItemT.Id
        state = New Guid() {New Guid("{000001D0-0000-0000-0000-000000000000}"),   'Сообщение об освобождении от ответственности за непризнание должника банкротом
                                                         New Guid("{000001DF-0000-0000-0000-000000000000}"),   'Сообщение должника об упрощенной процедуре банкротства и мировом соглашении в случаях, предусмотренных пунктом 5 статьи 229.4 Закона о банкротстве"
                                                         New Guid("{0000292F-0000-0000-0000-000000000000}"),  'Сообщение должника об упрощенной процедуре банкротства и мировом соглашении в случаях, предусмотренных пунктом 5 статьи 229.4 Закона о банкротстве"
                                                         New Guid("{0000290F-0000-0000-0000-000000000000}"),  'Сообщение должника об упрощенной процедуре банкротства и мировом соглашении в случаях, предусмотренных пунктом 5 статьи 229.4 Закона о банкротстве"
                                                         New Guid("{000001DE-0000-0000-0000-000000000000}"),  'Сообщение должника об упрощенной процедуре банкротства и мировом соглашении в случаях, предусмотренных пунктом 5 статьи 229.4 Закона о банкротстве"
                                                         New Guid("{000028CB-0000-0000-0000-000000000000}"),   'Сообщение ГП НО о включении проведения конкурсных производств в случаях, предусмотренных абзацем вторым пункта 3 статьи 227 Закона о банкротстве
                                                         New Guid("{0000290D-0000-0000-0000-000000000000}"), 'Сообщение ГП НО о включении проведения конкурсных производств в случаях, предусмотренных абзацем вторым пункта 3 статьи 227 Закона о банкротстве
                                                         New Guid("{0000292D-0000-0000-0000-000000000000}")}.Contains(commandId)   'Сообщение ГП НО о включении проведения конкурсных производств в случаях, предусмотренных абзацем вторым пункта 3 статьи 227 Закона о банкротстве
        Return state
    End Function

    Private Function IsCurrentItemInGroupSeven() As Boolean
        Dim state As Boolean = True
        If _state Is Nothing OrElse _state.StateT Is Nothing OrElse _state.StateT.CurrentItemT Is Nothing Then Return False
        Dim commandId As Guid = _state.StateT.CurrentItemT.Id
        ' These ids share labels with group eight but differ from them, so groups seven and eight
        ' do not overlap.
        state = New Guid() {New Guid("{0000297C-0000-0000-0000-000000000000}"), 'Отчет НФТ
                                                         New Guid("{00002949-0000-0000-0000-000000000000}"), 'ЗНФТ
                                                         New Guid("{0000297B-0000-0000-0000-000000000000}")}.Contains(commandId) 'Список изменений НФТ
        Return state
    End Function

    Private Function IsCurrentItemInGroupEight() As Boolean
        Dim state As Boolean = True
        If _state Is Nothing OrElse _state.StateT Is Nothing OrElse _state.StateT.CurrentItemT Is Nothing Then Return False
        Dim commandId As Guid = _state.StateT.CurrentItemT.Id
        ' The labels repeat those of group seven with different ids. Matching depends only on the
        ' id, not the label.
        state = New Guid() {New Guid("{00002956-0000-0000-0000-000000000000}"), 'Протокол комитета кредиторов
                                                         New Guid("{000027B1-0000-0000-0000-000000000000}"), 'Отчет НФТ
                                                         New Guid("{0000298B-0000-0000-0000-000000000000}"), 'ЗНФТ
                                                         New Guid("{0000298C-0000-0000-0000-000000000000}")}.Contains(commandId) 'Список изменений НФТ
        Return state
    End Function

End Class

End Namespace
