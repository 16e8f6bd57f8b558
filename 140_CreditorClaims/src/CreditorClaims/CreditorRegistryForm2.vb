' Edits one creditor registry entry and lists that entry's claims in a sortable grid. On load, the
' form builds the grid columns, reads the registry row twice (one copy to edit, one left
' unchanged), fills the text boxes and loads the claims. It then sorts the claims and builds a
' sort menu from the visible grid columns. The OK button checks enterprise permission, asks for
' confirmation if another entry in the same procedure, queue and part has the same record number,
' and passes both row copies to CreditorRegistryBO.Update. Toolbar buttons are re-enabled after
' every command and selection change, based on how many claim rows are counted as selected.
Imports System.Linq
Imports GARTARO.Data.CS.UserPermission
Imports GARTARO.Domain
Imports OBVEVO.Analytics
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.Domain.Declension

Namespace CreditorClaims
Public Class CreditorRegistryForm2
    Private Shared log As log4net.ILog = log4net.LogManager.GetLogger(GetType(CreditorRegistryForm2))

    ''' <summary>
    ''' Id of the registry entry being edited; UpdateContents loads the row with it, and
    ''' UpdateClaims loads that entry's own claims with it.
    ''' </summary>
    Private _get_creditor_id As Guid = Guid.Empty
    ''' <summary>
    ''' Queue and part are not read from the row; Save_Click uses them only to limit the duplicate
    ''' record-number search.
    ''' </summary>
    Private _queue As Byte
    Private _part As Byte

    ''' <summary>
    ''' Working copy whose row is edited on save; its CreditorClaim table also backs the grid.
    ''' </summary>
    Private _get_creditor_registry_ds As New CreditorRegistryDS
    ''' <summary>
    ''' Second, untouched load of the same row, passed to Update alongside the edited row.
    ''' </summary>
    Private _get_creditor_registry_new_ds As New CreditorRegistryDS
    ''' <summary>
    ''' Cached by PrepClaimCommands so EnableClaimCommand can decide without recounting.
    ''' </summary>
    Private _count_claims As Integer = 0
    ''' <summary>
    ''' True when any claim of the root registry is marked include; ValidateData then makes the
    ''' record number mandatory.
    ''' </summary>
    Private _is_required_number_line As Boolean
    ''' <summary>
    ''' Initial record-number text from the constructor; a non-empty value also locks the box as
    ''' read-only.
    ''' </summary>
    Private _number_line_text As String = String.Empty

    ''' <summary>
    ''' Assigned only in enterprise mode and used only by the permission check in Save_Click.
    ''' </summary>
    Private _projectGroup As ProjectGroup

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ctlClaimToolBar.ImageList = Nothing
        ctlClaimToolBar.ImageList = ilsCommands

        GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

    ''' <summary>
    ''' Stores the arguments for Init to use on Load. Setting ReadOnly here already runs
    ''' Validate_Change, before any data exists.
    ''' </summary>
    Public Sub New(ByVal registryId As Guid, ByVal queue As Byte, ByVal part As Byte, Optional ByVal numberLine As String = "")
        Me.New()
        _get_creditor_id = registryId
        _queue = queue
        _part = part
        _number_line_text = numberLine
        txtNumberLine.ReadOnly = Not String.IsNullOrEmpty(numberLine)
    End Sub

    ''' <summary>
    ''' The order matters: the table style must exist before the sort menu reads TableStyles(0), and
    ''' data must be bound before sorting. If no registry row was found, indexing row 0 in
    ''' enterprise mode throws, and the catch shows the error and closes the form.
    ''' </summary>
    Private Sub Init(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Cursor = Cursors.WaitCursor

        Try
            PrepClaimGrid()
            UpdateContents()
            ExecCommand("SortClaim")
            PrepSortMenu(Me.ctlClaimGrid, Me.mnuSortPopup, AddressOf SortClick)
            If Common.g_IsEnterprise Then
                _projectGroup = ProjectGroupController.Instance.GetByManProcId(_get_creditor_registry_ds.CreditorRegistry(0).manproc_id)
            End If
        Catch exc As Exception
            Alert.ShowErrorBox(exc)
            Close()
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

#Region " Area: Bindings and Controls "

    ''' <summary>
    ''' ReadOnlyChanged may also fire from the constructor, before any data is loaded.
    ''' </summary>
    Private Sub Validate_Change(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNumberLine.TextChanged, txtNumberLine.ReadOnlyChanged
        ' Any validation error is only logged, leaving the OK button in its previous state.
        Try
            btnOK.Enabled = ValidateData()
        Catch exc As Exception
            log.Error("Error", exc)
        End Try
    End Sub

    Private Sub Save_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Try
            Try
                ' A failed permission lookup is logged and shown, and DialogResult is reset to
                ' None so the dialog stays open.
                If Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Update) Then
                    Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                    Return
                End If
            Catch ex As Exception
                log.Error("Error", ex)
                DialogResult = DialogResult.None
                Alert.ShowErrorBox(ex)
                Return
            End Try
            Dim row As CreditorRegistryDS.CreditorRegistryRow = _get_creditor_registry_ds.CreditorRegistry(0)
            ' Duplicate check: the search reloads all entries of this procedure, queue and part,
            ' then filters for the same number_line under a different registry_id. For example,
            ' saving number 5 while another entry in that part already has 5 yields one row and
            ' asks the user to continue.
            If Me.txtNumberLine.Text.Length > 0 Then
                Dim dsCreditor As New CreditorRegistryDS
                CreditorRegistryBO.GetList(row.manproc_id, _queue, _part, dsCreditor, True, Nothing, Nothing)
                Dim dr() = dsCreditor.CreditorRegistry.Select(String.Format("number_line='{0}' AND registry_id<>'{1}'", txtNumberLine.Text, row.registry_id))
                If dr.Length > 0 Then
                    If Not Alert.OkCancel(Me, "В реестре уже существует кредитор с таким номером записи" & vbNewLine & "Продолжить создание?") Then
                        ' Cancelling keeps the dialog open with nothing written.
                        DialogResult = DialogResult.None
                        Exit Sub
                    End If
                End If
            End If
            Dim tbl As CreditorRegistryDS.CreditorRegistryDataTable = _get_creditor_registry_ds.CreditorRegistry
            ' The record number is stored as an integer column; ValidateData keeps OK disabled
            ' while the text is not an integer.
            SetDbValue(row, "number_line", txtNumberLine.Text, DBTypeEnum.Integer)
            SetDbValue(row, "name", Me.txtCreditor.Text, DBTypeEnum.String)
            SetDbValue(row, "requisites", Me.txtRequisites.Text, DBTypeEnum.String)
            SetDbValue(row, "address", Me.txtAddress.Text, DBTypeEnum.String)
            SetDbValue(row, "address_post", Me.txtAddressPost.Text, DBTypeEnum.String)
            SetDbValue(row, "director", Me.txtDirector.Text, DBTypeEnum.String)
            SetDbValue(row, "account", Me.txtAccount.Text, DBTypeEnum.String)
            SetDbValue(row, "note", Me.txtNote.Text, DBTypeEnum.String)
            ' The edited row and the unchanged row from the second dataset go together, so Update
            ' sees both the new and the loaded values.
            CreditorRegistryBO.Update(row, _get_creditor_registry_new_ds.CreditorRegistry(0), False, _get_creditor_registry_ds)
        Catch ex As Exception
            DialogResult = DialogResult.None
            Alert.ShowErrorBox(ex)

        End Try
    End Sub

#End Region

#Region " Area: Claims "

    Private Sub OnClaimToolbarClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ctlClaimToolBar.ButtonClick
        ExecCommand(CType(e.Button.Tag, String))
    End Sub

    ''' <summary>
    ''' Only ClaimProp depends on the selection; SortClaim, RefreshClaim and any other tag are
    ''' always enabled. With two rows selected, _count_claims is 2 and ClaimProp is disabled.
    ''' </summary>
    Private Function EnableClaimCommand(ByVal path As String) As Boolean
        Dim has_selection As Boolean = _count_claims = 1
        Dim result As Boolean = True
        Select Case path
            Case "ClaimProp" : result = has_selection
        End Select
        Return result
    End Function

    Private Sub PrepClaimCommands()
        _count_claims = SelectionCount(ctlClaimGrid)
        Dim button As ToolBarButton
        For Each button In ctlClaimToolBar.Buttons
            button.Enabled = EnableClaimCommand(CStr(button.Tag))
        Next
    End Sub

    ''' <summary>
    ''' Counts highlighted rows over the binding's row count. With nothing highlighted but a current
    ''' row present, it still reports 1, so a single clicked row enables ClaimProp. A null grid
    ''' gives 0.
    ''' </summary>
    Private Function SelectionCount(ByVal ctl As DataGrid) As Integer
        If Not ctl Is Nothing Then
            Dim rowCount As Integer = BindingContext(ctl.DataSource).Count
            Dim result As Integer = 0
            Dim idx As Integer
            For idx = 0 To rowCount - 1
                If ctl.IsSelected(idx) Then result += 1
            Next
            If result = 0 AndAlso ctl.CurrentRowIndex >= 0 Then result = 1
            Return result
        End If
        Return 0
    End Function

    ''' <summary>
    ''' The same enable check gates execution, so a disabled command does nothing even when
    ''' triggered by double-click. Unknown tags throw and are shown as an error. Button states are
    ''' refreshed afterwards, whether or not the command succeeded.
    ''' </summary>
    Private Sub ExecCommand(ByVal path As String)
        Try

            If Not EnableClaimCommand(path) Then Exit Sub

            Select Case path
                Case "ClaimProp"
                    ClaimProperties()
                Case "SortClaim"
                    SortGrid(CType(_get_creditor_registry_ds.CreditorClaim, System.Data.DataTable), "claim_no", False)
                Case "RefreshClaim"
                    UpdateClaims()
                Case Else
                    Throw New NotSupportedException("Unknown command")
            End Select

        Catch exc As Exception
            Alert.ShowErrorBox(exc)
        End Try

        PrepClaimCommands()
    End Sub

    ''' <summary>
    ''' Opens the claim dialog for the first id from GetSelection, under the entry's procedure, and
    ''' reloads the claims only when the dialog returns OK.
    ''' </summary>
    Private Sub ClaimProperties()
        Dim claims_ctl As New ClaimEditForm(GetSelection(ctlClaimGrid)(0), _
            _get_creditor_registry_ds.CreditorRegistry(0).manproc_id, False, "", True, Guid.Empty)
        If claims_ctl.ShowDialog() = DialogResult.OK Then
            UpdateClaims()
        End If
    End Sub

    ''' <summary>
    ''' Collects the first column of each bound row that is highlighted or current, in row order.
    ''' For example, with rows 1 and 4 highlighted and row 2 current, it returns the values of rows
    ''' 1, 2 and 4. Setting Position moves the binding's current row to the last collected index.
    ''' </summary>
    Private Function GetSelection(ByVal ctl As DataGrid) As Guid()
        Dim selection As New ArrayList
        Dim bindman As BindingManagerBase = BindingContext(ctl.DataSource)
        Dim count As Integer = bindman.Count
        Dim currentRowIndex As Integer = ctl.CurrentRowIndex
        Dim i As Integer

        For i = 0 To count - 1
            If ctl.IsSelected(i) OrElse currentRowIndex = i Then
                bindman.Position = i
                Dim row As DataRowView = CType(bindman.Current, DataRowView)
                selection.Add(row.Item(0))
            End If
        Next

        Return CType(selection.ToArray(GetType(Guid)), Guid())
    End Function

    ''' <summary>
    ''' Both datasets are recreated, so a repeated call starts from empty tables. Claims of the root
    ''' registry are fetched twice into one dataset, once with each flag value, only to test for
    ''' included claims. If no registry row is returned, the fields and the grid stay empty.
    ''' </summary>
    Private Sub UpdateContents()

        _get_creditor_registry_ds = New CreditorRegistryDS
        _get_creditor_registry_new_ds = New CreditorRegistryDS
        CreditorRegistryBO.GetById(_get_creditor_id, _get_creditor_registry_ds, Nothing)
        CreditorRegistryBO.GetById(_get_creditor_id, _get_creditor_registry_new_ds, Nothing)

        If _get_creditor_registry_ds.CreditorRegistry.Count > 0 Then
            Dim get_root_ds As CreditorRegistryDS = New CreditorRegistryDS
            CreditorClaimBO.GetListByRegistryID(_get_creditor_registry_ds.CreditorRegistry(0).root_id, True, get_root_ds, False, False, DateTime.MinValue, False)
            CreditorClaimBO.GetListByRegistryID(_get_creditor_registry_ds.CreditorRegistry(0).root_id, False, get_root_ds, False, False, DateTime.MinValue, False)
            ' Требования включены в реестр
            Me._is_required_number_line = get_root_ds.CreditorClaim.Select("include = True").Count > 0
            InitGoods()
            UpdateClaims()
        End If
    End Sub

    ''' <summary>
    ''' Fills the display fields from the procedure, the queue/part name and the creditor info list,
    ''' whose items 1 to 5 are used here. Item 0 of the list is not read.
    ''' </summary>
    Private Sub InitGoods()
        Dim get_creditor_registry_get_row As CreditorRegistryDS.CreditorRegistryRow = _get_creditor_registry_ds.CreditorRegistry(0)

        With _get_creditor_registry_ds.CreditorRegistry
            Dim set_data_ds As ManagerProcedureDS = BO.ManagerProcedureBO.GetByManProcId(.Item(0).manproc_id)
            ' Процедура/Предприятие

            Me.txtProcedure.Text = set_data_ds.ManagerProcedure(0).p_name
            Me.txtDeptor.Text = set_data_ds.ManagerProcedure(0).d_name

            ' Очередь

            Me.txtQueue.Text = StringUtils.CreditorQueueName2(.Item(0).queue, .Item(0).part, DeptorBO.IsBuilder(set_data_ds.ManagerProcedure(0).deptor_id, Nothing), Padezh.Nominative)

            ' Кредитор
            Me.txtCreditor.Text = DBCommon.StringDBValue(get_creditor_registry_get_row, "_name", DBTypeEnum.String)
            ' The record number comes from the constructor argument, not from the registry row.
            Me.txtNumberLine.Text = _number_line_text.ToString()

            Dim set_lst_Creditor As IList(Of String) = CreditorBO.GetCreditorInfo(get_creditor_registry_get_row)

            Me.txtRequisites.Text = set_lst_Creditor(1)
            Me.txtAddress.Text = set_lst_Creditor(2)
            Me.txtAddressPost.Text = set_lst_Creditor(3)
            Me.txtDirector.Text = set_lst_Creditor(4)
            Me.txtAccount.Text = set_lst_Creditor(5)
            Me.txtNote.Text = DBCommon.StringDBValue(get_creditor_registry_get_row, "note", DBTypeEnum.String)

            ' These five boxes are locked, but Save_Click still writes their text back to the row.
            Me.txtRequisites.ReadOnly = True
            Me.txtAddress.ReadOnly = True
            Me.txtAddressPost.ReadOnly = True
            Me.txtDirector.ReadOnly = True
            Me.txtAccount.ReadOnly = True
        End With
        btnOK.Enabled = ValidateData()
    End Sub

    ''' <summary>
    ''' The required check runs only when included claims exist; the integer check always runs on
    ''' the record number. The result drives btnOK.Enabled.
    ''' </summary>
    Private Function ValidateData() As Boolean
        Dim context As New Validation.ValidationContext(Me.tipValidation)
        If Me._is_required_number_line Then
            context.ValidateRequired(Me.txtNumberLine, -1, False)
        End If
        context.ValidateInteger(Me.txtNumberLine, Integer.MinValue, Integer.MaxValue)
        Return context.Validated
    End Function

    ''' <summary>
    ''' The claim table is cleared first, so the reload starts empty. It loads claims by the entry's
    ''' own id, unlike the root_id query in UpdateContents, then rebinds the grid and refreshes the
    ''' buttons.
    ''' </summary>
    Private Sub UpdateClaims()
        _get_creditor_registry_ds.CreditorClaim.Clear()
        CreditorClaimBO.GetListByRegistryID(_get_creditor_id, False, _get_creditor_registry_ds, True, False, DateTime.MinValue, False)
        ctlClaimGrid.DataSource = _get_creditor_registry_ds.CreditorClaim
        PrepClaimCommands()
    End Sub

    ''' <summary>
    ''' Adds one radio item per column with a width above zero, so the zero-width claim_id column
    ''' gets no menu entry. Each item's text is the header, which SortGrid later maps back to a
    ''' column.
    ''' </summary>
    Private Sub PrepSortMenu(ByVal grid As DataGrid, ByVal popup As ContextMenu, ByVal handler As EventHandler)
        Dim style As DataGridTableStyle = grid.TableStyles(0)

        If Not style Is Nothing Then
            Dim column As DataGridColumnStyle

            popup.MenuItems.Clear()
            For Each column In style.GridColumnStyles
                If column.Width > 0 Then
                    Dim item As New MenuItem(column.HeaderText)
                    item.RadioCheck = True
                    AddHandler item.Click, handler
                    popup.MenuItems.Add(item)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Before showing, the menu's check marks are synced to the current sort.
    ''' </summary>
    Private Sub PopupSortMenu(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSortPopup.Popup
        Try
            PrepCheckedItems(Me.mnuSortPopup, Me.ctlClaimGrid)
        Catch exc As Exception
            log.Error("Error", exc)
        End Try
    End Sub

    Private Sub SortClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            SortGrid(Me.ctlClaimGrid, (CType(sender, MenuItem)).Text)
        Catch exc As Exception
            log.Error("Error", exc)
        End Try
    End Sub

    ''' <summary>
    ''' Finds the column whose header matches the menu text and sorts by its mapping name with
    ''' toggling enabled. An unmatched header leaves the sort as it is.
    ''' </summary>
    Private Sub SortGrid(ByVal grid As SingleClickDataGrid, ByVal column_name As String)
        Dim style As DataGridTableStyle = grid.TableStyles(0)
        Dim column As DataGridColumnStyle

        For Each column In style.GridColumnStyles
            If column.HeaderText = column_name Then
                SortGrid(CType(grid.DataSource, DataTable), column.MappingName, True)
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Toggle rule: if the view is already sorted by exactly this name, switch to "[name] DESC";
    ''' otherwise sort ascending. Clicking Остаток three times gives "_sum_rest", then "[_sum_rest]
    ''' DESC", then "_sum_rest" again, because the DESC text no longer equals the bare name. With
    ''' allow_descending False, as on load, the sort is always ascending.
    ''' </summary>
    Private Sub SortGrid(ByVal tbl As DataTable, ByVal mapping_name As String, Optional ByVal allow_descending As Boolean = True)
        Dim man As CurrencyManager
        Dim view As DataView

        man = CType(BindingContext(tbl), CurrencyManager)
        view = CType(man.List, DataView)

        If view.Sort = mapping_name AndAlso allow_descending Then
            view.Sort = String.Format("[{0}] DESC", mapping_name)
        Else
            view.Sort = mapping_name
        End If
    End Sub

    Private Sub PrepCheckedItems(ByVal popup As ContextMenu, ByVal grid As DataGrid)
        Dim man As CurrencyManager
        Dim view As DataView

        man = CType(BindingContext(grid.DataSource), CurrencyManager)
        view = CType(man.List, DataView)

        Dim column_name As String = view.Sort
        ' Strips the brackets and suffix added for descending order: "[_sum_rest] DESC" becomes
        ' "_sum_rest". An ascending sort name passes through unchanged.
        If column_name.StartsWith("[") Then
            column_name = column_name.Substring(1, column_name.IndexOf("]"c) - 1)
        End If

        Dim style As DataGridTableStyle = grid.TableStyles(0)
        Dim column As DataGridColumnStyle

        If Not style Is Nothing Then
            For Each column In style.GridColumnStyles
                ' Checks only the item whose text equals that column's header and unchecks the
                ' rest. If no column matches the sort, for example when the sort is empty, the
                ' check marks are left untouched.
                If column.MappingName = column_name Then
                    Dim m As New MenuItem
                    For Each m In popup.MenuItems
                        m.Checked = (m.Text = column.HeaderText)
                    Next
                    Exit Sub
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds a single table style for the claim table. It has a zero-width claim_id column and
    ''' four visible columns for number, date, claim sum and remaining sum.
    ''' </summary>
    Private Sub PrepClaimGrid()
        Dim style As DataGridTableStyle
        Dim tableClaim As CreditorRegistryDS.CreditorClaimDataTable = _get_creditor_registry_ds.CreditorClaim

        ctlClaimGrid.TableStyles.Clear()
        style = GridHelper2.CreateTableStyle(ctlClaimGrid, tableClaim.TableName)

        style.GridColumnStyles.Clear()
        With _get_creditor_registry_ds.CreditorClaim
            GridHelper2.AddTextColumn(style, "claim_id", "claim_id", 0, DBTypeEnum.Guid)
            GridHelper2.AddTextColumn(style, "№ п/п", "number_line", 100, DBTypeEnum.String)
            GridHelper2.AddTextColumn(style, "Дата возникновения", "claim_date", 120, DBTypeEnum.Date)
            GridHelper2.AddTextColumn(style, "Требование", "claim_sum", 160, DBTypeEnum.Currency)
            GridHelper2.AddTextColumn(style, "Остаток", "_sum_rest", 160, DBTypeEnum.Currency)
        End With

    End Sub

#End Region

#Region " CtlClaimGrid "

    ''' <summary>
    ''' Together with the MouseUp handler, keeps the toolbar state in step with selection changes;
    ''' errors are only logged.
    ''' </summary>
    Private Sub OnClaimGridCurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlClaimGrid.CurrentCellChanged
        Try
            PrepClaimCommands()
        Catch exc As Exception
            log.Error("Error", exc)
        End Try
    End Sub

    Private Sub OnClaimGridMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ctlClaimGrid.MouseUp
        Try
            PrepClaimCommands()
        Catch exc As Exception
            log.Error("Error", exc)
        End Try
    End Sub

#End Region

#Region " Commands "

    ''' <summary>
    ''' Double-click is routed through ExecCommand, so it opens a claim only when exactly one row is
    ''' counted as selected.
    ''' </summary>
    Private Sub ClaimPropClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlClaimGrid.DoubleClick
        ExecCommand("ClaimProp")
    End Sub

#End Region

End Class
End Namespace
