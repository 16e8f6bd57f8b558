' Handles the claim edit form's user events: loading and validating the claim, saving it, choosing
' the creditor contact, and driving the history grid's sorting, header painting, keys and link
' clicks. Load adds a helper column to the history table, then sets up the controls and runs the
' first validation. Text-change handlers on the date, sum and number fields repeat field refresh
' and validation as the user types. On OK, control values are copied into the claim row through
' DBCommon.SetDbValue, and the registry, account data and collateral selection are then saved
' together unless the DontSaveInDB flag is set. Several actions first check enterprise permissions
' and stop with a warning if the current user lacks them.
Imports System.Text.RegularExpressions
Imports System.Windows.Forms.VisualStyles
Imports GARTARO.Data.CS.BankruptcyEstate.SelectionCollateralProperty
Imports GARTARO.Domain
Imports GARTARO.Common.CS
Imports GARTARO.UserPermission
Imports Interop.Datamart
Imports DMStatisticSections = Interop.Datamart.DMStatisticSections
Imports log4net
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
imports OBVEVO.Data.CreditorRegistryDS
Imports System.Data
Imports OBVEVO.UIBase

Namespace CreditorClaims
Partial Public Class ClaimEditForm
	Inherits Form
#Region "Классы"

	''' <summary>
	''' Holds the form's save options as a SaveFlags bit set that callers change one flag at a time
	''' with AddFlag and RemoveFlag.
	''' </summary>
	Public Class FormSettingsHolder
        Public Property FormSettingFlags() As SaveFlags
        ''' <summary>
        ''' True only when no flag is set, meaning the stored value equals SaveFlags.None exactly.
        ''' </summary>
        Public ReadOnly Property IsEmptySettingFlags() As Boolean
            Get
                Return FormSettingFlags = SaveFlags.None
            End Get
        End Property

        Public Sub AddFlag(ByVal flag As SaveFlags)
        ' Bitwise Or leaves the other bits alone and does nothing if the flag is already present.
        FormSettingFlags = (FormSettingFlags Or flag)
        End Sub

        Public Sub RemoveFlag(ByVal flag As SaveFlags)
        ' Clears only the given bits through Integer arithmetic. For example, stored bits 101 with
        ' flag bits 100 become 101 And 011, which is 001. Removing a flag that is not set changes
        ' nothing.
        FormSettingFlags = (CType(FormSettingFlags, Integer) And Not CType(flag, Integer))
        End Sub
    End Class

    <Serializable>
    Partial Friend NotInheritable Class DeletedRowFilters
        ''' <summary>
        ''' Single shared instance, so the predicate methods below can be used without creating a
        ''' new object each time.
        ''' </summary>
        Public Shared ReadOnly Instance As DeletedRowFilters = New DeletedRowFilters()
        ''' <summary>
        ''' Shared delegate fields hold row predicates and a selection action. Because they are
        ''' Shared, every form sees the same delegates.
        ''' </summary>
        Public Shared SelectedMarker As Action(Of SelectionInfo)
        Public Shared TransactionFilter As Func(Of AccountDS.AccountTransactionRow, Boolean)
        Public Shared TransactionLiveFilter As Func(Of AccountDS.AccountTransactionRow, Boolean)
        Public Shared OutcomeModifiedFilter As Func(Of CreditorClaimHistoryRow, Boolean)
        Public Shared OutcomeLiveFilter As Func(Of CreditorClaimHistoryRow, Boolean)
        Public Shared TransactionRowFilter As Func(Of AccountDS.AccountTransactionRow, Boolean)
        Public Shared TransactionNotDeletedFilter As Func(Of AccountDS.AccountTransactionRow, Boolean)
        Public Shared TransactionActiveFilter As Func(Of AccountDS.AccountTransactionRow, Boolean)
        Public Shared OutcomeNotDeletedFilter As Func(Of CreditorClaimHistoryRow, Boolean)
        Public Shared OutcomeMatchFilter As Func(Of CreditorClaimHistoryRow, Boolean)
        Public Shared OutcomeCurrentFilter As Func(Of CreditorClaimHistoryRow, Boolean)
        Public Shared OutcomeDateSelector As Func(Of CreditorClaimHistoryRow, DateTime)
        Public Shared OutcomeDateFilter As Func(Of CreditorClaimHistoryRow, Boolean)
        Public Shared TransactionSelectFilter As Func(Of AccountDS.AccountTransactionRow, Boolean)
        Public Shared OutcomeSelectFilter As Func(Of CreditorClaimHistoryRow, Boolean)

        ''' <summary>
        ''' An entry counts as selected exactly when it is already stored in the database.
        ''' </summary>
        Friend Sub MarkSelected(ByVal info As SelectionInfo)
            info.IsSelected = info.InDB
        End Sub

        Friend Function IsTransactionLive(ByVal row As AccountDS.AccountTransactionRow) As Boolean
            ' Deleted rows are excluded because reading their columns through the default row
            ' version throws DeletedRowInaccessibleException.
            Return Not (row.RowState = DataRowState.Deleted)
        End Function

        Friend Function IsTransactionRowActive(ByVal row As AccountDS.AccountTransactionRow) As Boolean
            Return Not (row.RowState = DataRowState.Deleted)
        End Function

        Friend Function ClaimDatePaid(ByVal row As CreditorClaimHistoryRow) As Boolean
            ' True only for rows edited since the last AcceptChanges. Added, unchanged and deleted
            ' rows all give False.
            Return row.RowState = DataRowState.Modified
        End Function

        Friend Function IsOutcomeRowActive(ByVal row As CreditorClaimHistoryRow) As Boolean
            Return Not (row.RowState = DataRowState.Deleted)
        End Function

        Friend Function IsTransactionNotDeleted(ByVal row As AccountDS.AccountTransactionRow) As Boolean
            Return Not (row.RowState = DataRowState.Deleted)
        End Function
    End Class

#End Region

#Region "Члены класса"


#End Region

    Private Sub UpdateSortMenuChecks(ByVal sender As Object, ByVal e As EventArgs) Handles mnuSortPopup.Popup
        Try
            For Each item As MenuItem In mnuSortPopup.MenuItems
                ' Checks the menu item whose Tag names the grid's current sort column. If no
                ' column is sorted, SortedColumn is Nothing and the exception that follows is
                ' logged.
                item.Checked = (dgvHist.SortedColumn.Name = item.Tag)
            Next
        Catch ex As Exception
            _log.Error("Error", ex)
        End Try
    End Sub

    Private Sub ApplyMenuSetting(ByVal item As MenuItem, ByVal e As EventArgs)
        Try
            ' The item's Tag holds the name of the column to sort by.
            SortHistoryByColumn(CStr(item.Tag))
        Catch ex As Exception
            _log.Error("Error", ex)
        End Try
    End Sub

    Private Sub OnHistoryGridMouseUp(ByVal grid As DataGridView, ByVal e As MouseEventArgs) Handles dgvHist.MouseUp
        Try
            ' Refreshes the toolbar after every mouse release, since a click may change the
            ' current row and with it which commands apply.
            UpdateToolBarState()
        Catch ex As Exception
            _log.Error("Error", ex)
        End Try
    End Sub

    Private Sub OnHistoryCellClick(ByVal grid As DataGridView, ByVal e As DataGridViewCellEventArgs) Handles dgvHist.CellClick
        ' A negative column index means the row header was clicked. Nothing is done for it.
        If e.ColumnIndex < 0 Then Return
        ' Row index -1 is the column header row, so a header click sorts by that column.
        If e.RowIndex = -1 Then
            SortHistoryByColumn(dgvHist.Columns(e.ColumnIndex).Name)
            Return
        End If
        If TypeOf dgvHist.Columns(e.ColumnIndex) Is DataGridViewLinkColumn Then
            ' Gets the typed history row behind the clicked grid row through its DataRowView.
            Dim row As CreditorClaimHistoryRow = CType(CType(dgvHist.Rows(e.RowIndex).DataBoundItem, DataRowView).Row, CreditorClaimHistoryRow)
            ' A null or empty outcome_id means the row has no linked transaction to open.
            If Not row.Isoutcome_idNull() AndAlso row.outcome_id <> Guid.Empty Then
                LinkTransaction(row.outcome_id, row)
            End If
        End If
    End Sub

    Private Sub OnHistoryGridClick(ByVal grid As DataGridView, ByVal e As EventArgs) Handles dgvHist.DoubleClick
        Dim pt As Point = grid.PointToClient(Control.MousePosition)
        ' The hit test limits editing to double-clicks on a data cell. Double-clicks on headers or
        ' empty grid space are ignored.
        If grid.HitTest(pt.X, pt.Y).Type = DataGridViewHitTestType.Cell Then
            ExecuteCommand("ChangeRecord")
        End If
    End Sub

    Private Sub OnHistoryGridKeyDown(ByVal grid As DataGridView, ByVal e As KeyEventArgs) Handles dgvHist.KeyDown
        ' Insert adds a record, Enter changes one and Delete removes one, all through the same
        ' commands the toolbar uses.
        Select Case e.KeyCode
            Case Keys.Insert
                ExecuteCommand("AddRecord")
                Return
            Case Keys.Return
                ExecuteCommand("ChangeRecord")
                Return
            Case Keys.Delete
                ExecuteCommand("DelRecord")
                Return
        End Select
    End Sub

    Private Sub PaintSortArrowHeader(ByVal grid As DataGridView, ByVal e As DataGridViewCellPaintingEventArgs) Handles dgvHist.CellPainting
        ' Only header cells are painted by hand. Data cells keep the default painting.
        If e.RowIndex = -1 Then
            e.PaintBackground(e.CellBounds, False)
            ' Paints the header text over the background without the default sort glyph.
            e.Paint(e.CellBounds, DataGridViewPaintParts.ContentForeground)
            If grid.SortedColumn.Index = e.ColumnIndex Then
                ' Ascending order gets the up arrow and any other order gets the down arrow, taken
                ' from the current visual style.
                Dim element As VisualStyleElement = If(grid.SortOrder = SortOrder.Ascending, VisualStyleElement.Header.SortArrow.SortedUp, VisualStyleElement.Header.SortArrow.SortedDown)
                Dim renderer As New VisualStyleRenderer(element)
                Dim partSize As Size = renderer.GetPartSize(e.Graphics, ThemeSizeType.Draw)
                ' The arrow sits 5 pixels in from the header's right edge and fills the full
                ' header height.
                renderer.DrawBackground(e.Graphics, New Rectangle(e.CellBounds.Right - partSize.Width - 5, e.CellBounds.Top, partSize.Width, e.CellBounds.Height))
            End If
            ' Marks the cell as painted so the grid does not draw the header a second time over
            ' the custom arrow.
            e.Handled = True
        End If
    End Sub

    Private Sub LoadForm(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Cursor = Cursors.WaitCursor
        Try
            ' The string column acc_transaction_link is added to the history table only if it is
            ' missing, so loading the form again does not add it twice. It is added before the
            ' history grid is refreshed.
            Dim column As DataColumn = GetCreditorRegDS.CreditorClaimHistory.Columns("acc_transaction_link")
            If column Is Nothing Then
                column = New DataColumn("acc_transaction_link", GetType(String))
                GetCreditorRegDS.CreditorClaimHistory.Columns.Add(column)
            End If
            InitializeClaim()
            ConfigureControls()
            HideMortgageControls()
            RefreshHistoryGrid()
            RecalculateRests()
            BuildSortMenu()
            ' The creditor picker's message is set before the first ValidateClaim call at the end
            ' of loading.
            pvCreditor.ValidMessage = "Поле не может быть пустым"
            ValidateClaim()
        Catch ex As Exception
            ' Any load failure is shown to the user and the form closes. The Finally block still
            ' restores the cursor.
            OBVEVO.Common.Alert.ShowErrorBox(ex)
            Close()
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub ReloadCreditorView(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        ' Runs once the form is first displayed, after Load has filled the history grid.
        SelectLinkedHistoryRow()
    End Sub

    Private Sub SaveClaim(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        Try
            ' In enterprise mode, saving needs Create permission for a new claim and Update
            ' permission for an existing one.
            If OBVEVO.Common.Common.g_IsEnterprise Then
                Dim allowed As Boolean = False
                If IsNew Then
                    allowed = PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Create)
                Else
                    allowed = PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Update)
                End If
                If Not allowed Then
                    OBVEVO.Common.Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                    ' Sets Cancel and stops before any field is written to the claim row. An
                    ' exception thrown by the check itself is only logged.
                    DialogResult = DialogResult.Cancel
                    Return
                End If
            End If
        Catch ex As Exception
            _log.Error("Error", ex)
        End Try
        Try
            If Not IsNew AndAlso OBVEVO.Common.Settings.Instance.ASaveLog Then
                ' Runs before any field is overwritten, so the changes are collected while the row
                ' still holds its earlier values.
                CollectClaimChanges(GetClaimRow)
            End If
            GetClaimRow.include = True
            ' Each SetDbValue call converts the control's text to the stated database type before
            ' storing it in the claim row.
            DBCommon.SetDbValue(GetClaimRow, "claim_date", mtbClaimDate.Text, DBCommon.DBTypeEnum.Date)
            DBCommon.SetDbValue(GetClaimRow, "claim_sum", txtClaimSum.Text, DBCommon.DBTypeEnum.Decimal)
            DBCommon.SetDbValue(GetClaimRow, "number_line", txtNumberLine.Text, DBCommon.DBTypeEnum.Integer)
            DBCommon.SetDbValue(GetClaimRow, "commitment", cbCommitment.Text, DBCommon.DBTypeEnum.String)
            GetClaimRow._queue = _queue
            GetClaimRow.Setclaim_ref_idNull()
            GetClaimRow.Setperc_rateNull()
            GetClaimRow.Setperc_periodNull()
            DBCommon.SetDbValue(GetClaimRow, "claim", txtClaim.Text, DBCommon.DBTypeEnum.String)
            If IsNew Then
                ' The round trip through a short date string drops the time part. A claim added at
                ' 14:30 gets the current date at midnight.
                GetClaimRow.datetime_added = CDate(DateTime.Now.ToShortDateString())
            End If
            GetClaimRow.Setexclude_dateNull()
            GetClaimRow.Setexclude_reasonNull()
            GetClaimRow.canvote = False
            ' The claim becomes its own root by pointing root_id at its own claim_id.
            GetClaimRow.root_id = GetClaimRow.claim_id
            ' When _queue is 12, the mortgaged flag is forced to False whatever the checkbox
            ' shows.
            If _queue = 12 Then
                GetClaimRow.is_mortgaged_property = False
            Else
                GetClaimRow.is_mortgaged_property = cbMortgagedProperty.Checked
            End If
            If ShouldLogChanges() Then
                AppendClaimLog(GetClaimRow)
            End If
            EnsureContact()
            ' With DontSaveInDB set, the edits stay only in the in-memory datasets and nothing is
            ' written to the database.
            If Not FormSettings.FormSettingFlags.HasFlag(SaveFlags.DontSaveInDB) Then
                ShowChangeSummary()
                ' Saves the registry, account data and collateral selection in one transaction. If
                ' it returns False, DialogResult None keeps the form open so the user can retry.
                If Not CreditorClaimService.SaveRegistryInTransaction(GetCreditorRegDS, GetAccountDS, GetSelectionList) Then
                    DialogResult = DialogResult.None
                    Return
                End If
            End If
            If GetClaimRow IsNot Nothing AndAlso GetClaimRow.is_mortgaged_property Then
                ' The statistic is sent only when the claim is now mortgaged and
                ' _creditorRegistry2 is missing, empty, or its first claim was not mortgaged.
                If _creditorRegistry2 Is Nothing OrElse _creditorRegistry2.CreditorClaim.Count <= 0 OrElse Not _creditorRegistry2.CreditorClaim(0).is_mortgaged_property Then
                    DMStatisticSender.Instance.SendStatisticByManprocId(DB.g_Connection, _creditorId, DMStatisticSections.FormCurCreditorClaimPropsMortgagedPropertyChecked, Nothing)
                End If
            End If
            If GetClaimRow IsNot Nothing AndAlso GetClaimRow.dont_take_in_mass_repayment Then
                ' The null-conditional gives Nothing when _creditorRegistry2 is Nothing.
                Dim firstClaim As CreditorClaimRow = _creditorRegistry2?.CreditorClaim.FirstOrDefault()
                ' AndAlso binds tighter than OrElse, so this reads as (firstClaim exists and was
                ' not excluded) or the claim is new. A new claim always sends the statistic.
                If firstClaim IsNot Nothing AndAlso Not firstClaim.dont_take_in_mass_repayment OrElse IsNew Then
                    DMStatisticSender.Instance.SendStatisticByManprocId(DB.g_Connection, _creditorId, DMStatisticSections.CurrentCreditorClaimNotTakeIntoAccountInMassRepayment, Nothing)
                End If
            End If
        Catch ex As Exception
            ' On any save error, DialogResult None keeps the dialog open after the error box is
            ' shown.
            DialogResult = DialogResult.None
            OBVEVO.Common.Alert.ShowErrorBox(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Validation runs again both when the number text changes and when the field's read-only state
    ''' changes.
    ''' </summary>
    Private Sub RefreshValidation(ByVal sender As Object, ByVal e As EventArgs) Handles txtNumberLine.TextChanged, txtNumberLine.ReadOnlyChanged
        Try
            ValidateClaim()
        Catch ex As Exception
            _log.Error("Error", ex)
        End Try
    End Sub

    Private Sub RunFirstValidation(ByVal sender As Object, ByVal e As EventArgs) Handles mtbClaimDate.TextChanged
        Try
            UpdateProcedureLabel()
            ' The date change is passed on as a ClaimDate field refresh before the claim is
            ' validated again.
            RefreshClaimFields(ClaimSortField.ClaimDate)
            ValidateClaim()
        Catch ex As Exception
            _log.Error("Error", ex)
        End Try
    End Sub

    Private Sub NormalizeClaimSum(ByVal sender As Object, ByVal e As EventArgs) Handles txtClaimSum.TextChanged
        Try
            ' Every whitespace character, such as a tab or a non-breaking space, becomes an
            ' ordinary space. For example, "1" + non-breaking space + "000" becomes "1 000".
            txtClaimSum.Text = Regex.Replace(txtClaimSum.Text, "\s", " ")
            RefreshClaimFields(ClaimSortField.ClaimSum)
            ' The remaining balances depend on the claim sum, so they are recalculated before
            ' validation.
            RecalculateRests()
            ValidateClaim()
        Catch ex As Exception
            _log.Error("Error", ex)
        End Try
    End Sub

    Private Sub ValidateClaimFields(ByVal sender As Object, ByVal e As EventArgs) Handles cbCommitment.TextChanged
        Try
            RefreshClaimFields(ClaimSortField.ClaimCommitment)
        Catch ex As Exception
            _log.Error("Error", ex)
        End Try
    End Sub

    Private Sub SetCreditorContact(ByVal picker As UCObjectPicker, ByVal contact As ContactDS.ContactRow) Handles linkCreditor.Selected
        Try
            ' If the user lacks Update permission, the handler returns before the picked contact
            ' is applied. An exception from the check is only logged, and the contact is then
            ' applied.
            If OBVEVO.Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Update) Then
                OBVEVO.Common.Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            _log.Error("Error", ex)
        End Try
        SetPickerContact(linkCreditor, contact)
        ApplyContactToClaim(contact)
        ValidateClaim()
    End Sub

    Private Sub OpenContactCard(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles linkEditContact.LinkClicked
        Dim contactId As Guid
        Try
            If OBVEVO.Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Update) Then
                OBVEVO.Common.Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            _log.Error("Error", ex)
        End Try
        contactId = Guid.Empty
        ' The picker's Tag, holding a Guid as text, takes priority over the contact stored in the
        ' claim row. Guid.Empty means there is no contact, and no card is opened.
        If linkCreditor.Tag IsNot Nothing Then
            contactId = New Guid(linkCreditor.Tag.ToString())
        ElseIf Not GetClaimRow.Is_contact_idNull() Then
            contactId = GetClaimRow._contact_id
        End If
        If contactId <> Guid.Empty Then
            Dim contactForm As New ContactEditForm(contactId)
            contactForm.ShowDialog(Me)
        End If
    End Sub

    Private Sub FillEmptyClaimDate(ByVal input As MaskedTextBox, ByVal e As EventArgs) Handles mtbClaimDate.Enter
        Dim resetter As New CaretResetter()
        resetter.InputBox = input
        ' The text equals the mask's literals with no digits entered, meaning the date box is
        ' empty.
        If resetter.InputBox.Text = "  .  ." Then
            ' BeginInvoke queues the caret reset on the message loop, so it runs after the Enter
            ' event has finished instead of inside it.
            BeginInvoke(New MethodInvoker(AddressOf resetter.ResetCaretPosition))
        End If
    End Sub

    Private Sub SetClaimDateToday(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles linkSetToday.LinkClicked
        ' Writing the text raises TextChanged, which refreshes and validates the date the same way
        ' as typing does.
        mtbClaimDate.Text = DateTime.Now.ToShortDateString()
    End Sub

    Private Sub LinkManagerContact(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles linkSetManagerData.LinkClicked
        Dim manager As ManagerDS.ManagerRow
        Dim contacts As ContactDS.ContactDataTable
        Dim contact As ContactDS.ContactRow
        Try
            If OBVEVO.Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, AppCommands.CommonEmployer.Update) Then
                OBVEVO.Common.Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                Return
            End If
        Catch ex As Exception
            _log.Error("Error", ex)
        End Try
        ' Loads the manager linked to the current procedure and looks for a contact with the same
        ' tax number and full name.
        manager = ManagerBO.GetById(ManProcRow.manager_id).Manager(0)
        ' Each value has its quotes escaped before it goes into the filter text.
        contacts = ContactBO.GetAll(String.Format("inn = '{0}' AND lastname = '{1}' AND firstname = '{2}' AND middlename='{3}'", New Object() {EscapeSqlLiteral(manager.inn), EscapeSqlLiteral(manager.lastname), EscapeSqlLiteral(manager.firstname), EscapeSqlLiteral(manager.middlename)}), Nothing).Contact
        If contacts.Rows.Count = 0 Then
            ' No matching contact exists, so one is created from the manager's data in a
            ' ReadCommitted transaction. The transaction is committed on success, rolled back with
            ' the exception rethrown on failure, and disposed either way.
            Dim tran As IDbTransaction = DB.g_Connection.BeginTransaction(IsolationLevel.ReadCommitted)
            Dim contactData As ContactDS
            Try
                contactData = ContactBO.GetById(ContactBO.CreateContactOnBasisManager(manager, tran), tran)
                tran.Commit()
            Catch
                tran.Rollback()
                Throw
            Finally
                tran.Dispose()
            End Try
            contact = contactData.Contact(0)
            ' The log entry is written only after commit, and only for a newly created contact.
            ContactController.AddLogsForDataSet(contactData, "Создана запись ", _creditorId, Nothing)
        Else
            ' When several contacts match, the first one returned is used.
            contact = contacts(0)
        End If
        SetPickerContact(linkCreditor, contact)
        ApplyContactToClaim(contact)
        ValidateClaim()
    End Sub

    Private Shared Function EscapeSqlLiteral(ByVal value As String) As String
        ' Nothing becomes an empty string, and each single quote is doubled. For example, O'Neil
        ' becomes O''Neil.
        Return If(value, "").Replace("'", "''")
    End Function

    Private Sub OpenTransactionLink(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles linkAccountTransaction.LinkClicked
        ' Uses the claim's own transaction, with no history row to pass on, unlike a link click in
        ' the grid.
        Dim claim As CreditorClaimRow = GetCreditorRegDS.CreditorClaim(0)
        If Not claim.Istransaction_idNull() AndAlso claim.transaction_id <> Guid.Empty Then
            LinkTransaction(claim.transaction_id, Nothing)
        End If
    End Sub

    Private Sub ConfirmDiscardChanges(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' Asks for confirmation only when closing with Cancel while unsaved changes exist.
        ' Answering No cancels the close. The doubled vbCrLf leaves a blank line before the
        ' question.
        If DialogResult = DialogResult.Cancel AndAlso HasUnsavedChanges() AndAlso Not OBVEVO.Common.Alert.YesNo(Me, String.Format("Все изменения будут утеряны.{0}{0}Продолжить?", vbCrLf)) Then
            e.Cancel = True
        End If
    End Sub

    Private Sub HideHelpTooltip(ByVal sender As Object, ByVal e As EventArgs) Handles pbMortgagedProperty.MouseLeave, pbDontTakeInMassRepayment.MouseLeave
        ttHelp.Hide(Me)
    End Sub

    Private Sub ShowHelpTooltip(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pbMortgagedProperty.MouseClick, pbDontTakeInMassRepayment.MouseClick
        ' A left click shows the control's tooltip text 10 pixels right of and below the pointer
        ' for 10000 ms. Hiding it first restarts it if it is already showing.
        If e.Button = MouseButtons.Left Then
            Dim target As Control = TryCast(sender, Control)
            If target IsNot Nothing Then
                Dim helpText As String = ttHelp.GetToolTip(target)
                If Not String.IsNullOrEmpty(helpText) Then
                    ttHelp.Hide(Me)
                    ttHelp.Show(helpText, target, e.X + 10, e.Y + 10, 10000)
                End If
            End If
        End If
    End Sub

    Private Sub SelectMortgagedProperties(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles linkMortgagedProperty.LinkClicked
        ' Only a non-Nothing result replaces the selection list and sends the save statistic. A
        ' Nothing result leaves the earlier selection and link text unchanged.
        Dim selected As List(Of SelectionInfo) = CType(SelectionCollateralPropertyController.OpenFormSelectionCollateralProperty(GetSelectionList, Me), List(Of SelectionInfo))
        If selected IsNot Nothing Then
            _selectionList = selected
            DMStatisticSender.Instance.SendStatisticByManprocId(DB.g_Connection, _creditorId, DMStatisticSections.FormSelectionCollateralPropertySaveClick, Nothing)
            linkMortgagedProperty.Text = SelectionCollateralPropertyController.GetLinkTextBySelected(GetSelectionList)
        End If
    End Sub

    Private Sub OnMortgagedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbMortgagedProperty.CheckedChanged
        ' Collateral can be picked only while the mortgaged box is checked.
        linkMortgagedProperty.Enabled = cbMortgagedProperty.Checked
        ' The claim row is written only when its value differs from the checkbox.
        If GetClaimRow IsNot Nothing AndAlso GetClaimRow.is_mortgaged_property <> cbMortgagedProperty.Checked Then
            GetClaimRow.is_mortgaged_property = cbMortgagedProperty.Checked
        End If
    End Sub

    Private Sub OnDontTakeInMassRepaymentChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbDontTakeInMassRepayment.CheckedChanged
        ' Copies the checkbox state into the claim row only when the two differ.
        If GetClaimRow IsNot Nothing AndAlso GetClaimRow.dont_take_in_mass_repayment <> cbDontTakeInMassRepayment.Checked Then
            GetClaimRow.dont_take_in_mass_repayment = cbDontTakeInMassRepayment.Checked
        End If
    End Sub

    Private Function IsCurrentTransaction(ByVal row As AccountDS.AccountTransactionRow) As Boolean
        ' Matches account transactions against the transaction currently set on the claim.
        Return row.transaction_id = GetClaimRow.transaction_id
    End Function

    Private Function IsCurrentOutcome(ByVal row As CreditorClaimHistoryRow) As Boolean
        ' outcome_id is checked for null first because reading a null column of a typed row throws
        ' StrongTypingException.
        Return Not row.Isoutcome_idNull() AndAlso row.outcome_id = GetClaimRow.transaction_id
    End Function

    Private Function IsOutcomeOfCurrentClaim(ByVal row As CreditorClaimHistoryRow) As Boolean
        Return Not row.Isoutcome_idNull() AndAlso row.outcome_id = GetClaimRow.transaction_id
    End Function

    Private Function MatchesCurrentOutcome(ByVal row As CreditorClaimHistoryRow) As Boolean
        Return Not row.Isoutcome_idNull() AndAlso row.outcome_id = GetClaimRow.transaction_id
    End Function

    Private Function MatchesSelectedOutcome(ByVal row As CreditorClaimHistoryRow) As Boolean
        ' Unlike the predicates around it, this one matches against _linkedTransactionId, not the
        ' claim's own transaction.
        Return Not row.Isoutcome_idNull() AndAlso row.outcome_id = _linkedTransactionId
    End Function

    Private Function IsCurrentClaimOutcome(ByVal row As CreditorClaimHistoryRow) As Boolean
        Return Not row.Isoutcome_idNull() AndAlso row.outcome_id = GetClaimRow.transaction_id
    End Function

    Private Function IsSameTransaction(ByVal row As AccountDS.AccountTransactionRow) As Boolean
        Return row.transaction_id = GetClaimRow.transaction_id
    End Function

End Class
End Namespace
