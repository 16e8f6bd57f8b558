' Drives the documents grid of an action (work-plan) view. It decides which toolbar, popup and
' command ids are enabled, then routes enabled commands to dialogs that create a template
' document, show document properties, delete custom documents or print. Selection comes from the
' ActionDocumentViewState reached through AMAState, and the most recently built controller is kept
' in a shared field. Each user operation checks enterprise permissions first, does its work
' through the BO layer, and then re-enters DoCommand with "Refresh" so the base grid reloads.
' Errors from any routed command are shown in an error box instead of propagating.
Imports Interop.Instruction
Imports Interop.Datamart
Imports Xceed.Grid
Imports OBVEVO.Common.CS.UI.Grids
Imports OBVEVO.Common
Imports OBVEVO.UIBase
Imports OBVEVO.Data
Imports OBVEVO.Reports.BO
Imports GARTARO.UserPermission
Imports GARTARO.Common.CS

Namespace CreditorClaims

    Public Class ActionDocumentController
        Inherits GridViewBase

#Region " Singleton implementation "
        ''' <summary>
        ''' Holds the latest controller; every constructor call replaces it, so both Create and a
        ''' plain New make the new instance the one ActionControllerInstance returns.
        ''' </summary>
        Private Shared _instance As ActionDocumentController = Nothing

        Public Sub New(ByVal view As IView)
            MyBase.New(view)
            _instance = Me
        End Sub

        ''' <summary>
        ''' ActionControllerInstance
        ''' </summary>
        Public Shared Property ActionControllerInstance() As ActionDocumentController
            Get
                Return _instance
            End Get
            Set(ByVal value As ActionDocumentController)
                _instance = value
            End Set
        End Property

        ''' <summary>
        ''' Проинициализировать ActionControllerInstance
        ''' </summary>
        Public Shared Sub Create(ByVal view As IView)
            _instance = New ActionDocumentController(view)
        End Sub

#End Region

        ''' <summary>
        ''' Returns Nothing when the content view holds a state of another type, so callers must be
        ''' ready for an absent state.
        ''' </summary>
        Private ReadOnly Property ActionViewState() As ActionDocumentViewState
            Get
                If TypeOf AMAState.ContentView.State Is ActionDocumentViewState Then
                    Return DirectCast(AMAState.ContentView.State, ActionDocumentViewState)
                End If
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Narrows the selection to rows whose dd_document_custom flag is set and True, and a null
        ''' flag counts as not custom; for example, selected rows flagged True, Null and False give
        ''' a one-item list. With no state or no selection the result is an empty list, never
        ''' Nothing, so Count checks and For Each loops need no null test.
        ''' </summary>
        Private ReadOnly Property CustomDocuments As List(Of ViewDocumentsDS.ViewDocumentsRow)
            Get
                If ActionViewState Is Nothing OrElse ActionViewState.SelectedRows Is Nothing Then
                    Return New List(Of ViewDocumentsDS.ViewDocumentsRow)()
                Else
                    Return ActionViewState.SelectedRows.Cast(Of ViewDocumentsDS.ViewDocumentsRow)().Where(Function(row) Not row.Isdd_document_customNull() AndAlso row.dd_document_custom).ToList()
                End If
            End Get
        End Property

        ''' <summary>
        ''' Commands not listed return the base class answer directly; listed ones are enabled only
        ''' when their assigned expression is true.
        ''' </summary>
        Public Overrides Function EnabledCommand(ByVal commandId As String) As Boolean
            Dim enable = True

            Select Case commandId
                Case DocumentCommands.ShowDocument
                    enable = AMAState.IsSingle
                Case CommandNames2.PrintCommand
                    enable = AMAState.IsHasSelection
                Case DocumentActions.PrintPlanAction.Command
                    enable = AMAState.IsProcedureSelected
                Case DocumentActions.NewTemplateAction.Command
                    enable = AMAState.IsSingle
                Case DocumentActions.DeleteAction.Command, BaseXceedListControl.Commands.BDelete
                    ' Delete needs at least one custom document in the selection and either an
                    ' admin user or a manager of the current process; a selection of only
                    ' non-custom rows keeps it disabled.
                    enable = CustomDocuments.Count > 0 AndAlso (WorkspaceState.IsAdmin OrElse WorkspaceState.IsManagerForProcess(AMAState.ManProcId))
                Case Else
                    Return MyBase.EnabledCommand(commandId)
            End Select

            Return enable

        End Function

        Public Overrides Function CheckedCommand(ByVal commandId As String) As Boolean
            Return MyBase.CheckedCommand(commandId)
        End Function

        Public Overrides Sub DoCommand(ByVal commandId As String)
            ' Disabled commands are ignored without a message, so the rules that grey out buttons
            ' also guard keyboard and double-click routes.
            If (EnabledCommand(commandId)) Then
                GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor

                Try
                    Select Case commandId

                        ' The grid's insert key reaches the same template creation as the toolbar
                        ' action.
                        Case DocumentActions.NewTemplateAction.Command, BaseXceedListControl.Commands.BInsert
                            CreateTemplateDocument()
                        Case DocumentActions.DeleteAction.Command, BaseXceedListControl.Commands.BDelete
                            DeleteDocuments()

                        ' Double-click and Enter on the grid open document properties, as the
                        ' popup item does.
                        Case DocumentActions.ShowPropertiesAction.Command, BaseXceedListControl.Commands.DClick, BaseXceedListControl.Commands.BEnter
                            ShowDocumentProperties()

                        Case DocumentActions.PrintPlanAction.Command
                            PrintPlan()
                        Case CommandNames4.ServiceInstruction
                            ' Opens the help URL for the action-documents section with the
                            ' system's default handler.
                            Process.Start(InstructionUrlHelper.GetUrl(InstructionUrlIds.ActionsDocuments))

                        Case Else
                            MyBase.DoCommand(commandId)
                    End Select

                Catch ex As Exception
                    ' Any exception from a routed command ends here and is shown to the user;
                    ' Finally restores the cursor whether the command succeeded or not.
                    Alert.ShowErrorBox(ex)
                Finally
                    GAppContext.Instance.MainForm.Cursor = Cursors.Default
                End Try

            End If
        End Sub

        ''' <summary>
        ''' Shared action definitions whose Command values are the ids matched in EnabledCommand and
        ''' DoCommand; the same objects are reused in the toolbar, popup and menu lists.
        ''' </summary>
        Public Class DocumentActions
            Public Shared NewTemplateAction As Action = New ActionToolbar("NewTemplateDoc", "Создать шаблон документа", "TAddElement.png") With {.IsVisibleText = True}

            Public Shared DeleteAction As Action = New ActionToolbar("DeleteDoc", "Удалить", "TDelete.png") With {.IsVisibleText = True}

            Public Shared ShowPropertiesAction As Action = New Action("ShowDocument", "Свойства", "TOpenInfo.png")

            Public Shared PrintPlanAction As Action = New Action("PrintPlan", "Печать плана работ", "TPrint.png")

            ''' <summary>
            ''' Menu action that groups the base grid print with the work-plan print.
            ''' </summary>
            Public Shared PrintListAction As Action = New Action("Print", "Печать списков", "TPrint.png", ActionTypes.Menu, New Action() {GridViewBase.ActionDefinitions.PrintAction, PrintPlanAction})

            Public Shared ByActionSection As Action = New Action("ActionNameSection", "По мероприятию", "new_action.png", ActionTypes.Checked)
            Public Shared ByGroupSection As Action = New Action("ActionGroupSection", "По типу документа", "new_action.png", ActionTypes.Checked)

        End Class

        ''' <summary>
        ''' Always an empty array, so this controller adds no panel menu items.
        ''' </summary>
        Public Shared ReadOnly Property PanelActions() As MenuItem2()
            Get
                Return New MenuItem2() {}
            End Get
        End Property

        Public Overrides ReadOnly Property ToolbarActions() As Action()
            Get
                Return {DocumentActions.NewTemplateAction, DocumentActions.DeleteAction}
            End Get
        End Property


        Public Overrides ReadOnly Property PopupActions() As Action()
            Get
                Return {DocumentActions.NewTemplateAction, DocumentActions.ShowPropertiesAction, DocumentActions.DeleteAction}
            End Get
        End Property


        ''' <summary>
        ''' In enterprise mode the user needs the Create operation for the project group; without it
        ''' a warning is shown and nothing opens.
        ''' </summary>
        Private Sub ShowDocumentProperties()
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
                Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
            Dim row As ViewDocumentsDS.ViewDocumentsRow = ActionViewState.CurrentRow2

            ' AndAlso short-circuits: if the calendar dispatcher handles the document id, or the
            ' report handler takes the row, the dialog is skipped and only the usage statistic is
            ' sent. The dialog opens only when both return False.
            If Not CalendarActionHandler.DispatchCalendarAction(Util.ConvertGuidToLong(row.dd_document_id), AMAState) AndAlso Not CalendarActionHandler.TryHandleReportDocument(row, AMAState) Then
                OpenActionDocument(AMAState.ManProcId, row)
            Else
                TemplateDocumentData_CurrentItemChanged(Nothing, EventArgs.Empty)
            End If

        End Sub

        ''' <summary>
        ''' Opens the document dialog modally for the given procedure and the row's action and
        ''' document; Using disposes the form after it closes.
        ''' </summary>
        Private Sub OpenActionDocument(ByVal procedureId As Guid, ByVal row As ViewDocumentsDS.ViewDocumentsRow)
            Dim manProcId As Guid = procedureId
            Dim actionId As Guid = row.action_id
            Dim documentId As Guid = row.dd_document_id

            Using df As New ActionDocumentForm(manProcId, actionId, documentId, AMAState.MainForm, True, WorkspaceState.CurrentUser.Id, Nothing, "")

                ' A click on the form's open button records the same statistic as handled calendar
                ' or report documents; the handler is detached before disposal.
                AddHandler df.btnOpen.Click, AddressOf TemplateDocumentData_CurrentItemChanged

                ' Only an OK result reloads the grid; cancelling leaves it as it is.
                If df.ShowDialog(AMAState.MainForm) = DialogResult.OK Then
                    DoCommand("Refresh")
                End If

                RemoveHandler df.btnOpen.Click, AddressOf TemplateDocumentData_CurrentItemChanged
            End Using

        End Sub

        ''' <summary>
        ''' Sends the Word-template usage statistic through the main controller; sender and
        ''' arguments are ignored, so it also works when called with Nothing.
        ''' </summary>
        Private Sub TemplateDocumentData_CurrentItemChanged(sender As Object, e As EventArgs)
            DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.ActionWordTemplate, Nothing)
        End Sub

        Protected Overrides Sub DoPrint()
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
                Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If

            ' Prints every row selected in AMAState, not only the custom ones.
            ReportBO.PrintActionList(AMAState.SelectedRows)
        End Sub

        Private Sub PrintPlan()
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
                Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If

            ' Prints the whole grid data source, regardless of selection.
            ReportBO.PrintActionPlan(AMAState.GridContentView.DataSource)
        End Sub


        ''' <summary>
        ''' The permission check here uses the Delete operation, while the other commands check
        ''' Create.
        ''' </summary>
        Private Sub DeleteDocuments()
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Delete) Then
                Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If


            ' If the user declines, nothing is deleted and the grid is not refreshed.
            If Alert.YesNo(AMAState.MainForm, "Удалить документ из мероприятия?") Then

                ' Only custom rows are deleted and other selected rows stay; each deletion is a
                ' separate BO call keyed by procedure, action and document ids.
                For Each row In CustomDocuments
                    BO.ActionDocumentBO.Delete(row.procedure_id, row.action_id, row.dd_document_id)
                Next

                DoCommand("Refresh")

            End If

        End Sub


        ''' <summary>
        ''' Creates a new template in the current row's document group, then links the new document
        ''' to that row's procedure and action.
        ''' </summary>
        Private Sub CreateTemplateDocument()
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
                Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If

            Dim row As ViewDocumentsDS.ViewDocumentsRow = ActionViewState.CurrentRow2
            Dim request = New DocumentTemplateForm.TemplateRequest(Nothing, DocumentTemplateForm.TemplateMode.NewTemplate, row.g_groupname)

            Dim templateForm = New DocumentTemplateForm(request)

            If templateForm.ShowDialog() = DialogResult.OK Then
                AddDocumentToAction(row.procedure_id, row.action_id, templateForm.DocumentID)
                DoCommand("Refresh")
                ' When the dialog asks to open the new document, its group row is looked up by
                ' document id and passed to the template editor; if no row is found, editing is
                ' skipped.
                If templateForm.IsOpenDocument Then
                    Dim documentGroupRow = BO.DocumentGroupValuesBO.GetRowByDocumentId(templateForm.DocumentID)
                    If documentGroupRow IsNot Nothing Then
                        ActionController.EditTemplate(documentGroupRow)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Refreshes only when the BO reports success. On failure a non-empty warning from the
        ''' ByRef message is shown, and an empty one leaves the failure silent.
        ''' </summary>
        Private Sub AddDocumentToAction(ByVal procedureId As Guid, ByVal actionId As Guid, ByVal documentId As Guid)
            Dim warningMessage As String = Nothing
            If BO.ActionDocumentBO.AddDocumentToAction(procedureId, actionId, documentId, warningMessage) Then
                DoCommand("Refresh")
            ElseIf Not String.IsNullOrEmpty(warningMessage) Then
                Alert.Warning(AMAState.MainForm, warningMessage)
            End If
        End Sub


    End Class
End Namespace
