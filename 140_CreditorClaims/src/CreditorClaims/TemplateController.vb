' Runs the template list screen: it declares the command names and toolbar and popup actions,
' decides which commands are enabled or checked from the shared TemplateState, and dispatches each
' command in DoCommand. The shared state is the selected template row, the current filter id and
' the show-excluded flag. Grouping, filtering, excluding and refreshing all change the grid's
' column layout or the state, then reload the form's data. Template create, clone, properties,
' delete and open-in-Word actions go through DocumentBO, DocumentTemplateForm and MSWordEditor.
' Deletions and creations are written to the action log through LogDocumentInfo.
Imports OBVEVO.UIBase
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain
Imports OBVEVO.Common
Imports OBVEVO.Reports
Imports OBVEVO.Reports.CS.ReportLib
Imports OBVEVO.Data
Imports OBVEVO.Common.CS.UI.Helpers
Imports Interop.Datamart

Namespace CreditorClaims
Public Class TemplateController
    Inherits AMABaseController

#Region " Constructors"

    Public Sub New(ByVal parentView As IView)
        MyBase.New(parentView)
    End Sub

#End Region

    ''' <summary>
    ''' String ids shared by the action definitions, EnabledCommand, CheckedCommand and DoCommand; a
    ''' renamed value must match in all of them.
    ''' </summary>
    Public Class CommandNames
        Public Const ComboBoxChangedCommand As String = "ComboBoxChanged"
        Public Const CheckStatusCommand As String = "CheckStatus"

        Public Const GroupByCategoryCommand As String = "GroupByCategory"
        Public Const GroupByActionCommand As String = "GroupByAction"
        Public Const ResizeCommand As String = "Resize"
        Public Const ExcludedCommand As String = "Excluded"
        Public Const ShowExcludedCommand As String = "ShowExcluded"
        Public Const SearchCommand As String = "Search"
    End Class

    Public Class ActionDefinitions
        Public Shared CheckStatusAction As Action = New Action(CommandNames.CheckStatusCommand, "Проверить доступность", "updatestatus.png")

        Public Shared GroupByCategoryAction As Action = New Action(CommandNames.GroupByCategoryCommand, "категориям")
        Public Shared GroupByActionAction As Action = New Action(CommandNames.GroupByActionCommand, "мероприятиям")

        ''' <summary>
        ''' Menu action whose two sub-actions switch the second grouping level between category and
        ''' action.
        ''' </summary>
        Public Shared GroupByMenuAction As Action = New Action("GroupBy", "Группировать по", "", ActionTypes.Menu, {GroupByCategoryAction, GroupByActionAction})

        Public Shared SearchAction As Action = New Action(CommandNames.SearchCommand, "Поиск", "", ActionTypes.TextBox)
        Public Shared ResizeAction As Action = New Action(CommandNames.ResizeCommand, "")

        Public Shared ExcludedAction As Action = New Action(CommandNames.ExcludedCommand, "Исключить/Включить", "active-inactive.gif")
        Public Shared ShowExcludedAction As Action = New Action(CommandNames.ShowExcludedCommand, "Показывать исключенные шаблоны", "showarchive.gif", ActionTypes.Checked)
    End Class

#Region " Fields"

    ''' <summary>
    ''' Toolbar layout in display order; EmptyAction entries act as separators. A new
    ''' FilterActionSet instance supplies the filter submenu here.
    ''' </summary>
    Public MainActions As Action() = {ActionCatalog.ActionDefinitions.EditTemplateAction, ActionCatalog.ActionDefinitions.OpenUserTemplateFolderAction, ActionCatalog.ActionDefinitions.EmptyAction, _
    ActionCatalog.ActionDefinitions.NewTemplateAction, ActionCatalog.ActionDefinitions.TemplatePropertiesAction, ActionCatalog.ActionDefinitions.DeleteTemplateAction, _
    ActionCatalog.ActionDefinitions.CloneTemplateAction, ActionCatalog.ActionDefinitions.EmptyAction, ActionDefinitions.ExcludedAction, ActionDefinitions.ShowExcludedAction, _
    ActionCatalog.ActionDefinitions.EmptyAction, ActionCatalog.ActionDefinitions.RefreshAction, ActionCatalog.ActionDefinitions.EmptyAction, ActionDefinitions.CheckStatusAction, _
    ActionCatalog.ActionDefinitions.EmptyAction, New ActionCatalog2.FilterActionSet().FiltersRoot, ActionCatalog.ActionDefinitions.EmptyAction, ActionDefinitions.GroupByMenuAction, _
    ActionCatalog.ActionDefinitions.EmptyAction, ActionDefinitions.SearchAction}

    ''' <summary>
    ''' Right-click menu shown on "RClick"; same order as the toolbar but without the search box,
    ''' and with the filter submenu placed after grouping.
    ''' </summary>
    Public PopupActions As Action() = {ActionCatalog.ActionDefinitions.EditTemplateAction, ActionCatalog.ActionDefinitions.OpenUserTemplateFolderAction, ActionCatalog.ActionDefinitions.EmptyAction, _
    ActionCatalog.ActionDefinitions.NewTemplateAction, ActionCatalog.ActionDefinitions.TemplatePropertiesAction, ActionCatalog.ActionDefinitions.DeleteTemplateAction, _
    ActionCatalog.ActionDefinitions.CloneTemplateAction, ActionCatalog.ActionDefinitions.EmptyAction, ActionDefinitions.ExcludedAction, ActionDefinitions.ShowExcludedAction, _
    ActionCatalog.ActionDefinitions.EmptyAction, ActionCatalog.ActionDefinitions.RefreshAction, ActionCatalog.ActionDefinitions.EmptyAction, ActionDefinitions.CheckStatusAction, _
    ActionCatalog.ActionDefinitions.EmptyAction, ActionDefinitions.GroupByMenuAction, New ActionCatalog2.FilterActionSet().FiltersRoot}

    ''' <summary>
    ''' Separate filter set used only by CheckedCommand to recognise filter command ids.
    ''' </summary>
    Private filterAction As Action = New ActionCatalog2.FilterActionSet().FiltersRoot
#End Region

#Region " Properties"

    Public ReadOnly Property ParentControl() As TemplateListForm
        Get
            Return CType(View, TemplateListForm)
        End Get
    End Property

    Public ReadOnly Property MyState() As TemplateState
        Get
            Return CType(View.State, TemplateState)
        End Get
    End Property

#End Region

#Region " Overrides"

    ''' <summary>
    ''' Commands that need a selection are disabled when CurrentTemplate is Nothing; every other id
    ''' falls through to the base controller.
    ''' </summary>
    Public Overrides Function EnabledCommand(ByVal id As String) As Boolean
        Select Case id
            ' Editing, properties and opening the folder need a selected custom document whose
            ' status text does not contain "error".
            Case "EditTemplate", "DClick", "BEnter", _
                "TemplateProperties", "OpenUserTemplateFolder"
                Return Not MyState.CurrentTemplate Is Nothing AndAlso MyState.CurrentTemplate.customdoc AndAlso _
                    MyState.CurrentTemplate.status.IndexOf("error") = -1

            Case "CloneTemplate"
                ' Cloning needs a Word template or a row with a reference document id, and no
                ' "error" in the status; it does not need customdoc.
                Return Not MyState.CurrentTemplate Is Nothing AndAlso (MyState.CurrentTemplate.extend = "word" OrElse Not MyState.CurrentTemplate.Isref_document_idNull()) AndAlso MyState.CurrentTemplate.status.IndexOf("error") = -1

            Case CommandNames.ExcludedCommand
                Return Not MyState.CurrentTemplate Is Nothing

            Case "DeleteTemplate", "BDelete"
                ' Deletion is allowed for any selected custom document, whatever its status.
                Return Not MyState.CurrentTemplate Is Nothing AndAlso MyState.CurrentTemplate.customdoc
        End Select

        Return MyBase.EnabledCommand(id)
    End Function

    ''' <summary>
    ''' Reports the checked mark for grouping items, the show-excluded toggle and filter items; any
    ''' id not recognised here returns False.
    ''' </summary>
    Public Overrides Function CheckedCommand(ByVal id As String) As Boolean
        Select Case id
            Case CommandNames.GroupByActionCommand
                If ParentControl.BaseXceedListControl1.Grid.GroupTemplates.Count = 0 Then Return False

                ' Index 1 is the second grouping level; the first level is "procname", which both
                ' grouping commands set up.
                Return ParentControl.BaseXceedListControl1.Grid.GroupTemplates(1).GroupBy = "actionname"

            Case CommandNames.GroupByCategoryCommand
                If ParentControl.BaseXceedListControl1.Grid.GroupTemplates.Count = 0 Then Return False

                Return ParentControl.BaseXceedListControl1.Grid.GroupTemplates(1).GroupBy = "groupname"

            Case CommandNames.ShowExcludedCommand
                Return MyState.ShowExcluded

            Case Else
                ' A filter item is checked when its command equals the filter id stored in the
                ' state, e.g. "AllFilter" after that filter was chosen.
                For Each item As Action In filterAction.SubActions
                    If item.Command = id Then
                        Return item.Command = MyState.CurrentFilter
                    End If
                Next
        End Select

        Return False
    End Function

    ''' <summary>
    ''' Every command first passes EnabledCommand, so a disabled id is ignored. The wait cursor is
    ''' reset in Finally even after Exit Sub or an exception.
    ''' </summary>
    Public Overrides Sub DoCommand(ByVal id As String)
        If Not EnabledCommand(id) Then Exit Sub
        Me.ParentControl.Cursor = Cursors.WaitCursor
        Try
            ' Ids beginning with "Procedure." are dynamic filters: the id itself becomes
            ' CurrentFilter and the data is reloaded, without the RefreshGrid call used for the
            ' fixed filters.
            If id.IndexOf("Procedure.") = 0 Then
                MyState.CurrentFilter = id
                ParentControl.ReloadData(Nothing)
                Exit Sub
            End If

            Select Case id
                Case CommandNames.ResizeCommand, "ResizeCtrl"

                    BaseXceedListControl.SetXceedColumnWidth(ParentControl.BaseXceedListControl1.Grid, 4)

                Case CommandNames.CheckStatusCommand
                    ParentControl.UpdateAllRowStatuses()

                Case CommandNames.ComboBoxChangedCommand
                    Dim selectedAction As Action = CType(ParentControl.GroupByBox.SelectedItem.Tag, Action)
                    ' If the combo box picks the grouping that is already active, nothing is
                    ' reloaded; otherwise the selected action's command is run recursively.
                    If CheckedCommand(selectedAction.Command) Then Exit Select
                    Me.DoCommand(selectedAction.Command)

                Case CommandNames.GroupByCategoryCommand
                    ' When grouping by category the group column is hidden, because it is already
                    ' shown as a group header, and the action column becomes visible.
                    ParentControl.ColumnLayout.GetColumnSettings("actionname").Visible = True
                    ParentControl.ColumnLayout.GetColumnSettings("groupname").Visible = False

                    ParentControl.ColumnLayout.GetColumnSettings("documentname").SortDirection = CType(1, Xceed.Grid.SortDirection)
                    ParentControl.ColumnLayout.GetColumnSettings("documentname").SortIndex = 3

                    ' Group levels are procedure first and category second; the GroupTemplates(1)
                    ' assignment below keeps the live grid in line before the reload.
                    GridHelper.SetGroupsGridInfo(ParentControl.ColumnLayout, New String() {"procname", "groupname"})

                    If ParentControl.BaseXceedListControl1.Grid.GroupTemplates.Count > 0 Then ParentControl.BaseXceedListControl1.Grid.GroupTemplates(1).GroupBy = "groupname"
                    ParentControl.ReloadData(Nothing)

                Case CommandNames.GroupByActionCommand
                    ' Mirror image of category grouping: the action column is hidden and the group
                    ' column is shown.
                    ParentControl.ColumnLayout.GetColumnSettings("actionname").Visible = False
                    ParentControl.ColumnLayout.GetColumnSettings("groupname").Visible = True

                    ParentControl.ColumnLayout.GetColumnSettings("documentname").SortDirection = CType(1, Xceed.Grid.SortDirection)
                    ParentControl.ColumnLayout.GetColumnSettings("documentname").SortIndex = 3

                    GridHelper.SetGroupsGridInfo(ParentControl.ColumnLayout, New String() {"procname", "actionname"})

                    If ParentControl.BaseXceedListControl1.Grid.GroupTemplates.Count > 0 Then ParentControl.BaseXceedListControl1.Grid.GroupTemplates(1).GroupBy = "actionname"
                    ParentControl.ReloadData(Nothing)

                Case CommandNames.ExcludedCommand
                    ToggleExcluded()

                Case CommandNames.ShowExcludedCommand
                    ToggleShowExcluded()

                Case CommandNames.SearchCommand

                Case "Refresh"
                    ParentControl.ReloadData(Nothing)

                Case "NewTemplate", "BInsert"
                    ' The current row is passed even for a new template; the form receives it
                    ' together with the mode.
                    ShowTemplateEditor(New DocumentTemplateForm.TemplateRequest(MyState.CurrentTemplate, DocumentTemplateForm.TemplateMode.NewTemplate, ""))

                Case "TemplateProperties"
                    ShowTemplateEditor(New DocumentTemplateForm.TemplateRequest(MyState.CurrentTemplate, DocumentTemplateForm.TemplateMode.EditTemplate, ""))

                Case "EditTemplate", "DClick", "BEnter"
                    EditTemplateInWord()

                Case "CloneTemplate"
                    ShowTemplateEditor(New DocumentTemplateForm.TemplateRequest(MyState.CurrentTemplate, DocumentTemplateForm.TemplateMode.CloneTemplate, ""))

                Case "DeleteTemplate", "BDelete"
                    RemoveTemplateDocument()

                Case "OpenUserTemplateFolder"
                    OpenTemplateFolder()

                Case "RClick"
                    ' Builds the context menu from PopupActions with this controller as the
                    ' command target.
                    Call New PopupMenuHelper(PopupActions, Me, New IconList().GetType()).ShowPopupMenu()

                Case "AllFilter", "SystemDocumentFilter", "UserDocumentFilter", "UnlinkedDocumentFilter"
                    MyState.CurrentFilter = id
                    ParentControl.ReloadData(Nothing)
                    ' Fixed filters reload the data and then refresh the grid display.
                    ParentControl.RefreshGrid()

                Case Else
                    MyBase.DoCommand(id)
            End Select

        Catch ex As Exception
            Alert.ShowErrorBox(ex)
        Finally
            Me.ParentControl.Cursor = Cursors.Default
        End Try


    End Sub

#End Region

#Region " Methods"

    ''' <summary>
    ''' Удаление пользовательского документа
    ''' </summary>
    Public Sub RemoveTemplateDocument()
        ' Reloads the document by the selected row's id; if it no longer exists, nothing is
        ' deleted.
        Dim ds As DocumentDS = DocumentBO.GetById(MyState.CurrentTemplate.document_id)
        If ds.Document.Rows.Count = 0 Then Exit Sub

        Dim row As DocumentDS.DocumentRow = CType(ds.Document.Rows(0), DocumentDS.DocumentRow)
        ' Copies the group name into the row so that the action log records it.
        row.elems = MyState.CurrentTemplate.groupname

        ' DocumentBO.RemoveUserDocument writes its error text to this temporary file, which is
        ' shown on failure and deleted at the end in both branches.
        Dim errorFilename As String = System.IO.Path.GetTempFileName()

        ' The user is asked to confirm only after RemoveUserDocument returns True; if it returns
        ' False the log is shown and no prompt appears.
        If DocumentBO.RemoveUserDocument(row.document_id, errorFilename) Then
            If Alert.OkCancel(Nothing, _
                    "При удалении пользовательского документа будут удалены все связанные с ним записи в базе данных, такие как привязка к мероприятиям и так далее..." & Environment.NewLine & _
                    Environment.NewLine & "Вы уверены, что желаете удалить данный документ?") Then

                DocumentBO.Delete(row.document_id)

                ' After the database record is removed, the template file is deleted from the user
                ' template folder by its stored file name.
                IO.File.Delete(IO.Path.Combine(Settings.Instance.UserTemplateFolder(True), row.template))

                LogDocumentInfo(row, Logs.ActionType.DeleteRecord)

                DoCommand("Refresh")
            End If
        Else
            Dim errorLog As New FormViewLog("Удаление пользовательского документа", errorFilename, False)
            errorLog.ShowDialog()
        End If
        IO.File.Delete(errorFilename)
    End Sub

    ''' <summary>
    ''' Открыть папку пользовательских шаблонов
    ''' </summary>
    Public Sub OpenTemplateFolder()
        ' Looks up the document again to get its template file name; nothing happens if the row is
        ' missing.
        Dim doc As DocumentDS = DocumentBO.GetById(MyState.CurrentTemplate.document_id)
        If doc.Document.Rows.Count = 0 Then Exit Sub

        Me.ParentControl.Cursor = Cursors.WaitCursor

        Dim fullFilePath As String = TemplatesFM.FullTemplateFileName(CType(doc.Document.Rows(0), DocumentDS.DocumentRow).template, True)
        Try
            ' Explorer opens a new window with the template file selected; the path is quoted so
            ' spaces survive.
            Process.Start(New ProcessStartInfo() With {
                .FileName = "explorer",
                .Arguments = $"/n, /select, ""{fullFilePath}"""
                })
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
        Finally
            Me.ParentControl.Cursor = Cursors.Default
        End Try
        ' The statistic is sent after the Try block, so it is sent even when Explorer fails to
        ' start.
        DMStatisticSender.Instance.SendStatisticByManprocId(DB.g_Connection, DirectCast(AMABaseController.Instance, MainController).AMAState.ManProcId, DMStatisticSections.OpenUserTemplateFolder, Nothing)
    End Sub

    ''' <summary>
    ''' Создание, клонирование или изменение свойств шаблона пользователя
    ''' </summary>
    Public Sub ShowTemplateEditor(ByVal request As DocumentTemplateForm.TemplateRequest)
        ' Only new-template requests send a datamart statistic before the dialog opens.
        If request.Mode = DocumentTemplateForm.TemplateMode.NewTemplate Then DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.FormActionTemplateCreateTemplate, Nothing)
        Dim dlg As New DocumentTemplateForm(request)
        If dlg.ShowDialog() = DialogResult.OK Then
            DoCommand("Refresh")

            ' After a successful save, the stored document is reloaded by the dialog's id and
            ' logged as a created record, with its group name copied into the row when a group row
            ' exists.
            Dim dsUsTmpl As DocumentDS = DocumentBO.GetById(dlg.DocumentID)
            Dim usRow As DocumentDS.DocumentRow = dsUsTmpl.Document.FirstOrDefault()
            If Not usRow Is Nothing Then
                Dim grpRow As DocumentGroupValuesDS.DocumentGroupValuesRow = DocumentGroupValuesBO.GetRowByDocumentId(dlg.DocumentID)
                If Not grpRow Is Nothing Then usRow.elems = grpRow.groupname
                LogDocumentInfo(usRow, Logs.ActionType.CreateRecord)
            End If

            ' To open the new document in Word, the selection is switched to the new row because
            ' EditTemplateInWord reads the template name from the state. The previous selection is
            ' then restored, so each assignment raises the state event.
            If dlg.IsOpenDocument Then
                Dim row As DocumentGroupValuesDS.DocumentGroupValuesRow = MyState.CurrentTemplate
                Dim newrow As DocumentGroupValuesDS.DocumentGroupValuesRow = DocumentGroupValuesBO.GetRowByDocumentId(dlg.DocumentID)
                If Not newrow Is Nothing Then
                    MyState.CurrentTemplate = newrow
                    EditTemplateInWord()
                End If
                MyState.CurrentTemplate = row
            End If
        End If
    End Sub

    ''' <summary>
    ''' Редактирование шаблона
    ''' </summary>
    Public Sub EditTemplateInWord()
        ParentControl.Cursor = Cursors.WaitCursor
        Try
            ' Resolves the selected row's template name to a full path and opens it in Word;
            ' failures are shown in an error box rather than passed to the caller.
            MSWordEditor.EditTemplate(TemplatesFM.FullTemplateFileName(CType(ParentControl.State, TemplateState).CurrentTemplate.template, True))
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
        Finally
            ParentControl.Cursor = Cursors.Default
        End Try
    End Sub

    Public Sub ToggleExcluded()
        ' Flips the excluded flag of the selected document in the database, then reloads the list
        ' so the change is visible.
        DocumentBO.ExcludeDoc(MyState.CurrentTemplate.document_id, Not MyState.CurrentTemplate.excluded)
        DoCommand("Refresh")
    End Sub

    Public Sub ToggleShowExcluded()
        ' Toggling the flag raises the state event; the following refresh reloads the data with
        ' the new setting.
        MyState.ShowExcluded = Not MyState.ShowExcluded

        DoCommand("Refresh")
        CheckedCommand(CommandNames.ShowExcludedCommand)
    End Sub

    Public Sub LogDocumentInfo(ByVal row As DocumentDS.DocumentRow, ByVal actionType As Logs.ActionType)
        Dim auth As Guid = WorkspaceState.CurrentUser.Id
        ' Writes the document row to the action log with the current user's id and the main
        ' controller's procedure id.
        Global.GARTARO.Data.CS.ActionLog.Controllers.ActionLogController.TrySaveDocumentInfoInDB(DirectCast(AMABaseController.Instance, MainController).AMAState.ManProcId, auth, actionType, row, Nothing)
    End Sub

#End Region

End Class
End Namespace
