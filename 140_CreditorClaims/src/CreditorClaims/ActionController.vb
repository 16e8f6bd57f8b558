' Drives the toolbar, popup and menu commands of a grid listing procedure actions and their
' attached documents. The grid and the rest of the screen call EnabledCommand to grey items out
' and DoCommand to run them. DoCommand checks EnabledCommand again before dispatching to a private
' handler, and any unhandled name goes to the base grid class. Most handlers repeat one
' enterprise-only permission check, then read the focused row from the content view's
' ViewDocumentsController. Each one that changes data finishes with a "Refresh" command, so the
' grid reloads.
Imports OBVEVO.Common

Namespace CreditorClaims
    ''' <summary>
    ''' Grid controller whose static slot keeps the most recently built instance, so shared helpers
    ''' and other screens can reach it.
    ''' </summary>
    Public Class ActionController
        Inherits GridViewBase
        ''' <summary>
        ''' Logger used to record database errors raised while attaching a document to an action.
        ''' </summary>
        Private _log As log4net.ILog
        ''' <summary>
        ''' The constructor overwrites this slot, so it holds whichever controller was created last,
        ''' not necessarily the one bound to the visible view.
        ''' </summary>
        Private Shared selfInstance As ActionController = Nothing

        Public Sub New(ByVal view As OBVEVO.UIBase.IView)
            MyBase.New(view)
            _log = log4net.LogManager.GetLogger("ActionController")
            ' Registering here means creating the controller directly and calling CreateInstance
            ' both leave the shared instance pointing at the new object.
            ActionController.selfInstance = Me
        End Sub


        ''' <summary>
        ''' Settable so callers can replace or clear the shared controller. The getter returns
        ''' Nothing until a controller has been constructed.
        ''' </summary>
        Public Shared Property ActionControllerInstance() As ActionController
            Get
                Return selfInstance
            End Get
            Set(ByVal value As ActionController)
                selfInstance = value
            End Set
        End Property

        ''' <summary>
        ''' Builds a controller for the view and stores it in the shared slot. The constructor
        ''' already does the storing, so the assignment here only repeats it.
        ''' </summary>
        Public Shared Sub CreateInstance(ByVal view As OBVEVO.UIBase.IView)
            selfInstance = New ActionController(view)
        End Sub

        ''' <summary>
        ''' Shared command definitions. Each command's first argument is the name that
        ''' EnabledCommand and DoCommand match on, so renaming one means updating both Select
        ''' blocks.
        ''' </summary>
        Public Class ActionCommands
            Public Shared NewActionCommand As OBVEVO.UIBase.Action = New OBVEVO.UIBase.ActionToolbar("NewAction", "Создать мероприятие", "TAddButton.png") With {.IsAdd = True, .IsVisibleText = True}
            Public Shared DeleteActionCommand As OBVEVO.UIBase.Action = New OBVEVO.UIBase.ActionToolbar("DeleteAction", "Удалить мероприятие", "TDelete.png") With {.IsVisibleText = True}
            Public Shared DeleteDocCommand As OBVEVO.UIBase.Action = New OBVEVO.UIBase.ActionToolbar("DeleteDoc", "Удалить документ", "TDelete.png") With {.IsVisibleText = True}
            Public Shared NewTemplateDocCommand As OBVEVO.UIBase.Action = New OBVEVO.UIBase.ActionToolbar("NewTemplateDoc", "Создать шаблон", "TAddElement.png") With {.IsVisibleText = True}

            ''' <summary>
            ''' Both AddDoc entries carry the same command name, so the menu item and the toolbar
            ''' button reach the same handler. They differ only in presentation (no image vs toolbar
            ''' icon).
            ''' </summary>
            Public Shared AddDocCommand As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action("AddDoc", "Привязать шаблон документа", String.Empty)
            Public Shared AddDocToolbarCommand As OBVEVO.UIBase.Action = New OBVEVO.UIBase.ActionToolbar("AddDoc", "Привязать шаблон документа", "TAddElement.png") With {.IsVisibleText = True}
            Public Shared PrintPlanCommand As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action("PrintPlan", "Печать плана работ", String.Empty)
            Public Shared PrintRegistryCommand As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action("PrintBuildingRegistry", "Печать реестра жилых помещений", String.Empty)
            Public Shared DoneCommand As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action("Done", "Сделано", String.Empty)

            ''' <summary>
            ''' Shared fields initialise in declaration order, so the four sub-commands must be
            ''' declared above this line. Otherwise the menu array would capture Nothing entries.
            ''' </summary>
            Public Shared OtherMenuCommand As OBVEVO.UIBase.ActionToolbar = New OBVEVO.UIBase.ActionToolbar("OtherMenu", "Ещё", String.Empty, OBVEVO.UIBase.ActionTypes.Menu, New OBVEVO.UIBase.Action() {AddDocCommand, DoneCommand, PrintPlanCommand, PrintRegistryCommand}) With {.IsVisibleText = True}

            Public Shared ShowDocumentCommand As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action("ShowDocument", "Свойства документа", "TOpenInfo.png")
            Public Shared ShowActionCommand As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action("ShowAction", "Свойства мероприятия", "TOpenInfo.png")

            ''' <summary>
            ''' Checked-type commands whose checked state comes from the base CheckedCommand, since
            ''' this class adds no cases of its own there.
            ''' </summary>
            Public Shared ActionNameSectionCommand As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action("ActionNameSection", "По мероприятию", "new_action.png", OBVEVO.UIBase.ActionTypes.Checked)
            Public Shared ActionGroupSectionCommand As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action("ActionGroupSection", "По типу документа", "new_action.png", OBVEVO.UIBase.ActionTypes.Checked)

        End Class

        ''' <summary>
        ''' Returns availability from the grid state. Known names get a specific rule, and
        ''' everything else uses the base class answer. For example, "DeleteAction" needs exactly
        ''' one selected row, and that row must be custom and not done.
        ''' </summary>
        Public Overrides Function EnabledCommand(ByVal command As String) As Boolean
            Dim guARet As Boolean = True
            Select command
                Case "NewAction"
                    guARet = AMAState.IsProcedureSelected
                Case "DeleteAction"
                    guARet = AMAState.IsSingle AndAlso IsCanEditDelCurrAction
                Case "ShowDocument"
                    guARet = AMAState.IsSingle
                Case "ShowAction"
                    guARet = AMAState.IsSingle
                Case "NewTemplateDoc"
                    guARet = AMAState.IsSingle
                Case "AddDoc"
                    guARet = AMAState.IsSingle
                Case "Done"
                    guARet = AMAState.IsSingle
                Case "Print"
                    guARet = AMAState.IsHasSelection
                Case "PrintPlan"
                    guARet = AMAState.IsProcedureSelected
                Case "PrintBuildingRegistry"
                    guARet = AMAState.IsBuilderDeptor
                ' Enabled only if the selection contains at least one custom document. If three
                ' rows are selected and two are custom, the command is enabled and deletes just
                ' those two.
                Case "DeleteDoc", "BDelete"
                    guARet = CustomDocuments.Count > 0
                ' Returns immediately so the base answer is not overwritten by the True default
                ' held in guARet.
                Case Else
                    Return MyBase.EnabledCommand(command)
            End Select

            Return guARet
        End Function

        ''' <summary>
        ''' Adds no rules; kept so the override point exists alongside EnabledCommand.
        ''' </summary>
        Public Overrides Function CheckedCommand(ByVal command As String) As Boolean
            Return MyBase.CheckedCommand(command)
        End Function

        ''' <summary>
        ''' Runs a command only if EnabledCommand allows it, which also covers calls from keyboard
        ''' or double-click aliases such as "BEnter" and "DClick". The wait cursor is shown while
        ''' the handler runs.
        ''' </summary>
        Public Overrides Sub DoCommand(ByVal command As String)
            If EnabledCommand(command) Then
                OBVEVO.Common.GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
                Try
                    Select Case command
                        Case "ServiceInstruction"
                            System.Diagnostics.Process.Start(Interop.Instruction.InstructionUrlHelper.GetUrl(Interop.Instruction.InstructionUrlIds.ЭтапProcessWork))
                            ' Leaving the Sub from inside the Try still runs the Finally block, so
                            ' the cursor is restored here too.
                            Exit Sub
                        Case "NewAction"
                            DoNewAction()
                        Case "DeleteAction"
                            DoDeleteAction()
                        Case "DeleteDoc", "BDelete"
                            DoDeleteDoc()
                        Case "NewTemplateDoc", "BInsert"
                            DoNewTemplateDoc()
                        Case "AddDoc"
                            DoAddDoc()
                        Case "Done"
                            DoDone()

                        Case "ShowDocument", "DClick", "BEnter"
                            DoShowDocument()
                        Case "ShowAction"
                            DoShowAction()
                        Case "PrintPlan"
                            DoPrintPlan()
                        Case "PrintBuildingRegistry"
                            DoPrintBuildingRegistry()
                        ' Unhandled names, including the "Refresh" issued by the handlers, go to
                        ' the base grid controller.
                        Case Else
                            MyBase.DoCommand(command)
                    End Select
                Catch ex As Exception
                    Alert.ShowErrorBox(ex)
                Finally
                    OBVEVO.Common.GAppContext.Instance.MainForm.Cursor = Cursors.Default
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Returns a new empty array on each call, so this grid adds no side-panel items.
        ''' </summary>
        Public Shared ReadOnly Property PanelActions() As MenuItem2()
            Get
                Return New MenuItem2() {}
            End Get
        End Property

        ''' <summary>
        ''' The order of this array is the order of the buttons on the toolbar.
        ''' </summary>
        Public Overrides ReadOnly Property ToolbarActions() As OBVEVO.UIBase.Action()
            Get
                Return New OBVEVO.UIBase.Action() {ActionController.ActionCommands.NewActionCommand, ActionController.ActionCommands.NewTemplateDocCommand, ActionController.ActionCommands.DeleteActionCommand, ActionController.ActionCommands.DeleteDocCommand, ActionController.ActionCommands.OtherMenuCommand}
            End Get
        End Property

        ''' <summary>
        ''' Context-menu items. Unlike the toolbar, this menu includes the two Show commands but not
        ''' NewAction.
        ''' </summary>
        Public Overrides ReadOnly Property PopupActions() As OBVEVO.UIBase.Action()
            Get
                Return New OBVEVO.UIBase.Action() {ActionController.ActionCommands.NewTemplateDocCommand, ActionController.ActionCommands.ShowDocumentCommand, ActionController.ActionCommands.ShowActionCommand, ActionController.ActionCommands.DeleteActionCommand, ActionController.ActionCommands.DeleteDocCommand, ActionController.ActionCommands.OtherMenuCommand}
            End Get
        End Property

#Region "Mode functions"

        ''' <summary>
        ''' Returns the content view's state when it is the documents controller, or Nothing
        ''' otherwise. Callers that dereference it assume the documents grid is the active content.
        ''' </summary>
        Private ReadOnly Property ActionViewState() As ViewDocumentsController
            Get
                If TypeOf AMAState.ContentView.State Is ViewDocumentsController Then
                    Return DirectCast(AMAState.ContentView.State, ViewDocumentsController)
                Else
                    Return Nothing
                End If
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Needs Delete permission in enterprise mode and a confirmation. It removes only the
        ''' custom documents in the selection; non-custom selected rows are skipped.
        ''' </summary>
        Private Sub DoDeleteDoc()
            If OBVEVO.Common.Common.g_IsEnterprise Then
                If Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Delete) Then
                    Alert.Warning(AMAState.MainForm, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
                    Exit Sub
                End If
            End If
            If Alert.YesNo(AMAState.MainForm, "Удалить документ из мероприятия?") Then
                ' Each link is removed by its procedure, action and document ids, which means the
                ' document is detached from the action rather than deleted outright.
                For Each r As OBVEVO.Data.ViewDocumentsDS.ViewDocumentsRow In CustomDocuments
                    OBVEVO.Data.BO.ActionDocumentBO.Delete(r.procedure_id, r.action_id, r.dd_document_id)
                Next
                DoCommand("Refresh")
            End If
        End Sub

        ''' <summary>
        ''' Needs Create permission. It opens the template editor in new-template mode and, on OK,
        ''' attaches the new document to the focused row's action.
        ''' </summary>
        Private Sub DoNewTemplateDoc()
            If OBVEVO.Common.Common.g_IsEnterprise Then
                If Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                    Alert.Warning(AMAState.MainForm, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
                    Exit Sub
                End If
            End If
            ' Read before the dialog opens so that the attach uses the row that was focused when
            ' the command was chosen.
            Dim currentRow As OBVEVO.Data.ViewDocumentsDS.ViewDocumentsRow = ActionViewState.CurrentRow2

            Dim frmr As New DocumentTemplateForm.TemplateRequest(Nothing, DocumentTemplateForm.TemplateMode.NewTemplate, "")
            Using frmTemplate As New DocumentTemplateForm(frmr)

            ' The attach refreshes the grid on success. The extra refresh that follows runs
            ' whether or not the attach succeeded.
            If (frmTemplate.ShowDialog() = DialogResult.OK) Then
                AddDocToCurrentAction(currentRow.procedure_id,
                         currentRow.action_id,
                         frmTemplate.DocumentID)
                DoCommand("Refresh")
                ' The document group row is found by document id. If none is found, the editor is
                ' silently skipped.
                If frmTemplate.IsOpenDocument Then
                    Dim documentGroupValuesRow As OBVEVO.Data.DocumentGroupValuesDS.DocumentGroupValuesRow =
                        OBVEVO.Data.BO.DocumentGroupValuesBO.GetRowByDocumentId(frmTemplate.DocumentID)
                    If documentGroupValuesRow IsNot Nothing Then
                        EditTemplate(documentGroupValuesRow)
                    End If
                End If
            End If
            End Using
        End Sub

        ''' <summary>
        ''' Opens the focused document, trying handlers in a fixed order. The first one that claims
        ''' the row ends the method, and the action document form is the fallback.
        ''' </summary>
        Private Sub DoShowDocument()
            If OBVEVO.Common.Common.g_IsEnterprise Then
                If Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                    Alert.Warning(AMAState.MainForm, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
                    Exit Sub
                End If
            End If
            Dim currentRow As OBVEVO.Data.ViewDocumentsDS.ViewDocumentsRow = ActionViewState.CurrentRow2

            ' The placeholder row is recognised by its display name, so this check depends on that
            ' exact caption text. Choosing the placeholder starts the attach-template flow instead
            ' of opening a document.
            If currentRow("dd_document_name").ToString() = "Добавить шаблон документа" Then
                AddDocToAction(currentRow)
                Exit Sub
            End If

            ' The document id is converted from Guid to a long so the calendar handler can
            ' recognise special document kinds. A True result means the handler has already shown
            ' its own UI.
            If CalendarActionHandler.DispatchCalendarAction(OBVEVO.Common.Util.ConvertGuidToLong(currentRow.dd_document_id), AMAState) Then
                Exit Sub
            End If

            ' Report documents get their own viewer, checked after calendar actions and before the
            ' generic form.
            If CalendarActionHandler.TryHandleReportDocument(currentRow, AMAState) Then
                Exit Sub
            End If

            ' Uses the state's current manager-procedure id, unlike EditAction, which looks the id
            ' up from the row.
            ShowActionForm(AMAState.ManProcId, currentRow)
        End Sub

        ''' <summary>
        ''' Shows the document form for the given action and document. The grid is refreshed only
        ''' when the user confirms with OK.
        ''' </summary>
        Private Sub ShowActionForm(manProcid As Guid, selectedRow As OBVEVO.Data.ViewDocumentsDS.ViewDocumentsRow)
            Using frm As New ActionDocumentForm(manProcid,
                                           selectedRow.action_id,
                                           selectedRow.dd_document_id,
                                           AMAState.MainForm,
                                           True,
                WorkspaceState.CurrentUser.Id,
                Nothing,
                "")
                If frm.ShowDialog(AMAState.MainForm) = DialogResult.OK Then
                    DoCommand("Refresh")
                End If
            End Using
        End Sub

        Private Sub DoShowAction()
            If OBVEVO.Common.Common.g_IsEnterprise Then
                If Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                    Alert.Warning(AMAState.MainForm, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
                    Exit Sub
                End If
            End If
            EditAction(ActionViewState.CurrentRow2)
        End Sub

        ''' <summary>
        ''' Opens the action form with an empty document id, so the form edits the action itself.
        ''' The manager-procedure id is resolved from the row's manager, procedure and debtor.
        ''' </summary>
        Public Sub EditAction(selectedRow As OBVEVO.Data.ViewDocumentsDS.ViewDocumentsRow)
            Dim managerProcedureDS As OBVEVO.Data.ManagerProcedureDS = OBVEVO.Data.BO.ManagerProcedureBO.GetById(selectedRow.manager_id,
                                                                                                                 selectedRow.procedure_id,
                                                                                                                 selectedRow.deptor_id)
            ' Takes the first matching record; if the lookup returns no rows, this indexer throws.
            Dim manProcid As Guid = managerProcedureDS.ManagerProcedure(0).manproc_id
            Using frm As New ActionDocumentForm(manProcid,
                                           selectedRow.action_id,
                                           Guid.Empty,
                                           AMAState.MainForm,
                                           True,
                WorkspaceState.CurrentUser.Id,
                Nothing,
                "")
            If frm.ShowDialog(AMAState.MainForm) = DialogResult.OK Then
                DoCommand("Refresh")
            End If
            End Using
        End Sub

        ''' <summary>
        ''' Needs Create permission. It opens the new-action template form for the current manager,
        ''' procedure and debtor, and refreshes on OK.
        ''' </summary>
        Private Sub DoNewAction()
            If OBVEVO.Common.Common.g_IsEnterprise Then
                If Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                    Alert.Warning(AMAState.MainForm, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
                    Exit Sub
                End If
            End If
            Dim currentRow As OBVEVO.Data.ViewDocumentsDS.ViewDocumentsRow
            ' Falls back to the last remembered row when the grid currently has no focused row.
            If ActionViewState.CurrentRow2 Is Nothing AndAlso ViewDocumentsController.LastCurrentRow2 IsNot Nothing Then
                currentRow = ViewDocumentsController.LastCurrentRow2
            Else
                currentRow = ActionViewState.CurrentRow2
            End If

            ' The form receives its context from the workspace and grid state, not from the row
            ' chosen above. The empty Guid is passed where an existing id would otherwise go.
            Using frmAllFields As ActionTemplateForm2 = New ActionTemplateForm2(
                WorkspaceState.CurrentManagerId,
                AMAState.ProcedureID,
                AMAState.DebtorID,
                Guid.Empty,
                True)
            If frmAllFields.ShowDialog(AMAState.MainForm) = DialogResult.OK Then
                DoCommand("Refresh")
            End If
            End Using
        End Sub

        ''' <summary>
        ''' Prints a list of the selected rows. EnabledCommand enables "Print" only when there is a
        ''' selection.
        ''' </summary>
        Protected Overrides Sub DoPrint()
            If OBVEVO.Common.Common.g_IsEnterprise Then
                If Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                    Alert.Warning(AMAState.MainForm, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
                    Exit Sub
                End If
            End If
            OBVEVO.Reports.BO.ReportBO.PrintActionList(AMAState.SelectedRows)
        End Sub

        ''' <summary>
        ''' Prints the plan from the grid's whole data source, not only the selection.
        ''' </summary>
        Private Sub DoPrintPlan()
            If OBVEVO.Common.Common.g_IsEnterprise Then
                If Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                    Alert.Warning(AMAState.MainForm, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
                    Exit Sub
                End If
            End If
            OBVEVO.Reports.BO.ReportBO.PrintActionPlan(AMAState.GridContentView.DataSource)
        End Sub

        ''' <summary>
        ''' Enabled only for a builder debtor. It passes the current manager-procedure, manager,
        ''' procedure and debtor ids together with the main form.
        ''' </summary>
        Private Sub DoPrintBuildingRegistry()
            If OBVEVO.Common.Common.g_IsEnterprise Then
                If Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                    Alert.Warning(AMAState.MainForm, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
                    Exit Sub
                End If
            End If
            RegistryBuildingPrinter.PrintRegistryBuilding(AMAState.ManProcId, WorkspaceState.CurrentManagerId, AMAState.ProcedureID, AMAState.DebtorID, AMAState.MainForm)
        End Sub

        ''' <summary>
        ''' Toggles the done flag of the focused row's action and saves it, so running it twice
        ''' returns the action to not-done. In enterprise mode it checks Delete permission, not
        ''' Update.
        ''' </summary>
        Private Sub DoDone()
            If OBVEVO.Common.Common.g_IsEnterprise Then
                If Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Delete) Then
                    Alert.Warning(AMAState.MainForm, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
                    Exit Sub
                End If
            End If
            Dim currentRow As OBVEVO.Data.ViewDocumentsDS.ViewDocumentsRow = ActionViewState.CurrentRow2

            ' The status record is keyed by the manager-procedure id, resolved from the row's
            ' manager, procedure and debtor, plus the action id.
            Dim actionStatusDS As OBVEVO.Data.ActionStatusDS = OBVEVO.Data.BO.ActionStatusBO.GetByID(OBVEVO.Data.BO.ManagerProcedureBO.GetById(currentRow.manager_id,
                                                                                                                     currentRow.procedure_id,
                                                                                                                     currentRow.deptor_id).ManagerProcedure(0).manproc_id,
                                                                                                         ActionViewState.CurrentRow2.action_id)
            SetDoneCurAction(actionStatusDS)
            OBVEVO.Data.BO.ActionStatusBO.Update(actionStatusDS)
            DoCommand("Refresh")

        End Sub

        ''' <summary>
        ''' Deletes a custom action after a warning that its dependent records go with it. Dependent
        ''' archive and status records are removed before the action row itself, so nothing keyed by
        ''' the action id is left behind.
        ''' </summary>
        Private Sub DoDeleteAction()
            If OBVEVO.Common.Common.g_IsEnterprise Then
                If Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Delete) Then
                    Alert.Warning(AMAState.MainForm, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
                    Exit Sub
                End If
            End If
            If Alert.YesNo(
                AMAState.MainForm,
                "При удалении мероприятия будут удалены ВСЕ связанные с ним записи, такие как архив документов и отчет по мероприятию" & vbCrLf & vbCrLf &
                "Вы уверены, что желаете удалить мероприятие?") Then
                Dim currentRow As OBVEVO.Data.ViewDocumentsDS.ViewDocumentsRow = ActionViewState.CurrentRow2
                ' Resolves the manager-procedure id that keys both the archive and the status
                ' records.
                Dim manproc_id As Guid = OBVEVO.Data.BO.ManagerProcedureBO.GetManProcID(currentRow.manager_id, currentRow.procedure_id, currentRow.deptor_id, Nothing)
                Dim dataset = OBVEVO.Data.BO.DocumentArchiveBO.GetListByKeys(manproc_id, currentRow.action_id)
                ' Archive rows are deleted one by one by their row id.
                For Each row In dataset.DocumentArchive
                    OBVEVO.Data.BO.DocumentArchiveBO.Delete(row.row_id)
                Next

                ' Status deletion is keyed by manager-procedure and action, so a single call
                ' removes every matching status record.
                Dim actionStatusDataset = OBVEVO.Data.BO.ActionStatusBO.GetByID(manproc_id, currentRow.action_id)
                For Each row In actionStatusDataset.ActionStatus
                    OBVEVO.Data.BO.ActionStatusBO.Delete(manproc_id, currentRow.action_id)
                Next

                ' The action row is removed last, after the records that reference it.
                OBVEVO.Data.BO.ActionBO.Delete(currentRow.action_id)

                DoCommand("Refresh")
            End If
        End Sub

        ''' <summary>
        ''' Needs Create permission, then lets the user pick an existing template document for the
        ''' focused row's action.
        ''' </summary>
        Private Sub DoAddDoc()
            If OBVEVO.Common.Common.g_IsEnterprise Then
                If Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                    Alert.Warning(AMAState.MainForm, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
                    Exit Sub
                End If
            End If

            Dim currentRow As OBVEVO.Data.ViewDocumentsDS.ViewDocumentsRow = ActionViewState.CurrentRow2

            AddDocToAction(currentRow)
        End Sub

        ''' <summary>
        ''' Works on the first status row only. Marking done stamps the current time; unmarking
        ''' clears the date to null. For example, done=False becomes done=True with done_date set to
        ''' now.
        ''' </summary>
        Private Shared Sub SetDoneCurAction(actionStatusDS As OBVEVO.Data.ActionStatusDS)
            actionStatusDS.ActionStatus(0).done_action = Not actionStatusDS.ActionStatus(0).done_action
            If actionStatusDS.ActionStatus(0).done_action Then
                actionStatusDS.ActionStatus(0).done_date = DateTime.Now
            Else
                actionStatusDS.ActionStatus(0).Setdone_dateNull()
            End If
        End Sub

        ''' <summary>
        ''' Shared entry point for toggling done from outside this controller. It resolves the
        ''' project group from the given manager-procedure id, because no grid state is available
        ''' here.
        ''' </summary>
        Public Shared Sub ToggleActionDone(row As OBVEVO.Data.ViewDocumentsDS.ViewDocumentsRow, manProcId As Guid)
            Try
                If OBVEVO.Common.Common.g_IsEnterprise Then
                    ' A failure while looking up the group or checking the permission is shown and
                    ' aborts the toggle, so nothing is written.
                    Dim projectGroup As GARTARO.Domain.ProjectGroup = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(manProcId)
                    If Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Update) Then
                        Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel)
                        Exit Sub
                    End If
                End If
            Catch ex As Exception
                Alert.ShowErrorBox(ex)
                Exit Sub
            End Try

            Dim actionStatusDS As OBVEVO.Data.ActionStatusDS = OBVEVO.Data.BO.ActionStatusBO.GetByID(manProcId,
                                                            row.action_id)
            SetDoneCurAction(actionStatusDS)
            OBVEVO.Data.BO.ActionStatusBO.Update(actionStatusDS)
        End Sub

        ''' <summary>
        ''' Resolves the template's full file path and opens it in the document editor. Any error is
        ''' shown to the user instead of thrown.
        ''' </summary>
        Public Shared Sub EditTemplate(selectedRowView As OBVEVO.Data.DocumentGroupValuesDS.DocumentGroupValuesRow)
            Try
                OBVEVO.Reports.CS.ReportLib.MSWordEditor.EditTemplate(OBVEVO.Reports.TemplatesFM.FullTemplateFileName(selectedRowView.template, True))
            Catch ex As Exception
                Alert.ShowErrorBox(ex)
            End Try
        End Sub

#Region "--------"

        ''' <summary>
        ''' Shows a document picker filtered by the row's procedure in add mode. On OK, it attaches
        ''' the chosen document to the row's action.
        ''' </summary>
        Private Sub AddDocToAction(row As OBVEVO.Data.ViewDocumentsDS.ViewDocumentsRow)
            Using AddForm As DocumentLookupForm = New DocumentLookupForm(row.procedure_id, Nothing, TemplateListControl.DocumentMode.DocumentAdd)
                If AddForm.ShowDialog(AMAState.MainForm) = DialogResult.OK Then
                    AddDocToCurrentAction(row.procedure_id,
                                          row.action_id,
                                          AddForm.DocumentID)
                End If
            End Using
        End Sub

        ''' <summary>
        ''' Attaches a document to an action. On success the grid refreshes; if the business call
        ''' refuses, its message, when not empty, is shown as a warning.
        ''' </summary>
        Private Sub AddDocToCurrentAction(manProcId As Guid, actionId As Guid, documentId As Guid)
            Try
                Dim message As String = Nothing
                If OBVEVO.Data.BO.ActionDocumentBO.AddDocumentToAction(manProcId,
                                                                        actionId,
                                                                        documentId,
                                                                        message) Then
                    DoCommand("Refresh")
                ElseIf (Not String.IsNullOrEmpty(message)) Then
                    Alert.Warning(AMAState.MainForm, message)
                End If
            Catch ex As System.Data.OleDb.OleDbException
                _log.Error(ex)
                Alert.Warning(AMAState.MainForm, ex.Message)
            End Try
        End Sub

#End Region

        ''' <summary>
        ''' True only when a row is focused, is not done, and is a custom action. Built-in or
        ''' completed actions cannot be deleted.
        ''' </summary>
        Public ReadOnly Property IsCanEditDelCurrAction() As Boolean
            Get
                If (ActionViewState.CurrentRow2 IsNot Nothing AndAlso Not ActionViewState.CurrentRow2.a_done AndAlso ActionViewState.CurrentRow2.a_custom = True) Then
                    Return True
                End If

                Return False
            End Get
        End Property


        ''' <summary>
        ''' Returns an empty list when the documents view is inactive or has no selection, so the
        ''' Count check in EnabledCommand is safe.
        ''' </summary>
        Private ReadOnly Property CustomDocuments() As List(Of OBVEVO.Data.ViewDocumentsDS.ViewDocumentsRow)
            Get
                If Me.ActionViewState Is Nothing OrElse ActionViewState.SelectedRows Is Nothing Then
                    Return New List(Of OBVEVO.Data.ViewDocumentsDS.ViewDocumentsRow)
                Else
                    ' Rows whose custom flag is null are excluded before the conversion, because
                    ' converting a null value to Boolean would throw.
                    Dim Currentrow As List(Of OBVEVO.Data.ViewDocumentsDS.ViewDocumentsRow) = (From Currentrow1 As OBVEVO.Data.ViewDocumentsDS.ViewDocumentsRow In ActionViewState.SelectedRows
                           Where Not Currentrow1.Isdd_document_customNull AndAlso CBool(Currentrow1.dd_document_custom) = True).ToList

                    Return Currentrow
                End If
            End Get
        End Property
    End Class
End Namespace
