' Part of the action-editing form that loads the template-document parameters, the document
' archive and the action's own fields and deadline. ReloadParamGrid works only while the documents
' tab is selected. It rebuilds a document generator for the current template and merges its
' parameters into the parameter cache of the shared generation context. It then adds extra rows
' the template calls for and binds the visible rows to the parameter grid. BindActionView fills
' the action fields from the first action and view rows and arranges the tabs by whether documents
' exist. It then runs ApplyDeadlineMode before ValidateInputs, because validation reads the
' read-only state that the deadline mode sets.
Imports OBVEVO.Common
Imports OBVEVO.Common.CS
Imports OBVEVO.Common.MoneyConverter
Imports OBVEVO.Common.ProgressInfo
Imports OBVEVO.Common.Util
Imports OBVEVO.Data.Enterprise.BindingHelper

Imports OBVEVO.Data.ParamCacheProvider
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.Data.ParamResConverter
Imports OBVEVO.Data

Imports AMA.Analytics
Imports AMA.AuditLogs
Imports OBVEVO.Data.Enterprise
Imports OBVEVO.ManagerTask
Imports GARTARO.Domain
Imports OBVEVO.Util
Imports OBVEVO.Common.CS.AppCommands
Imports OBVEVO.UIBase
Imports OBVEVO.Interop
Imports OBVEVO.UserPermission
Imports OBVEVO.ProcedureStatus
Imports OBVEVO.MonitoringProcedures.CreditorClaim
Imports OBVEVO.MonitoringProcedures.Common.UserConfig
Imports OBVEVO.Common.CS.DSRowTemplate

Namespace ManagerProcedureForms
Partial Public Class ActionEditForm
    Inherits Form


#Region "Вопрос"


    ''' <summary>
    ''' Обновляет содержание вкладки Документы
    ''' </summary>
    Private Sub ReloadParamGrid()

        ' When another tab is selected, nothing is loaded and _isLoaded is set True. After a load
        ' on this tab it is set False.
        If tabProps.SelectedTab Is tabDoc Then

            ' The context is reset and the old generator dropped before each load, so parameters
            ' of a previously selected template don't carry over. The state is refreshed so the id
            ' read below matches the current selection.
            _generationContext.Reinit()
            _generator = Nothing
            State.StateT.Refresh()

            ' StartLoading is paired with the EndLoading call after the grid's DataLoad further
            ' down.
            ctlParamGrid.StartLoading()

            ' With no current item the grid and the copy-file box are hidden instead (Else
            ' branch).
            If State.State.CurrentItem IsNot Nothing Then

                ' The Finally block restores the default cursor whether loading succeeds or
                ' throws.
                Cursor.Current = Cursors.WaitCursor

                Try

                    ' Загрузка шаблонного документа

                    Dim docId As Guid = State.StateT.CurrentItemT.Id

                    ' The call takes the Guid id converted to a long. When it returns True, no
                    ' parameters are shown: the copy and mail-out options are hidden and the cache
                    ' is emptied.
                    If (DocumentActions2.OpenDocumentForRequest(OBVEVO.Common.Util.ConvertGuidToLong(docId), Me.AMAState)) Then
                        cbCopyFile.Visible = False
                        cbMailOut.Visible = False
                        _generationContext.paramCache.Clear()
                        ctlParamGrid.Visible = False
                    Else

                        ctlParamGrid.Visible = True
                        ' Only the first document row restores the saved copy_file flag. With no
                        ' rows the checkbox keeps its previous state.
                        Dim doc = DocumentBO.GetById(docId)

                        If doc.Document.Count > 0 Then
                            cbCopyFile.Checked = doc.Document(0).copy_file
                        End If

                        _generationContext.paramCache.Clear()

                        ' True only for the four listed assembly section names. IIf returns
                        ' Object, which is converted to Boolean, and the result becomes the
                        ' generator's last argument.
                        Dim AddCrTransfer As Boolean =
                           IIf(Me.AMAState.CurrentSection = "AssemblyCreditorSection" _
                               OrElse Me.AMAState.CurrentSection = "AssemblyCommitteeCreditorSection" _
                               OrElse Me.AMAState.CurrentSection = "AssemblyWorkerSection" _
                               OrElse Me.AMAState.CurrentSection = "AssemblyDevelopers", True, False)

                        ' The generator is keyed by the template id plus the procedure, manager,
                        ' context, action and folder ids of this form.
                        _generator = New OBVEVO.Reports.DocumentGenerator(docId, _procedureId, _managerId, _procedureId2, ContextId, _actionId, FolderId, False, AddCrTransfer)

                        ' PrepareParameters fills _generator.Params. Merging it into the
                        ' just-cleared cache leaves only this template's parameters before the
                        ' extra rows below are added.
                        _generator.PrepareParameters(docId)
                        _generationContext.paramCache.Merge(_generator.Params)

                        'добавляем проблемных должников
                        Me._hiddenProps = _generationContext.paramCache.Props.Where(Function(w) w.dataname = "problem_debtors").ToList
                        ' The flag is raised here when at least one problem_debtors row exists.
                        ' This method never sets it back to False.
                        If _hiddenProps.Count > 0 Then
                            _hasLinkedDocs = True
                        End If

                        'добавляем параметр: Предыдущий  № ранее оформленного протокола
                        Me._selectedPropsRow = _generationContext.paramCache.Props.FirstOrDefault(Function(w) w.dataname = "prev_protocol")
                        'Предыдущий от (Дата ранее оформленного протокола)
                        Me._editingPropsRow = _generationContext.paramCache.Props.FirstOrDefault(Function(w) w.dataname = "prev_protocol_date")
                        'в % голосов
                        Me._originalPropsRow = _generationContext.paramCache.Props.FirstOrDefault(Function(w) w.dataname = "prev_protocol_percent")

                        ' Copies of the found rows' values (ItemArray) are appended to
                        ' _internalData.Props, while the originals stay in the cache. A parameter
                        ' missing from the template is simply skipped.
                        If _selectedPropsRow IsNot Nothing Then
                            _internalData.Props.Rows.Add(_selectedPropsRow.ItemArray)
                        End If

                        If _editingPropsRow IsNot Nothing Then
                            _internalData.Props.Rows.Add(_editingPropsRow.ItemArray)
                        End If

                        If _originalPropsRow IsNot Nothing Then
                            _internalData.Props.Rows.Add(_originalPropsRow.ItemArray)
                        End If

                        ' A row is added only when the template has spouse_debtor_info but no
                        ' spouse_debtor row. Its fields come from the first record returned for
                        ' the fixed parameter id, with a fixed caption and the placeholder value
                        ' "Выбрать…". If that fails, the error is logged and the load goes on
                        ' without the row.
                        If NeedsSpouseParam() Then
                            Try
                                Dim docParams As ParamsDS = ParamBO.GetByParamId(New Guid("{00000333-0000-0000-0000-000000000000}"))
                                'Создаем строку с параметром супруга
                                _generationContext.paramCache.Props.AddPropsRow(ItemId,
                                               docParams.Params(0).datasource, docParams.Params(0).dataname,
                                                   "Супруг", docParams.Params(0).type, "Выбрать…", docParams.Params(0).param_id,
                                                   True, True)
                            Catch ex As Exception
                                _log.ErrorFormat("Ошибка при добавлении параметра супруга в список параметров", ex)
                            End Try
                        End If

                        ' Same pattern for a template with debtor_list but no debtors row.
                        ' _hasRequestDataParam becomes True only if the row was added, and it is
                        ' not reset here.
                        If NeedsRequestDataParam() Then
                            Try
                                Dim docParams As ParamsDS = ParamBO.GetByParamId(New Guid("{00000334-0000-0000-0000-000000000000}"))
                                'Создаем строку с параметром
                                _generationContext.paramCache.Props.AddPropsRow(ItemId,
                                                docParams.Params(0).datasource, docParams.Params(0).dataname,
                                                    "Данные из запроса", docParams.Params(0).type, "Выбрать…", docParams.Params(0).param_id,
                                                    True, True)

                                _hasRequestDataParam = True
                            Catch ex As Exception
                                _log.ErrorFormat("Ошибка при добавлении параметра данные из запроса в список параметров", ex)
                            End Try
                        End If

                        ' These flags are computed after the extra rows are added, so they see the
                        ' final cache. Each is True when at least one row with the given dataname
                        ' exists.
                        _hasSpouseParam = _generationContext.paramCache.Props.Any(Function(w) w.dataname = "problem_debtors")
                        _hasRequestParam = _generationContext.paramCache.Props.Any(Function(w) w.dataname = "supervisory_authority")

                        _hasOtherParam = _generationContext.paramCache.Props.Any(Function(w) w.dataname = TemplateParamNames.TransferDebtor_Param)

                        ' A non-blank _contextName is deserialized as a deal when the template has
                        ' a deal_sum row. The contract sum gets "." replaced by "," and is
                        ' formatted as currency only if it parses under the current culture. For
                        ' example, "1500.50" becomes "1500,50", which parses as 1500.5 where the
                        ' comma is the decimal separator. An unparseable or empty sum leaves the
                        ' row unchanged.
                        If Not String.IsNullOrWhiteSpace(_contextName) Then
                            Dim pr = OBVEVO.Reports.BO.PropsBO.FindPropsRow(_generationContext.paramCache.Props, "deal_sum")
                            If pr IsNot Nothing Then
                                Dim deal = Newtonsoft.Json.JsonConvert.DeserializeObject(Of OBVEVO.Domain.Deals.Сделки)(_contextName)
                                If Not String.IsNullOrEmpty(deal.Договор.Сумма) Then
                                    deal.Договор.Сумма = deal.Договор.Сумма.Replace(".", ",")
                                    Dim dblDealSumm As Double = 0
                                    If Double.TryParse(deal.Договор.Сумма, dblDealSumm) Then
                                        pr.value = StringUtils.FormatCurrency(Double.Parse(deal.Договор.Сумма))
                                    End If
                                End If
                            End If
                        End If

                        ' The grid shows only rows with visible=True, ordered by datasource then
                        ' dataname. Hidden rows stay in the cache for generation.
                        _generationContext.paramCache.Props.DefaultView.RowFilter = "visible=True"
                        _generationContext.paramCache.Props.DefaultView.Sort = "datasource,dataname"

                        ' RefreshView runs after EndLoading so the grid redraws with the bound
                        ' view.
                        ctlParamGrid.DataLoad(_gridSettings, _uiController, _generationContext.paramCache.Props.DefaultView, False)
                        ctlParamGrid.EndLoading()
                        ctlParamGrid.RefreshView()

                        ' Определение Видимости списка параметров
                        Dim bParamVisible As Boolean
                        ' The grid needs at least one cache row. CurrentItem was already checked
                        ' above, so on this path only the row count decides.
                        bParamVisible = (_generationContext.paramCache.Props.Count > 0) AndAlso
                            ((State.State.CurrentItem IsNot Nothing) OrElse (Not (State.StateT.CurrentItemT.Kind = OBVEVO.Data.DBCommon.DocumentType.Report)))

                        ctlParamGrid.Visible = bParamVisible
                        cbCopyFile.Visible = bParamVisible
                        ' The mail-out option is shown even when the parameter grid is hidden.
                        cbMailOut.Visible = True
                    End If

                    ' The signature option is offered when the template's long id is in _paramIds
                    ' or a prev_protocol_date row was found.
                    If _paramIds.Contains(OBVEVO.Common.Util.ConvertGuidToLong(docId)) OrElse _editingPropsRow IsNot Nothing Then
                        ' The first manager row is read. With a stored signature image the box is
                        ' checked and enabled; without one it is visible but unchecked and
                        ' disabled.
                        If ManagerBO.GetById(_managerId).Manager(0).Issign_imageNull = False Then
                            cbAddManagerSign.Checked = True

                            cbAddManagerSign.Visible = True
                            cbAddManagerSign.Enabled = True
                        Else
                            cbAddManagerSign.Checked = False
                            cbAddManagerSign.Visible = True
                            cbAddManagerSign.Enabled = False
                        End If
                    Else
                        ' Otherwise the box is hidden and unchecked, so no signature is requested.
                        cbAddManagerSign.Checked = False
                        cbAddManagerSign.Visible = False
                    End If

                Catch fnge As OBVEVO.Reports.FileNotFoundGenerationException

                    ' A missing template file disables Open and is only logged. An
                    ' ApplicationException also shows its message to the user. Other exception
                    ' types propagate after the cursor is reset.
                    btnOpen.Enabled = False
                    _log.Error(fnge.ToString)
                Catch ex As ApplicationException

                    btnOpen.Enabled = False
                    _log.Error(ex.ToString)
                    Alert.Warning(Me, ex.Message)

                Finally

                    Cursor.Current = Cursors.Default
                End Try
            Else
                ctlParamGrid.Visible = False
                cbCopyFile.Visible = False
            End If

            _isLoaded = False

        Else

            _isLoaded = True

        End If

    End Sub

    ''' <summary>
    ''' Returns True only when spouse_debtor_info is present and spouse_debtor is absent, so the
    ''' spouse row is not added when the template already has one.
    ''' </summary>
    Private Function NeedsSpouseParam() As Boolean
        If _generationContext.paramCache.Props.FirstOrDefault(Function(w) w.dataname = "spouse_debtor_info") IsNot Nothing Then
            If _generationContext.paramCache.Props.FirstOrDefault(Function(w) w.dataname = "spouse_debtor") Is Nothing Then
                Return True
            End If
        End If
        Return False
    End Function


    ''' <summary>
    ''' Returns True only when debtor_list is present and debtors is absent, so the request-data row
    ''' is not added twice.
    ''' </summary>
    Private Function NeedsRequestDataParam() As Boolean
        If _generationContext.paramCache.Props.FirstOrDefault(Function(w) w.dataname = "debtor_list") IsNot Nothing Then
            If _generationContext.paramCache.Props.FirstOrDefault(Function(w) w.dataname = "debtors") Is Nothing Then
                Return True
            End If
        End If

        Return False
    End Function


    ''' <summary>
    ''' Puts the table's rows in the order of the sort expression, in place, because the archive
    ''' grid reads the table itself; the rows keep their state, or take the table's accepted state.
    ''' </summary>
    Friend Shared Sub SortTable(table As DataTable, sortExpression As String, acceptChanges As Boolean)
        ' Clone copies the schema and constraints but no rows, so it serves as a scratch table.
        Dim sortedRows As DataTable = table.Clone()
        ' An empty filter keeps every row, and the Deleted state is included so deleted rows are
        ' reordered too rather than lost. ImportRow keeps each row's RowState and its original and
        ' current values.
        For Each row As DataRow In table.Select(String.Empty, sortExpression, DataViewRowState.CurrentRows Or DataViewRowState.Deleted)
            sortedRows.ImportRow(row)
        Next
        ' The table is emptied and refilled from the sorted copy, so the same table object ends up
        ' with its rows in the new order.
        table.Rows.Clear()
        For Each row As DataRow In sortedRows.Rows
            table.ImportRow(row)
        Next
        ' Accepting changes here commits added and modified rows and removes the deleted ones.
        If acceptChanges Then
            table.AcceptChanges()
        End If
    End Sub

    Private Sub LoadArchive()
        ' The archive list is keyed by procedure and action. The grid is bound to its
        ' DocumentArchive table, after which the toolbar state is refreshed.
        _archiveData = DocumentArchiveBO.GetListByKeys(_procedureId, _actionId)
        ctlArchiveGrid.DataSource = _archiveData.DocumentArchive

        UpdateToolBarState()
    End Sub
#End Region

#Region "Документы и рассылка"

    ''' <summary>
    ''' If a document-props row is found, its value becomes a text description of the current
    ''' mail-out list. The continue-reason row, if found, gets ContinueReasonText.
    ''' </summary>
    Private Sub ApplyRecipientValues()
        Dim pr = Me.FindDocumentProps(Nothing)
        If pr IsNot Nothing Then
            pr.value = RecipientsBuilder.DescribeRecipients(_generationContext.mailOutList)
            ' Сохраняем изменения, иначе при выборе документа замена не будет выполняться
            _generationContext.paramCache.Props.AcceptChanges()
        End If

        Dim tSpouse = Me.FindContinueReasonProps(Nothing)
        If tSpouse IsNot Nothing Then
            tSpouse.value = ContinueReasonText
            ' Сохраняем изменения, иначе при выборе документа замена не будет выполняться
            _generationContext.paramCache.Props.AcceptChanges()
        End If
    End Sub

    ''' <summary>
    ''' The archive is loaded before the recipient and reason values are written.
    ''' </summary>
    Private Sub LoadArchiveAndProps()
        LoadArchive()
        ApplyRecipientValues()
    End Sub

    Private Sub BindActionView()
        Dim actionRow As ActionDS.ActionRow
        Dim canEdit, isSpecial As Boolean

        ' With a font taller than 14 pixels, the deadline description moves below the deadline
        ' box. The done-date box narrows by 20 and shifts right by 20, so its right edge stays in
        ' place.
        If lblDeadlineDescription.Font.Height > 14 Then
            lblDeadlineDescription.Location = New Point(lblDeadlineDescription.Location.X, txtDeadline.Location.Y + txtDeadline.Height + 1)
            txtDate_Done.Width -= 20
            txtDate_Done.Location = New Point(txtDate_Done.Location.X + 20, txtDate_Done.Location.Y)
        End If
        ' The label spans the panel minus its left offset taken on both sides.
        lblDeadlineDescription.Size = New Size(Panel20.Width - lblDeadlineDescription.Location.X * 2, lblDeadlineDescription.Height)

        ' Reads the first rows of the action and view data, which must each hold at least one row.
        ' The action row is tied to this form's procedure.
        actionRow = _actionData.Action(0)
        actionRow.manproc_id = _procedureId
        _viewActionRow = _viewActionData.ViewMngProcAction(0)

        txtName.Text = DBCommon.StringDBValue(actionRow, "name", DBCommon.DBTypeEnum.String)
        chkDone.Checked = DBCommon.BoolDBValue(_viewActionRow, "a_done")

        ' Editing is allowed by default. In ProPlus mode it depends on the Update permission of
        ' the current user for the project group.
        canEdit = True
        If OBVEVO.Common.Common.g_IsProPlus Then
            canEdit = GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Update)
        End If
        chkDone.Enabled = canEdit
        chkHided.Checked = DBCommon.BoolDBValue(_viewActionRow, "a_is_hided")
        chkHided.Enabled = canEdit

        ' Priority 999 marks a special action: the done, deadline and hidden controls are hidden,
        ' and later the report and recommendation tabs are removed.
        isSpecial = actionRow.priority = 999
        Label4.Visible = Not isSpecial
        chkDone.Visible = Not isSpecial
        Label5.Visible = Not isSpecial
        txtDeadline.Visible = Not isSpecial
        lnkDeadlineMod.Visible = Not isSpecial
        lblHided.Visible = Not isSpecial
        chkHided.Visible = Not isSpecial

        txtDescription.Text = DBCommon.StringDBValue(actionRow, "description", DBCommon.DBTypeEnum.String)
        ' These keep the initial checkbox states as loaded. _doneChanged is cleared once the view
        ' is bound.
        _isDone = chkDone.Checked
        _isEditing = chkHided.Checked
        txtRecomendation.Text = DBCommon.StringDBValue(actionRow, "recommendations", DBCommon.DBTypeEnum.String)
        txtDate_Done.Text = DBCommon.StringDBValue(_viewActionRow, "a_done_date", DBCommon.DBTypeEnum.Date)
        txtDate_Done.Enabled = canEdit
        dpDate_Done.Enabled = canEdit
        Me.Text = "Мероприятие — " & txtName.Text
        chkDoneClone.Enabled = canEdit
        ' The report text stays read-only until the action is marked done.
        txtActionReport.ReadOnly = Not chkDone.Checked
        txtActionReport.Enabled = canEdit
        txtActionReport.Text = OBVEVO.Reports.OMGenerator.GetActionReport(chkDone.Checked, _procedureId, _actionId)
        _doneChanged = False

        ' Defaults stay when the procedure cache has no procedure row.
        txtDeadline.Text = ""
        lblDeadlineDescription.Text = "Не определена"
        With Me.ProcedureCache.ManagerProcedure
            If .Count > 0 Then
                txtDeadline.Text = ViewMngProcActionBO.GetActionDeadline(_viewActionRow, .Item(0), lblDeadlineDescription.Text)
            End If
        End With

        ' Open is enabled only when the action has documents.
        btnOpen.Enabled = _documentItems.Count > 0
        RefreshDocuments()
        SubscribeDocumentsChanged()

        ' With documents and a detached documents tab, the tabs are rebuilt: documents first, then
        ' archive, report and recommendation at the end. Report and recommendation are removed
        ' first so they are re-added after the archive. Without documents, the documents and
        ' archive tabs are removed.
        If _documentItems.Count > 0 Then
            If tabDoc.Parent Is Nothing Then
                tabProps.TabPages.Remove(tabReport)
                tabProps.TabPages.Remove(tabRecommendation)
                tabProps.TabPages.Insert(0, tabDoc)
                tabProps.TabPages.Add(tabArchive)
                tabProps.TabPages.Add(tabReport)
                tabProps.TabPages.Add(tabRecommendation)
            End If
        ElseIf tabDoc.Parent IsNot Nothing Then
            tabProps.TabPages.Remove(tabDoc)
            tabProps.TabPages.Remove(tabArchive)
        End If

        If isSpecial Then
            tabProps.TabPages.Remove(tabReport)
            tabProps.TabPages.Remove(tabRecommendation)
        End If

        ' The deadline mode must be applied before ValidateInputs, which reads the ReadOnly state
        ' set there.
        _deadlineModified = _viewActionRow.a_deadline_modified
        ApplyDeadlineMode()
        ValidateInputs()
    End Sub

    Private Sub ValidateInputs()
        ' Once the action is done, the deadline can't be edited.
        txtDeadline.Enabled = Not chkDone.Checked
        lnkDeadlineMod.Enabled = Not chkDone.Checked

        Dim validation As New ValidationContext(tipValidation)
        validation.ValidateDate(txtDate_Done)
        ' A read-only deadline is marked valid outright. An editable one must be a date, and it is
        ' also required unless a_deadline is 2. OK is enabled only when every check passes.
        If txtDeadline.ReadOnly Then
            validation.MarkValid(txtDeadline)
        Else
            If _viewActionRow.a_deadline <> 2 Then
                validation.ValidateRequired(txtDeadline)
            End If
            validation.ValidateDate(txtDeadline)
        End If
        btnOk.Enabled = validation.Validated
    End Sub

    Private Sub ApplyDeadlineMode()
        ' The mode comes from a_deadline: 0 has no automatic deadline, 1 has one, and 2 uses the
        ' row's description and is always editable. Any other value only gets the visibility rules
        ' at the end.
        Select Case _viewActionRow.a_deadline
            Case 0
                ' When modified, the link offers a return to the default and sits beside the date
                ' picker. Otherwise it reads "Изменить", sits beside the text box, and the text is
                ' cleared.
                If _deadlineModified Then
                    lnkDeadlineMod.Text = "По умолчанию (не определена)"
                    lnkDeadlineMod.Location = New Point(dpDeadline.Left + dpDeadline.Width + 6, 7)
                Else
                    lnkDeadlineMod.Text = "Изменить"
                    lnkDeadlineMod.Location = New Point(txtDeadline.Left + txtDeadline.Width + 6, 7)
                    txtDeadline.Text = ""
                End If
            Case 1
                Dim autoDeadline As String = String.Empty
                Dim deadline As String = String.Empty
                With Me.ProcedureCache.ManagerProcedure
                    If .Count > 0 Then
                        deadline = ViewMngProcActionBO.GetActionDeadline(_viewActionRow, .Item(0), autoDeadline)
                        autoDeadline = ViewMngProcActionBO.GetDeadlineAuto(_viewActionRow, .Item(0))
                    End If
                End With
                ' When modified, the link shows the automatic deadline, and the text is empty if
                ' _deadlineModified2 is set or the current deadline otherwise. When not modified,
                ' the text shows the automatic deadline.
                If _deadlineModified Then
                    lnkDeadlineMod.Text = "По умолчанию (" & autoDeadline & ")"
                    lnkDeadlineMod.Location = New Point(dpDeadline.Left + dpDeadline.Width + 6, 7)
                    If _deadlineModified2 Then
                        txtDeadline.Text = ""
                    Else
                        txtDeadline.Text = deadline
                    End If
                Else
                    lnkDeadlineMod.Text = "Изменить"
                    lnkDeadlineMod.Location = New Point(txtDeadline.Left + txtDeadline.Width + 6, 7)
                    txtDeadline.Text = autoDeadline
                End If
            Case 2
                ' Mode 2 forces the modified state, so the picker shows and the text stays
                ' editable.
                _deadlineModified = True
                lblDeadlineDescription.Text = _viewActionRow.a_deadline_desc
                lnkDeadlineMod.Visible = False
        End Select
        ' The picker is visible and the text box editable only in the modified state.
        dpDeadline.Visible = _deadlineModified
        txtDeadline.ReadOnly = Not _deadlineModified
    End Sub

    Private Sub RefreshDocuments()
        State.Refresh(_documentItems, 0)
    End Sub

    Private Sub SubscribeDocumentsChanged()
        ' RefreshTabs is removed before it is added, so repeated binding leaves a single
        ' subscription.
        DocumentsList.SetContext(_procedureId2, _actionId, IsBuilder)
        RemoveHandler ActionDocumentList.DocumentsChangeEvent, AddressOf RefreshTabs
        AddHandler ActionDocumentList.DocumentsChangeEvent, AddressOf RefreshTabs
    End Sub

#Region "Найти параметр по имени"

    Private Sub ApplyFolderValues(values As Dictionary(Of String, String), tables As ArrayList)
        ' Each table in the list is cast to a props table, which fails for other element types. A
        ' row whose dataname is a key gets that value, and other rows are left as they are.
        For Each param_row_ As OBVEVO.Data.InternalDS.PropsDataTable In tables
            For Each param_ As OBVEVO.Data.InternalDS.PropsRow In param_row_.Rows
                If values.ContainsKey(param_.dataname) Then
                    param_.value = values(param_.dataname)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Dictionaries are paired with tables by index, so tables needs at least as many entries as
    ''' values. Extra tables are left unchanged.
    ''' </summary>
    Private Sub ApplyFolderValues(values As List(Of Dictionary(Of String, String)), tables As ArrayList)
        ' Each row of table z takes its value from dictionary z when its dataname is a key in it.
        For z As Integer = 0 To values.Count - 1
            Dim sp = values(z)
            Dim par = CType(tables(z), InternalDS.PropsDataTable)
            For Each param_ As OBVEVO.Data.InternalDS.PropsRow In par.Rows
                If sp.ContainsKey(param_.dataname) Then
                    param_.value = sp(param_.dataname)
                End If
            Next
        Next
    End Sub

#End Region

#End Region

End Class
End Namespace
