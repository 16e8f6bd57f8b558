' Drives the action-template grid. It decides which commands are enabled and sends toolbar, popup
' and keyboard command codes to routines for create, edit, delete, refresh and procedure
' selection. The selection and the current procedure are read from the shared AMAState. Create and
' edit open a modal template form and refresh the grid only on OK. Delete scans every company and
' debtor pair for procedure statuses and archived documents tied to each selected custom template,
' then blocks, deletes or asks for confirmation. Choosing a procedure stores its ID in the form
' state, then refreshes the grid, the shown procedure name and the procedure state.
Imports System.Text
Imports OBVEVO.UIBase
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO

Namespace ManagerProcedureForms

    Public Class ActionTemplateController
        Inherits GridViewBase

        ''' <summary>
        ''' Holds the most recently constructed controller. The constructor, Create and the property
        ''' setter all overwrite it, so it points at whichever instance was set last.
        ''' </summary>
        Private Shared m_Instance As ActionTemplateController = Nothing

        Public Sub New(view As IView)
            MyBase.New(view)
            m_Instance = Me
        End Sub

        Public Shared Property ActionTplControllerInstance As ActionTemplateController
            Get
                Return m_Instance
            End Get
            Set(value As ActionTemplateController)
                m_Instance = value
            End Set
        End Property

        Public Shared Sub Create(view As IView)
            m_Instance = New ActionTemplateController(view)
        End Sub

        ''' <summary>
        ''' Edit codes (menu, double-click, Enter) need both the permission flag and exactly one
        ''' selected row. Delete needs only the flag, because DeleteAction walks all selected rows.
        ''' Every other code, including create and refresh, is decided by the base class.
        ''' </summary>
        Public Overrides Function EnabledCommand(code As String) As Boolean
            Dim enable As Boolean = True

            Select Case code
                Case "EditTplAction", "DClick", "BEnter"
                    enable = Me.AMAState.IsCanEditDelActionTpl AndAlso Me.AMAState.IsSingle
                Case "DeleteTplAction", "BDelete"
                    enable = Me.AMAState.IsCanEditDelActionTpl
                Case Else
                    Return MyBase.EnabledCommand(code)
            End Select

            Return enable
        End Function

        Public Overrides Function CheckedCommand(code As String) As Boolean
            Return MyBase.CheckedCommand(code)
        End Function

        Public Overrides Sub DoCommand(code As String)
            ' The guard runs first, so keyboard and double-click codes obey the same rules as menu
            ' items. A disabled code returns before the cursor changes.
            If Not Me.EnabledCommand(code) Then Return

            ' The wait cursor covers the whole command. Any exception is shown in an error box
            ' instead of reaching the caller, and the Finally block restores the cursor.
            GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
            Try
                Select Case code
                    Case "NewTplAction", "BInsert"
                        CreateAction()
                    Case "EditTplAction", "DClick", "BEnter"
                        EditAction()
                    Case "DeleteTplAction", "BDelete"
                        DeleteAction()
                    Case "RefreshTplActionList"
                        RefreshActionList()
                    Case "SelectProcedure"
                        ShowProcedureChooser()
                    Case "FillProcedureList"
                        FillProcedureList()
                    Case "ResizeCtrl"
                        ResizeColumns()
                    Case "CreateSectionMenu"
                    ' CreateSectionMenu is accepted as a no-op. Unknown codes, including the
                    ' "Refresh" code issued by the routines below, go to the base controller.
                    Case Else
                        MyBase.DoCommand(code)
                End Select
            Catch exc As Exception
                Alert.ShowErrorBox(exc, Nothing)
            Finally
                GAppContext.Instance.MainForm.Cursor = Cursors.Default
            End Try
        End Sub

        ''' <summary>
        ''' These are shared Action definitions. Their codes are the strings matched in
        ''' EnabledCommand and DoCommand, so renaming one means changing both Select blocks.
        ''' </summary>
        Public Class ActionTemplateActions
            Public Shared NewAction As New OBVEVO.UIBase.Action("NewTplAction", "Создать шаблон мероприятия", "new_action.png")
            Public Shared EditAction As New OBVEVO.UIBase.Action("EditTplAction", "Свойства шаблона мероприятия", "property_action.png")
            Public Shared DeleteAction As New OBVEVO.UIBase.Action("DeleteTplAction", "Удалить шаблон мероприятия", "del.gif")
            Public Shared RefreshAction As New OBVEVO.UIBase.Action("RefreshTplActionList", "Обновить", "refresh.gif")
        End Class

        Public Shared ReadOnly Property PanelActions As ActionNode()
            Get
                Return New ActionNode() {
                    New ActionNode(ActionTemplateActions.NewAction, RegistrationMode.Proc),
                    New ActionNode(ActionTemplateActions.EditAction, RegistrationMode.Group),
                    New ActionNode(ActionTemplateActions.DeleteAction, RegistrationMode.Group),
                    New ActionNode(ActionTemplateActions.RefreshAction, RegistrationMode.Group)
                }
            End Get
        End Property

        Public Overrides ReadOnly Property ToolbarActions As OBVEVO.UIBase.Action()
            Get
                Return New OBVEVO.UIBase.Action() {ActionTemplateActions.NewAction, ActionTemplateActions.EditAction, ActionTemplateActions.DeleteAction}
            End Get
        End Property

        Public Overrides ReadOnly Property PopupActions As OBVEVO.UIBase.Action()
            Get
                Return New OBVEVO.UIBase.Action() {ActionTemplateActions.NewAction, ActionTemplateActions.EditAction, ActionTemplateActions.DeleteAction}
            End Get
        End Property

        Public Overrides ReadOnly Property PrintActions As OBVEVO.UIBase.Action()
            Get
                Return New OBVEVO.UIBase.Action() {GridViewBase.ActionDefinitions.GridReportAction, GridViewBase.ActionDefinitions.GridReportWordAction}
            End Get
        End Property

        Public Overrides ReadOnly Property GridActions As OBVEVO.UIBase.Action()
            Get
                Return New OBVEVO.UIBase.Action() {ActionTemplateActions.RefreshAction}
            End Get
        End Property

#Region "Actions"

        ''' <summary>
        ''' The current row is read even when creating. In that case actionId stays Guid.Empty,
        ''' while editing passes the row's action_id. The form is modal over the template window,
        ''' and a result other than OK leaves the grid untouched.
        ''' </summary>
        Private Sub CreateOrEditAction(isCreateAction As Boolean)
            Dim tRow As ActionDS.ActionRow = DirectCast(Me.AMAState.CurrentRow, ActionDS.ActionRow)
            Dim actionId As Guid = Guid.Empty
            If Not isCreateAction Then
                actionId = tRow.action_id
            End If

            Dim frmCreateEditTplAction As New ActionTemplateForm2(Guid.Empty, Me.AMAState.ProcedureID,
                                                                     Guid.Empty, actionId,
                                                                     False)
            If frmCreateEditTplAction.ShowDialog(DirectCast(Me.AMAState, TemplateFormState).FormActionTemplate) = DialogResult.OK Then
                DoCommand("Refresh")
            End If
        End Sub

        Private Sub CreateAction()
            CreateOrEditAction(True)
        End Sub

        Private Sub EditAction()
            CreateOrEditAction(False)
        End Sub

        ''' <summary>
        ''' Looks up the manager procedure ID for one company, the action's procedure and one
        ''' debtor, then loads the action statuses for it. Each status row's procedures go to
        ''' closedProcList if the action is done, otherwise to openProcList, as numbered "short
        ''' name: name" lines, and the matching flag is set. The counters are local, so numbering
        ''' restarts at 1 for each company and debtor pair.
        ''' </summary>
        Private Sub CheckManagerProcedureAndDocumentArchiveCount(closedProcList As StringBuilder, openProcList As StringBuilder,
            ByRef hasCloseMngProc As Boolean, ByRef hasNoCloseMngProc As Boolean, curAction As ActionDS.ActionRow,
            companyId As Guid, deptorId As Guid)
            Dim mpStartN As Integer = 1
            Dim daStartN As Integer = 1
            'Процедуры по мероприятию(закрытые и не закрытые)
            Dim field As Guid = ManagerProcedureBO.GetManProcID(companyId, curAction.procedure_id, deptorId, Nothing)
            Dim actionStatusDs As ActionStatusDS = ActionStatusBO.GetByID(field, curAction.action_id, Nothing)

            For Each row As ActionStatusDS.ActionStatusRow In actionStatusDs.ActionStatus
                Dim manProcDs As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(row.manproc_id)
                For Each manProc As ManagerProcedureDS.ManagerProcedureRow In manProcDs.ManagerProcedure
                    If row.done_action Then
                        closedProcList.Append(vbCrLf).Append(mpStartN).Append(". ") _
                            .Append(manProc.p_shortname).Append(": ").Append(manProc.d_name)
                        hasCloseMngProc = True
                        mpStartN += 1
                    Else
                        openProcList.Append(vbCrLf).Append(daStartN).Append(". ").Append(manProc.p_shortname) _
                            .Append(": ").Append(manProc.d_name)
                        hasNoCloseMngProc = True
                        daStartN += 1
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' Uses the same manager procedure lookup, then appends each archived document for that ID
        ''' and action as a numbered line. An empty result leaves both the builder and the flag
        ''' unchanged.
        ''' </summary>
        Private Sub CheckDocumentArchive(docArchiveList As StringBuilder, ByRef hasDocumentArchive As Boolean, curAction As ActionDS.ActionRow,
            companyId As Guid, deptorId As Guid)
            Dim daStartN As Integer = 1
            'Документаций в архиве по мероприятию
            Dim field As Guid = ManagerProcedureBO.GetManProcID(companyId, curAction.procedure_id, deptorId, Nothing)
            Dim documents As DocumentArchiveDS = DocumentArchiveBO.GetListByKeys(field, curAction.action_id)
            For Each row As DocumentArchiveDS.DocumentArchiveRow In documents.DocumentArchive
                docArchiveList.Append(vbCrLf).Append(daStartN).Append(". ") _
                    .Append(row.document_name)
                hasDocumentArchive = True
                daStartN += 1
            Next
        End Sub

        ''' <summary>
        ''' Acts in priority order. Any closed procedure blocks deletion with a warning showing
        ''' errorMessage. If there are no open procedures and no archived documents, the template is
        ''' deleted with no further prompt. Otherwise the message lists archive records and then
        ''' open procedures, each only when its flag is set, and deletion needs a Yes.
        ''' </summary>
        Private Sub CreateAlertOnDeleteAction(tRow As ActionDS.ActionRow, hasCloseMngProc As Boolean, hasNoCloseMngProc As Boolean, hasDocumentArchive As Boolean,
            errorMessage As String, descrDocumentArchive As String, descrNoCloseMngProc As String)
            Dim actionName As String = """" & tRow.name & """"
            If hasCloseMngProc Then
                Alert.Warning(DirectCast(Me.AMAState, TemplateFormState).FormActionTemplate, errorMessage)
                Return
            End If

            If Not hasNoCloseMngProc AndAlso Not hasDocumentArchive Then
                ActionBO.Delete(tRow.action_id)
                Return
            End If

            Dim messageBuilder As New StringBuilder("При удалении шаблона мероприятия " _
                & actionName & " будут удалены связанные с ним записи: ")
            If hasDocumentArchive Then
                messageBuilder.Append(vbCrLf & vbCrLf).Append(descrDocumentArchive)
            End If

            If hasNoCloseMngProc Then
                messageBuilder.Append(vbCrLf & vbCrLf).Append(descrNoCloseMngProc)
            End If

            messageBuilder.Append(vbCrLf & vbCrLf).Append("Вы уверены, что желаете удалить шаблон мероприятия?")
            If Alert.YesNo(DirectCast(Me.AMAState, TemplateFormState).FormActionTemplate, messageBuilder.ToString()) Then
                ActionBO.Delete(tRow.action_id)
            End If
        End Sub

        ''' <summary>
        ''' One overall confirmation covers all selected rows. The company and debtor lists are
        ''' loaded once and reused for every template. Rows not flagged custom are skipped silently.
        ''' The grid is refreshed even after No.
        ''' </summary>
        Private Sub DeleteAction()
            Dim openProcList As New StringBuilder()
            Dim closedProcList As New StringBuilder()
            Dim docArchiveList As New StringBuilder()

            Dim hasCloseMngProc As Boolean = False
            Dim hasDocumentArchive As Boolean = False
            Dim hasNoCloseMngProc As Boolean = False

            'Предприятия
            Dim companyLst As ManagerDS = ManagerBO.GetAll(Nothing)
            'Должники
            Dim deptorLst As DeptorDS = DeptorBO.GetAll(True, Nothing)

            If Alert.YesNo(DirectCast(Me.AMAState, TemplateFormState).FormActionTemplate, "Вы уверены, что хотите удалить шаблоны предприятий?") Then
                For Each curAction As ActionDS.ActionRow In Me.AMAState.SelectedRows
                    If curAction.custom Then
                        Dim actionName As String = """" & curAction.name & """"
                        ' Each builder starts with its heading, so the text passed on is the
                        ' heading plus numbered entries. A heading is shown only when its flag is
                        ' set.
                        closedProcList.Append("Удаление шаблона мероприятия ").Append(actionName).Append(" невозможно, поскольку существует закрытое мероприятие по процедуре:")
                        openProcList.Append("Отчет по мероприятию ").Append(" в процедурах ")
                        docArchiveList.Append("В архиве документов ").Append(" записи по документам:")

                        ' Every company is paired with every debtor, and each pair makes two
                        ' manager procedure lookups. For example, 3 companies and 5 debtors give
                        ' 15 pairs and 30 lookups per template.
                        For Each companyDr As ManagerDS.ManagerRow In companyLst.Manager
                            For Each er As DeptorDS.DeptorRow In deptorLst.Deptor
                                CheckManagerProcedureAndDocumentArchiveCount(closedProcList, openProcList, hasCloseMngProc, hasNoCloseMngProc, curAction, companyDr.manager_id, er.deptor_id)
                                CheckDocumentArchive(docArchiveList, hasDocumentArchive, curAction, companyDr.manager_id, er.deptor_id)
                            Next
                        Next

                        CreateAlertOnDeleteAction(curAction, hasCloseMngProc, hasNoCloseMngProc, hasDocumentArchive, closedProcList.ToString(), docArchiveList.ToString(), openProcList.ToString())
                        ' Flags and builders are reset after each template, so one row's findings
                        ' never block or extend the next row's message.
                        hasCloseMngProc = False
                        hasDocumentArchive = False
                        hasNoCloseMngProc = False
                        docArchiveList.Length = 0
                        closedProcList.Length = 0
                        openProcList.Length = 0
                    End If
                Next
            End If

            DoCommand("Refresh")
        End Sub

        Private Sub RefreshActionList()
            DoCommand("Refresh")
        End Sub

#End Region

#Region "ProcedureChooser"

        ''' <summary>
        ''' Builds one entry per procedure, keeps the item in Tag for the click handler, and checks
        ''' the entry whose ID equals the current procedure.
        ''' </summary>
        Private Function BuildProcedureMenu() As ContextMenu
            Dim result As New ContextMenu()
            For Each item As ProcedureItem2 In Me.AMAState.ActivityItems
                Dim cmi As New MenuDialogHelpers.TaggedMenuItem(item.ToString()) With {.Tag = item}
                AddHandler cmi.Click, AddressOf ProcedureMenuItem_Click

                If item.ProcedureId = Me.AMAState.ProcedureID Then
                    cmi.Checked = True
                End If

                result.MenuItems.Add(cmi)
            Next

            Return result
        End Function

        Private Sub ProcedureMenuItem_Click(sender As Object, e As EventArgs)
            ' DirectCast throws if the sender or its Tag has another type. An entry with no Tag
            ' selects Guid.Empty.
            Dim selProc As ProcedureItem2 = DirectCast(DirectCast(sender, MenuDialogHelpers.TaggedMenuItem).Tag, ProcedureItem2)
            If selProc Is Nothing Then
                SelectProcedure(Guid.Empty)
                Return
            End If
            SelectProcedure(selProc.ProcedureId)
        End Sub

        Protected Sub SelectProcedure(procedureId As Guid)
            DirectCast(Me.AMAState, TemplateFormState).ProcedureID = procedureId
            ReloadForProcedure()
        End Sub

        Private Sub ReloadForProcedure()
            DoCommand("Refresh")
            DirectCast(Me.AMAState, TemplateFormState).FormActionTemplate.UpdateProcedureName()
            Me.RunProcedureStateUpdate()
        End Sub

        ''' <summary>
        ''' With fewer than 11 procedures, a context menu appears at the mouse position under the
        ''' toolbar. With 11 or more, the lookup dialog opens, and its choice applies only on OK.
        ''' For example, 10 procedures give the menu and 11 give the dialog.
        ''' </summary>
        Private Sub ShowProcedureChooser()
            Dim frm As TemplateFormState = DirectCast(Me.AMAState, TemplateFormState)

            If frm.ActivityItems.Count < 11 Then
                MenuDialogHelpers.ShowContextMenuAt(BuildProcedureMenu(), frm.FormActionTemplate.toolbarMain, Control.MousePosition)
            Else
                Dim procedureLookup As New ProcedureListLookupForm(frm.FormActionTemplate.toolbarMain)
                If procedureLookup.ShowDialog(frm.FormActionTemplate) = DialogResult.OK Then
                    Me.SelectProcedure(procedureLookup.ProcedureID)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Rebuilds ActivityItems from GetAllExceptOld. If the stored procedure ID matches no new
        ''' item, it is reset to Guid.Empty so the form never keeps a procedure the chooser cannot
        ''' show.
        ''' </summary>
        Private Sub FillProcedureList()
            Me.AMAState.ActivityItems.Clear()

            Dim procedures As ProcedureDS = ProcedureBO.GetAllExceptOld()
            For Each er As ProcedureDS.ProcedureRow In procedures.Procedure.Rows
                Me.AMAState.ActivityItems.Add(New ProcedureItem2(er.readablename, er.procedure_id))
            Next

            If DirectCast(Me.AMAState, TemplateFormState).CurrentActivityItem Is Nothing Then
                Me.AMAState.ProcedureID = Guid.Empty
            End If
        End Sub

#End Region

        Private Sub ResizeColumns()
            BaseXceedListControl.SetXceedColumnWidth(DirectCast(Me.AMAState, TemplateFormState).GridContentView.ContentViewGrid.Grid, 4)
        End Sub
    End Class

End Namespace
