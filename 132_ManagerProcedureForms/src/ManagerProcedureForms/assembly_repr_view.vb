' Lists the representatives of one manager procedure in a grid and lets the user add, edit and
' delete them. RepresentativesView.Open stores the procedure id and then calls UpdateData.
' UpdateData reads the representatives through AssemblyRepresentativeBO, keeps only some statuses,
' wraps each row in a RepresentativeItem, loads them into the grid and raises UpdateDataEvent.
' RepresentativesController handles the toolbar commands. After a successful edit it calls back
' into the view's UpdateData and then reselects the changed row.
Option Strict Off
Option Explicit On
Imports OBVEVO.UIBase
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Common.CS.UI.Grids
Imports OBVEVO.Common.Alert
Imports OBVEVO.Common
Imports OBVEVO.Common.CS
Imports GARTARO.UserPermission
Imports GARTARO.Common.CS
Imports GARTARO.Domain
Imports GARTARO.Data.CS.UserPermission

Namespace ManagerProcedureForms
Public Class RepresentativesView
    Inherits ObjectListControl
    Private fSonDoc As Guid
    Private fAssemblyId As Guid = Guid.Empty

    Public ReadOnly Property ManProcId() As Guid
        Get
            Return fSonDoc
        End Get
    End Property

    Public ReadOnly Property AssemblyId() As Guid
        Get
            Return fAssemblyId
        End Get
    End Property

    Public ReadOnly Property IsAssembly() As Boolean
        Get
            Return False
        End Get
    End Property

    Private fIsBuilderDeptor As Boolean
    Public ReadOnly Property IsBuilderDeptor() As Boolean
        Get
            Return fIsBuilderDeptor
        End Get
    End Property

    Private fReprDS As AssemblyRepresentativeDS
    Public ReadOnly Property ReprDS() As AssemblyRepresentativeDS
        Get
            Return fReprDS
        End Get
    End Property

    Public Delegate Sub UpdateDataHandler(ByVal sender As Object)

    Public Event UpdateDataEvent As UpdateDataHandler

    Private Sub RaiseUpdateDataEvent()
        RaiseEvent UpdateDataEvent(Me)
    End Sub

    Public Sub New()

    End Sub

    ''' <summary>
    ''' fSonDoc must be set first, because UpdateData queries by ManProcId.
    ''' </summary>
    Public Overloads Sub Open(ByVal manProcId As Guid)
        fSonDoc = manProcId
        Me.LoadView()
        Me.UpdateData()
    End Sub

    ''' <summary>
    ''' The options are stored before Open, so they are already in place when Open raises
    ''' UpdateDataEvent and handlers can read AssemblyId and IsBuilderDeptor.
    ''' </summary>
    Public Overloads Sub OpenWithOptions(ByVal manProcId As Guid, ByVal assemblyGuid As Guid, ByVal isBuilderDeptor As Boolean)
        fIsBuilderDeptor = isBuilderDeptor
        fAssemblyId = assemblyGuid
        Me.Open(manProcId)
    End Sub

    ''' <remarks>Обновление данных</remarks>
    Public Overrides Sub UpdateData()
        fReprDS = OBVEVO.Data.BO.AssemblyRepresentativeBO.GetForProcedure(ManProcId)
        Dim lData As New ArrayList
        For Each lRow As AssemblyRepresentativeDS.AssemblyRepresentativeRow In fReprDS.AssemblyRepresentative
            ' Rows with a null status or status 9, 1, 0 or 6 are left out. For example, a row with
            ' status 2 is shown and a row with status 6 is hidden.
            If Not lRow.IsstatusNull AndAlso (Not lRow.status = 9 And Not lRow.status = 1 And Not lRow.status = 0 And Not lRow.status = 6) Then lData.Add(New RepresentativeItem(lRow))
        Next
        Me.LoadData(lData)
        RaiseUpdateDataEvent()
    End Sub

    Protected Overrides Sub ControllerInit()
        ' The controller takes this view as its parent, so its Parent property and RefreshGrid
        ' reach back into this control.
        Me.Controller = New RepresentativesController(Me)
        State = New ObjectListState(Me)
    End Sub

    Public Overrides ReadOnly Property DefaultColumns() As ColumnInfo()
        Get
            ' The first column, Name, starts sorted ascending. Its sort index is 0.
            Return (New ArrayList(New ColumnInfo() {New ColumnInfo("Name", "Имя", 120, True, True, GridColumnTypes.String, Xceed.Grid.SortDirection.Ascending, 0),
                                            New ColumnInfo("PartyName", "Наименование/Ф.И.О. кого представляют", 300, True, True, GridColumnTypes.String),
                                            New ColumnInfo("StatusText", "Статус", 100, True, True, GridColumnTypes.String)})).ToArray(GetType(ColumnInfo))
        End Get
    End Property

    Public Overrides ReadOnly Property GridName() As String
        Get
            Return "GridRepresentatives"
        End Get
    End Property

    ''' <summary>
    ''' Clicking a column header cannot re-sort the grid. Several rows may be selected, but edit and
    ''' delete act only on the current row through CurrentItem.
    ''' </summary>
    Protected Overrides Sub AdditionalGridSettings()
        For Each lRow As Xceed.Grid.Row In Me.ObjectListGrid.Grid.FixedHeaderRows
            If TypeOf lRow Is Xceed.Grid.ColumnManagerRow Then CType(lRow, Xceed.Grid.ColumnManagerRow).AllowSort = False
        Next
        Me.ObjectListGrid.Grid.SelectionMode = SelectionMode.MultiExtended
    End Sub

End Class


''' <summary>
''' Runs the Add, Edit and Delete commands for RepresentativesView. Each command opens the
''' representative editor or deletes a row, then reloads the list.
''' </summary>
Public Class RepresentativesController
    Inherits ObjectListController

    Public Shadows ReadOnly Property Parent() As RepresentativesView
        Get
            Return ParentControl
        End Get
    End Property

    Public Sub New(ByVal view As OBVEVO.UIBase.IView)
        MyBase.New(view)
    End Sub

    Public ReadOnly Property CurrentItem() As AssemblyRepresentativeDS.AssemblyRepresentativeRow
        Get
            ' Takes the item bound to the current grid row, so the grid's sort order does not matter.
            Return (CType(CType(ObjectListState.CurrentRow, Xceed.Grid.DataRow).SourceObject, RepresentativeItem)).Row
        End Get
    End Property

    Public Overrides ReadOnly Property ToolBarActions() As OBVEVO.UIBase.Action()
        Get
            Return (New ArrayList(New ObjectListController.ToolBarCommands() {ObjectListController.ToolBarCommands.Add, ObjectListController.ToolBarCommands.Edit, ObjectListController.ToolBarCommands.Delete})).ToArray(GetType(OBVEVO.UIBase.Action))
        End Get
    End Property

    Public Overrides Function EnabledCommand(ByVal cmd As String) As Boolean
        Return MyBase.EnabledCommand(cmd)
    End Function

    ''' <summary>
    ''' The wait cursor is restored in Finally even when the command throws. Exceptions from the Do
    ''' methods, including the record lookup in DoDelete, end in this error box.
    ''' </summary>
    Public Overrides Sub DoCommand(ByVal cmd As String)
        If EnabledCommand(cmd) Then
            ParentControl.Cursor = Cursors.WaitCursor
            Try
                MyBase.DoCommand(cmd)
            Catch ex As Exception
                Alert.ShowErrorBox(ex, Nothing)
            Finally
                ParentControl.Cursor = Cursors.Default
            End Try
        End If
    End Sub

    Public ReadOnly Property RepresentativeItems() As System.Collections.IList
        Get
            Return CType(Me.View.State, ObjectListState).CurrentDataSource
        End Get
    End Property

    ''' <summary>
    ''' The permission check runs only when g_IsProPlus is set. A failure during the lookup is
    ''' treated like a refusal: the error is shown and nothing is added.
    ''' </summary>
    Protected Overrides Sub DoAdd()
        Try
            If (Common.g_IsProPlus) Then
                Dim assemblyProjectGroup = ProjectGroupController.Instance.GetByManProcId(Me.Parent.ManProcId, Nothing)
                If Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, assemblyProjectGroup, AppCommands.CommonEmployer.Create) Then
                    Warning(Parent, PermissionChecker.NotEnoughAccessLevel())
                    Return
                End If
            End If
        Catch ex As Exception
            Alert.ShowErrorBox(ex, Nothing)
            Return
        End Try
        Dim lAction As RepresentativeEditor.EditorMode = RepresentativeEditor.EditorMode.CreateInProc
        ' Guid.Empty is passed in create mode because no representative exists yet. The editor
        ' reports the new id through ModificationId.
        Dim dlg As New RepresentativeEditor(lAction, Guid.Empty, Parent.ManProcId)
        If dlg.ShowDialog() = DialogResult.OK Then
            RefreshGrid()
            SelectRow(dlg.ModificationId)
        End If
    End Sub

    Protected Overrides Sub DoEdit()
        Dim lAction As RepresentativeEditor.EditorMode = RepresentativeEditor.EditorMode.EditInProc
        Dim dlg As New RepresentativeEditor(lAction, CurrentItem.repr_id, Parent.ManProcId)
        If dlg.ShowDialog() = DialogResult.OK Then
            RefreshGrid()
            SelectRow(dlg.ModificationId)
        End If
    End Sub

    Protected Overrides Sub DoDelete()
        ' The record is loaded again by id to get its manproc_id for the permission check. This
        ' lookup sits outside the Try, so its errors reach the handler in DoCommand.
        Dim repr = AssemblyRepresentativeBO.GetByID(CurrentItem.repr_id).AssemblyRepresentative(0)
        Try
            If (Common.g_IsProPlus) Then
                Dim assemblyProjectGroup = ProjectGroupController.Instance.GetByManProcId(repr.manproc_id, Nothing)
                If Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, assemblyProjectGroup, AppCommands.CommonEmployer.Delete) Then
                    Warning(Parent, PermissionChecker.NotEnoughAccessLevel())
                    Return
                End If
            End If
        Catch ex As Exception
            Alert.ShowErrorBox(ex, Nothing)
            Return
        End Try
        ' IsAssembly always returns False, so the singular question is the one shown.
        Dim msg As String = CStr(IIf(Parent.IsAssembly, "Удалить представителя(ей)?", "Удалить представителя?"))
        If YesNo(Parent, msg) Then
            OBVEVO.Data.BO.AssemblyRepresentativeBO.Delete(CurrentItem.repr_id)
            RefreshGrid()
        End If
    End Sub

    Private Overloads Sub RefreshGrid()
        Parent.UpdateData()
    End Sub

    ''' <summary>
    ''' Finds the item's position in the current data source and then selects the grid data row with
    ''' that same Index. If the id is not found, the index stays -1 and nothing is selected. For
    ''' example, an id held by the third item gives index 2, and the grid row with Index 2 is
    ''' selected.
    ''' </summary>
    Private Overloads Sub SelectRow(ByVal repr_id As Guid)
        Dim lRowsIndex As Integer = -1
        For Each lRowView As RepresentativeItem In ObjectListState.CurrentDataSource
            If lRowView.Row.repr_id = repr_id Then lRowsIndex = ObjectListState.CurrentDataSource.IndexOf(lRowView)
        Next
        For Each ldRow As Xceed.Grid.DataRow In Parent.ObjectListGrid.Grid.DataRows
            If ldRow.Index = lRowsIndex Then
                Parent.SelectRow(ldRow)
                Return
            End If
        Next
    End Sub

End Class

''' <summary>
''' Wraps one representative row for grid binding. Name is read from the row on each access, while
''' StatusText is worked out once, in the constructor.
''' </summary>
Public Class RepresentativeItem
    Dim lLog As log4net.ILog = log4net.LogManager.GetLogger("RepresentativeView")
    Private fRow As AssemblyRepresentativeDS.AssemblyRepresentativeRow
    Public ReadOnly Property Row() As AssemblyRepresentativeDS.AssemblyRepresentativeRow
        Get
            Return fRow
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return fRow.name
        End Get
    End Property

    Private fStatusText As String = ""
    Public ReadOnly Property StatusText() As String
        Get
            Return fStatusText
        End Get
    End Property

    Public Sub New(ByVal row As AssemblyRepresentativeDS.AssemblyRepresentativeRow)
        fRow = row
        Try
            ' The numeric status is cast to StatusRepr and combined with custom_status. If this
            ' throws, the error is logged and StatusText stays an empty string.
            fStatusText = AssemblyRepresentativeBO.GetTextStatus(CType(fRow.status, BO.StatusRepr), fRow.custom_status)
        Catch ex As Exception
            lLog.Error(ex)
        End Try
    End Sub

End Class
End Namespace
