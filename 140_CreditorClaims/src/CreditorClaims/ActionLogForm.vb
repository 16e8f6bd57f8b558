' Shows the user action log as a paged, filterable and sortable grid, and exports it to Excel. On
' load the form fills the filter combos, sends an open statistic, resets the filter and then sorts
' descending by the first visible column. Every filter, sort and page action first changes the
' shared _filter and the page fields, then calls FillGridAction. FillGridAction fetches one page
' and the total count, rebuilds the bound LogRowView list and redraws the three numbered page
' links. Export asks UserActionLogController for rows and writes them in one file, or in parts of
' 10000 rows when there are more.
Imports System.Globalization
Imports GARTARO.Domain
Imports GARTARO.Data.CS.Documents.ExportExcel
Imports GARTARO.Data.CS.Documents.ExportExcel.Model.ActionLogExcel
Imports GARTARO.Data.CS.UserActionLog.BO
Imports GARTARO.Data.CS.UserActionLog.Controllers
Imports Interop.Datamart
Imports DMStatisticSections = Interop.Datamart.DMStatisticSections
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.Logs
Imports OBVEVO.UIBase
Namespace CreditorClaims
Public Class ActionLogForm

#Region "Поля"
    ''' <summary>
    ''' Added after the procedure name in cmbProcedure for closed procedures by ReturnInfoText, and
    ''' removed again in FilterReports before the name goes into the filter, so both places rely on
    ''' this one constant.
    ''' </summary>
    Private Const ArchivedSuffix As String = "(архивирована)"
    Private Const DateLiteralFormat As String = "#yyyy-MM-dd HH:mm:ss#"
    ''' <summary>
    ''' Rows per page, and the divisor for the page count in FillGridAction.
    ''' </summary>
    Private Const PageSize As Integer = 10
    ''' <summary>
    ''' The link for the page on screen is drawn gray and the other numbered links blue; see
    ''' SetColorLinkPages.
    ''' </summary>
    Private ReadOnly _linkColorDefault As Color = Color.Blue
    Private ReadOnly _linkColorCurrent As Color = Color.DimGray

    ''' <summary>
    ''' Holds the views for the current page only; FillGridAction clears it and fills it again on
    ''' every refresh.
    ''' </summary>
    Private ReadOnly _rows As New List(Of LogRowView)
    ''' <summary>
    ''' The grid's data source. LogOpen finds the clicked record by the grid row index, so the item
    ''' order here must match the grid row order.
    ''' </summary>
    Private ReadOnly _bindingSource As New BindingSource
    Private _rowsCount As Integer = 0
    Private _currentPage As Integer = 1
    Private _pageCount As Integer = 1
    ''' <summary>
    ''' Page numbers shown on the three numbered links, a window of consecutive pages that the
    ''' navigation handlers move and SetDefaultPage resets to 1, 2, 3.
    ''' </summary>
    Private _linkPage1Number As Integer = 1
    Private _linkPage2Number As Integer = 2
    Private _linkPage3Number As Integer = 3
    ''' <summary>
    ''' -1 means no column is sorted. Otherwise FillGridAction puts _sortOrder back as the sort
    ''' glyph of this column after each refill.
    ''' </summary>
    Private _sortColumnIndex As Integer = -1
    Private _sortOrder As SortOrder = SortOrder.None
    ''' <summary>
    ''' Holds every query criterion (dates, action, author, procedure, section, sort key and
    ''' direction) and is passed both to the page fetch and to the row count. ClearFilter replaces
    ''' it with a new instance.
    ''' </summary>
    Private _filter As New UserActionLogFilter
    Private _actionTypes As Dictionary(Of ActionType, String)
    Private _sectionTypes As Dictionary(Of SectionType, String)
#End Region

#Region "Свойства"
    ''' <summary>
    ''' Built on first read and then cached. Enum values whose visible name is empty are skipped, so
    ''' they never appear in the action combo.
    ''' </summary>
    Private ReadOnly Property GetActionTypes As Dictionary(Of ActionType, String)
        Get
            If _actionTypes Is Nothing Then
                _actionTypes = New Dictionary(Of ActionType, String)
                For Each TypeName As ActionType In System.Enum.GetValues(GetType(ActionType))
                    If Not String.IsNullOrEmpty(TypeName.GetVisibleName) Then _actionTypes.Add(TypeName, TypeName.GetVisibleName)
                Next
            End If

            Return _actionTypes
        End Get
    End Property

    ''' <summary>
    ''' Built once like GetActionTypes. Afterwards the pairs are put into a new dictionary, ordered
    ''' by visible name, for the section combo.
    ''' </summary>
    Private ReadOnly Property GetSectionTypes As Dictionary(Of SectionType, String)
        Get
            If _sectionTypes Is Nothing Then
                _sectionTypes = New Dictionary(Of SectionType, String)
                For Each SectionName As SectionType In System.Enum.GetValues(GetType(SectionType))
                    If Not String.IsNullOrEmpty(SectionName.GetVisibleName) Then _sectionTypes.Add(SectionName, SectionName.GetVisibleName)
                Next
                _sectionTypes = _sectionTypes.OrderBy(Function(pair) pair.Value).ToDictionary(Function(pair) pair.Key, Function(pair) pair.Value)
            End If

            Return _sectionTypes
        End Get
    End Property

    ''' <summary>
    ''' Pairs the LogInfo built from a log row with the action, procedure and user strings taken
    ''' straight from that row. It is bound to the grid and passed to ActionLogInfoForm when a
    ''' record is opened.
    ''' </summary>
    Public Class LogRowView 'API записи журнала действий пользователей

#Region "Поля"
        Private ReadOnly _logInfo As LogInfo
        Private ReadOnly _actionName As String
        Private ReadOnly _procedureName As String
        Private ReadOnly _userName As String
#End Region

#Region "Свойства"
        Public ReadOnly Property GetLogInfo As LogInfo
            Get
                Return _logInfo
            End Get
        End Property

        Public ReadOnly Property RecordDate As Date
            Get
                Return GetLogInfo.RecordDate
            End Get
        End Property

        Public ReadOnly Property ProcedureName As String
            Get
                Return _procedureName
            End Get
        End Property

        ''' <summary>
        ''' Read from the LogInfo's section type on every access, unlike the action, procedure and
        ''' user names, which are fixed when the view is built.
        ''' </summary>
        Public ReadOnly Property SectionName As String
            Get
                Return GetLogInfo.SectionType.GetVisibleName
            End Get
        End Property

        Public ReadOnly Property ActionName As String
            Get
                Return _actionName
            End Get
        End Property

        Public ReadOnly Property UserName As String
            Get
                Return _userName
            End Get
        End Property

        Public ReadOnly Property Description As String
            Get
                Return GetLogInfo.Description
            End Get
        End Property

        Public ReadOnly Property LogId As Guid
            Get
                Return GetLogInfo.LogId
            End Get
        End Property

        Public ReadOnly Property TableName As String
            Get
                Return GetLogInfo.TableName
            End Get
        End Property

        Public ReadOnly Property ManProcId As Guid
            Get
                Return GetLogInfo.ManProcId
            End Get
        End Property
#End Region

#Region "Конструктор"
        ''' <summary>
        ''' Stores the values exactly as FillGridAction passes them in; the other properties read
        ''' through to the stored LogInfo.
        ''' </summary>
        Public Sub New(info As LogInfo, actionName As String, procedureName As String, userName As String)
            _logInfo = info
            _actionName = actionName
            _procedureName = procedureName
            _userName = userName
        End Sub
#End Region

    End Class

#End Region

#Region "Конструктор"
    Public Sub New()
        ' Этот вызов является обязательным для конструктора.
        InitializeComponent()
    End Sub

#End Region

#Region "Методы"
    ''' <summary>
    ''' Binds the action and section combos to lists of key/name pairs taken from the cached
    ''' dictionaries.
    ''' </summary>
    Private Sub FillGridOptions()
        cmbTypeAction.DataSource = GetActionTypes.ToList
        cmbSection.DataSource = GetSectionTypes.ToList
    End Sub

    ''' <summary>
    ''' Central refresh used by every filter, sort and page handler. It fetches the page and count
    ''' for the current _filter, rebinds, and then updates the paging controls from the new counts.
    ''' </summary>
    Private Sub FillGridAction()
        Dim oLogs As LogsDS = LogsBO.GetLogsByPage(_currentPage, PageSize, _filter)

        _rowsCount = LogsBO.GetLogRowsCount(_filter)
        ' The page count is rounded up: 25 rows gives 25 \ 10 = 2, and the remainder 5 adds a
        ' third page. With 0 rows the count stays 0.
        _pageCount = _rowsCount \ PageSize
        If _rowsCount Mod PageSize > 0 Then _pageCount += 1

        ' All old rows, selection and views are dropped before the new page is added, so nothing
        ' from the previous page survives.
        DataGridView1.Rows.Clear()
        DataGridView1.ClearSelection()
        _bindingSource.Clear()
        _rows.Clear()

        lblLogRowsCount.Text = $"Страница {_currentPage} из {_pageCount}. Всего записей: {_rowsCount}"
        For Each oRowLogs As LogsDS.LogsRow In oLogs.Logs
            ' Each LogsRow is turned into a LogInfo for the detail data, while the display strings
            ' are read from the row's own columns.
            Dim logInfo As LogInfo = CType(LogsController.GetLogInfo(oRowLogs), LogInfo)
            Dim logRow As New LogRowView(logInfo, oRowLogs.act_event,
                                          oRowLogs._procedure_name,
                                          oRowLogs._user_name)
            _rows.Add(logRow)
        Next

        _rows.ForEach(Sub(rowView) _bindingSource.Add(rowView))

        DataGridView1.DataSource = _bindingSource
        ' These three calls read _currentPage, _pageCount and the link numbers, so they must run
        ' after the count above has been worked out.
        SetVisibleLinkPages()
        FillGridLabelOfLinkPages()
        SetColorLinkPages()

        ' Puts the sort arrow back on the sorted column after the grid has been rebound.
        If _sortColumnIndex > -1 Then DataGridView1.Columns(_sortColumnIndex).HeaderCell.SortGlyphDirection = _sortOrder
    End Sub

    Private Sub HandleDataGridViewDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellDoubleClick
        ' Double-clicking the header row gives RowIndex -1 and is ignored.
        If e.RowIndex > -1 Then LogOpen()
    End Sub

    ''' <summary>
    ''' Only the server sorts here: the glyph direction is toggled by hand and ColumnSort fetches
    ''' the data again.
    ''' </summary>
    Private Sub dataGridView1_ColumnHeaderMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridView1.ColumnHeaderMouseClick
        _sortColumnIndex = e.ColumnIndex

        ' A glyph value of 0 is SortOrder.None, so the first click on a column sorts descending. A
        ' descending column turns ascending, and an ascending one turns descending again.
        If CInt(DataGridView1.Columns(_sortColumnIndex).HeaderCell.SortGlyphDirection) = 0 OrElse DataGridView1.Columns(_sortColumnIndex).HeaderCell.SortGlyphDirection = SortOrder.Ascending Then
            _sortOrder = SortOrder.Descending
        Else
            _sortOrder = SortOrder.Ascending
        End If

        ColumnSort(DataGridView1.Columns(_sortColumnIndex).Name)
    End Sub

    ''' <summary>
    ''' Maps the grid column name to the server sort key; any column not listed sorts by None. The
    ''' current page is kept, and FillGridAction then fetches that page in the new order.
    ''' </summary>
    Private Sub ColumnSort(ColumnName As String)
        Select Case ColumnName
            Case DateColumn.Name
                _filter.SortBy = UserActionLogSortBy.DateChange
            Case NameManProcColumn.Name
                _filter.SortBy = UserActionLogSortBy.ManagerProcedureName
            Case AuthorColumn.Name
                _filter.SortBy = UserActionLogSortBy.Author
            Case ActEventColumn.Name
                _filter.SortBy = UserActionLogSortBy.ActEvent
            Case DescriptionColumn.Name
                _filter.SortBy = UserActionLogSortBy.Description
            Case NameSectionColumn.Name
                _filter.SortBy = UserActionLogSortBy.NameSection
            Case Else
                _filter.SortBy = UserActionLogSortBy.None
        End Select

        _filter.IsSortAscending = (_sortOrder = SortOrder.Ascending)
        FillGridAction()
    End Sub

    Private Sub HandleOpenRecordClick(sender As Object, e As EventArgs) Handles btnOpenRecord.Click
        If DataGridView1.CurrentRow IsNot Nothing Then LogOpen()
    End Sub

    ''' <summary>
    ''' Sends one statistic for the selected section. MotivatedOpinion, and any section without a
    ''' Case here, sends nothing.
    ''' </summary>
    Private Sub SendSectionStatistic()
        If cmbSection.SelectedItem IsNot Nothing Then
            Dim section As SectionType = CType(cmbSection.SelectedValue, SectionType)
            ' CType throws if the controller instance is not a MainController, unlike the TryCast
            ' used in ExportToExcel.
            Dim controller As MainController = CType(AMABaseController.Instance, MainController)
            Select Case section
                Case SectionType.Monitoring
                    controller.DoSendStatisticToDatamart(DMStatisticSections.dmSectionElrolorFromJournal, Nothing)
                Case SectionType.Messages
                    controller.DoSendStatisticToDatamart(DMStatisticSections.dmSectionEmessFromJournal, Nothing)
                Case SectionType.Declarations
                    controller.DoSendStatisticToDatamart(DMStatisticSections.dmSectionEmessDeclarationFromJournal, Nothing)
                Case SectionType.Auction
                    controller.DoSendStatisticToDatamart(DMStatisticSections.dmSectionTradesFromJournal, Nothing)
                Case SectionType.Meeting
                    controller.DoSendStatisticToDatamart(DMStatisticSections.dmSectionMeetingsFromJournal, Nothing)
                Case SectionType.Subsidiary_Documents
                    controller.DoSendStatisticToDatamart(DMStatisticSections.dmSectionRiskOpinionFromJournal, Nothing)
                Case SectionType.Subsidiary_Financial_Analysis
                    controller.DoSendStatisticToDatamart(DMStatisticSections.dmSectionAnalyticsFinanceFromJournal, Nothing)
                Case SectionType.MotivatedOpinion
                Case SectionType.Subsidiary_ParticipationMeetings
                    controller.DoSendStatisticToDatamart(DMStatisticSections.dmSectionParticipationMeetingsFromJournal, Nothing)
                Case SectionType.Subsidiary_CadastralAnalytics
                    controller.DoSendStatisticToDatamart(DMStatisticSections.dmSectionCadastralFromJournal, Nothing)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Builds _filter from the controls, goes back to page 1 and refreshes. The end date is only
    ''' read when the begin mask yields text, so an end date on its own is ignored.
    ''' </summary>
    Private Sub FilterReports(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFilter.Click
        If Not String.IsNullOrEmpty(CStr(mtbDateBegin.ValidateText())) Then
            Dim DateBegin As Date = Nothing
            If Date.TryParseExact(mtbDateBegin.Text, "dd.MM.yyyy", CultureInfo.InvariantCulture,
                                  DateTimeStyles.None, DateBegin) Then
                _filter.DateBegin = DateBegin.Date
                ' Adds the time picker's hour, minute and second to the parsed day at midnight; a
                ' time of 14:30:15 gives that day at 14:30:15.
                _filter.DateBegin = _filter.DateBegin.Value.AddHours(dtpTimeBegin.Value.Hour)
                _filter.DateBegin = _filter.DateBegin.Value.AddMinutes(dtpTimeBegin.Value.Minute)
                _filter.DateBegin = _filter.DateBegin.Value.AddSeconds(dtpTimeBegin.Value.Second)
            Else
                ' If the text does not parse as dd.MM.yyyy, the bound is dropped rather than kept
                ' from an earlier filter.
                _filter.DateBegin = Nothing
            End If

            Dim DateFinisg As Date = Nothing
            If Date.TryParseExact(mtbDateEnd.Text, "dd.MM.yyyy", CultureInfo.InvariantCulture,
                                  DateTimeStyles.None, DateFinisg) Then
                _filter.DateFinish = DateFinisg.Date
                _filter.DateFinish = _filter.DateFinish.Value.AddHours(dtpTimeEnd.Value.Hour)
                _filter.DateFinish = _filter.DateFinish.Value.AddMinutes(dtpTimeEnd.Value.Minute)
                _filter.DateFinish = _filter.DateFinish.Value.AddSeconds(dtpTimeEnd.Value.Second)
            Else
                _filter.DateFinish = Nothing
            End If
        Else
            _filter.DateBegin = Nothing
            _filter.DateFinish = Nothing
        End If

        If cmbTypeAction.SelectedIndex > -1 Then
            ' The combo's displayed text goes into the filter, not its selected value.
            _filter.ActEvent = cmbTypeAction.Text
        Else
            _filter.ActEvent = String.Empty
        End If
        If cmbAuthor.SelectedIndex > -1 Then
            _filter.AuthorUsername = cmbAuthor.Text
        Else
            _filter.AuthorUsername = String.Empty
        End If
        If cmbProcedure.SelectedIndex > -1 Then
            ' Strips the archive marker that ReturnInfoText added; Trim removes the space that
            ' came before it.
            Dim ProcedureName As String = cmbProcedure.Text.Replace(ArchivedSuffix, String.Empty).Trim
            _filter.ProcedureName = ProcedureName
        Else
            _filter.ProcedureName = String.Empty
        End If
        If cmbSection.SelectedIndex > -1 Then
            _filter.NameSection = cmbSection.Text
        Else
            _filter.NameSection = String.Empty
        End If

        ' Goes back to the first page before fetching, because the new result may have fewer pages
        ' than the current page number.
        SetDefaultPage()
        FillGridAction()

        SendSectionStatistic()

    End Sub

#Region "Событие"
    ''' <summary>
    ''' Callers must make sure CurrentRow is not Nothing. The row index works directly as the index
    ''' into _bindingSource because the grid is bound to it, and Using disposes the dialog after it
    ''' closes.
    ''' </summary>
    Private Sub LogOpen()
        Dim CurRow As Integer = DataGridView1.CurrentRow.Index
        Dim logRow As LogRowView = CType(_bindingSource.Item(CurRow), LogRowView)
        Using ActionFrm As New ActionLogInfoForm(logRow)
            ActionFrm.ShowDialog(Me)
        End Using
    End Sub
#End Region

    Private Sub ClearFilter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click
        mtbDateBegin.Text = String.Empty
        mtbDateEnd.Text = String.Empty
        cmbAuthor.SelectedIndex = -1
        cmbProcedure.SelectedIndex = -1
        cmbSection.SelectedIndex = -1
        cmbTypeAction.SelectedIndex = -1
        _filter = New UserActionLogFilter
        ' The glyph is cleared on the old column before its index is forgotten, because
        ' FillGridAction only redraws the glyph when the index is above -1.
        If _sortColumnIndex > -1 Then DataGridView1.Columns(_sortColumnIndex).HeaderCell.SortGlyphDirection = SortOrder.None
        _sortColumnIndex = -1
        _sortOrder = SortOrder.None

        FillGridAction()
    End Sub

    ''' <summary>
    ''' Only acts when the form is beyond page 1; on page 1 the link numbers are left as they are.
    ''' </summary>
    Private Sub SetDefaultPage()
        If _currentPage > 1 Then
            _currentPage = 1
            _linkPage1Number = 1
            _linkPage2Number = 2
            _linkPage3Number = 3
        End If
    End Sub

    Private Sub HandleFirstPageClick(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkFirstPage.LinkClicked
        SetDefaultPage()
        FillGridAction()
    End Sub

    ''' <summary>
    ''' The window moves down only if it does not start at 1 and the form is not on the last page.
    ''' Example: links 3, 4, 5 on page 4 of 10 become 2, 3, 4 on page 3. When the first link is
    ''' already 1, only the current page moves back.
    ''' </summary>
    Private Sub SetPreventPage(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles linkPreviousPage.LinkClicked
        If _linkPage1Number > 1 Then
            If _currentPage < _pageCount Then
                _linkPage1Number -= 1
                _linkPage2Number -= 1
                _linkPage3Number -= 1
            End If
            _currentPage -= 1

            FillGridAction()
        ElseIf _currentPage > 1 Then
            _currentPage -= 1
            FillGridAction()
        End If
    End Sub

    ''' <summary>
    ''' Clicking the left link centres the window on it unless it is page 1. Example: links 4, 5, 6,
    ''' a click on 4 gives page 4 with links 3, 4, 5.
    ''' </summary>
    Private Sub EnablePage1(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles linkPage1.LinkClicked
        _currentPage = _linkPage1Number
        If _linkPage1Number > 1 Then
            _linkPage1Number = _currentPage - 1
            _linkPage2Number = _currentPage
            _linkPage3Number = _currentPage + 1
        End If

        FillGridAction()
    End Sub

    Private Sub EnablePage2(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles linkPage2.LinkClicked
        ' The middle link is already centred, so only the page changes.
        _currentPage = _linkPage2Number
        FillGridAction()
    End Sub

    ''' <summary>
    ''' Clicking the right link centres the window unless it is the last page. Example: links 4, 5,
    ''' 6 of 10 pages, a click on 6 gives links 5, 6, 7.
    ''' </summary>
    Private Sub EnablePage3(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles linkPage3.LinkClicked
        _currentPage = _linkPage3Number
        If _linkPage3Number < _pageCount Then
            _linkPage1Number = _currentPage - 1
            _linkPage2Number = _currentPage
            _linkPage3Number = _currentPage + 1
        End If

        FillGridAction()
    End Sub

    ''' <summary>
    ''' Works like SetPreventPage in the other direction. On page 1 with links 1, 2, 3 only the page
    ''' moves, to 2. The next click shifts the links to 2, 3, 4 and moves to page 3. Once the last
    ''' link reaches _pageCount, only the page moves, until the last page.
    ''' </summary>
    Private Sub SetNextPage(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles linkNextPage.LinkClicked
        If _linkPage3Number < _pageCount Then
            If _currentPage > 1 Then
                _linkPage1Number += 1
                _linkPage2Number += 1
                _linkPage3Number += 1
            End If
            _currentPage += 1

            FillGridAction()
        ElseIf _currentPage < _pageCount Then
            _currentPage += 1
            FillGridAction()
        End If
    End Sub

    ''' <summary>
    ''' With more than two pages the links show the last three pages. With two pages they stay at 1,
    ''' 2, 3, and SetVisibleLinkPages disables link 3.
    ''' </summary>
    Private Sub SetLastPage(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles linkLastPage.LinkClicked
        If _currentPage < _pageCount Then
            _currentPage = _pageCount

            If _pageCount > 2 Then
                _linkPage1Number = _pageCount - 2
                _linkPage2Number = _pageCount - 1
                _linkPage3Number = _pageCount
            End If

            FillGridAction()
        End If
    End Sub

    Private Sub SetVisibleLinkPages()
        ' The first/previous and last/next links are enabled from the current page. Links 2 and 3
        ' are enabled only when there are that many pages, and link 1 is never disabled here.
        linkFirstPage.Enabled = (_currentPage > 1)
        linkPreviousPage.Enabled = (_currentPage > 1)
        linkLastPage.Enabled = (_currentPage < _pageCount)
        linkNextPage.Enabled = (_currentPage < _pageCount)
        linkPage2.Enabled = (_pageCount > 1)
        linkPage3.Enabled = (_pageCount > 2)
    End Sub

    Private Sub FillGridLabelOfLinkPages()
        linkPage1.Text = CStr(_linkPage1Number)
        linkPage2.Text = CStr(_linkPage2Number)
        linkPage3.Text = CStr(_linkPage3Number)
    End Sub

    Private Sub SetColorLinkPages()
        If _linkPage1Number = _currentPage Then
            linkPage1.LinkColor = _linkColorCurrent
        Else
            linkPage1.LinkColor = _linkColorDefault
        End If

        If _linkPage2Number = _currentPage Then
            linkPage2.LinkColor = _linkColorCurrent
        Else
            linkPage2.LinkColor = _linkColorDefault
        End If

        If _linkPage3Number = _currentPage Then
            linkPage3.LinkColor = _linkColorCurrent
        Else
            linkPage3.LinkColor = _linkColorDefault
        End If
    End Sub

    ''' <summary>
    ''' Gives "d_name p_shortname", plus a space and ArchivedSuffix when the procedure is closed;
    ''' FilterReports depends on this exact form to strip the suffix.
    ''' </summary>
    Private Function ReturnInfoText(procedureRow As ManagerProcedureDS.ManagerProcedureRow) As String
        Dim Archive As String = If(procedureRow.closed, $" {ArchivedSuffix}", String.Empty)
        Return $"{procedureRow.d_name} {procedureRow.p_shortname}{Archive}"
    End Function
#End Region

    Private Sub LoadForm(sender As Object, e As EventArgs) Handles MyBase.Load
        Cursor = Cursors.WaitCursor
        ' With the ASaveLog setting on, Label6 is hidden.
        If Settings.Instance.ASaveLog Then Label6.Visible = False
        FillGridOptions()
        FillGridAction()

        Dim ListUsers = UserBO.GetProUsers().User.ToList
        ' Authors are listed by login in ascending order.
        Dim ListUsersOrders = ListUsers.OrderBy(Function(user) user.login).ToList
        For Each UserRow As UserDS.UserRow In ListUsersOrders
            cmbAuthor.Items.Add(UserRow.login)
        Next

        Dim ListProcedure = ManagerProcedureBO.GetAll().ManagerProcedure.ToList
        ' Open procedures come first, because False sorts before True on closed, and each group is
        ' ordered by d_name.
        Dim ListProceduresOrders = ListProcedure.OrderBy(Function(row) row.closed).ThenBy(Function(row) row.d_name).ToList
        For Each RowProcedure As ManagerProcedureDS.ManagerProcedureRow In ListProceduresOrders
            cmbProcedure.Items.Add(ReturnInfoText(RowProcedure))
        Next

        CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.FormUserActionsLogOpen, Nothing)
        ' Called directly to reset the controls, filter and sort state, which also refreshes the
        ' grid again.
        ClearFilter(Nothing, Nothing)

        Dim ColumnFirst As DataGridViewColumn = DataGridView1.Columns.GetFirstColumn(DataGridViewElementStates.Visible)
        ' The index and order are set before ColumnSort, so FillGridAction draws a descending
        ' glyph on this column and the filter is not ascending.
        _sortColumnIndex = ColumnFirst.Index
        _sortOrder = SortOrder.Descending
        ColumnSort(ColumnFirst.Name)

        Cursor = Cursors.Default
    End Sub

#Region "Control"
    ''' <summary>
    ''' When a date box gets focus while empty (only the mask literals show), the caret goes to the
    ''' start. BeginInvoke delays this until the focus change has been handled.
    ''' </summary>
    Private Sub SetAutocompleteDate(sender As Object, e As EventArgs) Handles _
        mtbDateEnd.Enter, mtbDateBegin.Enter
        Dim mtb As MaskedTextBox = TryCast(sender, MaskedTextBox)
        If mtb IsNot Nothing AndAlso mtb.Text = "  .  ." Then
            BeginInvoke(New MethodInvoker(Sub() mtb.Select(0, 0)))
        End If
    End Sub

#End Region

    Private Sub ExportToExcel(ByVal sender As Object, ByVal e As EventArgs) Handles btnExportExcel.Click
        Dim formStat = TryCast(AMABaseController.Instance, MainController)
        ' TryCast together with ?. skips the statistic, instead of throwing, when the controller
        ' is not a MainController.
        formStat?.DoSendStatisticToDatamart(DMStatisticSections.FormActionLogExportExcel, Nothing)
        Dim actionProcedureDao As New UserActionProcedureDAO
        Dim Rows = (New UserActionLogController(Me, actionProcedureDao)).OpenForm
        ' Nothing is exported when the controller returns no rows; more than 10000 rows are split
        ' into parts.
        If Rows.Count <> 0 Then
            If Rows.Count > 10000 Then
                ExportExcelRowsByPart(Rows)
            Else
                ExportExcel(Rows)
            End If
        End If
    End Sub

    Private Sub ExportExcel(Rows As IEnumerable(Of LogsDS.LogsRow))
        Dim exportTable As New ActionLogExcelTable(WorkspaceState.CurrentManagerId, Rows)
        Dim exportController As New ExportExcelController(Me, exportTable)
        Dim exportThread As New FormProgress("Генерация документа", exportController)
        ' Generation is started first, then the progress dialog is shown modally over this form.
        exportController.StartGeneratingProcess()
        exportThread.ShowDialog(Me)
    End Sub

    Private Sub ExportExcelRowsByPart(Rows As IEnumerable(Of LogsDS.LogsRow))
        Dim takeCount As Integer = 10000
        ' The part count is rounded up: 25000 rows give 3 parts of 10000, 10000 and 5000.
        Dim partCount As Integer = CInt(Math.Ceiling(Rows.Count / takeCount))
        Dim rowsCollection As IEnumerable(Of LogsDS.LogsRow)
        ' One base name, made unique by the current tick count, is shared by all parts; partIndex
        ' + 1 numbers them from 1.
        Dim fileName As String = $"Разбитый_ЖДП_{Date.Now.Ticks}"
        For partIndex As Integer = 0 To partCount - 1
            rowsCollection = Rows.Skip(takeCount * partIndex).Take(takeCount)

            Dim exportTable As New ActionLogExcelTable(WorkspaceState.CurrentManagerId, rowsCollection, fileName, partIndex + 1)
            Dim exportController As New ExportExcelController(Me, exportTable)
            Dim exportThread As New FormProgress($"Генерация документа часть {partIndex + 1}",
                                                              exportController)
            exportController.StartGeneratingProcess()
            ' Each part's progress dialog is modal, so the next part only starts after the
            ' previous dialog has closed.
            exportThread.ShowDialog(Me)
        Next
    End Sub
End Class
End Namespace
