' Turns toolbar and grid command names from the template list into state changes and reloads on
' the TemplateListControl it serves. It offers two toolbar layouts: one with a filter menu for
' DocumentAdd mode and a shorter one for the other modes, which the control hands to ToolBarHelper
' in Initialize. Commands pass through EnabledCommand, run under a wait cursor, and mostly update
' TemplateListState before calling ReloadDocuments, because the reload reads the filter and
' grouping from the state. Unhandled command names go to AMABaseController.
Imports OBVEVO.UIBase
Imports OBVEVO.Common
Namespace CreditorClaims
Public Class TemplateListController
    Inherits AMABaseController

    ''' <summary>
    ''' The control finds its search box and group-by combo by the command names of SearchAction and
    ''' GroupByMenuAction, so those entries must stay in both arrays.
    ''' </summary>
    Public AddModeActions As OBVEVO.UIBase.Action() = New OBVEVO.UIBase.Action() { _
        New ActionCatalog2.FilterActionSet().FiltersRoot, _
        ActionCatalog.ActionDefinitions.EmptyAction, _
        ToolBarActions.GroupByMenuAction, _
        ActionCatalog.ActionDefinitions.EmptyAction, _
        ToolBarActions.SearchAction}

    Public OpenModeActions As OBVEVO.UIBase.Action() = New OBVEVO.UIBase.Action() {ToolBarActions.GroupByMenuAction, _
        ActionCatalog.ActionDefinitions.EmptyAction, ToolBarActions.SearchAction}

    Public ReadOnly Property ParentControl() As TemplateListControl
        Get
            Return CType(Me.View, TemplateListControl)
        End Get
    End Property

    Public ReadOnly Property MyState() As TemplateListState
        Get
            Return CType(Me.View.State, TemplateListState)
        End Get
    End Property


    Public Sub New(ByVal view As OBVEVO.UIBase.IView)
        MyBase.New(view)
    End Sub

#Region "Actions"

    Public Class CommandNames
        Public Const ResizeCommand As String = "Resize"
        Public Const SearchNameChangedCommand As String = "SearchNameTextBoxChanged"
        'GroupBy
        Public Const GroupByCommand As String = "GroupBy"
        Public Const GroupByCategoryCommand As String = "GroupByCategory"
        Public Const GroupByActionCommand As String = "GroupByAction"

        'Template list
        Public Const TemplateSelectCommand As String = "TemplateSelect"

        Public Const SearchCommand As String = "Search"
    End Class

    Public Class ToolBarActions
        Public Shared SearchNameChangedAction As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action(CommandNames.SearchNameChangedCommand, "Найти документ")
        Public Shared GroupByCategoryAction As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action(CommandNames.GroupByCategoryCommand, "категориям")
        Public Shared GroupByActionAction As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action(CommandNames.GroupByActionCommand, "мероприятиям")
        ''' <summary>
        ''' The menu's command name "GroupBy" is the key the control uses to fetch the combo tool;
        ''' its subactions issue GroupByCategory and GroupByAction.
        ''' </summary>
        Public Shared GroupByMenuAction As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action("GroupBy", "Группировать по", "", ActionTypes.Menu, New OBVEVO.UIBase.Action() {GroupByCategoryAction, GroupByActionAction})

        Public Shared SearchAction As OBVEVO.UIBase.Action = New OBVEVO.UIBase.Action(CommandNames.SearchCommand, "Поиск", "", ActionTypes.TextBox)
    End Class

#End Region


    ''' <summary>
    ''' Only "Filters" is decided here and is enabled only in DocumentAdd mode; every other command
    ''' uses the base rule.
    ''' </summary>
    Public Overrides Function EnabledCommand(ByVal commandName As String) As Boolean

        Select Case commandName
            Case "Filters" : EnabledCommand = (MyState.Mode = TemplateListControl.DocumentMode.DocumentAdd)
            Case Else
                EnabledCommand = MyBase.EnabledCommand(commandName)
        End Select

    End Function

    ''' <summary>
    ''' A filter entry is checked when it is the current filter; names not among the filter menu's
    ''' subactions return False, so grouping items are never checked here.
    ''' </summary>
    Public Overrides Function CheckedCommand(ByVal commandName As String) As Boolean
        For Each a As OBVEVO.UIBase.Action In New ActionCatalog2.FilterActionSet().FiltersRoot.SubActions
            If a.Command = commandName Then
                Return a.Command = MyState.Filter
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' A disabled command returns before the cursor changes. Finally restores the cursor even after
    ''' the early Return and after errors.
    ''' </summary>
    Public Overrides Sub DoCommand(ByVal commandName As String)
        If Not EnabledCommand(commandName) Then Return
        ParentControl.Cursor = Cursors.WaitCursor
        Try

            ' IndexOf equal to 0 means the name starts with "Procedure.", e.g. "Procedure.X"
            ' becomes the filter key as given.
            If commandName.IndexOf("Procedure.") = 0 Then
                MyState.Filter = commandName
                ParentControl.ReloadDocuments()
                Return
            End If

            Select Case commandName

                Case CommandNames.ResizeCommand, "ResizeCtrl"
                    BaseXceedListControl.SetXceedColumnWidth(ParentControl.gridDocuments.Grid, 4)
                Case CommandNames.GroupByCategoryCommand
                    MyState.GroupBy = CommandNames.GroupByCategoryCommand
                    ParentControl.ReloadDocuments()
                Case CommandNames.GroupByActionCommand
                    MyState.GroupBy = CommandNames.GroupByActionCommand
                    ParentControl.ReloadDocuments()
                Case "Refresh"
                    ParentControl.ReloadDocuments()
                Case "AllFilter", "SystemDocumentFilter", "UserDocumentFilter", "UnlinkedDocumentFilter"
                    MyState.Filter = commandName
                    ParentControl.ReloadDocuments()

                Case "DClick"
                    ParentControl.RaiseTemplateSelected()
                Case "RClick"
                ' RClick, BDelete, BInsert and Search are deliberate no-ops so they never reach
                ' the base controller.
                Case "BDelete", "BInsert"
                Case CommandNames.SearchCommand

                Case Else
                    MyBase.DoCommand(commandName)
            End Select

        Catch ex As Exception
            Alert.ShowErrorBox(ex)
        Finally
            ParentControl.Cursor = Cursors.Default
        End Try
    End Sub

End Class
End Namespace
