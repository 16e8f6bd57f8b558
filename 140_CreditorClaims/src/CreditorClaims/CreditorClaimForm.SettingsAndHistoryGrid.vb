' Backs the claim form's payment-history grid and its bank-requisite lookups. ShowHistoryColumns
' binds the grid to the CreditorClaimHistory table, shows a fixed set of columns and applies an
' initial sort. Header clicks go through SortHistoryByColumn, and the CellPainting handler draws
' the matching sort arrow. UpdateLinkedExpenseLabels fills each row's acc_transaction_link text
' from account transactions, caching fetched ones in GetAccountDS. A link-cell click opens that
' transaction read-only through OpenLinkedTransaction, which refreshes the labels afterwards. Bank
' requisites are looked up by INN and the debtor's two-digit region code, either to fill a contact
' row or to return JSON.
Imports System.ComponentModel
Imports System.Windows.Forms.VisualStyles
Imports GARTARO.Data
Imports GARTARO.Data.CS.AccountTransaction.Models
Imports Interop.Datamart
Imports Interop.Instruction
Imports log4net
Imports Newtonsoft.Json
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.CS
Imports OBVEVO.Domain
Imports OBVEVO.Domain.Creditor
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Creditor
Namespace CreditorClaims
Partial Public Class CreditorClaimForm
    Inherits Form
    Implements IExternalCreditor

    ''' <summary>
    ''' Each value is a distinct power of two, so settings combine with Or and None (0) means no
    ''' setting is applied.
    ''' </summary>
    <Flags>
    Public Enum FormSetting
        None = 0
        HideMultiplyAddButton = 1
        HidePenaltiesButton = 2
        HideEfrsbMsgLink = 4
    End Enum

    Private Enum ProcessingQueue
        Queue1
        Queue2
        Queue3_1
        Queue3_2
        Queue3_3
        Queue3_4
        Queue41
        Queue42
        Queue43_1
        Queue43_2
        Queue43_3
        Queue43_4
        Queue44_1
        Queue44_2
        Queue44_3
        Queue44_4
        Queue50_1
        Queue50_2
        Queue50_3
        Queue50_4
        Queue10_1
        Queue10_2
        Queue10_3
        Queue10_4
        Queue16_1
        Queue16_2
        Queue20_1
        Queue20_2
    End Enum

    ''' <summary>
    ''' Accumulates FormSetting bits on one mutable value; AddFlag returns the same instance so
    ''' calls chain, e.g. AddFlag(HidePenaltiesButton).AddFlag(HideEfrsbMsgLink) yields 2 Or 4 = 6.
    ''' </summary>
    Public Class SettingFlagsBuilder
        Private _settingFlags As FormSetting

        Public Property FormSettingFlags As FormSetting
            Get
                Return _settingFlags
            End Get
            Set(value As FormSetting)
                _settingFlags = value
            End Set
        End Property

        ''' <summary>
        ''' True only while no bit is set, including after every added flag has been removed again.
        ''' </summary>
        Public ReadOnly Property IsEmptySettingFlags As Boolean
            Get
                Return Me.FormSettingFlags = FormSetting.None
            End Get
        End Property

        Public Function AddFlag(setting As FormSetting) As SettingFlagsBuilder
            Me.FormSettingFlags = Me.FormSettingFlags Or setting
            Return Me
        End Function

        Public Sub RemoveFlag(setting As FormSetting)
            ' And Not clears only the given bits, e.g. 6 And Not 2 = 4; removing a flag that is
            ' not set leaves the value unchanged.
            Me.FormSettingFlags = Me.FormSettingFlags And Not setting
        End Sub
    End Class

    Private Sub OnHelpLinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkInstruction.LinkClicked
        ' The URL is handed to the shell, so it opens in whatever handler the system associates
        ' with it.
        Process.Start(InstructionUrlHelper.GetUrl(InstructionUrlIds.CreditorClaim))
    End Sub

    ''' <summary>
    ''' Acts only on bank-type contacts whose account number is null or empty, so an account already
    ''' entered is never overwritten.
    ''' </summary>
    Private Sub FillContactBankDetails(contact As ContactDS.ContactRow)
        If contact.type_id = DBCommon.GetGuid(DBCommon.ContactType.Bank) Then
            If contact.Isbank_schetNull OrElse String.IsNullOrEmpty(contact.bank_schet) Then
                ' The region is padded to two digits, e.g. 7 becomes "07"; a debtor without a
                ' region sends an empty code.
                Dim regionCode As String = If(Me.DebtorRow.Isid_regionNull, String.Empty, Me.DebtorRow.id_region.ToString("D2"))
                Dim response As CreditorRequisiteResponse = ContactMapper.FindCreditorRequisites(If(contact.IsinnNull, String.Empty, contact.inn), regionCode)
                ' All five bank fields are replaced together, and only when the response is
                ' flagged as bank requisites and actually carries them; otherwise the contact is
                ' left as it was.
                If response IsNot Nothing AndAlso response.IsBankRequistites AndAlso response.Requisites IsNot Nothing Then
                    contact.bank_name = response.Requisites.BankName
                    contact.bank_branch_name = response.Requisites.BranchName
                    contact.bank_bik = response.Requisites.BIK
                    contact.bank_korrschet = response.Requisites.CorrespondentAccount
                    contact.bank_schet = response.Requisites.CurrentAccount
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs on every cell-formatting event and walks all rows each time; only rows whose hist_id
    ''' differs from root_id are set to gray, and nothing here resets a row back.
    ''' </summary>
    Private Sub GrayOutNonRootRows(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles dgvHist.CellFormatting
        For Each row As DataGridViewRow In Me.dgvHist.Rows
            If row.Cells("hist_id").Value <> row.Cells("root_id").Value Then
                row.DefaultCellStyle.ForeColor = Color.Gray
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the whole lookup response serialized as JSON, or Nothing when the lookup returns
    ''' Nothing.
    ''' </summary>
    Public Function GetBankRequisites(innOrOgrn As String) As String Implements IExternalCreditor.GetBankRequisites
        Dim result As String
        Dim regionCode As String

        regionCode = If(Me.DebtorRow.Isid_regionNull, String.Empty, Me.DebtorRow.id_region.ToString("D2"))

        Dim response As CreditorRequisiteResponse = ContactMapper.FindCreditorRequisites(innOrOgrn, regionCode)
        If response Is Nothing Then
            result = Nothing
        Else
            result = JsonConvert.SerializeObject(response)
        End If

        Return result
    End Function

    Private Sub ShowHistoryColumns()
        ' Every column is hidden first, then the named columns are re-shown; DirectCast throws if
        ' one of them is missing or has a different column type.
        Me.dgvHist.DataSource = Me.GetRegistryDS.CreditorClaimHistory

        For Each Column As DataGridViewColumn In Me.dgvHist.Columns
            Column.Visible = False
        Next

        DirectCast(Me.dgvHist.Columns("numberLineCol"), DataGridViewTextBoxColumn).Visible = True
        DirectCast(Me.dgvHist.Columns("dateInCol"), DataGridViewTextBoxColumn).Visible = True
        DirectCast(Me.dgvHist.Columns("paidDateCol"), DataGridViewTextBoxColumn).Visible = True
        DirectCast(Me.dgvHist.Columns("paidSumCol"), DataGridViewTextBoxColumn).Visible = True
        DirectCast(Me.dgvHist.Columns("restSumCol"), DataGridViewTextBoxColumn).Visible = True
        DirectCast(Me.dgvHist.Columns("accTransactionLinkCol"), DataGridViewLinkColumn).Visible = True
        DirectCast(Me.dgvHist.Columns("noteCol"), DataGridViewTextBoxColumn).Visible = True

        ' Because SortHistoryByColumn toggles, calling this while the first visible column is
        ' already sorted ascending flips it to descending.
        Me.SortHistoryByColumn(Me.dgvHist.Columns.GetFirstColumn(DataGridViewElementStates.Visible).Name)
    End Sub

    ''' <summary>
    ''' Only visible columns with header text become menu items; the Tag carries the column name so
    ''' the click handler knows which column to sort.
    ''' </summary>
    Private Sub RebuildSortMenu()
        Me.mnuSortPopup.MenuItems.Clear()

        For Each Column As DataGridViewColumn In Me.dgvHist.Columns
            If Column.Visible AndAlso Not String.IsNullOrEmpty(Column.HeaderText) Then
                Dim MenuItem As New MenuItem(Column.HeaderText) With {
                    .RadioCheck = True,
                    .Tag = Column.Name
                }
                AddHandler MenuItem.Click, AddressOf Me.OnSortMenuItemClick
                Me.mnuSortPopup.MenuItems.Add(MenuItem)
            End If
        Next
    End Sub

    Private Sub UpdateLinkedExpenseLabels()
        ' Deleted rows are skipped because reading fields of a deleted DataRow throws.
        For Each row In GetRegistryDS.CreditorClaimHistory.Where(Function(x) x.RowState <> DataRowState.Deleted)
            Dim outcomeId = If(row.Isoutcome_idNull, Guid.Empty, row.outcome_id)

            If outcomeId = Guid.Empty Then
                row("acc_transaction_link") = String.Empty

                Continue For
            End If

            ' The transaction is looked up in the local account dataset first; only on a miss is
            ' it loaded by id and merged in, so later refreshes reuse it.
            Dim accTransaction = TransactionHelper.FindTransactionByOutcome(GetAccountDS, row)

            If accTransaction Is Nothing Then
                Dim accDSTmp = AccountTransactionBO.GetById(outcomeId, Nothing)

                If accDSTmp.AccountTransaction.Any Then
                    GetAccountDS.Merge(accDSTmp)
                    accTransaction = accDSTmp.AccountTransaction.First
                End If
            End If

            If accTransaction Is Nothing Then
                row("acc_transaction_link") = String.Empty

                Continue For
            End If

            ' Type 2 transactions that are not confirmed get a separate label; every other found
            ' transaction gets the plain label.
            If accTransaction.transaction_type = 2 AndAlso Not accTransaction.outcome_is_confirmed Then
                row("acc_transaction_link") = "Связанный неподтверждённый расход"
            Else
                row("acc_transaction_link") = "Связанный расход"
            End If
        Next
    End Sub

    ''' <summary>
    ''' Cycles the sort: the same column sorted ascending turns descending, the same column sorted
    ''' descending turns ascending, and any other column starts ascending. Does nothing on an empty
    ''' grid.
    ''' </summary>
    Private Sub SortHistoryByColumn(ColumnName As String)
        If Me.dgvHist.Rows.Count < 1 Then Return

        Dim SortCol As DataGridViewColumn = Me.dgvHist.Columns(ColumnName)

        If Me.dgvHist.SortedColumn IsNot Nothing AndAlso Me.dgvHist.SortedColumn.Name = ColumnName Then
            If Me.dgvHist.SortOrder = SortOrder.Ascending Then
                Me.dgvHist.Sort(SortCol, ListSortDirection.Descending)

                Return
            End If

            Me.dgvHist.Sort(SortCol, ListSortDirection.Ascending)

            Return
        End If

        Me.dgvHist.Sort(SortCol, ListSortDirection.Ascending)
    End Sub

    Private Sub OpenLinkedTransaction(accTransactionId As Guid, creditorClaimHist As CreditorRegistryDS.CreditorClaimHistoryRow)
        ' Refuses to open a second window for the expense already shown in the window tracked by
        ' OpenExpenseId.
        If accTransactionId = Me.OpenExpenseId Then
            Alert.Info(Me, "Окно со связанным расходом уже открыто!")

            Return
        End If

        ' If the transaction is neither cached nor in the database, the row's outcome_id is
        ' cleared and the labels are rebuilt, so the dead link text disappears.
        If TransactionHelper.FindTransactionById(GetAccountDS, accTransactionId) Is Nothing Then
            Dim accDS = AccountTransactionBO.GetById(accTransactionId, Nothing)

            If Not accDS.AccountTransaction.Any Then
                Alert.Info(Me, "В базе отсутствует связанный расход!")
                creditorClaimHist.Setoutcome_idNull()

                Me.UpdateLinkedExpenseLabels()

                Return
            End If
        End If

        Dim opts As New AccountTransactionForm.FormOptions
        ' Both flags are combined into one mask, so the transaction window opens read-only while
        ' the confirmed checkbox keeps its state.
        opts.AddSettingFlag(AccountTransactionForm.FieldOptions.ReadOnlyForm Or AccountTransactionForm.FieldOptions.DontDisableConfirmedCheckBox)

        Dim eAccountDS As AccountTransactionModel = TransactionHelper.EditAccountTransaction(Me.ClaimId2, Nothing, accTransactionId, Me.ClaimId, Nothing, Nothing, True, False, opts, Me)
        ' Any returned data is merged back and the labels are refreshed; the statistic below is
        ' sent whether or not anything was returned.
        If eAccountDS IsNot Nothing Then
            GetAccountDS.Merge(eAccountDS.AccDS)
            Me.UpdateLinkedExpenseLabels()
        End If

        DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.OpenFormTransactionPropsFromClaimPropsByLink, Nothing)
    End Sub

    Private Sub SendDatamartStatistic(section As DMStatisticSections)
        DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(section, Nothing)
    End Sub

#Region "DataGridView control Events and Methods"

    Private Sub HandleCellClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvHist.CellClick
        ' A negative column index (the row-header column) is ignored; row index -1 means a
        ' column-header click, which re-sorts.
        If e.ColumnIndex < 0 Then Return

        If e.RowIndex = -1 Then
            Me.SortHistoryByColumn(Me.dgvHist.Columns(e.ColumnIndex).Name)

            Return
        End If

        If TypeOf Me.dgvHist.Columns(e.ColumnIndex) Is DataGridViewLinkColumn Then
            ' Grid rows are bound through DataRowView, so the typed history row is reached via its
            ' Row property.
            Dim creditorClaimHist = DirectCast(DirectCast(Me.dgvHist.Rows(e.RowIndex).DataBoundItem, DataRowView).Row, CreditorRegistryDS.CreditorClaimHistoryRow)

            If Not creditorClaimHist.Isoutcome_idNull AndAlso creditorClaimHist.outcome_id <> Guid.Empty Then
                Me.OpenLinkedTransaction(creditorClaimHist.outcome_id, creditorClaimHist)
            End If
        End If
    End Sub

    Private Sub OnGridPopupOpening(sender As Object, e As EventArgs) Handles dgvHist.DoubleClick
        Dim clPoint As Point = Me.dgvHist.PointToClient(MousePosition)
        ' Only a double-click that lands on a data cell edits the record; headers and empty grid
        ' space are ignored.
        If Me.dgvHist.HitTest(clPoint.X, clPoint.Y).Type = DataGridViewHitTestType.Cell Then Me.ExecuteCommand("ChangeRecord")
    End Sub

    Private Sub OnGridMouseDownSafe(sender As Object, e As MouseEventArgs) Handles dgvHist.MouseUp
        ' Errors while refreshing the toolbar are logged and swallowed, so a mouse-up cannot end
        ' in an unhandled exception.
        Try
            Me.UpdateToolbarState()
        Catch err As Exception
            Me._log.Error("Error", err)
        End Try
    End Sub

    Private Sub OnGridKeyDown(sender As Object, e As KeyEventArgs) Handles dgvHist.KeyDown
        Select Case e.KeyCode
            Case Keys.Insert
                Me.ExecuteCommand("AddRecord")
            Case Keys.Enter
                Me.ExecuteCommand("ChangeRecord")
            Case Keys.Delete
                Me.ExecuteCommand("DelRecord")
        End Select
    End Sub

    ''' <summary>
    ''' Paints header cells itself: background, then content, then the sort arrow on the sorted
    ''' column; setting Handled stops the grid's default header painting, including its own sort
    ''' glyph.
    ''' </summary>
    Private Sub PaintSortArrowHeader(sender As Object, e As DataGridViewCellPaintingEventArgs) Handles dgvHist.CellPainting
        If e.RowIndex = -1 Then
            e.PaintBackground(e.CellBounds, False)

            e.Paint(e.CellBounds, DataGridViewPaintParts.ContentForeground)

            If Me.dgvHist.SortedColumn IsNot Nothing AndAlso Me.dgvHist.SortedColumn.Index = e.ColumnIndex Then
                Dim styleElement As VisualStyleElement =
                    If(Me.dgvHist.SortOrder = SortOrder.Ascending,
                       VisualStyleElement.Header.SortArrow.SortedUp,
                       VisualStyleElement.Header.SortArrow.SortedDown)

                Dim renderer As New VisualStyleRenderer(styleElement)

                Dim size As Size = renderer.GetPartSize(e.Graphics, ThemeSizeType.Draw)

                ' The arrow is placed 5 pixels in from the cell's right edge at its themed width
                ' and spans the full header height.
                renderer.DrawBackground(e.Graphics, New Rectangle(e.CellBounds.Right - size.Width - 5, e.CellBounds.Top, size.Width, e.CellBounds.Height))
            End If

            e.Handled = True
        End If
    End Sub

#End Region

End Class
End Namespace
