' Part of the action form that loads one action's details, deadline state and document tabs, and
' rebuilds the document parameter grid when the Documents tab is shown. LoadActionDetails fills
' the controls from ActionData and ViewData, decides which tabs exist, and subscribes to document
' list changes. It then calls UpdateDeadlineMode and ValidateDeadlineInputs in that order, because
' validation reads the ReadOnly state that the mode step sets. RefreshDocumentTab builds a
' DocumentGenerator for the selected document and merges its parameters into the shared
' _generationContext.paramCache, which the grid, ApplyPropValues and the helper predicates all
' read.
Imports Microsoft.VisualBasic.ControlChars
Imports OBVEVO.Common
Imports OBVEVO.Common.CS
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Reports
Imports OBVEVO.UIBase

Imports ColumnCode = OBVEVO.Data.MassReportDS.MassReportColDataTable.ColumnCode

Namespace CreditorClaims
Partial Public Class ActionDocumentForm
    Inherits Windows.Forms.Form

#Region " Свойства "

    ''' <summary>
    ''' Sub-section id handed to the DocumentGenerator constructor when parameters are prepared.
    ''' </summary>
    Private _subSectionId As Guid

#End Region

#Region " Bo "

    ''' <summary>
    ''' Проверяет, открыт ли таб Документы, и заполняет параметры выбранного документа.
    ''' </summary>
    Private Sub RefreshDocumentTab()
        ' Work is done only when the Documents tab is active; any other tab just sets IsLoaded to
        ' True.
        If tabProps.SelectedTab Is tabDoc Then
            ' пересоздаём генератор документов, т.к. мог измениться выбранный документ
            _generationContext.Reinit()
            _generator = Nothing

            _state.StateT.Refresh()
            ctlParamGrid.StartLoading()

            ' With no selected document, the grid and copy checkbox are hidden and no generator is
            ' created.
            If _state.State.CurrentItem IsNot Nothing Then
                Cursor.Current = Cursors.WaitCursor

                Try
                    Dim docId = _state.StateT.CurrentItemT.Id
                    ' When the calendar dispatcher reports that it handled this document, the
                    ' parameter grid, copy and mail-out options are hidden and the cache is
                    ' emptied, so no parameters are shown.
                    If CalendarActionHandler.DispatchCalendarAction(Util.ConvertGuidToLong(docId), AMAState) Then
                        cbCopyFile.Visible = False
                        cbMailOut.Visible = False
                        _generationContext.paramCache.Clear()

                        ctlParamGrid.Visible = False
                    Else
                        ctlParamGrid.Visible = True
                        Dim tmp As DocumentDS = DocumentBO.GetById(docId)
                        If tmp.Document.Count > 0 Then
                            ' The copy-file checkbox starts from the document's stored flag; if no
                            ' row is found, it keeps its previous state.
                            cbCopyFile.Checked = tmp.Document(0).copy_file
                        End If

                        _generationContext.paramCache.Clear()

                        ' Создаём генератор, наполняем его параметры
                        _generator = New DocumentGenerator(docId, _managerProcedureId, _managerId, _procedureId, ObjectId, _actionId, _subSectionId, False,
                            IIf(AMAState.CurrentSection = "AssemblyCreditorSection" OrElse AMAState.CurrentSection = "AssemblyCommitteeCreditorSection" OrElse AMAState.CurrentSection = "AssemblyWorkerSection" OrElse AMAState.CurrentSection = "AssemblyDevelopers", True, False))

                        _generator.PrepareParameters(docId)
                        ' Parameters produced by the generator become the shared cache that the
                        ' grid, ShouldAdd… checks and ApplyPropValues work on.
                        _generationContext.paramCache.Merge(CType(_generator.Params, DataTable))

                        ' Matching is done with String.Contains on the fixed list text, so a
                        ' datasource is kept when it appears as a substring of that text.
                        FilteredProps = _generationContext.paramCache.Props.Where(Function(itm) "decimal_places_100,n,d,m".Contains(itm.datasource)).ToList()
                        If FilteredProps.Count > 0 Then HasFilteredProps = True

                        FirstPropsRow = _generationContext.paramCache.Props.FirstOrDefault(Function(itm) "decimal_places_100,n,d,m".Contains(itm.datasource))
                        SecondPropsRow = _generationContext.paramCache.Props.FirstOrDefault(Function(prop) prop.datasource = "hformat")
                        ThirdPropsRow = _generationContext.paramCache.Props.FirstOrDefault(Function(prop) prop.datasource = "param" AndAlso prop.dataname = "ListId")

                        If FirstPropsRow IsNot Nothing Then
                            ' Rows are copied by ItemArray because a DataRow can't be added to a
                            ' second table; both tables must share the same column order.
                            InternalData.Props.Rows.Add(FirstPropsRow.ItemArray)
                        End If

                        If SecondPropsRow IsNot Nothing Then
                            InternalData.Props.Rows.Add(SecondPropsRow.ItemArray)
                        End If

                        If ThirdPropsRow IsNot Nothing Then
                            InternalData.Props.Rows.Add(ThirdPropsRow.ItemArray)
                        End If

                        'Проверка добавляем ли параметры супруга в список параметров
                        If ShouldAddSpouseParam() Then
                            ' A failed lookup or insert is only logged, so the grid still loads
                            ' without the spouse row.
                            Try
                                ' The row is labelled "Супруг", shown as visible, and given
                                ' "Выбрать…" as its starting value for the user to replace.
                                Dim param As ParamsDS = ParamBO.GetByParamId(New Guid("{00000333-0000-0000-0000-000000000000}"))
                                _generationContext.paramCache.Props.AddPropsRow(DocumentId, param.Params(0).datasource, param.Params(0).dataname, "Супруг", param.Params(0).type, "Выбрать…", param.Params(0).param_id, True, True)
                            Catch ex As Exception
                                _logger.ErrorFormat("Ошибка при добавлении параметра супруга в список параметров", ex)
                            End Try
                        End If
                        'Проверка добавляем ли параметры Данные из запроса в список параметров
                        If ShouldAddRequestDataParam() Then
                            ' As with the spouse row, failure is logged and loading continues;
                            ' RequestDataAdded is set only when the insert succeeds.
                            Try
                                Dim param As ParamsDS = ParamBO.GetByParamId(New Guid("{00000334-0000-0000-0000-000000000000}"))
                                _generationContext.paramCache.Props.AddPropsRow(DocumentId, param.Params(0).datasource, param.Params(0).dataname, "Данные из запроса", param.Params(0).type, "Выбрать…", param.Params(0).param_id, True, True)
                                RequestDataAdded = True
                            Catch ex As Exception
                                _logger.ErrorFormat("Ошибка при добавлении параметра данные из запроса в список параметров", ex)
                            End Try
                        End If

                        ' These flags record whether the cache has specific markers: a "Пакет
                        ' запроса" value, the "Добавленные" datasource, and a DeadLine parameter.
                        HasPropsOne = _generationContext.paramCache.Props.Any(Function(r) r.value = "Пакет запроса")
                        HasPropsTwo = _generationContext.paramCache.Props.Any(Function(r) r.datasource = "Добавленные")
                        HasPropsThree = _generationContext.paramCache.Props.Any(Function(prop) prop.dataname = "DeadLine")

                        ' The contract sum from the deal JSON is written into the deal_sum
                        ' parameter only when both the JSON and that parameter exist.
                        If Not String.IsNullOrWhiteSpace(DealJson) Then
                            Dim debtorDeductionAdvanceDebt = OBVEVO.Reports.BO.PropsBO.FindPropsRow(_generationContext.paramCache.Props, "deal_sum")
                            If debtorDeductionAdvanceDebt IsNot Nothing Then
                                Dim model = Newtonsoft.Json.JsonConvert.DeserializeObject(Of OBVEVO.Domain.Deals.Сделки)(DealJson)
                                If Not String.IsNullOrEmpty(model.Договор.Сумма) Then
                                    ' Dots become commas before parsing, and TryParse uses the
                                    ' current culture. Under a comma-decimal culture, "1500.50"
                                    ' becomes "1500,50" and parses as 1500.5, which is then
                                    ' formatted as currency.
                                    model.Договор.Сумма = model.Договор.Сумма.Replace(".", ",")
                                    Dim num As Double = 0
                                    If Double.TryParse(model.Договор.Сумма, num) Then
                                        debtorDeductionAdvanceDebt.value = StringUtils.FormatCurrency(Double.Parse(model.Договор.Сумма))
                                    End If
                                End If

                            End If
                        End If
                        ' Only visible props
                        _generationContext.paramCache.Props.DefaultView.RowFilter = "visible=True"
                        ' Only rows with visible=True are shown, sorted by datasource and then
                        ' dataname, so the added rows fall into place among the others.
                        _generationContext.paramCache.Props.DefaultView.Sort = "datasource,dataname"
                        ctlParamGrid.DataLoad(ParamGridSettings, CType(ParamGridController, IController), _generationContext.paramCache.Props.DefaultView, False)
                        ctlParamGrid.EndLoading()
                        ctlParamGrid.RefreshView()
                        ' The grid and copy checkbox stay hidden when the cache holds no
                        ' parameters.
                        Dim paramsVisible = _generationContext.paramCache.Props.Count > 0 AndAlso (_state.State.CurrentItem IsNot Nothing OrElse Not _state.StateT.CurrentItemT.ItemDocumentType = DocumentType.Report)

                        ctlParamGrid.Visible = paramsVisible
                        cbCopyFile.Visible = paramsVisible
                        cbMailOut.Visible = True
                    End If

                    ' The sign option appears when the document id is in ExemptDocumentIds or an
                    ' "hformat" parameter was found. It is checked and enabled only if the manager
                    ' has a stored signature image.
                    If ExemptDocumentIds.Contains(Util.ConvertGuidToLong(docId)) OrElse SecondPropsRow IsNot Nothing Then
                        Dim man = ManagerBO.GetById(_managerId).Manager(0)
                        If Not man.Issign_imageNull() Then
                            cbAddManagerSign.Checked = True
                            cbAddManagerSign.Visible = True
                            cbAddManagerSign.Enabled = True
                        Else
                            cbAddManagerSign.Checked = False
                            cbAddManagerSign.Visible = True
                            cbAddManagerSign.Enabled = False
                        End If
                    Else
                        cbAddManagerSign.Checked = False
                        cbAddManagerSign.Visible = False
                    End If
                Catch ex As FileNotFoundGenerationException
                    btnOpen.Enabled = False
                    _logger.Error(ex.ToString)
                Catch ex As ApplicationException
                    btnOpen.Enabled = False
                    _logger.Error(ex.ToString)
                    Alert.Warning(Me, ex.Message)
                Finally
                    Cursor.Current = Cursors.Default
                End Try
            Else
                ctlParamGrid.Visible = False
                cbCopyFile.Visible = False
            End If

            ' IsLoaded is cleared after the Documents tab has been refreshed and set to True for
            ' every other tab.
            IsLoaded = False

        Else
            IsLoaded = True
        End If
    End Sub

    ''' <summary>
    ''' True only when the OnPassportSP21 parameter is present and no "Супруг" row exists yet, so a
    ''' repeat refresh won't add a second spouse row.
    ''' </summary>
    Private Function ShouldAddSpouseParam() As Boolean
        Return _generationContext.paramCache.Props.FirstOrDefault(Function(r) r.datasource = "param" AndAlso r.dataname = "OnPassportSP21") IsNot Nothing AndAlso
            _generationContext.paramCache.Props.FirstOrDefault(Function(r) r.datasource = "Супруг") Is Nothing
    End Function


    ''' <summary>
    ''' Same guard for the request-data row: spravkaDebtDolg must be present and no "Данные из
    ''' запроса" row may exist yet.
    ''' </summary>
    Private Function ShouldAddRequestDataParam() As Boolean
        Return _generationContext.paramCache.Props.FirstOrDefault(Function(r) r.datasource = "param" AndAlso r.dataname = "spravkaDebtDolg") IsNot Nothing AndAlso
            _generationContext.paramCache.Props.FirstOrDefault(Function(r) r.datasource = "Данные из запроса") Is Nothing
    End Function

    ''' <summary>
    ''' Rebinds the archive grid to the archive entries for this manager procedure and action, then
    ''' refreshes the toolbar to match.
    ''' </summary>
    Private Sub LoadArchive()
        ArchiveData = DocumentArchiveBO.GetListByKeys(_managerProcedureId, _actionId)
        ctlArchiveGrid.DataSource = ArchiveData.DocumentArchive

        UpdateToolBarState()
    End Sub

    ''' <summary>
    ''' Writes the recipients summary from mailOutList into one row and ContinueReasonNote into
    ''' another. AcceptChanges follows each write so the edits don't stay pending in the cache.
    ''' </summary>
    Private Sub ApplyPropValues()
        Dim row = FindPropsRow(Nothing)
        If row IsNot Nothing Then
            row.value = RecipientsBuilder.GetRecipientsSummary(CType(_generationContext.mailOutList, IEnumerable(Of OBVEVO.RecipientsSerialization.RecipientsModel)))
            _generationContext.paramCache.Props.AcceptChanges()
        End If
        Dim emails = FindPropsRowAlternate(Nothing)
        If emails IsNot Nothing Then
            emails.value = ContinueReasonNote
            _generationContext.paramCache.Props.AcceptChanges()
        End If
    End Sub

    ''' <summary>
    ''' The archive is reloaded before the parameter values are reapplied.
    ''' </summary>
    Private Sub ReloadDocumentTabs()
        LoadArchive()
        ApplyPropValues()
    End Sub

    Private Sub LoadActionDetails()
        ' With a larger font, the description label moves below the deadline box. The done-date
        ' box loses 20 pixels of width and shifts 20 pixels right, so its right edge stays put:
        ' width 100 at X 50 becomes width 80 at X 70, still ending at 150.
        If lblDeadlineDescription.Font.Height > 14 Then
            lblDeadlineDescription.Location = New Point(lblDeadlineDescription.Location.X, txtDeadline.Location.Y + txtDeadline.Height + 1)
            txtDate_Done.Width -= 20
            txtDate_Done.Location = New Point(txtDate_Done.Location.X + 20, txtDate_Done.Location.Y)
        End If
        ' The label width leaves equal margins on both sides of the panel: panel 400 wide with X =
        ' 10 gives a width of 380.
        lblDeadlineDescription.Size = New Size(Panel20.Width - lblDeadlineDescription.Location.X * 2, lblDeadlineDescription.Height)

        Dim currentAction As ActionDS.ActionRow = ActionData.Action(0)
        ' Ties the action row to the current manager procedure before any other code reads it.
        currentAction.manproc_id = _managerProcedureId
        ActionRow = ViewData.ViewMngProcAction(0)

        txtName.Text = StringDBValue(currentAction, "name")
        chkDone.Checked = BoolDBValue(ActionRow, "a_done")
        Dim WriteRights As Boolean = True
        ' In enterprise mode, write rights come from the permission checker; otherwise editing is
        ' always allowed.
        If OBVEVO.Common.Common.g_IsEnterprise Then
            WriteRights = GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Update)
        End If
        chkDone.Enabled = WriteRights
        chkHided.Checked = BoolDBValue(ActionRow, "a_is_hided")
        chkHided.Enabled = WriteRights

        ' An action with priority 999 hides the done, deadline and hidden controls here, and later
        ' loses its report and recommendation tabs.
        Dim IsDopReq As Boolean = (currentAction.priority = 999)
        Label4.Visible = Not IsDopReq
        chkDone.Visible = Not IsDopReq
        Label5.Visible = Not IsDopReq
        txtDeadline.Visible = Not IsDopReq
        lnkDeadlineMod.Visible = Not IsDopReq
        lblHided.Visible = Not IsDopReq
        chkHided.Visible = Not IsDopReq

        txtDescription.Text = StringDBValue(currentAction, "description")
        ' These keep the done and hidden states as they were loaded.
        WasDone = chkDone.Checked
        WasHided = chkHided.Checked
        txtRecomendation.Text = StringDBValue(currentAction, "recommendations")

        txtDate_Done.Text = StringDBValue(ActionRow, "a_done_date", DBTypeEnum.Date)
        txtDate_Done.Enabled = WriteRights
        dpDate_Done.Enabled = WriteRights

        Text = "Мероприятие — " & txtName.Text

        chkDoneClone.Enabled = WriteRights

        ' The action report can be edited only while the action is marked done.
        txtActionReport.ReadOnly = Not chkDone.Checked
        txtActionReport.Enabled = WriteRights
        txtActionReport.Text = OMGenerator.GetActionReport(chkDone.Checked, _managerProcedureId, _actionId)
        DeadlineChanged = False
        txtDeadline.Text = ""
        lblDeadlineDescription.Text = "Не определена"
        ' проверяем признак изменения срока выполнения
        With ProcedureCache.ManagerProcedure
            ' A deadline is computed only when a manager procedure row is cached; otherwise the
            ' box stays empty and the label reads "Не определена".
            If .Count > 0 Then txtDeadline.Text = ViewMngProcActionBO.GetActionDeadline(ActionRow, .Item(0), lblDeadlineDescription.Text)
        End With

        ' Open is available only when the action has document entries.
        btnOpen.Enabled = ActionEntries.Count > 0
        RefreshActionEntries()
        ' Sets the document list context and subscribes to its change event; see
        ' SubscribeDocumentsChanged.
        SubscribeDocumentsChanged()

        If ActionEntries.Count > 0 Then
            ' The Parent check keeps tabs from being inserted twice on reload. Report and
            ' Recommendation are removed and re-added so the order becomes Documents first, then
            ' Archive, Report and Recommendation at the end.
            If tabDoc.Parent Is Nothing Then
                tabProps.TabPages.Remove(tabReport)
                tabProps.TabPages.Remove(tabRecommendation)
                tabProps.TabPages.Insert(0, tabDoc)
                tabProps.TabPages.Add(tabArchive)
                tabProps.TabPages.Add(tabReport)
                tabProps.TabPages.Add(tabRecommendation)
            End If
        Else
            ' Without entries, the Documents and Archive tabs are removed, but only if they are
            ' currently attached.
            If tabDoc.Parent IsNot Nothing Then
                tabProps.TabPages.Remove(tabDoc)
                tabProps.TabPages.Remove(tabArchive)
            End If
        End If
        If IsDopReq Then
            tabProps.TabPages.Remove(tabReport)
            tabProps.TabPages.Remove(tabRecommendation)
        End If
        ' DeadlineModified must be loaded before UpdateDeadlineMode, which branches on it.
        DeadlineModified = ActionRow.a_deadline_modified

        UpdateDeadlineMode()
        ValidateDeadlineInputs()
    End Sub

    Private Sub ValidateDeadlineInputs()
        ' Once the action is done, the deadline can't be changed.
        txtDeadline.Enabled = Not (chkDone.Checked)
        lnkDeadlineMod.Enabled = Not (chkDone.Checked)
        Dim vc As New ValidationContext(tipValidation)
        vc.ValidateDate(txtDate_Done)
        ' A read-only deadline always counts as valid. An editable one must be a valid date, and
        ' it is required unless the deadline type is Custom.
        If (txtDeadline.ReadOnly) Then
            vc.MarkValid(txtDeadline)
        Else
            If (Not ActionRow.a_deadline = ViewMngProcActionBO.DeadlineValueType.Custom) Then vc.ValidateRequired(txtDeadline)
            vc.ValidateDate(txtDeadline)
        End If
        ' OK is enabled only when every check above passed.
        btnOk.Enabled = (vc.Validated)
    End Sub

    ''' <summary>
    ''' Sets the link text and position and the deadline text for the current deadline type. While
    ''' DeadlineModified is set, the link sits to the right of the date picker; otherwise it sits to
    ''' the right of the text box.
    ''' </summary>
    Private Sub UpdateDeadlineMode()
        Select Case ActionRow.a_deadline
            Case ViewMngProcActionBO.DeadlineValueType.Empty
                If (DeadlineModified) Then
                    lnkDeadlineMod.Text = "По умолчанию (не определена)"
                    lnkDeadlineMod.Location = New Point(dpDeadline.Left + dpDeadline.Width + 6, 7)
                Else
                    lnkDeadlineMod.Text = "Изменить"
                    lnkDeadlineMod.Location = New Point(txtDeadline.Left + txtDeadline.Width + 6, 7)
                    txtDeadline.Text = ""
                End If
            Case ViewMngProcActionBO.DeadlineValueType.Automatic
                Dim auto As String = String.Empty
                Dim deadline As String = String.Empty
                With ProcedureCache.ManagerProcedure
                    If (.Count > 0) Then
                        ' The automatic deadline is computed first and the automatic description
                        ' is then fetched separately, so auto holds the GetDeadlineAuto result.
                        deadline = ViewMngProcActionBO.GetActionDeadline(ActionRow, .Item(0), auto)
                        auto = ViewMngProcActionBO.GetDeadlineAuto(ActionRow, .Item(0))
                    End If
                End With
                If (DeadlineModified) Then
                    lnkDeadlineMod.Text = "По умолчанию (" & auto & ")"
                    lnkDeadlineMod.Location = New Point(dpDeadline.Left + dpDeadline.Width + 6, 7)
                    ' When modified, the box shows the computed deadline unless ClearDeadlineText
                    ' asks for it to be empty; when not modified, it shows the automatic value.
                    If ClearDeadlineText Then
                        txtDeadline.Text = ""
                    Else
                        txtDeadline.Text = deadline
                    End If
                Else
                    lnkDeadlineMod.Text = "Изменить"
                    lnkDeadlineMod.Location = New Point(txtDeadline.Left + txtDeadline.Width + 6, 7)
                    txtDeadline.Text = auto
                End If
            Case ViewMngProcActionBO.DeadlineValueType.Custom
                ' A custom deadline always counts as modified, takes its description from the row,
                ' and hides the link, so it can't be reset to the default.
                DeadlineModified = True
                lblDeadlineDescription.Text = ActionRow.a_deadline_desc
                lnkDeadlineMod.Visible = False
        End Select
        ' The date picker and an editable text box appear together, only while the deadline is
        ' modified.
        dpDeadline.Visible = DeadlineModified
        txtDeadline.ReadOnly = Not DeadlineModified
    End Sub

    Private Sub RefreshActionEntries()
        _state.Refresh(ActionEntries, 0)
    End Sub

    Private Sub SubscribeDocumentsChanged()
        DocumentsList.SetContext(_procedureId, _actionId, IgnoreBuildings)
        ' Removing the handler before adding it prevents duplicate handlers when details are
        ' loaded more than once.
        RemoveHandler ActionDocumentList.DocumentsChangeEvent, AddressOf RefreshDocumentTabs
        AddHandler ActionDocumentList.DocumentsChangeEvent, AddressOf RefreshDocumentTabs
    End Sub

#End Region

#Region " Validation "

    ''' <summary>
    ''' Applies one dictionary to every table: each row whose dataname is a key takes that value,
    ''' and other rows keep theirs. Each element of tables must be a PropsDataTable, or the loop
    ''' cast fails.
    ''' </summary>
    Private Sub ApplyDictionaryValues(ByVal values As Dictionary(Of String, String), ByVal tables As System.Collections.ArrayList)
        For Each one As InternalDS.PropsDataTable In tables
            For Each item As InternalDS.PropsRow In one.Rows
                If values.ContainsKey(item.dataname) Then
                    item.value = values(item.dataname)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Pairs the i-th dictionary with the i-th table. tables must hold at least as many entries as
    ''' values, or indexing throws; extra tables are left untouched.
    ''' </summary>
    Private Sub ApplyDictionaryListValues(ByVal values As List(Of Dictionary(Of String, String)), ByVal tables As System.Collections.ArrayList)
        For i As Integer = 0 To values.Count - 1
            Dim params As Dictionary(Of String, String) = values(i)
            Dim row As InternalDS.PropsDataTable = CType(tables(i), InternalDS.PropsDataTable)

            For Each r As InternalDS.PropsRow In row.Rows
                If params.ContainsKey(r.dataname) Then
                    r.value = params(r.dataname)
                End If
            Next
        Next
    End Sub

#End Region

End Class

End Namespace
