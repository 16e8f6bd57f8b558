' Shows a debtor's money operations in a main grid, with a balance grid above it that has one
' column per account. LoadInterface is the entry point. It first rebuilds _accountCellsData from
' the accounts query; GetDefaultColumns, the balance-grid builder and the per-row colouring all
' read that list. It then picks saved or default column settings, runs the base load, and applies
' the date and row-count filters. Moving the date selector updates the filter settings on the
' shared AccountingSummaryView state, refreshes it, rebinds the balance table and reapplies
' filters and search. OnAddingDataRow styles each operation row and hides rows outside the period.
Imports OBVEVO.Analytics
Imports OBVEVO.Common.CS.UI.Grids
Imports OBVEVO.Common.CS.UI.Helpers
Imports OBVEVO.Common.CS.USettings
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.InternalDS
Imports OBVEVO.UIBase
Imports Xceed.Grid
Imports OBVEVO.Common
Imports System.IO
Imports System.Text
Namespace CreditorClaims
Partial Public Class AccountSummaryView
    Inherits BaseRegistryContentView

    ''' <summary>
    ''' Only SaveSettings writes to this logger, when saving the grid layout throws an IOException.
    ''' </summary>
    Private Shared _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(AccountSummaryView))

    Private Const VERTICAL_PADDING_GRID_DATA_ROWS As Integer = 8

    Private Const RAW_ROWS_FOR_FREE_SPACE As Integer = 10

    Private Const RAW_CELL_FOR_FREE_SPACE As Integer = 10

    ''' <summary>
    ''' ColorRowFont builds its 10-point italic font for unconfirmed operations from this family
    ''' name, not from the grid's own font.
    ''' </summary>
    Private Const GRID_COMBOLIST_FONT_NAME As String = "Segoe UI"

    Public Const BalanceCaptionConfirmed As String = "Остаток (подтвержденный документами)"
    ''' <summary>
    ''' UpdateBalanceFontAndAlignment matches balance rows by this exact caption to style them.
    ''' ChangeColumnBallanseFields measures it to size the Name column and the date selector.
    ''' </summary>
    Public Const BalanceCaptionUnconfirmed As String = "с учетом неподтвержденных операций"

    ''' <summary>
    ''' GetGridHeightWithAdditionalOffset adds this to the measured text height.
    ''' </summary>
    Private ReadOnly _rowHeightOffset As Integer = 5
    ''' <summary>
    ''' Header plus data-row height of the balance grid, stored by
    ''' ReturnLanacpMetkaAndColorForButtonMark and reused by AccountSummary_Resize. It stays 0 until
    ''' the balance grid's data source has changed once.
    ''' </summary>
    Private _countHeightForBalance As Integer = 0
    ''' <summary>
    ''' When PanelBalance is narrower than this, both height routines reserve an extra
    ''' _height_filters of space.
    ''' </summary>
    Private ReadOnly _minwidth_filters As Integer
    Private ReadOnly _height_filters As Integer
    ''' <summary>
    ''' Debtor id whose identifiers are cached in _inn, _ogrn and _snils. It is Guid.Empty until
    ''' InitializeFilters first runs, and the date-change statistic is sent only after that.
    ''' </summary>
    Private _prevViewDossierId As Guid
    Private _inn As String = String.Empty
    Private _ogrn As String = String.Empty
    Private _snils As String = String.Empty
    Private _filteredRows As List(Of Xceed.Grid.DataRow)

    ''' <summary>
    ''' An empty array, so the grid starts with no grouping.
    ''' </summary>
    Private Shared GROUPING_ITEMS As GroupingInfo() = New GroupingInfo() {}

    ''' <summary>
    ''' Filter sizes scale with horizontal DPI only above 96. At 120 DPI the factor is 1.25, so the
    ''' width becomes 935 × 1.25 = 1168.75, stored as 1169, and the height becomes 25. At 96 DPI or
    ''' below the fixed 935 and 20 are kept.
    ''' </summary>
    Public Sub New()
        Using g = CreateGraphics()
            Dim scaleFactor = g.DpiX / 96
            If g.DpiX > 96 Then
                _minwidth_filters = 935 * scaleFactor
                _height_filters = 20 * scaleFactor
            Else
                _minwidth_filters = 935
                _height_filters = 20
            End If
        End Using

        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Supplies the empty GROUPING_ITEMS array as the default grouping.
    ''' </summary>
    Protected Overrides Function GetDefaultGroups() As System.Collections.IList
        Return GROUPING_ITEMS
    End Function

    ''' <summary>
    ''' Typed view of the same State object that ContentViewState returns; most of this view reads
    ''' filters and dates through it.
    ''' </summary>
    Public ReadOnly Property ContentViewState2 As AccountingSummaryView
        Get
            Return CType(State, AccountingSummaryView)
        End Get
    End Property

    ''' <summary>
    ''' Builds a fresh AccountingSummaryView from this view on every read, unlike ContentViewState,
    ''' which returns the stored State.
    ''' </summary>
    Protected Overrides ReadOnly Property CurrentState As GridViewState
        Get
            Return New AccountingSummaryView(Me)
        End Get
    End Property

    Public Overrides ReadOnly Property ContentViewState As GridViewState
        Get
            Return CType(State, AccountingSummaryView)
        End Get
    End Property

    ''' <summary>
    ''' The per-account currency columns are placed right after the date and "*" columns.
    ''' _accountCellsData must already exist, which LoadInterface ensures by calling
    ''' GenerateBallansCellsInfo first. transaction_date and date_created are the only columns given
    ''' a sort direction, both descending.
    ''' </summary>
    Protected Overrides Function GetDefaultColumns() As System.Collections.IList
        Dim lst As New List(Of ColumnInfo) From {
            New ColumnInfo("transaction_date", "Дата", 105, True, True, GridColumnTypes.ShortDate, SortDirection.Descending, 0),
            New ColumnInfo("_additional_info", "*", 30, True, True, GridColumnTypes.String)
        }
        ' AddRange copies the current account column infos, so the column set changes whenever the
        ' account list changes.
        lst.AddRange(_accountCellsData)
        lst.Add(New ColumnInfo("payer", "Контрагент", 320, True, True, GridColumnTypes.String))
        lst.Add(New ColumnInfo("information_note", "Описание", 580, True, True))
        lst.Add(New ColumnInfo("op", "Операция", 150, True, False))
        lst.Add(New ColumnInfo("_subcategory", "Цель", 150, True, False))
        lst.Add(New ColumnInfo("notes", "Примечание", 200, True, False))
        lst.Add(New ColumnInfo("docnum", "Номер документа", 150, True, False))
        lst.Add(New ColumnInfo("doctype", "Платёжный документ", 150, True, False))
        lst.Add(New ColumnInfo("category", "Источник", 150, True, False))
        lst.Add(New ColumnInfo("outcome_is_confirmed", "Подтверждённая операция", 10, True, False, GridColumnTypes.Boolean))
        lst.Add(New ColumnInfo("cur_claim_id", "Идентификатор связанного текущего требования", 10, True, False))
        lst.Add(New ColumnInfo("debtor_debt_id", "Идентификатор связанной записи дебиторской задолженности", 10, True, False))
        lst.Add(New ColumnInfo("has_pinned_file", "Файл", 50, True, True, GridColumnTypes.Boolean))
        lst.Add(New ColumnInfo("date_created", "Дата создания денежной операции", 1, True, False, GridColumnTypes.ShortDate, SortDirection.Descending, 1))

        Return lst
    End Function

    ''' <summary>
    ''' One ColumnInfo per account shown, whose FieldName is the account_id as text. The same
    ''' FieldName names the operation-grid column, the balance-grid column and the balance DataTable
    ''' column, so all three stay in step.
    ''' </summary>
    Private _accountCellsData As List(Of ColumnInfo)

    ''' <summary>
    ''' Grouped accounts come first, in the fixed group order 0, 1, 3, 4, 2, taking only the first
    ''' account found in each group. Ungrouped accounts follow, sorted by name. For groups {2, 0}
    ''' plus ungrouped "B" and "A", the columns are group 0, group 2, A, B. A second account in the
    ''' same group, or a group outside those five, gets no column.
    ''' </summary>
    Private Sub GenerateBallansCellsInfo()
        _accountCellsData = New List(Of ColumnInfo)
        Dim accountsDS = AccountBO.GetAccountsByManProcIdAndShowInAccountingSummary(AMAState.ManProcId, True, Nothing)
        Dim cashOnHand = accountsDS.Account.Where(Function(ac) Not ac.Isaccount_groupNull())
        Dim cashOnHandAccountRow = cashOnHand.FirstOrDefault(Function(ac) ac.account_group = 0)
        If cashOnHandAccountRow IsNot Nothing Then prepareAccountCell(cashOnHandAccountRow)
        cashOnHandAccountRow = cashOnHand.FirstOrDefault(Function(ac) ac.account_group = 1)
        If cashOnHandAccountRow IsNot Nothing Then prepareAccountCell(cashOnHandAccountRow)
        cashOnHandAccountRow = cashOnHand.FirstOrDefault(Function(ac) ac.account_group = 3)
        If cashOnHandAccountRow IsNot Nothing Then prepareAccountCell(cashOnHandAccountRow)
        cashOnHandAccountRow = cashOnHand.FirstOrDefault(Function(ac) ac.account_group = 4)
        If cashOnHandAccountRow IsNot Nothing Then prepareAccountCell(cashOnHandAccountRow)
        cashOnHandAccountRow = cashOnHand.FirstOrDefault(Function(ac) ac.account_group = 2)
        If cashOnHandAccountRow IsNot Nothing Then prepareAccountCell(cashOnHandAccountRow)

        ' Accounts with a null account_group are the only ones added without a limit per group.
        For Each account In accountsDS.Account.Where(Function(ac) ac.Isaccount_groupNull()).OrderBy(Function(r) r.account_name)
            prepareAccountCell(account)
        Next
    End Sub

    ''' <summary>
    ''' Column width is the larger of 125 and the width of the account name measured in the grid's
    ''' italic font. A name measuring 90 gives 125; one measuring 160 gives 160.
    ''' </summary>
    Private Sub prepareAccountCell(account As AccountDS.AccountRow)
        Dim itemName As String = AccountingAllController2.GetAccountName(account)
        Dim italicFont = New Font(ContentViewGrid.Grid.Font, FontStyle.Italic)
        Dim widthText As Integer = TextRenderer.MeasureText(itemName, italicFont).Width
        Dim columnWidth As Integer = If(widthText > 125, widthText, 125)
        _accountCellsData.Add(New ColumnInfo(account.account_id.ToString(), itemName, columnWidth, True, True, GridColumnTypes.Currency))
    End Sub

    ''' <summary>
    ''' This name is the key under which user settings for this grid are looked up, deleted and
    ''' saved.
    ''' </summary>
    Public Overrides ReadOnly Property GridName() As String
        Get
            Return "AccountingSummary grid"
        End Get
    End Property

    Protected Overrides Sub OnGridLoading()
        ' Document numbers are ordered by this comparer instead of the column's default
        ' comparison.
        ContentViewGrid.Grid.Columns("docnum").DataComparer = New Global.Collections.NumericSuffixComparer()
    End Sub

    Protected Overrides Sub ApplyDefaultState()
    End Sub

    ''' <summary>
    ''' Runs for each operation row as it is added. It colours the account cells, sets italic and
    ''' grey for unconfirmed rows, and shows the row only if its date passes the period filter.
    ''' </summary>
    Protected Overrides Sub OnAddingDataRow(ByVal sender As Object, ByVal args As Xceed.Grid.AddingDataRowEventArgs)
        Dim vItem As AccountingSummaryRow = CType(CType(ContentViewGrid.Grid.DataSource, DataTable).Rows(args.DataRow.Index), AccountingSummaryRow)
        ColorAccountCell(args.DataRow)
        ColorRowFont(args.DataRow)
        args.DataRow.ForeColor = GetForeColor(args.DataRow)
        args.DataRow.Visible = AccounSummaryFilterDate(args.DataRow)
        ' A row hidden by the date filter is also deselected, so the selection never holds a row
        ' the user cannot see.
        If Not args.DataRow.Visible Then CType(args.DataRow, Row).IsSelected = False
    End Sub

    ''' <summary>
    ''' Each account cell gets the tinted background only for an amount above zero. Zero, negative
    ''' and DBNull reset the cell to white, so a reused cell does not keep an old tint. For example,
    ''' 100.00 is tinted and -5.00 is white.
    ''' </summary>
    Private Sub ColorAccountCell(row As Xceed.Grid.DataRow)
        For Each cellData In _accountCellsData
            Dim cell = row.Cells(cellData.FieldName)
            If Not IsDBNull(cell.Value) Then
                If CDec(cell.Value) > 0 Then
                    cell.BackColor = Color.FromArgb(255, 229, 255, 234)
                Else
                    cell.BackColor = Color.White
                End If
            Else
                cell.BackColor = Color.White
            End If
        Next
    End Sub

    ''' <summary>
    ''' For a row whose type is neither Outcome nor Transfer, a confirmed income ends the method. An
    ''' unconfirmed income is set to italic and then also checked against outcome_is_confirmed.
    ''' Outcome and Transfer rows go straight to that outcome check. The font is never set back to
    ''' regular here.
    ''' </summary>
    Private Sub ColorRowFont(row As Xceed.Grid.DataRow)
        If Not (row.Cells("transaction_type").Value = DBCommon.AccountingTypeEnum.Outcome OrElse row.Cells("transaction_type").Value = DBCommon.AccountingTypeEnum.Transfer) Then
            If Not row.Cells("income_is_confirmed").Value Then
                row.Font = New Font(GRID_COMBOLIST_FONT_NAME, 10, FontStyle.Italic)
            Else
                Return
            End If
        End If
        If Not row.Cells("outcome_is_confirmed").Value Then
            row.Font = New Font(GRID_COMBOLIST_FONT_NAME, 10, FontStyle.Italic)
        End If
    End Sub

    ''' <summary>
    ''' Returns grey only for an Outcome or Transfer row whose outcome flag is false, or an Income
    ''' row whose income flag is false. Missing columns, a DBNull op, a Nothing flag or any other
    ''' type give black. A DBNull transaction_type is treated as 0.
    ''' </summary>
    Private Function GetForeColor(row As Xceed.Grid.DataRow) As Color
        If row Is Nothing Then Return Color.Black

        If row.Cells Is Nothing Then Return Color.Black

        Dim indexOp As Integer = row.Cells.IndexOf("op")
        Dim indexNotConfirmed As Integer = row.Cells.IndexOf("outcome_is_confirmed")
        Dim incomeIndexNotConfirmed As Integer = row.Cells.IndexOf("income_is_confirmed")

        If indexOp = -1 OrElse indexNotConfirmed = -1 OrElse incomeIndexNotConfirmed = -1 Then Return Color.Black

        If IsDBNull(row.Cells(indexOp).Value) Then Return Color.Black

        If row.Cells(indexNotConfirmed).Value Is Nothing Then Return Color.Black

        If row.Cells(incomeIndexNotConfirmed).Value Is Nothing Then Return Color.Black

        Dim transactionType As Integer = 0
        If Not IsDBNull(row.Cells("transaction_type").Value) Then transactionType = CInt(row.Cells("transaction_type").Value)

        If (transactionType = DBCommon.AccountingTypeEnum.Outcome OrElse transactionType = DBCommon.AccountingTypeEnum.Transfer) AndAlso (Not row.Cells(indexNotConfirmed).Value) Then
            Return Color.FromArgb(128, 128, 128)
        End If
        If transactionType = DBCommon.AccountingTypeEnum.Income AndAlso Not row.Cells(incomeIndexNotConfirmed).Value Then
            Return Color.FromArgb(128, 128, 128)
        End If

        Return Color.Black
    End Function

    ''' <summary>
    ''' Only for grouping by category, the group title gets the total amount of every row in the
    ''' dataset with that category, for example "Title: 1500 руб.". The total covers the whole
    ''' dataset, not only the rows the date filter shows.
    ''' </summary>
    Protected Overrides Sub OnGroupAdded(ByVal sender As Object, ByVal args As Xceed.Grid.GroupAddedEventArgs)
        If Not String.IsNullOrEmpty(args.Group.Title) Then
            If args.Group.GroupBy = "category" Then
                args.Group.Title &= String.Format(": {0} руб.",
                                              ContentViewState2.DS_AccountingSummary.AccountingSummary.Sum(
                                                  Function(accSum) If(Not accSum.IscategoryNull() AndAlso accSum.category = args.Group.Title, accSum.amount, 0)))
            End If
        End If
    End Sub

    ''' <summary>
    ''' The order matters: captions are styled first, then the panel height is recomputed from the
    ''' new row count, then the date selector is synced with the refreshed state.
    ''' </summary>
    Private Sub BalanceViewGrid_DataSourceChanged(ByVal sender As Object, e As EventArgs)
        UpdateBalanceFontAndAlignment()
        ReturnLanacpMetkaAndColorForButtonMark()
        ReturnOperationsFilters()
    End Sub

    ''' <summary>
    ''' Only the row captioned BalanceCaptionUnconfirmed is restyled: italic, grey and
    ''' right-aligned, so it reads as a sub-line of the row above.
    ''' </summary>
    Private Sub UpdateBalanceFontAndAlignment()
        For Each row As Xceed.Grid.DataRow In BalanceViewGrid.Grid.DataRows
            Dim nameCell As Xceed.Grid.DataCell = CType(row.Cells("Name"), Xceed.Grid.DataCell)
            If nameCell IsNot Nothing AndAlso nameCell.Value = BalanceCaptionUnconfirmed Then
                Dim newFont = New Font(BalanceViewGrid.Grid.Font, FontStyle.Italic)
                row.Font = newFont
                row.ForeColor = Color.FromArgb(128, 128, 128)
                nameCell.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Right
            End If
        Next
    End Sub

    ''' <summary>
    ''' Worked example: a row template height of 20 with 2 rows and a 22-pixel header gives 62,
    ''' which is cached. A narrow panel adds _height_filters (20 at 96 DPI), giving 82. Adding
    ''' vertical padding 0 and an info height of 20 gives 102, and the panel becomes
    ''' BalanceBorder.Height + 102.
    ''' </summary>
    Private Sub ReturnLanacpMetkaAndColorForButtonMark()
        Dim dataHeight As Integer = BalanceViewGrid.Grid.DataRowTemplate.Height * BalanceViewGrid.Grid.DataRows.Count
        Dim headerHeight = 0
        If BalanceViewGrid.Grid.FixedHeaderRows.Count > 0 Then
            headerHeight = CType(BalanceViewGrid.Grid.FixedHeaderRows(0), ColumnManagerRow).Height
        End If
        Dim positiveGridHeight As Integer = dataHeight + headerHeight
        ' The cached value leaves out the filter allowance, so AccountSummary_Resize can add it
        ' again for whatever the panel width is then.
        _countHeightForBalance = positiveGridHeight
        If PanelBalance.Width < _minwidth_filters Then
            positiveGridHeight += _height_filters
        End If
        Dim gridHeight As Integer = positiveGridHeight + BalanceViewGrid.Padding.Vertical + GetDpiScaledInfoHeight()
        PanelBalance.ClientSize = New Size(PanelBalance.ClientSize.Width, BalanceBorder.Height + gridHeight)
        BalanceViewGrid.ClientSize = New Size(BalanceViewGrid.ClientSize.Width, gridHeight)
    End Sub

    ''' <summary>
    ''' At 96 DPI or below this returns the unscaled 20, the same as _height_filters. Above that the
    ''' unscaled 20 is multiplied by DpiX/96.
    ''' </summary>
    Private Function GetDpiScaledInfoHeight() As Integer
        Dim infoHeight As Integer = 20

        Using g = CreateGraphics()
            Dim dpiX As Integer = CInt(g.DpiX)
            Dim scaleFactor As Double = 1
            If dpiX > 96 Then
                scaleFactor = dpiX / 96
            End If
            ' Assigning back to the Integer rounds a fractional result; at 120 DPI, 20 × 1.25
            ' gives exactly 25.
            infoHeight *= scaleFactor
        End Using

        Return infoHeight
    End Function

    ''' <summary>
    ''' Points the date selector at the state's range: the first date is PeriodBegin, the last is
    ''' MaxOperationDate, and the current one is PeriodEnd. The tooltip for the jump-to-last button
    ''' depends on whether the last operation falls on today.
    ''' </summary>
    Private Sub ReturnOperationsFilters()
        Dim modelEnter As AccountingSummaryView = ContentViewState2
        Dim vRowSettings = ContentViewState2.AccountsFilterSettings
        pnlChangeBalanceDate.DateFirst = modelEnter.PeriodBegin
        pnlChangeBalanceDate.DateLast = modelEnter.MaxOperationDate
        pnlChangeBalanceDate.CurrentDate = modelEnter.PeriodEnd
        If modelEnter.LastOperationDate = Date.Now.Date Then
            pnlChangeBalanceDate.ToLastTooltipText = "переход на сегодняшний день"
        Else
            pnlChangeBalanceDate.ToLastTooltipText = "переход к дате последней операции"
        End If
    End Sub

    ''' <summary>
    ''' Saved grid settings are used only when their column names match the default columns one to
    ''' one: the same count, and each default name found and removed once. With 20 default columns
    ''' and 19 saved, which happens after an account column is added, the defaults win. Saved
    ''' settings with the right count but a renamed column also fall back to the defaults.
    ''' </summary>
    Private Function CreateDefaultGridSettings() As GridSettings
        Dim defaultSettings As GridSettings = DefaultGridSettings
        Dim savedSection As SectionSettings = UserSettings.Instance.GetSafeSectionSettings(GridName, WorkspaceState.CachedTitle)
        If savedSection Is Nothing OrElse savedSection.Grid Is Nothing Then
            Return defaultSettings
        End If
        Dim savedColumns As List(Of Object) = savedSection.Grid.Columns.ToArray().ToList()
        Dim savedLastIndex As Integer = savedColumns.Count - 1
        Dim defaultLastIndex As Integer = defaultSettings.Columns.Count - 1
        If savedLastIndex <> defaultLastIndex Then
            Return defaultSettings
        End If
        For i As Integer = 0 To defaultLastIndex
            Dim defaultColumn As ColumnSettings = CType(defaultSettings.Columns(i), ColumnSettings)
            Dim savedColumn As ColumnSettings = CType(savedColumns.FirstOrDefault(Function(c) c.Name = defaultColumn.Name), ColumnSettings)
            If savedColumn Is Nothing Then
                Return defaultSettings
            End If
            ' Removing each match means a saved list with a duplicate name cannot satisfy two
            ' default columns.
            savedColumns.Remove(savedColumn)
        Next
        If savedColumns.Count > 0 Then
            Return defaultSettings
        End If
        Return savedSection.Grid
    End Function

    ''' <summary>
    ''' The current settings are cloned before the stored entries for this grid and workspace are
    ''' deleted, and that clone becomes the current settings. The layout is then captured from the
    ''' live grid and stored both as grid settings and on the section. The file is made writable
    ''' before each of the two saves.
    ''' </summary>
    Public Overrides Sub SaveSettings()
        If ContentViewState.CurrentGridSettings IsNot Nothing Then
            Dim settingsCopy = ContentViewState.CurrentGridSettings.Clone()
            For Each setting As GridSettings In UserSettings.Instance().GetUserGridSettings(GridName, WorkspaceState.CachedTitle, False)
                UserSettings.Instance().DeleteGridSettings(setting.Key)
            Next
            Util.SetNotReadOnly(UserSettings.Instance().FullPath)
            UserSettings.Instance().Save()
            ContentViewState.CurrentGridSettings = settingsCopy
            ContentViewState.CurrentGridSettings.Save(ContentViewState.GridControl.Grid)
            UserSettings.Instance().SafeAddGridSettings(ContentViewState.CurrentGridSettings)
            Dim userSection = UserSettings.Instance.GetSafeSectionSettings(GridName, WorkspaceState.CachedTitle)
            userSection.Grid = ContentViewState.CurrentGridSettings
            ' Only an IOException from saving the section's grid is logged and swallowed; the
            ' final Save still runs after it.
            Try
                userSection.Grid.Save(ContentViewState.GridControl.Grid)
            Catch ex As IOException
                _log.Error(ex)
            End Try
            Util.SetNotReadOnly(UserSettings.Instance().FullPath)
            UserSettings.Instance().Save()
        End If
    End Sub

    ''' <summary>
    ''' _accountCellsData is rebuilt first, because both the balance-grid rebuild and
    ''' GetDefaultColumns read it. The column settings are chosen before the base load runs.
    ''' </summary>
    Public Overrides Sub LoadInterface(ByVal forceSetup As Boolean)
        GenerateBallansCellsInfo()
        If forceSetup Then
            ' The date-change handler is detached while the balance grid is rebuilt and then
            ' reattached, so building the grid cannot raise it and repeated loads keep a single
            ' subscription.
            If pnlChangeBalanceDate IsNot Nothing Then RemoveHandler pnlChangeBalanceDate.CurrentDateChanged, AddressOf pnlChangeBalanceDate_CurrentDateChanged
            ChangeColumnBallanseFields()
            AddHandler pnlChangeBalanceDate.CurrentDateChanged, AddressOf pnlChangeBalanceDate_CurrentDateChanged
        End If

        ContentViewState.CurrentGridSettings = CreateDefaultGridSettings()
        MyBase.LoadInterface(forceSetup)

        SuspendLayout()

        Panel2.Padding = New Padding(10, 0, 0, 0)
        pnlTop.Padding = New Padding(10, 0, 0, 0)

        If ContentViewGrid.Grid.Columns("transaction_date") IsNot Nothing Then
            ' Detaching before attaching keeps one handler after repeated loads.
            RemoveHandler ContentViewGrid.Grid.Columns("transaction_date").SortDirectionChanged, AddressOf ColumnTransactionDateSortChanged
            AddHandler ContentViewGrid.Grid.Columns("transaction_date").SortDirectionChanged, AddressOf ColumnTransactionDateSortChanged
        End If
        ContentViewGrid.Grid.Columns("has_pinned_file").CellViewer = New LinkedImageCellViewer
        ' Every account column gets a centred viewer, matching the balance grid's account columns.
        For Each item In _accountCellsData
            ContentViewGrid.Grid.Columns(item.FieldName).CellViewer = New CenteredTextRow
        Next
        ContentViewGrid.Grid.GridLineColor = Color.FromArgb(225, 225, 225)
        ContentViewGrid.Grid.GridLineStyle = System.Drawing.Drawing2D.DashStyle.Solid
        If ContentViewState2.AccountsFilterSettings.UseShowAllSettings Then GARTARO.Domain.AccountSummarySettings.GetShowAllRowsSettings()
        ApplyFiltersForShowAllAccountsSetting()

        pnlBodyBottom.Visible = True

        ResumeLayout()
        ' The debtor identifiers are refreshed here, after layout resumes, so that date-change
        ' statistics carry them.
        InitializeFilters()
        ApplyFiltersForShowFirst50RowsSetting()

        lblTblMarkers.Text = GetTableMarkers()
    End Sub

    ''' <summary>
    ''' Legend for the row markers. The collateral-expense marker is added only when the procedure
    ''' passes the check below.
    ''' </summary>
    Private Function GetTableMarkers() As String
        Dim result As String = "- номер очереди связанного текущего требования, П - расход на процедуру"
        If GARTARO.Data.CS.ItemListCreditorClaim.Controllers.ItemListCreditorClaimController.CheckAvailableForThisProcedure(AMAState.ProcedureID) Then
            result += ", З - расход на залоговое имущество"
        End If
        Return result
    End Function

    ''' <summary>
    ''' When transaction_date becomes the only sorted column, in descending order, date_created is
    ''' added as a second sort column, so operations on the same day have a fixed order. Once two
    ''' columns are sorted the count check stops further additions.
    ''' </summary>
    Private Sub ColumnTransactionDateSortChanged(sender As Object, e As EventArgs)
        If ContentViewGrid.Grid.Columns("transaction_date") Is Nothing OrElse
                ContentViewGrid.Grid.Columns("date_created") Is Nothing Then
            Return
        End If
        If ContentViewGrid.Grid.SortedColumns.Count <> 1 Then Return
        Dim firstSortedColumn = ContentViewGrid.Grid.SortedColumns(0)
        If firstSortedColumn.FieldName = "transaction_date" AndAlso
                firstSortedColumn.SortDirection = SortDirection.Descending Then
            ContentViewGrid.Grid.SortedColumns.Add("date_created", False)
        End If
    End Sub

    ''' <summary>
    ''' With ShowFirst50Rows the grid's filter is removed and search is disabled and hidden.
    ''' Otherwise the date filter is installed as the grid filter and the previous search is
    ''' restored. When UseShowAllSettings is set, the show-all settings replace the stored ones.
    ''' </summary>
    Private Sub ApplyFiltersForShowFirst50RowsSetting()
        Dim vFilterSettings = ContentViewState2.AccountsFilterSettings
        If vFilterSettings.UseShowAllSettings Then vFilterSettings = GARTARO.Domain.AccountSummarySettings.GetShowAllRowsSettings()
        If vFilterSettings.ShowFirst50Rows Then ' показывать последние 50 операций
            AccountSummaryGrid.Filter = Nothing
            m_SearchGrid.IsEnabled = False
            m_SearchGrid.Visibility = System.Windows.Visibility.Hidden
        Else ' показывать все операции
            AccountSummaryGrid.Filter = AddressOf AccounSummaryFilterDate
            m_SearchGrid.IsEnabled = True
            m_SearchGrid.Visibility = System.Windows.Visibility.Visible
            m_SearchGrid.RestoreSearch()
        End If
    End Sub

    ''' <summary>
    ''' Only printable characters start a search, and only while search is enabled.
    ''' </summary>
    Public Overrides Sub OnGridKeyPress(sender As Object, e As KeyPressEventArgs)
        If m_SearchGrid.IsEnabled Then
            If Not Char.IsControl(e.KeyChar) Then
                m_SearchGrid.BeginSearch(e.KeyChar.ToString)
            End If
        End If
    End Sub

    ''' <summary>
    ''' True as soon as any row has a value in the column that is neither Nothing nor DBNull; false
    ''' for a missing column or when every row is empty.
    ''' </summary>
    Private Function IsCellHasValueInColumn(columnName As String) As Boolean
        For Each dataRow As Xceed.Grid.DataRow In ContentViewGrid.Grid.DataRows
            If dataRow.Cells(columnName) IsNot Nothing AndAlso
                    dataRow.Cells(columnName).Value IsNot Nothing AndAlso
                    Not dataRow.Cells(columnName).Value.Equals(DBNull.Value) AndAlso
                    dataRow.Cells(columnName).Value IsNot Nothing Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Builds the caption on the filter link. Every name collected is joined with commas and the
    ''' last one with "и". For [A, B, "доходов"] the caption gets ", кроме A, B и доходов"; a single
    ''' name gives ", кроме A".
    ''' </summary>
    Private Sub ApplyFiltersForShowAllAccountsSetting()
        Dim vModel = DirectCast(ContentViewState, AccountingSummaryView)
        Dim vRowSettings = vModel.AccountsFilterSettings
        If vRowSettings.UseShowAllSettings Then
            vRowSettings = GARTARO.Domain.AccountSummarySettings.GetShowAllRowsSettings()
        End If
        Dim filtersNames As New List(Of String)
        Dim description As New StringBuilder()
        If vRowSettings.ShowFirst50Rows Then
            description.Append("Показаны последние 50 записей")
        Else
            description.Append("Показаны все записи")
        End If
        ' The accounts queried with the flag False supply the names listed as excluded.
        Dim accountsDS = AccountBO.GetAccountsByManProcIdAndShowInAccountingSummary(AMAState.ManProcId, False, Nothing)
        For Each account In accountsDS.Account
            filtersNames.Add(AccountingAllController2.GetAccountName(account))
        Next
        If Not vRowSettings.ShowIncomes Then filtersNames.Add("доходов")
        If Not vRowSettings.ShowOutcomes Then filtersNames.Add("расходов")
        If vRowSettings.ShowOutcomes AndAlso Not vRowSettings.ShowUnacceptedOutcomes Then filtersNames.Add("неподтверждённых расходов")
        If vRowSettings.ShowOutcomes AndAlso Not vRowSettings.ShowOutcomesOnBankCommision Then filtersNames.Add("расходов на комиссию банка")
        If filtersNames.Count > 1 Then
            description.AppendFormat(", кроме {0}", String.Join(", ", filtersNames.Take(filtersNames.Count - 1).ToArray()))
            description.AppendFormat(" и {0}", filtersNames.Last())
        ElseIf filtersNames.Count = 1 Then
            description.AppendFormat(", кроме {0}", filtersNames(0))
        End If
        ' The date part reads the model's own AccountsFilterSettings, not vRowSettings, even when
        ' vRowSettings was replaced by the show-all settings. A period that starts and ends on the
        ' same day is shown as one date in dd.MM.yyyy format.
        If Not vModel.AccountsFilterSettings.ShowForAllTime Then
            Dim dateBegin As Date = vModel.PeriodBegin
            Dim dateEnd As Date = vModel.PeriodEnd
            If dateBegin.Date = dateEnd.Date Then
                description.AppendFormat(", на {0}", dateBegin.ToString("dd.MM.yyyy"))
            Else
                description.AppendFormat(", с {0} по {1}", dateBegin.ToString("dd.MM.yyyy"), dateEnd.ToString("dd.MM.yyyy"))
            End If
        Else
            description.Append(", за всё время")
        End If
        lnkAccountSummaryFilters.Text = description.ToString()
    End Sub

    ''' <summary>
    ''' The Name column is as wide as the unconfirmed caption in italic plus the grid's horizontal
    ''' padding. Each money column is the larger of its title width and the width of the formatted
    ''' -9999999999 plus that padding, so the largest expected amount fits.
    ''' </summary>
    Private Sub ChangeColumnBallanseFields()
        Const textStyleFont = FontStyle.Italic

        ' Заполним ширину ячеек в зависимости от используемого шрифта и текста ячейки
        Dim gridFont As Font = BalanceViewGrid.Grid.Font
        Dim fontBalanceSelector = New Font(gridFont, textStyleFont)
        Dim offsetWidth = BalanceViewGrid.Padding.Left + BalanceViewGrid.Padding.Right
        Dim widthBalanceSelector = TextRenderer.MeasureText(BalanceCaptionUnconfirmed, fontBalanceSelector).Width + offsetWidth
        Dim widthThousandColumn = TextRenderer.MeasureText(StringUtils.FormatCurrency(-9999999999D), fontBalanceSelector).Width + offsetWidth

        Dim balanceColumnBuilder As New GridSettings("Balance Selector", "", "", True)
        GridHelper.MakeColumn(balanceColumnBuilder, "Name", "", widthBalanceSelector, False)
        For Each accountCellInfo In _accountCellsData
            'Рассчитаем ширину для столбца по ширине текста ячейки
            Dim widthText As Integer = TextRenderer.MeasureText(accountCellInfo.Title, fontBalanceSelector).Width
            Dim columnWidth As Integer = If(widthText > widthThousandColumn, widthText, widthThousandColumn)
            GridHelper.MakeMoneyColumn(balanceColumnBuilder, accountCellInfo.FieldName, accountCellInfo.Title, columnWidth, False)
        Next
        ' The grid is bound to a freshly built DataTable, so its columns follow the current
        ' _accountCellsData.
        GridHelper.SetUpGrid(BalanceViewGrid.Grid, balanceColumnBuilder, GetAccountsDataTable())
        For Each gridColumn As Column In BalanceViewGrid.Grid.Columns
            If gridColumn.FieldName = "Name" Then Continue For
            gridColumn.CellViewer = New CenteredTextRow
        Next
        ' The date selector is given the Name column's width so that the two line up.
        pnlChangeBalanceDate.Width = widthBalanceSelector
        PrepareSetupGrids()
    End Sub

    ''' <summary>
    ''' Every column is text. Each row is first filled with zero formatted as "#,##0.00", then the
    ''' name is set, then each account sum that has a matching column. For AccountsSum {id1: 1234.5,
    ''' idX: 10} where only id1 has a column, id1 shows 1234.5 formatted with "#,##0.00" and idX is
    ''' dropped.
    ''' </summary>
    Private Function GetAccountsDataTable() As DataTable
        Dim balanceMoneyTable = New DataTable()
        balanceMoneyTable.Columns.Add("Name")
        For Each account In _accountCellsData
            balanceMoneyTable.Columns.Add(account.FieldName)
        Next
        For Each balanceItem In ContentViewState2.BalanceDataSource
            Dim row As System.Data.DataRow = balanceMoneyTable.NewRow()
            For i As Integer = 0 To row.ItemArray.Length - 1
                row(i) = 0.ToString("#,##0.00")
            Next

            ' DataTable column names are case-insensitive, so "name" sets the "Name" column.
            row("name") = balanceItem.Name
            For Each item In balanceItem.AccountsSum
                Dim columnName = item.Key.ToString()
                If balanceMoneyTable.Columns.Contains(columnName) Then
                    row(item.Key.ToString()) = item.Value.ToString("#,##0.00")
                End If
            Next
            balanceMoneyTable.Rows.Add(row)
        Next
        Return balanceMoneyTable
    End Function

    Private Sub BalanceViewGrid_MouseEnterHeader(ByVal sender As Object, e As EventArgs)
        Cursor = Cursors.Hand
    End Sub

    Private Sub BalanceViewGrid_MouseLeaveHeader(ByVal sender As Object, e As EventArgs)
        Cursor = Cursors.Arrow
    End Sub

    ''' <summary>
    ''' Balance headers cannot sort or reorder columns. Each header cell shows a hand cursor on
    ''' hover, and a click opens the accounts filter dialog. Handlers are added to the header cells
    ''' the grid has at the time of the call.
    ''' </summary>
    Private Sub PrepareSetupGrids()
        Dim colManagerRow As ColumnManagerRow
        Dim headerRows As Xceed.Grid.Collections.RowList = BalanceViewGrid.Grid.FixedHeaderRows
        If headerRows.Count > 0 Then
            colManagerRow = CType(headerRows(0), ColumnManagerRow)
            colManagerRow.AllowSort = False
            colManagerRow.AllowColumnReorder = False
            For Each headerCell As Cell In colManagerRow.Cells
                AddHandler headerCell.MouseEnter, AddressOf BalanceViewGrid_MouseEnterHeader
                AddHandler headerCell.MouseLeave, AddressOf BalanceViewGrid_MouseLeaveHeader
                AddHandler headerCell.Click, AddressOf BalanceViewGrid_AllAccountsFilterChanged
            Next
        End If
    End Sub

    ''' <summary>A click on a balance header opens the accounts filter, as the filter link does.</summary>
    Private Sub BalanceViewGrid_AllAccountsFilterChanged(ByVal sender As Object, e As EventArgs)
        Controller.DoCommand("OpenFormAccountSummaryFiltersDialog")
    End Sub

    Private Sub lnkAccountSummaryFilters_LinkClicked(ByVal sender As Object, e As EventArgs)
        Controller.DoCommand("OpenFormAccountSummaryFiltersDialog")
    End Sub

    ''' <summary>
    ''' Positive amounts get green text, and other non-DBNull amounts get the row's colour from
    ''' GetForeColor. DBNull cells are left as they are.
    ''' </summary>
    Private Sub ColorAccountCellFont(row As Xceed.Grid.DataRow)
        Dim rowColor As Color = GetForeColor(row)
        For Each cellData In _accountCellsData
            If Not IsDBNull(row.Cells(cellData.FieldName).Value) Then
                Dim cell = row.Cells(cellData.FieldName)
                If CDec(cell.Value) > 0 Then
                    cell.ForeColor = Color.Green
                Else
                    cell.ForeColor = rowColor
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Recomputes the panel height from the cached _countHeightForBalance, adding the filter
    ''' allowance when the panel is narrower than _minwidth_filters. The panel is resized only when
    ''' the grid's client height differs from that figure.
    ''' </summary>
    Private Sub AccountSummary_Resize(sender As Object, e As EventArgs)
        Dim balanceHeight As Integer = 0
        If PanelBalance.Width < _minwidth_filters Then
            balanceHeight = _countHeightForBalance + _height_filters
        Else
            balanceHeight = _countHeightForBalance
        End If
        If BalanceViewGrid.Grid.ClientSize.Height <> balanceHeight Then
            Dim gridHeight As Integer = balanceHeight + BalanceViewGrid.Padding.Vertical + GetDpiScaledInfoHeight()
            PanelBalance.ClientSize = New Size(PanelBalance.ClientSize.Width, gridHeight + BalanceBorder.Height)
            BalanceViewGrid.ClientSize = New Size(BalanceViewGrid.ClientSize.Width, gridHeight)
        End If
    End Sub

    Private Function GetGridHeightWithAdditionalOffset(grid As Xceed.Grid.GridControl) As Integer
        Dim result = 0

        If grid IsNot Nothing Then
            ' Measures a sample word in the grid font and adds _rowHeightOffset; it returns 0 for
            ' a Nothing grid.
            result = TextRenderer.MeasureText("Height", grid.Font).Height + _rowHeightOffset
        End If

        Return result
    End Function

    Private Sub pnlChangeBalanceDate_CurrentDateChanged(sender As Object, e As EventArgs)
        Dim statisticsController = CType(AMABaseController.Instance, MainController)
        ' The statistic is sent only once InitializeFilters has loaded a debtor, with the cached
        ' INN, OGRN and SNILS.
        If _prevViewDossierId <> Guid.Empty Then
            statisticsController.SendDatamartStatistic(_inn, _ogrn, _snils, Interop.Datamart.DMStatisticSections.AccountTransactionChangeBalanceDate)
        End If
        CurrentDateChanged(pnlChangeBalanceDate.CurrentDate)
    End Sub

    ''' <summary>
    ''' After the end date is stored, ShowForAllTime becomes true only when the begin date is unset
    ''' or equal to FirstOperationDate and the new end equals LastOperationDate. Picking an earlier
    ''' end date makes it false. The state is refreshed before the balance table is rebuilt, because
    ''' that table reads the refreshed BalanceDataSource.
    ''' </summary>
    Private Sub CurrentDateChanged(dateSelected As Date)
        Dim modelEnter As AccountingSummaryView = ContentViewState2
        Dim vRowSettings = ContentViewState2.AccountsFilterSettings
        ContentViewState2.AccountsFilterSettings.DateEnd = dateSelected
        ContentViewState2.AccountsFilterSettings.ShowForAllTime = If(
            Not ContentViewState2.AccountsFilterSettings.DateBegin.HasValue OrElse
            ContentViewState2.AccountsFilterSettings.DateBegin.Value = ContentViewState2.FirstOperationDate,
            ContentViewState2.AccountsFilterSettings.DateEnd = ContentViewState2.LastOperationDate,
            False)
        modelEnter.Refresh()
        BalanceViewGrid.Grid.DataSource = GetAccountsDataTable()
        If vRowSettings.ShowFirst50Rows Then
            ' LoadInterface(False) re-runs the load without the balance-grid rebuild; its own
            ' comment says this only reapplies the filters.
            LoadInterface(False) ' перестраиваем грид только для применения фильтров (остальные настройки не меняются)
        End If
        ' Search results are cleared before the caption is rebuilt and the saved search is
        ' restored against the new rows.
        AccountSummaryGrid.ClearSearchResult()
        ApplyFiltersForShowAllAccountsSetting()
        If m_SearchGrid IsNot Nothing Then
            m_SearchGrid.RestoreSearch()
            m_SearchGrid.Update()
        End If
        HighlightFirstGridRow()
    End Sub

    Private Sub HighlightFirstGridRow()
        Controller.DoCommand("HighlightFirstGridRow")
    End Sub

    ''' <summary>
    ''' With ShowForAllTime set, every row passes. Otherwise a row passes when its transaction day
    ''' lies within PeriodBegin and PeriodEnd, both ends included. For a period from day 1 to day
    ''' 10, rows on day 1 and on day 10 both show.
    ''' </summary>
    Private Function AccounSummaryFilterDate(x As Xceed.Grid.DataRow) As Boolean
        Dim vRowSettings = ContentViewState2.AccountsFilterSettings
        Dim modelEnter = ContentViewState2
        Dim result As Boolean = True
        If Not vRowSettings.ShowForAllTime Then
            Dim vTranactionDate As Date = x.Cells("transaction_date").Value.Date
            result = vTranactionDate >= modelEnter.PeriodBegin AndAlso vTranactionDate <= modelEnter.PeriodEnd
        End If

        Return result
    End Function

    ''' <summary>
    ''' Debtor identifiers are reloaded only when the debtor id differs from the cached one. They
    ''' are cleared first, so a debtor with no record or with null fields leaves empty strings.
    ''' SNILS is stored after ClearSnilsFormat.
    ''' </summary>
    Private Sub InitializeFilters()
        If _prevViewDossierId <> AMAState.DebtorID Then ' Сведения о должнике изменились
            _inn = String.Empty
            _ogrn = String.Empty
            _snils = String.Empty
            Dim prevdeptroDS = DeptorBO.GetById(AMAState.DebtorID)
            If prevdeptroDS.Deptor.Count > 0 Then
                Dim prevDeptorRow = prevdeptroDS.Deptor(0)
                If Not prevDeptorRow.IsinnNull() Then _inn = prevDeptorRow.inn
                If Not prevDeptorRow.IsogrnNull() Then _ogrn = prevDeptorRow.ogrn
                If Not prevDeptorRow.IssnilsNull() Then _snils = StringUtils.ClearSnilsFormat(prevDeptorRow.snils)
            End If
            _prevViewDossierId = AMAState.DebtorID
        End If
    End Sub

    Private Sub pnlChangeBalanceDate_ToFirstDayClick(sender As Object, e As SummaryEventArgs)
        ' Reports use of the date arrows as an analytics action.
        GoogleAnalytics.Instance().SendAction("Денежные операции", "Переключатель дат", "Стрелки")
    End Sub

    Private Sub pnlChangeBalanceDate_ToDateClick()
        ' Reports use of the calendar in the date selector as an analytics action.
        GoogleAnalytics.Instance().SendAction("Денежные операции", "Переключатель дат", "Календарь")
    End Sub

End Class
End Namespace
