' Shows and edits one creditor registry record and lists the claims attached to it. The
' constructor stores the record id and the queue and by values, and loads the manager procedure.
' On Load, the claim grid columns are built first. DataBindClaims then loads two copies of the
' record: one to edit and one kept as the original. FillNotify copies the record onto the General
' page, and the claims grid is bound and sorted by claim number. Text changes re-run _Validate to
' enable OK, and the archive checkbox switches between editing in place and saving under a new
' number line, with EditNote rebuilding the note. btnOK_Click checks permission, duplicates and
' date order, writes the controls into the edited row, and passes both copies to
' CreditorRegistryBO.Update.
Imports System.Guid
Imports log4net


Namespace CreditorClaims
Public Class CreditorRegistryForm
    Inherits System.Windows.Forms.Form

#Region "Constants and Variables Declaration"

    Private Shared _logger As ILog = LogManager.GetLogger(GetType(CreditorRegistryForm))

    ''' <summary>
    ''' Id of the registry record. It is passed to GetById for both datasets and to
    ''' GetListByRegistryID when loading claims outside the special queue/by case.
    ''' </summary>
    Private _manprocContactID As Guid = System.Guid.Empty
    ''' <summary>
    ''' Queue value from the constructor. Together with _ByID it selects the number-line sequence,
    ''' the claim-loading branch and the locked mode in _isPercent.
    ''' </summary>
    Private _SumID As Byte
    Private _ByID As Byte

    ''' <summary>
    ''' Dataset whose CreditorRegistry(0) row receives the user's edits and whose CreditorClaim
    ''' table feeds the grid. DataBindClaims replaces it with a fresh instance.
    ''' </summary>
    Private _RegistryDS As New OBVEVO.Data.CreditorRegistryDS
    ''' <summary>
    ''' Second, separately loaded copy of the same record. It is never bound to controls, so its
    ''' row(0) still holds the stored values when btnOK_Click passes it to Update beside the edited
    ''' row.
    ''' </summary>
    Private _RegistryDSSource As New OBVEVO.Data.CreditorRegistryDS
    ''' <summary>
    ''' Despite its name, this holds the number of claim rows counted as selected, refreshed by
    ''' _EnableClaimCommands. "ClaimProp" is enabled only when it equals 1.
    ''' </summary>
    Private _currPageIndex As Integer = 0
    ''' <summary>
    ''' True when any claim loaded for the record's root has include set. Only then does _Validate
    ''' make the number line fields required.
    ''' </summary>
    Private _seedIncluded As Boolean
    ''' <summary>
    ''' True for a record whose registry_id differs from its root_id and which is not moved. Such a
    ''' record loses the claims tab, and its entry date is capped by _lastMovedDate.
    ''' </summary>
    Private _isSubsidiary As Boolean
    ''' <summary>
    ''' Upper limit for the entry date of a subsidiary record. It stays MaxValue, meaning no limit,
    ''' when the record is not subsidiary or the root's date_in is null.
    ''' </summary>
    Private _lastMovedDate As Date = Date.MaxValue
    ''' <summary>
    ''' Number line passed by the caller. FillNotify shows it, and switching archive mode on puts it
    ''' back into txtNumberLine.
    ''' </summary>
    Private _numberLine As String = String.Empty
#End Region

    Private ManagerProcedure As OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow
    Private _shortManagerName As String

    ''' <summary>
    ''' True only when the queue is one of 3, 10, 43, 44 or 50 and by is 3. In that case the General
    ''' page is locked, _Validate returns False so OK stays disabled, and claims are gathered from
    ''' every registry row of the same contact.
    ''' </summary>
    Private ReadOnly Property _isPercent As Boolean
        Get
            Return (_SumID = 3 OrElse _SumID = 10 OrElse _SumID = 43 OrElse _SumID = 44 OrElse _SumID = 50) AndAlso _ByID = 3
        End Get
    End Property

    ''' <summary>
    ''' Loads the manager's short name on first use and caches it. If the lookup returns an empty
    ''' string, the cache stays empty and the next read queries again.
    ''' </summary>
    Private ReadOnly Property GetShortManagerName As String
        Get
            If String.IsNullOrEmpty(_shortManagerName) Then
                _shortManagerName = OBVEVO.Data.BO.ManagerBO.GetManagerName(ManagerProcedure.manager_id, True, Nothing, False, Nothing)
            End If
            Return _shortManagerName
        End Get
    End Property

    Private _projGroup As GARTARO.Domain.ProjectGroup

    ''' <summary>
    ''' The caller supplies the record id, the queue and by values that choose the number-line
    ''' sequence, the manager procedure id, and optionally the number line to display.
    ''' </summary>
    Public Sub New(ByVal manproc_contact_id As Guid, ByVal queue As Byte, ByVal [by] As Byte, ByVal manprocId As Guid, Optional ByVal numberLine As String = "")
        MyBase.New()

        _manprocContactID = manproc_contact_id
        _SumID = queue
        _ByID = [by]
        _numberLine = numberLine


        ' Takes the first row of the procedure lookup. Indexing the typed table fails if no
        ' procedure exists for manprocId, so construction throws in that case.
        ManagerProcedure = OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(manprocId).ManagerProcedure(0)
        ' The project group is loaded only in enterprise mode. btnOK_Click reads it only under the
        ' same condition, so it can stay Nothing otherwise.
        If OBVEVO.Common.Common.g_IsEnterprise Then
            _projGroup = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(manprocId)
        End If

        InitializeComponent()

        ' Starts read-only. chkCreateArch_CheckedChanged, called from FillNotify, recomputes this
        ' from archive mode and _isPercent.
        txtNumberLine.ReadOnly = True
        ctlClaimToolBar.ImageList = Nothing
        ctlClaimToolBar.ImageList = ilsCommands

        ' Reports a screen view using the caption as it stands after InitializeComponent. This is
        ' before FillNotify may append the archive-record suffix.
        OBVEVO.Analytics.GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

    ''' <summary>
    ''' The order matters. The table style must exist before binding. DataBindClaims fills both the
    ''' fields and the grid. The initial sort and the sort menu need the bound view and the column
    ''' styles. Any failure shows the error and closes the form.
    ''' </summary>
    Private Sub CreditorRegistryForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Cursor = Cursors.WaitCursor
        Try
            ColumnClaimsGrid()
            DataBindClaims()
            ' "SortClaim" sorts ascending by claim_no without toggling, so the grid opens in
            ' claim-number order.
            ExecuteClaimCommand("SortClaim")
            CreateMenuSort(ctlClaimGrid, mnuSortPopup, AddressOf mnuSortPopup_Click)
        Catch ex As Exception
            OBVEVO.Common.Alert.ShowErrorBox(ex)
            Close()
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

#Region "Control Event Handlers"

#Region "Commom Event Handlers"

    ''' <summary>
    ''' Shared by several inputs, including txtNumberLine's ReadOnlyChanged, so OK is re-evaluated
    ''' whenever a field that _Validate checks changes. Errors are only logged, leaving OK in its
    ''' previous state.
    ''' </summary>
    Private Sub txtNumberLine_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCreditorNo.TextChanged, txtNumberLine.TextChanged, txtNumberLine.ReadOnlyChanged, txtNumberLineNext.TextChanged, mtbDateIn.TextChanged
        Try
            btnOK.Enabled = _Validate()
        Catch ex As Exception
            _logger.Error("Error", ex)
        End Try
    End Sub

#End Region

#Region "Event Handlers for the General Page"

    ''' <summary>
    ''' Switches archive mode. When checked, the next number line and the save-changed date become
    ''' editable, txtNumberLine is locked, and both dates default to today. When unchecked, the
    ''' stored dates are restored. FillNotify calls this with Nothing arguments to set the initial
    ''' state.
    ''' </summary>
    Private Sub chkCreateArch_CheckedChanged(sender As Object, e As EventArgs) Handles chkCreateArch.CheckedChanged
        lblNumberLineNext.Visible = chkCreateArch.Checked
        txtNumberLineNext.Visible = chkCreateArch.Checked
        txtNumberLine.ReadOnly = chkCreateArch.Checked Or _isPercent
        mtbSaveChangedDate.Enabled = chkCreateArch.Checked
        Dim row = _RegistryDS.CreditorRegistry(0)
        If chkCreateArch.Checked Then
            mtbDateIn.Text = DateTime.Now.ToShortDateString()
            mtbSaveChangedDate.Text = DateTime.Now.ToShortDateString()
            ' The next free number line for this procedure, queue and by. Setting this text raises
            ' txtNumberLineNext_TextChanged, which regenerates the note.
            txtNumberLineNext.Text = OBVEVO.Data.BO.CreditorRegistryBO.GetNextNumberLine(row.manproc_id, _SumID, _ByID, Guid.Empty, Nothing).ToString
            txtNumberLine.Text = _numberLine.ToString
        Else
            mtbDateIn.Text = OBVEVO.Data.DBCommon.StringDBValue(row, "date_in", OBVEVO.Data.DBCommon.DBTypeEnum.Date)
            mtbSaveChangedDate.Text = OBVEVO.Data.DBCommon.StringDBValue(row, "save_changed_date", OBVEVO.Data.DBCommon.DBTypeEnum.Date)
            ' Clearing this raises EditNote as well. Because an empty string does not parse as a
            ' number, a note that is empty or still in generated form is cleared.
            txtNumberLineNext.Clear()
        End If
    End Sub

    Private Sub EditNote()
        ' Recognises the text EditNote writes: "№", digits and ";", an optional dd.dd.yyyy date
        ' with a comma, then a word ending in two single-character abbreviations such as "X.Y.". A
        ' generated note therefore matches again only if the short manager name ends that way.
        Dim pattern As String = "№\d+;(\s*\d{2}\.\d{2}\.\d{4},|)\s*\w*\s*\w\.\w\.$"
        If txtNote.Text.Trim.Length = 0 OrElse System.Text.RegularExpressions.Regex.IsMatch(txtNote.Text, pattern) Then
            Dim lineNumber As Long
            If Long.TryParse(txtNumberLineNext.Text, lineNumber) Then
                Dim debtDate As String = String.Empty
                If OBVEVO.Common.Validation.ValidationContext.DateIsValid(mtbSaveChangedDate, False) Then
                    ' The leading space and trailing comma are part of the fragment, so an invalid
                    ' date leaves no gap or stray comma in the note.
                    debtDate = String.Format(" {0},", CDate(mtbSaveChangedDate.Text).ToShortDateString())
                End If
                txtNote.Text = String.Format("№{0};{1} {2}{3}", lineNumber, debtDate, "________", GetShortManagerName)
            Else
                txtNote.Clear()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs before the dialog closes. Each early exit sets DialogResult to None, which keeps the
    ''' form open. The permission failure sets Cancel instead, which closes it without saving.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Try
            If OBVEVO.Common.Common.g_IsEnterprise AndAlso Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Create) Then
                OBVEVO.Common.Alert.Warning(Me, GARTARO.UserPermission.PermissionChecker.NotEnoughEmplAccessLevel())
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
                Exit Sub
            End If
        Catch ex As Exception
            ' An exception from the permission check is only logged, and the save continues.
            _logger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
        End Try
        Try
            Dim row As OBVEVO.Data.CreditorRegistryDS.CreditorRegistryRow = _RegistryDS.CreditorRegistry(0)
            Dim RegistrySourceDS As OBVEVO.Data.CreditorRegistryDS = New OBVEVO.Data.CreditorRegistryDS
            ' Loads every registry entry of the procedure so the creditor number can be compared
            ' across all queues.
            OBVEVO.Data.BO.CreditorRegistryBO.GetList2(row.manproc_id, RegistrySourceDS, 0, 0, False, OBVEVO.Data.BO.RegistryFilter.All, Nothing, False, Nothing, True)
            ' A match on another contact with the same creditor number triggers a confirmation.
            ' The current contact's own rows are excluded, so re-saving the same creditor raises
            ' no warning.
            Dim drs = CType(RegistrySourceDS.CreditorRegistry, DataTable).Select(String.Format("creditor_no='{0}' AND contact_id<>'{1}'", txtCreditorNo.Text, row.contact_id))
            If drs.Length > 0 AndAlso Not OBVEVO.Common.Alert.OkCancel(Me, "В реестре уже существует кредитор с таким номером" & ControlChars.CrLf & "Продолжить создание?") Then
                Me.DialogResult = Windows.Forms.DialogResult.None
                Exit Sub
            End If

            If txtNumberLine.Text.Length > 0 Then
                Dim RegistrySourceDS2 As OBVEVO.Data.CreditorRegistryDS = New OBVEVO.Data.CreditorRegistryDS
                ' The number line is checked only within this queue and by, and the current
                ' registry record is excluded from the comparison.
                OBVEVO.Data.BO.CreditorRegistryBO.GetList(row.manproc_id, _SumID, _ByID, RegistrySourceDS2, True, Nothing, Nothing)
                Dim drs2 = CType(RegistrySourceDS2.CreditorRegistry, DataTable).Select(String.Format("number_line='{0}' AND registry_id<>'{1}'", txtNumberLine.Text, row.registry_id))
                If drs2.Length > 0 AndAlso Not OBVEVO.Common.Alert.OkCancel(Me, "В реестре уже существует кредитор с таким номером записи" & ControlChars.CrLf & "Продолжить создание?") Then
                    Me.DialogResult = Windows.Forms.DialogResult.None
                    Exit Sub
                End If
            End If

            ' Both date warnings are gathered into one message, so the user confirms them once.
            ' The checks run only when the entry date parses.
            If OBVEVO.Common.Validation.ValidationContext.DateIsValid(mtbDateIn, False) Then
                Dim q As String = String.Empty
                ' The previous-date lookup receives the archive flag, so the boundary can depend
                ' on whether a new archive record is being created.
                Dim prevCeditorRegistryDate As Date = OBVEVO.Data.BO.CreditorRegistryBO.GetPrevDate(row, chkCreateArch.Checked)
                Dim nextCeditorRegistryDate As Date = OBVEVO.Data.BO.CreditorRegistryBO.GetNextDate(row)
                If prevCeditorRegistryDate > CDate(mtbDateIn.Text) Then
                    q = "Дата внесения меньше, чем дата внесения предыдущей архивной записи" & ControlChars.CrLf
                End If

                If nextCeditorRegistryDate < CDate(mtbDateIn.Text) Then
                    q = q & "Дата внесения больше, чем дата внесения следующей записи" & ControlChars.CrLf
                End If

                If q.Length > 0 AndAlso Not OBVEVO.Common.Alert.OkCancel(Me, q & "Продолжить создание?") Then
                    Me.DialogResult = Windows.Forms.DialogResult.None
                    Exit Sub
                End If
            End If

            ' In archive mode the new number line goes into the row. Otherwise the possibly edited
            ' current number line does.
            If txtNumberLineNext.Visible Then
                OBVEVO.Data.DBCommon.SetDbValue(row, "number_line", txtNumberLineNext.Text, OBVEVO.Data.DBCommon.DBTypeEnum.Integer)
            Else
                OBVEVO.Data.DBCommon.SetDbValue(row, "number_line", txtNumberLine.Text, OBVEVO.Data.DBCommon.DBTypeEnum.Integer)
            End If
            OBVEVO.Data.DBCommon.SetDbValue(row, "creditor_no", txtCreditorNo.Text, OBVEVO.Data.DBCommon.DBTypeEnum.Integer)
            OBVEVO.Data.DBCommon.SetDbValue(row, "date_in", mtbDateIn.Text, OBVEVO.Data.DBCommon.DBTypeEnum.Date)
            OBVEVO.Data.DBCommon.SetDbValue(row, "name", txtName.Text, OBVEVO.Data.DBCommon.DBTypeEnum.String)
            OBVEVO.Data.DBCommon.SetDbValue(row, "requisites", txtRequisites.Text, OBVEVO.Data.DBCommon.DBTypeEnum.String)
            OBVEVO.Data.DBCommon.SetDbValue(row, "address", txtAddress.Text, OBVEVO.Data.DBCommon.DBTypeEnum.String)
            OBVEVO.Data.DBCommon.SetDbValue(row, "address_post", txtAddressPost.Text, OBVEVO.Data.DBCommon.DBTypeEnum.String)
            OBVEVO.Data.DBCommon.SetDbValue(row, "director", txtDirector.Text, OBVEVO.Data.DBCommon.DBTypeEnum.String)
            OBVEVO.Data.DBCommon.SetDbValue(row, "account", txtAccount.Text, OBVEVO.Data.DBCommon.DBTypeEnum.String)
            ' An empty or invalid save-changed date is stored as null rather than rejected, since
            ' _Validate does not check this field.
            If OBVEVO.Common.Validation.ValidationContext.DateIsValid(mtbSaveChangedDate, False) Then
                OBVEVO.Data.DBCommon.SetDbValue(row, "save_changed_date", mtbSaveChangedDate.Text, OBVEVO.Data.DBCommon.DBTypeEnum.Date)
            Else
                row.Setsave_changed_dateNull()
            End If

            OBVEVO.Data.DBCommon.SetDbValue(row, "note", txtNote.Text, OBVEVO.Data.DBCommon.DBTypeEnum.String)
            OBVEVO.Data.DBCommon.SetDbValue(row, "move_note", txtMoveNote.Text, OBVEVO.Data.DBCommon.DBTypeEnum.String)

            ' Passes the edited row, the untouched original row from _RegistryDSSource and the
            ' archive flag. Update receives both states of the record along with the archive
            ' choice.
            OBVEVO.Data.BO.CreditorRegistryBO.Update(row, _RegistryDSSource.CreditorRegistry(0), chkCreateArch.Checked, _RegistryDS)
        Catch ex As Exception
            DialogResult = Windows.Forms.DialogResult.None
            OBVEVO.Common.Alert.ShowErrorBox(ex)
        End Try
    End Sub

#End Region

#Region "Handlers for Claim Grid and Toolbar"

    Private Sub ctlClaimToolBar_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ctlClaimToolBar.ButtonClick
        ExecuteClaimCommand(CStr(e.Button.Tag))
    End Sub

    ''' <summary>
    ''' Only "ClaimProp" depends on the selection, and it needs exactly one counted row. Every other
    ''' tag, including unknown ones, passes here and is rejected later by ExecuteClaimCommand.
    ''' </summary>
    Private Function _AvailableClaimCommand(ByVal cmd As String) As Boolean
        Dim ok As Boolean = (_currPageIndex = 1)
        Select Case cmd
            Case "ClaimProp"
                Return ok
            Case Else
                Return True
        End Select
    End Function

    ''' <summary>
    ''' Recounts the selection before enabling buttons, since _AvailableClaimCommand reads the
    ''' stored count.
    ''' </summary>
    Private Sub _EnableClaimCommands()
        _currPageIndex = _GetClaimSelectedRowsCount(ctlClaimGrid)
        Dim btn As Windows.Forms.ToolBarButton
        For Each btn In ctlClaimToolBar.Buttons
            btn.Enabled = _AvailableClaimCommand(CStr(btn.Tag))
        Next
    End Sub

    ''' <summary>
    ''' Counts the highlighted rows among those the binding manager exposes. If none are highlighted
    ''' but a current row exists, it returns 1, so a plain click on a row enables "ClaimProp".
    ''' </summary>
    Private Function _GetClaimSelectedRowsCount(ByVal grid As DataGrid) As Integer
        If grid Is Nothing Then Return 0

        Dim cnt As Integer = BindingContext.Item(grid.DataSource).Count
        Dim num As Integer = 0
        Dim i As Integer
        For i = 0 To cnt - 1
            If grid.IsSelected(i) Then
                num += 1
            End If
        Next i

        If num = 0 AndAlso grid.CurrentRowIndex >= 0 Then
            num = 1
        End If

        Return num
    End Function

    ''' <summary>
    ''' Shows the error from any command, including the NotSupportedException for an unknown tag.
    ''' The button states are refreshed afterwards, even when the command failed.
    ''' </summary>
    Private Sub ExecuteClaimCommand(ByVal cmd As String)
        Try
            If Not _AvailableClaimCommand(cmd) Then
                Exit Sub
            End If

            Select Case cmd
                Case "ClaimProp"
                    ClaimProp()
                Case "SortClaim"
                    _SortDataGrid(_RegistryDS.CreditorClaim, "claim_no", False)
                Case "RefreshClaim"
                    _DataBindClaimsGrid()
                Case Else
                    Throw New NotSupportedException("Unknown command")
            End Select
        Catch ex As Exception
            OBVEVO.Common.Alert.ShowErrorBox(ex)
        End Try

        _EnableClaimCommands()
    End Sub

    Private Sub ClaimProp()
        ' Opens the claim dialog for the first id _GetClaimIDs returns, which is the lowest grid
        ' position that is selected or current. The grid is reloaded only when that dialog returns
        ' OK.
        Dim dlg As New CreditorClaimForm(_GetClaimIDs(ctlClaimGrid)(0), _RegistryDS.CreditorRegistry(0).manproc_id, False, True, False, Guid.Empty)
        If dlg.ShowDialog = DialogResult.OK Then
            _DataBindClaimsGrid()
        End If
    End Sub

    ''' <summary>
    ''' Collects the value of the first column of every row that is selected or is the current row.
    ''' Setting Position along the way moves the binding manager's current row.
    ''' </summary>
    Private Function _GetClaimIDs(ByVal grid As DataGrid) As Guid()
        Dim o As Windows.Forms.BindingManagerBase
        Dim al As New ArrayList
        Dim cnt As Integer
        Dim i As Integer
        Dim rw As Integer

        o = BindingContext.Item(grid.DataSource)
        cnt = o.Count
        rw = grid.CurrentRowIndex
        For i = 0 To cnt - 1
            If grid.IsSelected(i) OrElse rw = i Then
                o.Position = i
                Dim rv As DataRowView = CType(o.Current, DataRowView)
                al.Add(rv(0))
            End If
        Next i

        Return CType(al.ToArray(GetType(Guid)), Guid())
    End Function

    ''' <summary>
    ''' Fresh datasets are created on each call, so reloading never mixes in stale rows. The edited
    ''' and original copies come from two separate GetById calls. If no registry row is found, the
    ''' fields and the grid stay unfilled.
    ''' </summary>
    Private Sub DataBindClaims()
        _RegistryDS = New OBVEVO.Data.CreditorRegistryDS
        _RegistryDSSource = New OBVEVO.Data.CreditorRegistryDS
        OBVEVO.Data.BO.CreditorRegistryBO.GetById(_manprocContactID, _RegistryDS, Nothing)
        OBVEVO.Data.BO.CreditorRegistryBO.GetById(_manprocContactID, _RegistryDSSource, Nothing)

        If _RegistryDS.CreditorRegistry.Count > 0 Then
            Dim creditorsRegistryId As Guid = _RegistryDS.CreditorRegistry(0).root_id
            Dim dataSet As OBVEVO.Data.CreditorRegistryDS = New OBVEVO.Data.CreditorRegistryDS
            ' Claims of the root record are loaded twice, with the second argument true and then
            ' false, into one dataset. _seedIncluded then considers both sets.
            OBVEVO.Data.BO.CreditorClaimBO.GetListByRegistryID(creditorsRegistryId, True, dataSet, False, False, DateTime.MinValue, False)
            OBVEVO.Data.BO.CreditorClaimBO.GetListByRegistryID(creditorsRegistryId, False, dataSet, False, False, DateTime.MinValue, False)
            _seedIncluded = dataSet.CreditorClaim.Select("include = True").Count > 0
            Me.FillNotify()
            _DataBindClaimsGrid()
        End If
    End Sub

    ''' <summary>
    ''' Copies the record into the General page and applies the locks for subsidiary and _isPercent
    ''' records. It ends by syncing archive mode and the OK button, which also fires the
    ''' text-changed handlers as fields are set.
    ''' </summary>
    Private Sub FillNotify()
        Dim row As OBVEVO.Data.CreditorRegistryDS.CreditorRegistryRow = _RegistryDS.CreditorRegistry(0)
        _isSubsidiary = row.registry_id <> row.root_id AndAlso Not row.is_moved
        If _isSubsidiary Then
            tabMain.TabPages.Remove(tbpClaims)
            Text = Text & " (архивная запись — отметка о внесении изменений)"
            ' The cap comes from the root record's date_in and is enforced in _Validate through
            ' ValidateDateMax.
            _lastMovedDate = _GetLastMovedDate(row.root_id)
        End If
        Dim table As OBVEVO.Data.CreditorRegistryDS.CreditorRegistryDataTable = _RegistryDS.CreditorRegistry

        txtProcedure.Text = ManagerProcedure.p_name
        txtDeptor.Text = ManagerProcedure.d_name
        txtQueue.Text = OBVEVO.Common.StringUtils.CreditorQueueName2(table(0).queue, table(0).part, OBVEVO.Data.BO.DeptorBO.IsBuilder(ManagerProcedure.deptor_id, Nothing), OBVEVO.Domain.Declension.Padezh.Nominative)
        txtCreditor.Text = OBVEVO.Data.DBCommon.StringDBValue(row, "_name", OBVEVO.Data.DBCommon.DBTypeEnum.String)
        txtNumberLine.Text = _numberLine.ToString()
        txtCreditorNo.Text = OBVEVO.Data.DBCommon.StringDBValue(row, "creditor_no", OBVEVO.Data.DBCommon.DBTypeEnum.String)
        mtbDateIn.Text = OBVEVO.Data.DBCommon.StringDBValue(row, "date_in", OBVEVO.Data.DBCommon.DBTypeEnum.Date)
        ' Expects at least six strings, in the order name, requisites, address, postal address,
        ' director and account. A shorter list would throw here.
        Dim strings As IList(Of String) = OBVEVO.Data.BO.CreditorBO.GetCreditorInfo(row)
        txtName.Text = strings(0)
        txtRequisites.Text = strings(1)
        txtAddress.Text = strings(2)
        txtAddressPost.Text = strings(3)
        txtDirector.Text = strings(4)
        txtAccount.Text = strings(5)
        mtbSaveChangedDate.Text = OBVEVO.Data.DBCommon.StringDBValue(row, "save_changed_date", OBVEVO.Data.DBCommon.DBTypeEnum.Date)
        txtNote.Text = OBVEVO.Data.DBCommon.StringDBValue(row, "note", OBVEVO.Data.DBCommon.DBTypeEnum.String)
        txtMoveNote.Text = OBVEVO.Data.DBCommon.StringDBValue(row, "move_note", OBVEVO.Data.DBCommon.DBTypeEnum.String)

        ' The archive checkbox appears only on a root record, where registry_id equals root_id.
        Dim isBase As Boolean = table(0).registry_id = table(0).root_id
        chkCreateArch.Visible = isBase

        txtName.ReadOnly = True
        txtRequisites.ReadOnly = True
        txtAddress.ReadOnly = True
        txtAddressPost.ReadOnly = True
        txtDirector.ReadOnly = True
        txtAccount.ReadOnly = True
        table = Nothing

        If _isPercent Then
            ' Only controls placed directly on the General tab are locked here. Controls inside
            ' nested containers are not reached by this loop, which is why the remaining inputs
            ' are listed explicitly after it.
            For Each ctrl As Windows.Forms.Control In tbpGeneral.Controls
                If TypeOf ctrl Is Windows.Forms.TextBox Then
                    CType(ctrl, Windows.Forms.TextBox).ReadOnly = True
                End If
            Next
            chkCreateArch.Enabled = False
            DatePicker1.Enabled = False
            mtbSaveChangedDate.ReadOnly = True
            txtNote.ReadOnly = True
            txtMoveNote.ReadOnly = True
            mtbDateIn.ReadOnly = True
        End If

        ' Applies the checkbox's current state, unchecked on first load, so the dates, the
        ' next-line box and txtNumberLine's read-only flag match the record.
        chkCreateArch_CheckedChanged(Nothing, Nothing)
        btnOK.Enabled = _Validate()
    End Sub

    Private Function _GetLastMovedDate(ByVal creditorsID As Guid) As Date
        Dim table As New OBVEVO.Data.CreditorRegistryDS
        OBVEVO.Data.BO.CreditorRegistryBO.GetById(creditorsID, table, Nothing)
        ' Assumes the root record exists. A null date_in becomes MaxValue, which leaves the entry
        ' date uncapped.
        If table.CreditorRegistry(0).Isdate_inNull() Then
            Return Date.MaxValue
        Else
            Return table.CreditorRegistry(0).date_in
        End If
    End Function

    ''' <summary>
    ''' Returns whether every rule passed. Validation messages are shown through tipValidation. In
    ''' _isPercent mode it returns False at once, so OK stays disabled.
    ''' </summary>
    Private Function _Validate() As Boolean
        If _isPercent Then
            Return False
        End If
        Dim validator As New OBVEVO.Common.Validation.ValidationContext(tipValidation)
        If txtCreditorNo.Visible Then
            validator.ValidateRequired(txtCreditorNo, -1, False)
            validator.ValidateInteger(txtCreditorNo, Integer.MinValue, Integer.MaxValue)
        End If

        If _seedIncluded Then
            validator.ValidateRequired(txtNumberLine, -1, False)
            If txtNumberLineNext.Visible Then
                validator.ValidateRequired(txtNumberLineNext, -1, False)
            End If
        End If

        validator.ValidateRequired(mtbDateIn)
        validator.ValidateDate(mtbDateIn, False)

        ' The number line must be an integer whenever it is filled, even when _seedIncluded does
        ' not make it required.
        validator.ValidateInteger(txtNumberLine, Integer.MinValue, Integer.MaxValue)
        If txtNumberLineNext.Visible Then
            validator.ValidateInteger(txtNumberLineNext, Integer.MinValue, Integer.MaxValue)
        End If

        If _isSubsidiary Then
            validator.ValidateDateMax(mtbDateIn, _lastMovedDate, String.Format("Дата внесения в реестр не может быть больше даты внесения в реестр итоговой записи о кредиторе ({0}).", _lastMovedDate.ToShortDateString))
        End If

        Return validator.Validated
    End Function

    ''' <summary>
    ''' Reloads the claims into _RegistryDS.CreditorClaim and rebinds the grid. The branch condition
    ''' is the negation of _isPercent.
    ''' </summary>
    Private Sub _DataBindClaimsGrid()
        _RegistryDS.CreditorClaim.Clear()
        If Not (_SumID = 3 OrElse _SumID = 10 OrElse _SumID = 43 OrElse _SumID = 44 OrElse _SumID = 50) OrElse _ByID <> 3 Then
            ' Within this branch, queue 3 with by 3 cannot occur, because that pair takes the
            ' other branch. The second argument therefore always evaluates to False here.
            OBVEVO.Data.BO.CreditorClaimBO.GetListByRegistryID(_manprocContactID, _SumID = 3 AndAlso _ByID = 3, _RegistryDS, True, False, DateTime.MinValue, False)
        Else
            Dim creditor As OBVEVO.Data.CreditorRegistryDS.CreditorRegistryRow = _RegistryDS.CreditorRegistry(0)
            Dim registryIDList As New OBVEVO.Data.CreditorRegistryDS

            Dim contactId As Guid = creditor.contact_id
            ' Finds every registry row of the same contact under this procedure and queue with by
            ' 3. The claims of each distinct registry_id are then appended into one table.
            OBVEVO.Data.BO.CreditorRegistryBO.GetList(creditor.manproc_id, _SumID, 3, registryIDList, False, Nothing, Nothing)
            For Each registryRow In (From x In registryIDList.CreditorRegistry.ToList() Where x.contact_id = contactId).Select(Function(x) x.registry_id).Distinct
                OBVEVO.Data.BO.CreditorClaimBO.GetListByRegistryID(registryRow, True, _RegistryDS, True, False, DateTime.MinValue, False)
            Next
        End If

        ctlClaimGrid.DataSource = _RegistryDS.CreditorClaim
        _EnableClaimCommands()
    End Sub

    ''' <summary>
    ''' Adds one radio-style item per visible column, titled by its header. Zero-width columns such
    ''' as claim_id are skipped. The click handler later finds the column by matching that header
    ''' text, so headers must be unique.
    ''' </summary>
    Private Sub CreateMenuSort(ByVal grid As DataGrid, ByVal sortPopup As ContextMenu, ByVal fct As EventHandler)
        Dim sr As DataGridTableStyle = grid.TableStyles.Item(0)
        If Not sr Is Nothing Then
            sortPopup.MenuItems.Clear()
            Dim column As DataGridColumnStyle
            For Each column In sr.GridColumnStyles

                If column.Width <= 0 Then
                    Continue For
                End If

                Dim item As New MenuItem(column.HeaderText)
                item.RadioCheck = True
                AddHandler item.Click, fct
                sortPopup.MenuItems.Add(item)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Checks the menu item of the column currently sorted on, just before the menu opens.
    ''' </summary>
    Private Sub mnuSortPopup_Popup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSortPopup.Popup
        Try
            CreateMenu(mnuSortPopup, ctlClaimGrid)
        Catch ex As Exception
            _logger.Error("Error", ex)
        End Try
    End Sub

    Private Sub mnuSortPopup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            SortDataGrid(ctlClaimGrid, CType(sender, MenuItem).Text)
        Catch ex As Exception
            _logger.Error("Error", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Maps the clicked header back to its column's mapping name and sorts with toggling enabled.
    ''' </summary>
    Private Sub SortDataGrid(ByVal dg As SingleClickDataGrid, ByVal lp As String)
        Dim sr As DataGridTableStyle = dg.TableStyles.Item(0)
        For Each ds As DataGridColumnStyle In sr.GridColumnStyles
            If ds.HeaderText = lp Then
                _SortDataGrid(CType(dg.DataSource, DataTable), ds.MappingName, True)
                Return

            End If

        Next ds

    End Sub

    ''' <summary>
    ''' Sorts the bound DataView. With reverse enabled, repeating an ascending sort switches to
    ''' descending. For example, "claim_no" becomes "[claim_no] DESC", and a third click finds
    ''' "[claim_no] DESC" unequal to "claim_no" and sorts ascending again.
    ''' </summary>
    Private Sub _SortDataGrid(ByVal table As DataTable, ByVal colName As String, Optional ByVal reverse As Boolean = True)
        Dim view As DataView = CType(CType(BindingContext(table), CurrencyManager).List, DataView)
        If view.Sort = colName Then
            If reverse Then
                view.Sort = String.Format("[{0}] DESC", colName)

                Return
            End If

        End If
        view.Sort = colName
        Return

    End Sub

    ''' <summary>
    ''' Finds the current sort column and checks its menu item while unchecking the others. If no
    ''' column matches, for example when there is no sort, the checks are left as they were.
    ''' </summary>
    Private Sub CreateMenu(ByVal pop As ContextMenu, ByVal dg As DataGrid)
        Dim sort As String = CType(CType(BindingContext(dg.DataSource), CurrencyManager).List, DataView).Sort
        If sort.StartsWith("[") Then
            ' Strips the brackets and direction from a descending sort. In "[claim_no] DESC" the
            ' "]" is at index 9, so Substring(1, 8) gives "claim_no".
            sort = sort.Substring(1, sort.IndexOf("]"c) - 1)

        End If
        Dim sr As DataGridTableStyle = dg.TableStyles.Item(0)
        If Not sr Is Nothing Then
            Dim ds As DataGridColumnStyle
            For Each ds In sr.GridColumnStyles
                If ds.MappingName = sort Then
                    Dim m As MenuItem
                    For Each m In pop.MenuItems
                        m.Checked = (m.Text = ds.HeaderText)
                    Next
                    Return

                End If

            Next ds

        End If

    End Sub

    ''' <summary>
    ''' Builds the table style keyed by the claim table's name. It survives DataBindClaims replacing
    ''' _RegistryDS, because a new instance of the same typed dataset keeps that name.
    ''' </summary>
    Private Sub ColumnClaimsGrid()
        Dim ts As DataGridTableStyle

        ctlClaimGrid.TableStyles.Clear()
        ts = GridHelper2.CreateTableStyle(ctlClaimGrid, _RegistryDS.CreditorClaim.TableName)
        ts.GridColumnStyles.Clear()
        With _RegistryDS.CreditorClaim
            ' Zero width hides the id column. CreateMenuSort also skips it because of that width.
            GridHelper2.AddTextColumn(ts, "claim_id", "claim_id", 0, OBVEVO.Data.DBCommon.DBTypeEnum.Guid)
            GridHelper2.AddTextColumn(ts, "№ по реестру", "claim_no", 100, OBVEVO.Data.DBCommon.DBTypeEnum.String)
            GridHelper2.AddTextColumn(ts, "Дата внесения", "date_in", 100, OBVEVO.Data.DBCommon.DBTypeEnum.Date)
            GridHelper2.AddTextColumn(ts, "Требование", "claim_sum", 160, OBVEVO.Data.DBCommon.DBTypeEnum.Currency)
            GridHelper2.AddTextColumn(ts, "Остаток", "_sum_rest", 160, OBVEVO.Data.DBCommon.DBTypeEnum.Currency)
            GridHelper2.AddBoolColumn(ts, "Вкл", "include", 40, True, False)
        End With
    End Sub

    ''' <summary>
    ''' Selection changes through the keyboard and the mouse both recount the selected rows, so
    ''' "ClaimProp" stays in step with the grid.
    ''' </summary>
    Private Sub dataGrid_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlClaimGrid.CurrentCellChanged
        Try
            _EnableClaimCommands()
        Catch ex As Exception
            _logger.Error("Error", ex)
        End Try
    End Sub

    Private Sub dataGrid_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ctlClaimGrid.MouseUp
        Try
            _EnableClaimCommands()
        Catch ex As Exception
            _logger.Error("Error", ex)
        End Try
    End Sub

    ''' <summary>
    ''' A double-click goes through ExecuteClaimCommand, so it does nothing unless exactly one row
    ''' is counted.
    ''' </summary>
    Private Sub dataGrid_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlClaimGrid.DoubleClick
        ExecuteClaimCommand("ClaimProp")
    End Sub

#End Region

    Private Sub TextBox_Leave(ByVal sender As TextBox, ByVal e As System.EventArgs) Handles txtNote.TextChanged, txtMoveNote.TextChanged
        OBVEVO.Common.StringUtils.ClearControlCharInString(sender.Text)
    End Sub

#End Region

    ''' <summary>
    ''' Each change of the next number line regenerates the note, and clearing the box can clear a
    ''' generated note.
    ''' </summary>
    Private Sub txtNumberLineNext_TextChanged(sender As Object, e As EventArgs) Handles txtNumberLineNext.TextChanged
        EditNote()
    End Sub

    ''' <summary>
    ''' The note and OK state are recomputed only in archive mode. Outside it, a changed
    ''' save-changed date does not alter the note.
    ''' </summary>
    Private Sub mtbSaveChangedDate_TextChanged(sender As Object, e As EventArgs) Handles mtbSaveChangedDate.TextChanged
        If chkCreateArch.Checked Then
            Try
                EditNote()
                btnOK.Enabled = _Validate()
            Catch ex As Exception
                _logger.Error("Error", ex)
            End Try
        End If
    End Sub
End Class
End Namespace
