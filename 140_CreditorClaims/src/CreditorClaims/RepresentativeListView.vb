' A grid control that lists the representatives of a procedure, together with its controller.
' LoadForProcedure or LoadForAssembly stores the ids, then UpdateData fetches every representative
' of the procedure. It keeps rows by status, wraps each in a RepresentativeItem, passes the list
' to LoadData and raises UpdateDataEvent. The controller created in ControllerInit handles Add,
' Edit and Delete through the modal RepresentativeForm, checking permissions first when running in
' enterprise mode. It then calls the view's UpdateData again and reselects the affected row by
' matching repr_id against the current data source.
Option Explicit On
Option Strict On
Imports OBVEVO.UIBase
Imports OBVEVO.Data
Imports OBVEVO.Common
Imports OBVEVO.Common.CS.UI.Grids
Imports GARTARO.UserPermission
Imports Xceed.Grid
Namespace CreditorClaims
    Public Class RepresentativeListView : Inherits ObjectListControl
        Private Const GridNameValue As String = "GridRepresentatives"
        Private _manProcId As Guid
        Private _assemblyId As Guid = Guid.Empty
        Private _isBuilderDebtor As Boolean

        Public ReadOnly Property ManProcId() As Guid
            Get
                Return _manProcId
            End Get
        End Property

        Public ReadOnly Property AssemblyId() As Guid
            Get
                Return _assemblyId
            End Get
        End Property

        ''' <summary>
        ''' This is always False, so DoDelete always asks the singular confirmation question.
        ''' </summary>
        Public ReadOnly Property IsAssembly() As Boolean
            Get
                Return False
            End Get
        End Property
        Public ReadOnly Property IsBuilderDeptor() As Boolean
            Get
                Return _isBuilderDebtor
            End Get
        End Property
        ''' <summary>
        ''' Набор данных для представителей
        ''' </summary>
        Public ReadOnly Property ReprDS() As AssemblyRepresentativeDS
            Get
                Return _reprDS
            End Get
        End Property

        Public Event UpdateDataEvent As UpdateDataHandler

        Private Sub RaiseUpdateData()
            RaiseEvent UpdateDataEvent(Me)
        End Sub


        Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' The id must be stored before UpdateData runs, because UpdateData loads by ManProcId.
        ''' </summary>
        Public Sub LoadForProcedure(ByVal manProcId As Guid)
            _manProcId = manProcId
            LoadView()
            UpdateData()
        End Sub

        ''' <summary>
        ''' The assembly fields are set before delegating, so they are already in place when the
        ''' data loads. The loading itself still uses only the procedure id.
        ''' </summary>
        Public Sub LoadForAssembly(ByVal manProcId As Guid, ByVal assemblyId As Guid, ByVal isBuilderDebtor As Boolean)
            _isBuilderDebtor = isBuilderDebtor
            _assemblyId = assemblyId
            LoadForProcedure(manProcId)
        End Sub

        Public Overrides Sub UpdateData()
            ' Each call replaces the whole dataset, so ReprDS always returns the most recent load.
            _reprDS = BO.AssemblyRepresentativeBO.GetForProcedure(ManProcId)

            Dim rowForVisible As New ArrayList
            For Each RepRow As AssemblyRepresentativeDS.AssemblyRepresentativeRow In _reprDS.AssemblyRepresentative.Rows
                ' A row is shown only if its status is non-null and is none of 0, 1, 6 or 9; for
                ' example, status 2 is shown and status 9 is hidden. IsstatusNull is tested first,
                ' and AndAlso skips reading status on a null row, which a typed row would reject.
                If Not RepRow.IsstatusNull AndAlso Not RepRow.status = 9 AndAlso Not RepRow.status = 1 AndAlso RepRow.status <> 0 AndAlso Not RepRow.status = 6 Then 'если это не удаленная запись и не старая запись в статусе не определено
                    rowForVisible.Add(New RepresentativeItem(RepRow))
                End If
            Next

            ' The list handed over holds RepresentativeItem objects, and the controller later
            ' reads it back through CurrentDataSource.
            LoadData(rowForVisible)
            RaiseUpdateData()
        End Sub

        ''' <summary>
        ''' Инициализирует все необходимые данные
        ''' </summary>
        Protected Overrides Sub ControllerInit()
            Controller = New RepresentativeListController(Me)
            State = New ObjectListViewState(Me)
        End Sub


        ''' <summary>
        ''' A new array is built on every read; only the Name column carries a sort direction.
        ''' </summary>
        Public Overrides ReadOnly Property DefaultColumns() As ColumnInfo()
            Get
                Dim defaultColumnList As New ArrayList
                defaultColumnList.Add(New ColumnInfo("Name", "Имя", 120, True, True, GridColumnTypes.String, SortDirection.Ascending, 0))
                defaultColumnList.Add(New ColumnInfo("PartyName", "Наименование/Ф.И.О. кого представляют", 300, True, True, GridColumnTypes.String))
                defaultColumnList.Add(New ColumnInfo("StatusText", "Статус", 100, True, True, GridColumnTypes.String))
                Return CType(defaultColumnList.ToArray(GetType(ColumnInfo)), ColumnInfo())
            End Get
        End Property


        Public Overrides ReadOnly Property GridName() As String
            Get
                Return GridNameValue
            End Get
        End Property

        Protected Overrides Sub AdditionalGridSettings()

            ' Header sorting is turned off, so grid rows keep the same order as the data source
            ' list. CurrentItem and SelectItem depend on that, because they map a grid row Index
            ' straight to a list position.
            For Each row As Row In ObjectListGrid.Grid.FixedHeaderRows
                If TypeOf row Is ColumnManagerRow Then
                    CType(row, ColumnManagerRow).AllowSort = False 'Отключаем сортировку наш грид хрен знает как сортирует
                End If
            Next

            ' Several rows can be selected, but Edit and Delete act only on CurrentItem, the
            ' current row.
            ObjectListGrid.Grid.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        End Sub
        ''' <summary>
        ''' Источник данных для грида
        ''' </summary>
        Private _reprDS As AssemblyRepresentativeDS

        Public Delegate Sub UpdateDataHandler(ByVal sender As Object)
    End Class

    Public Class RepresentativeListController : Inherits ObjectListController

        ''' <summary>
        ''' Ссылка на родительский объект.
        ''' </summary>
        Public ReadOnly Property Parent() As RepresentativeListView
            Get
                ' The cast throws if the controller is attached to any other kind of control.
                Return CType(ParentControl, RepresentativeListView)
            End Get
        End Property

        Public Sub New(ByVal view As IView)
            MyBase.New(view)
        End Sub

        Public ReadOnly Property CurrentItem() As AssemblyRepresentativeDS.AssemblyRepresentativeRow
            Get
                ' This needs a current row; its grid index is used as the position in the
                ' RepresentativeItems list.
                Return CType(RepresentativeItems.Item(ObjectListState.CurrentRow.Index), RepresentativeItem).Row
            End Get
        End Property

        Public Overrides ReadOnly Property ToolBarActions() As OBVEVO.UIBase.Action()
            Get
                ' The toolbar shows exactly three actions, in the order Add, Edit, Delete.
                Return CType(New ArrayList(New OBVEVO.UIBase.Action() {Actions2.AddAction, Actions2.EditAction, Actions2.DeleteAction}).ToArray(GetType(OBVEVO.UIBase.Action)), OBVEVO.UIBase.Action())
            End Get
        End Property
        ''' <summary>
        ''' Проверяет доступность команды
        ''' </summary>
        Public Overrides Function EnabledCommand(ByVal commandName As String) As Boolean
            Return MyBase.EnabledCommand(commandName)
        End Function

        ''' <summary>
        ''' Выполняет команду
        ''' </summary>
        Public Overrides Sub DoCommand(ByVal commandName As String)
            ' Disabled commands are ignored silently. Any exception from the base handler is shown
            ' to the user instead of propagating, and the Finally block restores the cursor in
            ' every case.
            If Not Me.EnabledCommand(commandName) Then Exit Sub
            ParentControl.Cursor = Cursors.WaitCursor
            Try
                MyBase.DoCommand(commandName)

            Catch ex As Exception
                Alert.ShowErrorBox(ex)
            Finally
                ParentControl.Cursor = Cursors.Default
            End Try
        End Sub


        Public ReadOnly Property RepresentativeItems() As IList
            Get
                Return CType(View.State, ObjectListViewState).CurrentDataSource
            End Get
        End Property

        ''' <summary>
        ''' The permission check runs only in enterprise mode. If the project group lookup throws,
        ''' the error is shown and nothing is added.
        ''' </summary>
        Protected Overrides Sub DoAdd()
            Dim frm As RepresentativeForm
            Dim kind As RepresentativeForm.OperationKind
            Try
                If OBVEVO.Common.Common.g_IsEnterprise Then
                    Dim projectGroup As GARTARO.Domain.ProjectGroup = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(Parent.ManProcId)
                    If Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                        Alert.Warning(Parent, PermissionChecker.NotEnoughAccessLevel())
                        Exit Sub
                    End If
                End If
            Catch ex As Exception
                Alert.ShowErrorBox(ex)
                Exit Sub
            End Try
            kind = RepresentativeForm.OperationKind.CreateInProc
            ' Guid.Empty is passed as the representative id because a create has no existing
            ' record.
            frm = New RepresentativeForm(kind, Guid.Empty, Parent.ManProcId)
            ' The list is refreshed and the new record selected only when the form returns OK; a
            ' cancelled dialog changes nothing.
            If frm.ShowDialog() = DialogResult.OK Then
                RefreshParent()
                SelectItem(frm.ModificationId)
            End If
        End Sub

        ''' <summary>
        ''' Editing has no permission check here, unlike Add and Delete.
        ''' </summary>
        Protected Overrides Sub DoEdit()
            Dim frm As RepresentativeForm
            Dim kind As RepresentativeForm.OperationKind = RepresentativeForm.OperationKind.EditInProc
            frm = New RepresentativeForm(kind, CurrentItem.repr_id, Parent.ManProcId)
            If frm.ShowDialog() = DialogResult.OK Then
                RefreshParent()
                SelectItem(frm.ModificationId)
            End If
        End Sub

        Protected Overrides Sub DoDelete()
            ' The record is fetched fresh by id so its manproc_id can drive the permission check.
            ' Indexing (0) expects the lookup to return at least one row.
            Dim reprRow As AssemblyRepresentativeDS.AssemblyRepresentativeRow = BO.AssemblyRepresentativeBO.GetByID(CurrentItem.repr_id).AssemblyRepresentative(0)
            Dim question As String
            Try
                If OBVEVO.Common.Common.g_IsEnterprise Then
                    Dim projectGroup As GARTARO.Domain.ProjectGroup = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(reprRow.manproc_id)
                    If Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Delete) Then
                        Alert.Warning(Parent, PermissionChecker.NotEnoughAccessLevel())
                        Exit Sub
                    End If
                End If
            Catch ex As Exception
                Alert.ShowErrorBox(ex)
                Exit Sub
            End Try
            question = CStr(IIf(Parent.IsAssembly, "Удалить представителя(ей)?", "Удалить представителя?"))
            ' The delete happens only on Yes, and the list is then reloaded from the business
            ' layer.
            If Alert.YesNo(Parent, question) Then
                BO.AssemblyRepresentativeBO.Delete(CurrentItem.repr_id)
                RefreshParent()
            End If
        End Sub

        Private Sub RefreshParent()
            CType(ParentControl, RepresentativeListView).UpdateData()
        End Sub

        ''' <summary>
        ''' The loop scans the whole list, so the last item with a matching repr_id sets the index.
        ''' If there is no match, the index stays -1 and no grid row matches it, so the selection is
        ''' left as it was. For example, an item at list position 3 selects the grid row whose Index
        ''' is 3.
        ''' </summary>
        Private Sub SelectItem(ByVal reprId As Guid)
            Dim index As Integer = -1
            Dim item As RepresentativeItem
            ' Each element is cast to RepresentativeItem as it is read, which holds because
            ' UpdateData fills the source with that type only.
            For Each item In ObjectListState.CurrentDataSource
                If item.Row.repr_id = reprId Then
                    index = ObjectListState.CurrentDataSource.IndexOf(item)
                End If
            Next
            For Each gridRow As Xceed.Grid.DataRow In Parent.ObjectListGrid.Grid.DataRows
                If gridRow.Index = index Then
                    Parent.SelectRow(gridRow)
                    Exit Sub
                End If
            Next
        End Sub

    End Class

End Namespace
