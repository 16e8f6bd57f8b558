' Edits financial-statement figures for pairs of consecutive dates: balance sheet lines, profit
' and loss lines and two extra values, held in a dataset of dated rows loaded per analysis id. The
' period combo lists each pair of adjacent distinct dates. Choosing an entry writes the grid back
' into the rows of the pair being left, then rebuilds a working table of labelled lines whose two
' value columns map to the dataset rows at the combo index and the next index. Cell handlers
' normalise typed numbers and recompute totals as lines change, and the autocompute toggle locks
' and recalculates computed lines. Copy, interpolate, XML import and print each write the grid
' back first; OK stores the dataset and the autocompute flag.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Math
Imports OBVEVO.Analytics
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO.FA
Imports OBVEVO.Interop.FA
Imports OBVEVO.Reports
Imports OBVEVO.Reports.CS.ReportLib
Imports GARTARO.Domain
Imports GARTARO.UserPermission
Imports GARTARO.Common.CS
Imports GARTARO.Common.CS.AppCommands
Imports GARTARO.Data.CS.UserPermission
Imports CreditorClaims

Namespace App.Balance
    Partial Public Class FinanalizForm

#Region "Enums"

        ''' <summary>
        ''' The values mirror the toolbar button positions. ButtonClick compares
        ''' ctlToolBar.Buttons.IndexOf(button) against them, and Load and EnableToolBarCtrl index
        ''' Buttons by them. The separator and static entries hold places so the later values line
        ''' up with their buttons; reordering buttons without reordering this enum would send clicks
        ''' to the wrong command.
        ''' </summary>
        Private Enum ToolbarCommand
            Static1
            PeriodPrev
            Period
            PeriodNext
            Separator4
            CopyData
            InterpolateData
            Separator1
            AutoCompute
            Separator3
            BalancePrint
            Separator2
            ImportFrom1C
        End Enum

#End Region

        ''' <summary>
        ''' Id of the analysis whose dated rows are loaded in FillPeriods and whose autocompute flag
        ''' is read in Load and written on OK. It stays Guid.Empty until the parameterised
        ''' constructor sets it.
        ''' </summary>
        Protected _finanalizId As Guid = Guid.Empty
        ''' <summary>
        ''' Every dated row of the analysis, in the order FinanalizDataBO.GetList returns them; row
        ''' i and row i+1 back combo entry i. Grid edits are copied into these rows in place and
        ''' reach storage only when OK calls UpdateAll.
        ''' </summary>
        Protected _finanalizDataSet As FInanalizDataNbDS
        ''' <summary>
        ''' One row per displayed line, rebuilt by fillDataSet for each period; value_a belongs to
        ''' the pair's first date and value_b to its second. It is created in Load before InitGrid,
        ''' which reads its table name.
        ''' </summary>
        Protected _workingDataSet As InternalDS
        Protected _numberFormat As String
        ''' <summary>
        ''' Passed to the XML loader as its scale: 1000 when the form is opened in thousands,
        ''' otherwise 1.
        ''' </summary>
        Protected _decimalScale As Integer = 1
        ''' <summary>
        ''' Distinct dates in load order, one more than the number of combo entries, so a date's
        ''' position here equals the combo index of the pair it starts.
        ''' </summary>
        Protected _periodDates As ArrayList = New ArrayList()
        ''' <summary>
        ''' False only until the first SaveAllChanges call, so loading the first period does not
        ''' write back a grid that was never filled.
        ''' </summary>
        Protected _hasPendingSave As Boolean = False
        Protected _periodChanged As Boolean = False
        ''' <summary>
        ''' First date of the pair now shown. SaveAllChanges looks it up in _periodDates to find
        ''' which rows the grid belongs to, so it must still hold the old pair's date when a period
        ''' switch saves.
        ''' </summary>
        Protected _selectedPeriodDate As DateTime
        ''' <summary>
        ''' Set only while fillDataSet builds the grid, so InsertRecord can read each line's stored
        ''' values; cleared right after.
        ''' </summary>
        Protected _currentPeriodRow As FInanalizDataNbDS.FinanalizDataNbRow
        Protected _nextPeriodRow As FInanalizDataNbDS.FinanalizDataNbRow
        ''' <summary>
        ''' Cell the user was on when the period changed, restored after the reload so the cursor
        ''' stays on the same line and column.
        ''' </summary>
        Protected _savedCell As DataGridCell

        Private ReadOnly _sourceManProcId As Guid
        ''' <summary>
        ''' Loaded only in enterprise mode and passed to every permission check, and those checks
        ''' also run only in that mode.
        ''' </summary>
        Private ReadOnly _projectGroup As GARTARO.Domain.ProjectGroup

        ''' <summary>
        ''' Grid row the tooltip was last set for; -1 before the pointer has crossed any cell.
        ''' </summary>
        Private intx As Integer = -1

        ''' <summary>
        ''' Builds the controls and reports the screen view under the form's caption. The
        ''' parameterised constructor chains here first, so the controls exist before its fields are
        ''' set.
        ''' </summary>
        Public Sub New()
            InitializeComponent()
            ctlToolBar.ImageList = Nothing
            ctlToolBar.ImageList = ilsToolbar
            GoogleAnalytics.Instance().SendScreen(Text)
        End Sub

        ''' <summary>
        ''' Order matters here. The working dataset must exist before InitGrid builds column styles
        ''' from its table name, and FillPeriods must fill the combo before an index is chosen.
        ''' Setting SelectedIndex to 0 raises SelectedIndexChanged, which runs the first,
        ''' arming-only SaveAllChanges and then fillDataSet. With no combo entries no period is
        ''' loaded and the grid stays empty.
        ''' </summary>
        Private Sub FinanalizForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
            ' On small screens the form height is fixed at 560 before the form is centred on its
            ' parent.
            If Launcher.IsSmallScreen Then
                Height = 560
            End If

            CenterToParent()

            ' Places the period combo over the Period toolbar button. The rectangle is relative to
            ' the toolbar, so offsetting it by the toolbar's location converts it to form
            ' coordinates. Top centres the combo vertically using its height before resizing: a
            ' button at top 2 and height 24 with a 21-pixel combo gives 2 + 3 \ 2 = 3.
            Dim rect = ctlToolBar.Buttons(ToolbarCommand.Period).Rectangle
            rect.Offset(ctlToolBar.Location)
            comboPeriod.Left = rect.Left
            comboPeriod.Top = rect.Top + (rect.Height - comboPeriod.Height) \ 2
            comboPeriod.Size = rect.Size
            comboPeriod.BringToFront()

            ' The autocompute toggle starts from the stored flag; a missing analysis row or a null
            ' flag both leave it off.
            Dim finanaliz = FinanalizBO.GetById(Me._finanalizId)
            If finanaliz.Finanaliz.Count <> 0 Then
                If Not (finanaliz.Finanaliz(0).IsautocomputeNull()) Then
                    ctlToolBar.Buttons(ToolbarCommand.AutoCompute).Pushed = finanaliz.Finanaliz(0).autocompute
                Else
                    ctlToolBar.Buttons(ToolbarCommand.AutoCompute).Pushed = False
                End If
            Else
                ctlToolBar.Buttons(ToolbarCommand.AutoCompute).Pushed = False
            End If

            Me._workingDataSet = New InternalDS()

            InitGrid()
            FillPeriods()
            ' Selecting index 0 here triggers the first load through
            ' comboPeriod_SelectedIndexChanged; if the combo already has a selection, nothing
            ' changes.
            If (Me.comboPeriod.SelectedIndex = -1 AndAlso comboPeriod.Items.Count > 0) Then comboPeriod.SelectedIndex = 0
            EnableToolBarCtrl()
            ctlGrid.Select()
        End Sub

        ''' <summary>
        ''' useThousands changes only presentation and import scaling. The grid format shows up to
        ''' two optional decimals instead of exactly two, and the XML loader gets 1000 instead of 1
        ''' as its scale. The project group is resolved from sourceManProcId only in enterprise
        ''' mode; elsewhere it stays Nothing and the permission checks are skipped.
        ''' </summary>
        Public Sub New(ByVal finanalizId As Guid, ByVal useThousands As Boolean, ByVal sourceManProcId As Guid)
            Me.New()

            _finanalizId = finanalizId
            If useThousands Then
                _numberFormat = "#,###,###,###,##0.##"
                _decimalScale = 1000
            Else
                _numberFormat = "#,###,###,###,##0.00"
                _decimalScale = 1
            End If

            _sourceManProcId = sourceManProcId

            If Common.g_IsEnterprise Then
                _projectGroup = ProjectGroupController.Instance.GetByManProcId(_sourceManProcId)
            End If
        End Sub

        ''' <summary>
        ''' There is no backing field: the state is the Pushed flag of the toolbar toggle button, so
        ''' setting it changes the button and reading it reflects the user's click.
        ''' </summary>
        Public Property AutoCompute() As Boolean
            Get
                Return ctlToolBar.Buttons(ToolbarCommand.AutoCompute).Pushed
            End Get

            Set(ByVal Value As Boolean)
                ctlToolBar.Buttons(ToolbarCommand.AutoCompute).Pushed = Value
            End Set
        End Property

        ''' <summary>
        ''' Builds both the combo entries and _periodDates from the loaded rows. A date equal to the
        ''' previous distinct date, compared as short-date text in the current culture, adds
        ''' nothing. Each new date is appended to _periodDates and, from the second one on, also
        ''' adds an entry "previous — new". Rows dated D1, D2, D3 give the entries "D1 — D2" and "D2
        ''' — D3" and three dates. A single row gives one date and no entries.
        ''' </summary>
        Private Sub FillPeriods()
            Me._finanalizDataSet = FinanalizDataBO.GetList(_finanalizId)

            Dim firstDate As String = ""
            For Each rowPeriod As FInanalizDataNbDS.FinanalizDataNbRow In Me._finanalizDataSet.FinanalizDataNb
                If firstDate <> "" Then
                    If (firstDate <> rowPeriod.date_pick.ToString("d")) Then
                        comboPeriod.Items.Add(firstDate + " — " + rowPeriod.date_pick.ToString("d"))
                    End If
                End If

                If (Me._periodDates.Count > 0) Then
                    If (firstDate <> rowPeriod.date_pick.ToString("d")) Then
                        firstDate = rowPeriod.date_pick.ToString("d")
                        _periodDates.Add(rowPeriod.date_pick)
                    End If
                Else
                    firstDate = rowPeriod.date_pick.ToString("d")
                    _periodDates.Add(rowPeriod.date_pick)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Prev is enabled only past the first entry and Next only before the last. With a single
        ''' entry both are off. With no entries, SelectedIndex -1 disables Prev, and -1 &lt; -1 is
        ''' false, so Next is disabled too.
        ''' </summary>
        Private Sub EnableToolBarCtrl()
            Me.ctlToolBar.Buttons(ToolbarCommand.PeriodPrev).Enabled = (comboPeriod.SelectedIndex > 0)
            Me.ctlToolBar.Buttons(ToolbarCommand.PeriodNext).Enabled = (comboPeriod.SelectedIndex < comboPeriod.Items.Count - 1)
        End Sub

        ''' <summary>
        ''' Buttons are matched by position against ToolbarCommand. Period stepping only moves the
        ''' combo index; the save and reload happen in comboPeriod_SelectedIndexChanged.
        ''' </summary>
        Private Sub ctlToolBar_ButtonClick(ByVal sender As Object, ByVal e As ToolBarButtonClickEventArgs) Handles ctlToolBar.ButtonClick
            Dim indexButton = ctlToolBar.Buttons.IndexOf(e.Button)

            Select Case (indexButton)
                Case ToolbarCommand.PeriodPrev
                    If (comboPeriod.SelectedIndex > 0) Then
                        Me.comboPeriod.SelectedIndex -= 1
                    End If
                    Return
                Case ToolbarCommand.PeriodNext
                    If (comboPeriod.SelectedIndex < comboPeriod.Items.Count - 1) Then
                        Me.comboPeriod.SelectedIndex += 1
                    End If
                    Return
                ' When ButtonClick fires, the toggle's Pushed flag already holds the new state, so
                ' each refusal undoes it: lacking permission or declining the prompt leaves
                ' autocompute off. Switching it on after confirmation recomputes every total at
                ' once. Switching it off changes nothing else. The prompt warns that hand-entered
                ' subtotals will be recalculated.
                Case ToolbarCommand.AutoCompute
                    If Common.g_IsEnterprise AndAlso
                           Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, CommonEmployer.Update) Then
                        Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                        ctlToolBar.Buttons(ToolbarCommand.AutoCompute).Pushed = False
                        Return
                    End If

                    If (ctlToolBar.Buttons(ToolbarCommand.AutoCompute).Pushed) Then
                        If (Alert.YesNo(Me,
                                        "ВНИМАНИЕ! При включении автоматического подсчета суммы" & vbCrLf &
                                        "все внесенные вручную данные в промежуточные итоги будут пересчитаны." & vbCrLf &
                                        "Продолжить операцию?")) Then

                            If (Me._workingDataSet IsNot Nothing) Then
                                Me.ComputeTotalRow()
                            End If
                        Else
                            ctlToolBar.Buttons(ToolbarCommand.AutoCompute).Pushed = False
                        End If
                    End If
                    Return
                ' These commands fall through to the end of the handler; each one checks
                ' permission itself.
                Case ToolbarCommand.ImportFrom1C
                    ImportDataFromFileXML()
                Case ToolbarCommand.CopyData
                    CopyDataToPeriod()
                Case ToolbarCommand.InterpolateData
                    InterpolateDataToPeriod()
                Case ToolbarCommand.BalancePrint
                    PrintFinanalizData()
            End Select
        End Sub

        ''' <summary>
        ''' Defines four columns on the grid: name, centred code, and the two value columns bound to
        ''' value_a and value_b. Both value columns share the same formatting, edit-state, commit
        ''' and change handlers, so rules written there apply to either date. Their header text is
        ''' replaced with the actual dates in fillDataSet. The column order 0 to 3 is relied on
        ''' there, in ReportFocusedCustomColor (Column &gt; 1) and in the width handler.
        ''' </summary>
        Private Sub InitGrid()
            Dim dataSource As InternalDS = Me._workingDataSet
            Me.ctlGrid.SingleClickEdit = False

            ctlGrid.TableStyles.Clear()
            Dim tableStyle As DataGridTableStyle = GridHelper2.CreateTableStyle(ctlGrid, dataSource.MngFinanalizData.TableName)
            tableStyle.ReadOnly = False
            tableStyle.AllowSorting = False
            tableStyle.RowHeadersVisible = False
            tableStyle.GridColumnStyles.Clear()

            Dim column As GridTextColumn
            Dim textBoxColumn As GridTextColumn

            column = GridHelper2.AddTextColumn(tableStyle, "Наименование раздела / показателя", "name", 492, DBCommon.DBTypeEnum.String)
            AddHandler column.SetCellFormat, AddressOf ReportFocusedCustomColor

            column = GridHelper2.AddTextColumn(tableStyle, "Код", "code", 30, DBCommon.DBTypeEnum.String)
            column.Alignment = HorizontalAlignment.Center

            textBoxColumn = GridHelper2.AddTextColumn(tableStyle, "На", "value_a", 110, DBCommon.DBTypeEnum.String)
            AddHandler textBoxColumn.SetCellFormat, AddressOf ReportFocusedCustomColor
            AddHandler textBoxColumn.SetCellEditState, AddressOf SetCellEditStateHandler
            AddHandler textBoxColumn.CellValueCommit, AddressOf CellValueCommitHandler
            AddHandler textBoxColumn.CellValueChanging, AddressOf CellValueChangingHandler
            AddHandler textBoxColumn.CellValueChanged, AddressOf CellValueChangedHandler
            ' The format comes from the constructor. The column type is String, and
            ' CellValueCommitHandler turns typed text into a plain number before it is stored.
            textBoxColumn.Format = _numberFormat
            textBoxColumn.Alignment = HorizontalAlignment.Right
            textBoxColumn.ReadOnly = False

            textBoxColumn = GridHelper2.AddTextColumn(tableStyle, "На", "value_b", 110, DBCommon.DBTypeEnum.String)
            AddHandler textBoxColumn.SetCellFormat, AddressOf ReportFocusedCustomColor
            AddHandler textBoxColumn.SetCellEditState, AddressOf SetCellEditStateHandler
            AddHandler textBoxColumn.CellValueCommit, AddressOf CellValueCommitHandler
            AddHandler textBoxColumn.CellValueChanging, AddressOf CellValueChangingHandler
            AddHandler textBoxColumn.CellValueChanged, AddressOf CellValueChangedHandler
            textBoxColumn.Format = _numberFormat
            textBoxColumn.Alignment = HorizontalAlignment.Right
            textBoxColumn.ReadOnly = False
        End Sub

        ''' <summary>
        ''' Shows the full line name, trimmed of its indent, as a tooltip when the pointer enters a
        ''' new row over the name column. Since intx is updated whichever column is hit, moving from
        ''' a value column into the name column within the same row keeps the tooltip off until
        ''' another row is entered. Any exception, such as there being no loaded rows, is ignored.
        ''' </summary>
        Private Sub ctlGrid_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles ctlGrid.MouseMove
            Try
                Dim hti As DataGrid.HitTestInfo = ctlGrid.HitTest(New Point(e.X, e.Y))
                If hti.Type = DataGrid.HitTestType.Cell AndAlso hti.Row <> intx Then
                    intx = hti.Row
                    If ToolTip1.Active Then
                        ToolTip1.Active = False
                    End If

                    If hti.Column = 0 Then
                        ToolTip1.SetToolTip(ctlGrid, _workingDataSet.MngFinanalizData.Item(hti.Row).name.Trim)
                        ToolTip1.Active = True
                    Else
                        ToolTip1.Active = False
                    End If
                End If
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Styles by line level. Level 1 headings are bold in the accent colour, and level 2
        ''' headings and section totals are bold. Deeper lines are bold only in the value columns,
        ''' and only when they are computed, that is, not editable. Each bold font is created per
        ''' paint call and handed to the grid to dispose through TextFontDispose. Rows are read from
        ''' the table by visual index, which matches only because sorting is disabled and rows
        ''' cannot be added or removed.
        ''' </summary>
        Private Sub ReportFocusedCustomColor(ByVal sender As Object, ByVal e As CellFormatEventArgs)
            Dim dt As System.Data.DataTable = CType(e.Source.List, DataView).Table
            Dim row As InternalDS.MngFinanalizDataRow = CType(dt.Rows(e.Row), InternalDS.MngFinanalizDataRow)

            Select Case (row.level)
                Case 1
                    e.TextFont = New Font(Me.ctlGrid.Font, FontStyle.Bold)
                    e.TextFontDispose = True
                    e.ForeBrush = GridBrushes.AccentBrush
                Case 2
                    e.TextFont = New Font(Me.ctlGrid.Font, FontStyle.Bold)
                    e.TextFontDispose = True
                Case Else
                    If e.Column > 1 AndAlso Not (row.editable) Then
                        e.TextFont = New Font(Me.ctlGrid.Font, FontStyle.Bold)
                        e.TextFontDispose = True
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' Header rows have no code and are always read-only. Coded lines are read-only when the
        ''' code is empty, or when they are computed (negative code in InsertRecord) and autocompute
        ''' is on. So b1200 and b1600 lock under autocompute, while b1100, inserted with a positive
        ''' code, stays editable. The lease and cr90 lines have an empty code but are forced
        ''' editable by the field check that follows.
        ''' </summary>
        Private Sub SetCellEditStateHandler(ByVal sender As Object, ByVal e As CellEditStateEventArgs)
            Dim dt As System.Data.DataTable = CType(e.Source.List, DataView).Table
            Dim row As InternalDS.MngFinanalizDataRow = CType(dt.Rows(e.Row), InternalDS.MngFinanalizDataRow)

            If (row.IscodeNull()) Then
                e.ReadOnly = True
            Else
                e.ReadOnly = (row.code = "" OrElse (Not row.editable AndAlso Me.AutoCompute))
            End If

            If Not (row.IsfieldNull) Then
                If row.field = "lease" OrElse row.field = "cr90" Then
                    e.ReadOnly = False
                End If
            End If
        End Sub

        ''' <summary>
        ''' Normalises the typed text before it is stored. Parsing with NumberStyles.Currency in the
        ''' current culture accepts group separators, a currency symbol and parentheses for
        ''' negatives, and "0.##" rewrites the value without separators and with at most two
        ''' decimals. In a culture with comma groups and a period decimal, "(1,234.567)" becomes
        ''' "-1234.57". Text that does not parse is left as typed.
        ''' </summary>
        Private Sub CellValueCommitHandler(ByVal sender As Object, ByVal e As CellValueCommitEventArgs)
            Try
                Dim strValue = CType(e.Value, String)
                Dim value As Double = Double.Parse(strValue, NumberStyles.Currency)
                e.Value = value.ToString("0.##")
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Rounds the incoming value to two decimals with Math.Round's default round-half-to-even,
        ''' so 1.125 becomes 1.12.
        ''' </summary>
        Private Sub CellValueChangingHandler(ByVal sender As Object, ByVal e As CellValueChangingEventArgs)
            e.Value = Round(CDbl(e.Value), 2)
        End Sub

        ''' <summary>
        ''' Runs after a value cell is stored and keeps the totals that depend on the edited line
        ''' current. Null values on the edited line are set to zero first, so the arithmetic never
        ''' meets a null on that line. Section sums and profit-and-loss subtotals are recomputed on
        ''' every edit, whether autocompute is on or not; only the b2421 rule depends on it. Each
        ''' case refreshes only the total that directly contains the edited line, then one balance
        ''' total.
        ''' </summary>
        Private Sub CellValueChangedHandler(ByVal sender As Object, ByVal e As CellValueChangedEventArgs)
            Dim textRow As InternalDS.MngFinanalizDataRow = CType(CType(e.Source.List, DataView).Table.Rows(e.Row), InternalDS.MngFinanalizDataRow)

            If textRow.Isvalue_aNull Then textRow.value_a = 0
            If textRow.Isvalue_bNull Then textRow.value_b = 0

            Dim existsRule33 As Boolean = False
            Dim existsRule38 As Boolean = False

            ' Only under autocompute: when b2421 changes and a b2420 line exists, b2420 is capped
            ' at b2120 in each date column, so b2420 = 500 with b2120 = 300 becomes 300. The b2120
            ' lookup is indexed directly, so that line must exist.
            If (Me.AutoCompute) Then
                'Правило для б2421
                Select Case textRow.field
                    Case "b2421"
                        Dim RowB2420() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b2420'"), InternalDS.MngFinanalizDataRow())
                        If RowB2420.Length > 0 Then
                            Dim RowB2120() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b2120'"), InternalDS.MngFinanalizDataRow())
                            If RowB2420(0).value_a > RowB2120(0).value_a Then
                                RowB2420(0).value_a = RowB2120(0).value_a
                            End If
                            If RowB2420(0).value_b > RowB2120(0).value_b Then
                                RowB2420(0).value_b = RowB2120(0).value_b
                            End If
                        End If
                End Select
            End If

            Select Case textRow.field
                ' b1100 becomes the sum of lines b1110 to b1190 for each column, because
                ' DataTable.Compute sums over the rows matching the IN filter. The flag then
                ' routes to the assets balance b1600.
                Case "b1110", "b1120", "b1130", "b1140", "b1150", "b1160", "b1170", "b1180", "b1190"
                    Dim RowB1100() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b1100'"), InternalDS.MngFinanalizDataRow())
                    If RowB1100.Length > 0 Then
                        RowB1100(0).value_a =
                            CDbl(Me._workingDataSet.MngFinanalizData.Compute("SUM(value_a)",
                            "field IN ('b1110', 'b1120', 'b1130', 'b1140', 'b1150', 'b1160', 'b1170', 'b1180', 'b1190')"))
                        RowB1100(0).value_b =
                            CDbl(Me._workingDataSet.MngFinanalizData.Compute("SUM(value_b)",
                            "field IN ('b1110', 'b1120', 'b1130', 'b1140', 'b1150', 'b1160', 'b1170', 'b1180', 'b1190')"))
                    End If
                    existsRule33 = True

                Case "b1210", "b1220", "b1230", "b1240", "b1250", "b1260"
                    Dim RowB1200() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b1200'"), InternalDS.MngFinanalizDataRow())
                    If RowB1200.Length > 0 Then
                        RowB1200(0).value_a =
                            CDbl(Me._workingDataSet.MngFinanalizData.Compute("SUM(value_a)",
                             "field IN ('b1210', 'b1220', 'b1230', 'b1240', 'b1250', 'b1260')"))
                        RowB1200(0).value_b =
                            CDbl(Me._workingDataSet.MngFinanalizData.Compute("SUM(value_b)",
                             "field IN ('b1210', 'b1220', 'b1230', 'b1240', 'b1250', 'b1260')"))
                    End If
                    existsRule33 = True

                ' b1320 triggers this recalculation but is left out of the summed set and
                ' subtracted instead. With b1310 = 100, b1320 = 10 and b1370 = 50, b1300 = 150 -
                ' 10 = 140. The b1320 lookup is indexed directly, so that line must exist whenever
                ' b1300 does.
                Case "b1310", "b1320", "b1340", "b1350", "b1360", "b1370"
                    Dim RowB1300() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b1300'"), InternalDS.MngFinanalizDataRow())
                    Dim RowB1320() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b1320'"), InternalDS.MngFinanalizDataRow())

                    If RowB1300.Length > 0 Then
                        RowB1300(0).value_a =
                            CDbl(Me._workingDataSet.MngFinanalizData.Compute("SUM(value_a)",
                             "field IN ('b1310', 'b1340', 'b1350', 'b1360', 'b1370')")) - RowB1320(0).value_a
                        RowB1300(0).value_b =
                            CDbl(Me._workingDataSet.MngFinanalizData.Compute("SUM(value_b)",
                             "field IN ('b1310', 'b1340', 'b1350', 'b1360', 'b1370')")) - RowB1320(0).value_b
                    End If
                    existsRule38 = True

                Case "b1410", "b1420", "b1430", "b1450"
                    Dim RowB1400() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b1400'"), InternalDS.MngFinanalizDataRow())
                    If RowB1400.Length > 0 Then
                        RowB1400(0).value_a =
                            CDbl(Me._workingDataSet.MngFinanalizData.Compute("SUM(value_a)",
                             "field IN ('b1410', 'b1420', 'b1430', 'b1450')"))
                        RowB1400(0).value_b =
                            CDbl(Me._workingDataSet.MngFinanalizData.Compute("SUM(value_b)",
                             "field IN ('b1410', 'b1420', 'b1430', 'b1450')"))
                    End If
                    existsRule38 = True

                Case "b1510", "b1520", "b1530", "b1540", "b1550"
                    Dim RowB1500() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b1500'"), InternalDS.MngFinanalizDataRow())
                    If RowB1500.Length > 0 Then
                        RowB1500(0).value_a =
                            CDbl(Me._workingDataSet.MngFinanalizData.Compute("SUM(value_a)",
                             "field IN ('b1510', 'b1520', 'b1530', 'b1540', 'b1550')"))
                        RowB1500(0).value_b =
                            CDbl(Me._workingDataSet.MngFinanalizData.Compute("SUM(value_b)",
                             "field IN ('b1510', 'b1520', 'b1530', 'b1540', 'b1550')"))
                    End If
                    existsRule38 = True

                ' Profit-and-loss subtotals are differences, not sums. Only the next subtotal up
                ' is refreshed: editing b2110 updates b2100 but leaves b2200, b2300 and b2400
                ' unchanged until one of their own inputs is edited or ComputeTotalRow runs.
                ' Editing a subtotal itself, such as b2200, refreshes the subtotal above it.
                Case "b2110", "b2120"
                    Dim RowB2100() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b2100'"), InternalDS.MngFinanalizDataRow())
                    If RowB2100.Length > 0 Then
                        Dim RowB2120() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b2120'"), InternalDS.MngFinanalizDataRow())
                        Dim RowB2110() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b2110'"), InternalDS.MngFinanalizDataRow())
                        RowB2100(0).value_a = RowB2110(0).value_a - RowB2120(0).value_a
                        RowB2100(0).value_b = RowB2110(0).value_b - RowB2120(0).value_b
                    End If
                    existsRule38 = True

                Case "b2210", "b2220"
                    Dim RowB2200() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b2200'"), InternalDS.MngFinanalizDataRow())
                    If RowB2200.Length > 0 Then
                        Dim RowB2100() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b2100'"), InternalDS.MngFinanalizDataRow())
                        Dim RowB2210() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b2210'"), InternalDS.MngFinanalizDataRow())
                        Dim RowB2220() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b2220'"), InternalDS.MngFinanalizDataRow())
                        RowB2200(0).value_a = RowB2100(0).value_a - RowB2210(0).value_a - RowB2220(0).value_a
                        RowB2200(0).value_b = RowB2100(0).value_b - RowB2210(0).value_b - RowB2220(0).value_b
                    End If
                    existsRule38 = True

                ' Pre-tax result: b2300 = b2200 + b2310 + b2320 - b2330 + b2340 - b2350. With
                ' sales profit 1000, participation income 50, interest receivable 20, interest
                ' payable 70, other income 30 and other expenses 80, b2300 = 950.
                Case "b2200", "b2310", "b2320", "b2330", "b2340", "b2350"
                    Dim RowB2300() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b2300'"), InternalDS.MngFinanalizDataRow())
                    If RowB2300.Length > 0 Then
                        Dim RowB2200() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b2200'"), InternalDS.MngFinanalizDataRow())
                        Dim RowB2310() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b2310'"), InternalDS.MngFinanalizDataRow())
                        Dim RowB2320() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b2320'"), InternalDS.MngFinanalizDataRow())
                        Dim RowB2330() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b2330'"), InternalDS.MngFinanalizDataRow())
                        Dim RowB2340() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b2340'"), InternalDS.MngFinanalizDataRow())
                        Dim RowB2350() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b2350'"), InternalDS.MngFinanalizDataRow())
                        RowB2300(0).value_a = RowB2200(0).value_a + RowB2310(0).value_a + RowB2320(0).value_a - RowB2330(0).value_a + RowB2340(0).value_a - RowB2350(0).value_a
                        RowB2300(0).value_b = RowB2200(0).value_b + RowB2310(0).value_b + RowB2320(0).value_b - RowB2330(0).value_b + RowB2340(0).value_b - RowB2350(0).value_b
                    End If
                    existsRule38 = True

                ' Net result: b2400 = b2300 - b2410 + b2430 + b2450 - b2460. b2421 is in the case
                ' list, so editing it refreshes b2400, but its value is not part of the formula.
                ' With b2300 = 950, b2410 = 190 and the others zero, b2400 = 760.
                Case "b2300", "b2410", "b2421", "b2430", "b2450", "b2460"
                    Dim RowB2400() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b2400'"), InternalDS.MngFinanalizDataRow())
                    If RowB2400.Length > 0 Then
                        Dim RowB2300() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b2300'"), InternalDS.MngFinanalizDataRow())
                        Dim RowB2410() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b2410'"), InternalDS.MngFinanalizDataRow())
                        Dim RowB2430() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b2430'"), InternalDS.MngFinanalizDataRow())
                        Dim RowB2450() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b2450'"), InternalDS.MngFinanalizDataRow())
                        Dim RowB2460() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b2460'"), InternalDS.MngFinanalizDataRow())
                        RowB2400(0).value_a = RowB2300(0).value_a - RowB2410(0).value_a + RowB2430(0).value_a + RowB2450(0).value_a - RowB2460(0).value_a
                        RowB2400(0).value_b = RowB2300(0).value_b - RowB2410(0).value_b + RowB2430(0).value_b + RowB2450(0).value_b - RowB2460(0).value_b
                    End If
                    existsRule38 = True

                ' b2500 is a plain sum of b2400, b2510 and b2520.
                Case "b2400", "b2510", "b2520"
                    Dim RowB2500() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b2500'"), InternalDS.MngFinanalizDataRow())
                    If RowB2500.Length > 0 Then
                        RowB2500(0).value_a =
                            CDbl(Me._workingDataSet.MngFinanalizData.Compute("SUM(value_a)",
                             "field IN ('b2400', 'b2510', 'b2520')"))
                        RowB2500(0).value_b =
                            CDbl(Me._workingDataSet.MngFinanalizData.Compute("SUM(value_b)",
                             "field IN ('b2400', 'b2510', 'b2520')"))
                    End If
                    existsRule38 = True
            End Select

            ' Balance totals: b1600 adds b1100 and b1200, and b1700 adds b1300, b1400 and b1500.
            ' Only one of them is refreshed per edit, chosen by which case ran, and
            ' profit-and-loss edits also refresh b1700. An edit to a line outside all cases, such
            ' as b2900 or lease, refreshes neither.
            If existsRule33 Then
                Dim RowB1600() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b1600'"), InternalDS.MngFinanalizDataRow())
                If RowB1600.Length > 0 Then
                    RowB1600(0).value_a =
                        CDbl(Me._workingDataSet.MngFinanalizData.Compute("SUM(value_a)",
                         "field IN ('b1100', 'b1200')"))
                    RowB1600(0).value_b =
                        CDbl(Me._workingDataSet.MngFinanalizData.Compute("SUM(value_b)",
                         "field IN ('b1100', 'b1200')"))
                End If
            ElseIf existsRule38 Then
                Dim RowB1700() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b1700'"), InternalDS.MngFinanalizDataRow())
                If RowB1700.Length > 0 Then
                    RowB1700(0).value_a =
                        CDbl(Me._workingDataSet.MngFinanalizData.Compute("SUM(value_a)",
                         "field IN ('b1300', 'b1400', 'b1500')"))
                    RowB1700(0).value_b =
                        CDbl(Me._workingDataSet.MngFinanalizData.Compute("SUM(value_b)",
                         "field IN ('b1300', 'b1400', 'b1500')"))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Recalculates every total with the same formulas as CellValueChangedHandler, ordered so
        ''' that each total follows the totals it reads. Section sums come first, then b2100, b2200,
        ''' b2300, b2400 and b2500 in chain order, and the two balance totals last. One pass
        ''' therefore leaves the whole form consistent. A missing target line is skipped, but the
        ''' lines read by the difference formulas must exist.
        ''' </summary>
        Private Sub ComputeTotalRow()
            Dim RowB1100() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b1100'"), InternalDS.MngFinanalizDataRow())
            If RowB1100.Length > 0 Then
                RowB1100(0).value_a =
                    CDbl(Me._workingDataSet.MngFinanalizData.Compute("SUM(value_a)",
                    "field IN ('b1110', 'b1120', 'b1130', 'b1140', 'b1150', 'b1160', 'b1170', 'b1180', 'b1190')"))
                RowB1100(0).value_b =
                    CDbl(Me._workingDataSet.MngFinanalizData.Compute("SUM(value_b)",
                    "field IN ('b1110', 'b1120', 'b1130', 'b1140', 'b1150', 'b1160', 'b1170', 'b1180', 'b1190')"))
            End If

            Dim RowB1200() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b1200'"), InternalDS.MngFinanalizDataRow())
            If RowB1200.Length > 0 Then
                RowB1200(0).value_a =
                    CDbl(Me._workingDataSet.MngFinanalizData.Compute("SUM(value_a)",
                     "field IN ('b1210', 'b1220', 'b1230', 'b1240', 'b1250', 'b1260')"))
                RowB1200(0).value_b =
                    CDbl(Me._workingDataSet.MngFinanalizData.Compute("SUM(value_b)",
                     "field IN ('b1210', 'b1220', 'b1230', 'b1240', 'b1250', 'b1260')"))
            End If

            ' From here on, RowB1200 holds whichever total is being written; in this block it is
            ' b1300.
            RowB1200 = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b1300'"), InternalDS.MngFinanalizDataRow())
            If RowB1200.Length > 0 Then
                Dim RowB1320() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b1320'"), InternalDS.MngFinanalizDataRow())
                RowB1200(0).value_a =
                    CDbl(Me._workingDataSet.MngFinanalizData.Compute("SUM(value_a)",
                     "field IN ('b1310', 'b1340', 'b1350', 'b1360', 'b1370')")) - RowB1320(0).value_a
                RowB1200(0).value_b =
                    CDbl(Me._workingDataSet.MngFinanalizData.Compute("SUM(value_b)",
                     "field IN ('b1310', 'b1340', 'b1350', 'b1360', 'b1370')")) - RowB1320(0).value_b
            End If

            RowB1200 = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b1400'"), InternalDS.MngFinanalizDataRow())
            If RowB1200.Length > 0 Then
                RowB1200(0).value_a =
                    CDbl(Me._workingDataSet.MngFinanalizData.Compute("SUM(value_a)",
                     "field IN ('b1410', 'b1420', 'b1430', 'b1450')"))
                RowB1200(0).value_b =
                    CDbl(Me._workingDataSet.MngFinanalizData.Compute("SUM(value_b)",
                     "field IN ('b1410', 'b1420', 'b1430', 'b1450')"))
            End If

            RowB1200 = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b1500'"), InternalDS.MngFinanalizDataRow())
            If RowB1200.Length > 0 Then
                RowB1200(0).value_a =
                    CDbl(Me._workingDataSet.MngFinanalizData.Compute("SUM(value_a)",
                     "field IN ('b1510', 'b1520', 'b1530', 'b1540', 'b1550')"))
                RowB1200(0).value_b =
                    CDbl(Me._workingDataSet.MngFinanalizData.Compute("SUM(value_b)",
                     "field IN ('b1510', 'b1520', 'b1530', 'b1540', 'b1550')"))
            End If

            RowB1200 = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b2100'"), InternalDS.MngFinanalizDataRow())
            If RowB1200.Length > 0 Then
                Dim RowB2120() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b2120'"), InternalDS.MngFinanalizDataRow())
                Dim RowB2110() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b2110'"), InternalDS.MngFinanalizDataRow())
                RowB1200(0).value_a = RowB2110(0).value_a - RowB2120(0).value_a
                RowB1200(0).value_b = RowB2110(0).value_b - RowB2120(0).value_b
            End If

            RowB1200 = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b2200'"), InternalDS.MngFinanalizDataRow())
            If RowB1200.Length > 0 Then
                Dim RowB2100() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b2100'"), InternalDS.MngFinanalizDataRow())
                Dim RowB2210() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b2210'"), InternalDS.MngFinanalizDataRow())
                Dim RowB2220() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b2220'"), InternalDS.MngFinanalizDataRow())
                RowB1200(0).value_a = RowB2100(0).value_a - RowB2210(0).value_a - RowB2220(0).value_a
                RowB1200(0).value_b = RowB2100(0).value_b - RowB2210(0).value_b - RowB2220(0).value_b
            End If

            RowB1200 = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b2300'"), InternalDS.MngFinanalizDataRow())
            If RowB1200.Length > 0 Then
                Dim RowB2200() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b2200'"), InternalDS.MngFinanalizDataRow())
                Dim RowB2310() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b2310'"), InternalDS.MngFinanalizDataRow())
                Dim RowB2320() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b2320'"), InternalDS.MngFinanalizDataRow())
                Dim RowB2330() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b2330'"), InternalDS.MngFinanalizDataRow())
                Dim RowB2340() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b2340'"), InternalDS.MngFinanalizDataRow())
                Dim RowB2350() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b2350'"), InternalDS.MngFinanalizDataRow())
                RowB1200(0).value_a = RowB2200(0).value_a + RowB2310(0).value_a + RowB2320(0).value_a - RowB2330(0).value_a + RowB2340(0).value_a - RowB2350(0).value_a
                RowB1200(0).value_b = RowB2200(0).value_b + RowB2310(0).value_b + RowB2320(0).value_b - RowB2330(0).value_b + RowB2340(0).value_b - RowB2350(0).value_b
            End If

            RowB1200 = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b2400'"), InternalDS.MngFinanalizDataRow())
            If RowB1200.Length > 0 Then
                Dim RowB2300() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b2300'"), InternalDS.MngFinanalizDataRow())
                Dim RowB2410() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b2410'"), InternalDS.MngFinanalizDataRow())
                Dim RowB2430() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b2430'"), InternalDS.MngFinanalizDataRow())
                Dim RowB2450() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b2450'"), InternalDS.MngFinanalizDataRow())
                Dim RowB2460() = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b2460'"), InternalDS.MngFinanalizDataRow())
                RowB1200(0).value_a = RowB2300(0).value_a - RowB2410(0).value_a + RowB2430(0).value_a + RowB2450(0).value_a - RowB2460(0).value_a
                RowB1200(0).value_b = RowB2300(0).value_b - RowB2410(0).value_b + RowB2430(0).value_b + RowB2450(0).value_b - RowB2460(0).value_b
            End If

            RowB1200 = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b2500'"), InternalDS.MngFinanalizDataRow())
            If RowB1200.Length > 0 Then
                RowB1200(0).value_a = CDbl(Me._workingDataSet.MngFinanalizData.Compute("SUM(value_a)",
                                                    "field IN ('b2400', 'b2510', 'b2520')"))
                RowB1200(0).value_b = CDbl(Me._workingDataSet.MngFinanalizData.Compute("SUM(value_b)",
                                                    "field IN ('b2400', 'b2510', 'b2520')"))
            End If

            ' The balance totals come last so they read the section totals computed above.
            RowB1200 = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b1600'"), InternalDS.MngFinanalizDataRow())
            If RowB1200.Length > 0 Then
                RowB1200(0).value_a =
                    CDbl(Me._workingDataSet.MngFinanalizData.Compute("SUM(value_a)",
                     "field IN ('b1100', 'b1200')"))
                RowB1200(0).value_b =
                    CDbl(Me._workingDataSet.MngFinanalizData.Compute("SUM(value_b)",
                     "field IN ('b1100', 'b1200')"))
            End If

            RowB1200 = DirectCast(Me._workingDataSet.MngFinanalizData.Select("field='b1700'"), InternalDS.MngFinanalizDataRow())
            If RowB1200.Length > 0 Then
                RowB1200(0).value_a =
                    CDbl(Me._workingDataSet.MngFinanalizData.Compute("SUM(value_a)",
                     "field IN ('b1300', 'b1400', 'b1500')"))
                RowB1200(0).value_b =
                    CDbl(Me._workingDataSet.MngFinanalizData.Compute("SUM(value_b)",
                     "field IN ('b1300', 'b1400', 'b1500')"))
            End If
        End Sub

        ''' <summary>
        ''' The sign of rowCode decides the row kind. Positive gives an editable row. Negative
        ''' gives a computed row, drawn bold and locked while autocompute is on. Zero gives a header
        ''' row without a code. The code is the absolute value formatted with at least three digits,
        ''' so -1200 becomes "1200". The lease and cr90 rows are always editable and get an empty
        ''' code.
        ''' </summary>
        Private Sub InsertRecord(ByVal level As Int32, ByVal name As String, Optional ByVal rowCode As Integer = 0,
                                 Optional ByVal field As String = Nothing)
            Dim row As InternalDS.MngFinanalizDataRow = DirectCast(Me._workingDataSet.MngFinanalizData.NewRow(), InternalDS.MngFinanalizDataRow)
            ' Indents deeper lines by four spaces per level beyond 2, so level 3 gets four spaces
            ' and level 4 gets eight; the tooltip trims them off again.
            If level > 2 Then
                name = Space((level - 2) * 4) + name
            End If

            row.name = name
            row.level = level
            If rowCode <> 0 Then
                row.editable = rowCode > 0
                row.code = Math.Abs(rowCode).ToString("000")
            Else
                row.editable = False
            End If

            If Not (IsNothing(field)) Then
                If field = "lease" OrElse field = "cr90" Then
                    row.editable = True
                    row.code = ""
                End If
            End If

            ' Header lines pass no field and keep a null field and null values. For data lines,
            ' the field name is both the column read from the two stored period rows and the key
            ' used by the totals and by AcceptingChanges. Each stored value is read through
            ' SafeDBValue as a Double.
            If Not (IsNothing(field)) Then
                row.field = field
                row.value_a = CDbl(DBCommon.SafeDBValue(Me._currentPeriodRow, field, DBCommon.DBTypeEnum.Double))
                row.value_b = CDbl(DBCommon.SafeDBValue(Me._nextPeriodRow, field, DBCommon.DBTypeEnum.Double))
            End If

            Me._workingDataSet.MngFinanalizData.AddMngFinanalizDataRow(row)
        End Sub

        ''' <summary>
        ''' Rebuilds the grid for the selected combo entry. Entry i shows dataset row i in the first
        ''' value column and row i+1 in the second, so at least i+2 rows must exist. The line layout
        ''' is fixed here: each data line's field name must be a column of the dated rows, and the
        ''' order of InsertRecord calls is the display order. Grid edits are not copied back here;
        ''' SaveAllChanges does that before a period switch.
        ''' </summary>
        Private Sub fillDataSet()
            Dim index As Integer = 0
            Dim currentRow As FInanalizDataNbDS.FinanalizDataNbRow = CType(Me._finanalizDataSet.FinanalizDataNb(comboPeriod.SelectedIndex), FInanalizDataNbDS.FinanalizDataNbRow)
            Dim nextRow As FInanalizDataNbDS.FinanalizDataNbRow = CType(Me._finanalizDataSet.FinanalizDataNb(comboPeriod.SelectedIndex + 1), FInanalizDataNbDS.FinanalizDataNbRow)

            Me._selectedPeriodDate = currentRow.date_pick
            Dim columStyle As DataGridTableStyle = ctlGrid.TableStyles(0)
            ' Column headers 2 and 3 show the two dates of the pair.
            columStyle.GridColumnStyles(2).HeaderText = currentRow.date_pick.ToShortDateString
            columStyle.GridColumnStyles(3).HeaderText = nextRow.date_pick.ToShortDateString

            index = 0
            For Each dateOfChange As DateTime In _periodDates
                If Date.Compare(dateOfChange, Me._selectedPeriodDate) = 0 Then
                    Exit For
                End If
                index += 1
            Next

            ' The grid is detached while the table is cleared and refilled, and it is rebound to
            ' the complete table at the end.
            ctlGrid.DataSource = Nothing
            Me._workingDataSet.MngFinanalizData.Clear()

            ' InsertRecord reads values from these two rows. They are set just for the build and
            ' cleared when it ends.
            Me._currentPeriodRow = currentRow
            Me._nextPeriodRow = nextRow

            InsertRecord(1, "БУХГАЛТЕРСКИЙ БАЛАНС: АКТИВЫ", 0)
            InsertRecord(2, "I. Внеоборотные активы", 0)
            InsertRecord(3, "Нематериальные активы", 1110, "b1110")
            InsertRecord(3, "Результаты исследований и разработок", 1120, "b1120")
            InsertRecord(3, "Нематериальные поисковые активы", 1130, "b1130")
            InsertRecord(3, "Материальные поисковые активы", 1140, "b1140")
            InsertRecord(3, "Основные средства", 1150, "b1150")
            InsertRecord(3, "Доходные вложения в материальные ценности", 1160, "b1160")
            InsertRecord(3, "Финансовые вложения", 1170, "b1170")
            InsertRecord(3, "Отложенные налоговые активы", 1180, "b1180")
            InsertRecord(3, "Прочие внеоборотные активы", 1190, "b1190")
            InsertRecord(2, "Итого по разделу I", 1100, "b1100")
            InsertRecord(2, "II. Оборотные активы", 0)
            InsertRecord(3, "Запасы", 1210, "b1210")
            InsertRecord(3, "Налог на добавленную стоимость по приобретенным ценностям", 1220, "b1220")
            InsertRecord(3, "Дебиторская задолженность", 1230, "b1230")
            InsertRecord(3, "Финансовые вложения (за исключение денежных эквивалентов)", 1240, "b1240")
            InsertRecord(3, "Денежные средства и денежные эквиваленты", 1250, "b1250")
            InsertRecord(3, "Прочие оборотные активы", 1260, "b1260")
            InsertRecord(2, "Итого по разделу II", -1200, "b1200")
            InsertRecord(2, "БАЛАНС (сумма строк 1100 + 1200)", -1600, "b1600")
            InsertRecord(1, "", 0)
            InsertRecord(1, "БУХГАЛТЕРСКИЙ БАЛАНС: ПАССИВЫ", 0)
            InsertRecord(2, "III. Капитал и резервы", 0)
            InsertRecord(3, "Уставной капитал (складочный капитал, уставной фонд, вклады товарищей)", 1310, "b1310")
            InsertRecord(3, "Собственные акции, выкупленные у акционеров", 1320, "b1320")
            InsertRecord(3, "Переоценка внеоборотных активов", 1340, "b1340")
            InsertRecord(3, "Добавочный капитал (без переоценки)", 1350, "b1350")
            InsertRecord(3, "Резервный капитал", 1360, "b1360")
            InsertRecord(3, "Нераспределенная прибыль (непокрытый убыток)", 1370, "b1370")
            InsertRecord(2, "Итого по разделу III", 1300, "b1300")
            InsertRecord(2, "IV. Долгосрочные обязательства", 0)
            InsertRecord(3, "Заемные средства", 1410, "b1410")
            InsertRecord(3, "Отложенные налоговые обязательства", 1420, "b1420")
            InsertRecord(3, "Оценочные обязательства", 1430, "b1430")
            InsertRecord(3, "Прочие обязательства", 1450, "b1450")
            InsertRecord(2, "Итого по разделу IV", 1400, "b1400")
            InsertRecord(2, "V. Краткосрочные обязательства", 0)
            InsertRecord(3, "Заемные средства", 1510, "b1510")
            InsertRecord(3, "Кредиторская задолженность", 1520, "b1520")
            InsertRecord(3, "Доходы будущих периодов", 1530, "b1530")
            InsertRecord(3, "Оценочные обязательства", 1540, "b1540")
            InsertRecord(3, "Прочие обязательства", 1550, "b1550")
            InsertRecord(2, "Итого по разделу V", 1500, "b1500")
            InsertRecord(2, "БАЛАНС (сумма всех строк в разделе ПАССИВЫ)", 1700, "b1700")
            InsertRecord(1, "", 0)
            InsertRecord(1, "ОТЧЕТ О ПРИБЫЛЯХ И УБЫТКАХ", 0)
            InsertRecord(2, "I. Финансовые результаты", 0)
            InsertRecord(3, "Выручка", 2110, "b2110")
            InsertRecord(3, "Себестоимость продаж", 2120, "b2120")
            InsertRecord(3, "Валовая прибыль (убыток)", 2100, "b2100")
            InsertRecord(3, "Коммерческие расходы", 2210, "b2210")
            InsertRecord(3, "Управленческие расходы", 2220, "b2220")
            InsertRecord(3, "Прибыль (убыток) от продаж", 2200, "b2200")
            InsertRecord(3, "Доходы от участия в других организациях", 2310, "b2310")
            InsertRecord(3, "Проценты к получению", 2320, "b2320")
            InsertRecord(3, "Проценты к уплате", 2330, "b2330")
            InsertRecord(3, "Прочие доходы", 2340, "b2340")
            InsertRecord(3, "Прочие расходы", 2350, "b2350")
            InsertRecord(3, "Прибыль (убыток) до налогообложения", 2300, "b2300")
            InsertRecord(3, "Текущий налог на прибыль", 2410, "b2410")
            InsertRecord(3, "в т.ч. Постоянные налоговые обязательства (активы)", 2421, "b2421")
            InsertRecord(3, "Изменение отложенных налоговых обязательств", 2430, "b2430")
            InsertRecord(3, "Изменение отложенных налоговых активов", 2450, "b2450")
            InsertRecord(3, "Прочее", 2460, "b2460")
            InsertRecord(3, "Чистая прибыль (убыток)", 2400, "b2400")
            InsertRecord(2, "II. СПРАВОЧНО:", 0)
            InsertRecord(3,
                         "Результат от переоценки внеоборотных активов, не включаемый в чистую прибыль (убыток) периода", 2510,
                         "b2510")
            InsertRecord(3, "Результат от прочих операций, не включаемый в чистую прибыль (убыток) периода", 2520, "b2520")
            InsertRecord(3, "Совокупный финансовый результат периода", 2500, "b2500")
            InsertRecord(3, "Базовая прибыль (убыток) на акцию", 2900, "b2900")
            InsertRecord(3, "Разводненная прибыль (убыток) на акцию", 2910, "b2910")
            InsertRecord(1, "", 0)
            InsertRecord(2, "ДОПОЛНИТЕЛЬНЫЕ ДАННЫЕ", 0)
            InsertRecord(3, "Кап. затраты по аренде имущества", 0, "lease")
            InsertRecord(3, "Главная книга (кредит сч.90 субсчет 1)", 0, "cr90")

            Me._currentPeriodRow = Nothing
            Me._nextPeriodRow = Nothing
            ' Marks every freshly built row unchanged, so the change set read by AcceptingChanges
            ' holds only later edits, including totals the cell handlers recompute. Without this,
            ' every line would be written back on the next save.
            Me._workingDataSet.AcceptChanges()

            ctlGrid.DataSource = _workingDataSet.MngFinanalizData
            ' Disallows adding and deleting rows through the bound view, so the grid's rows stay
            ' exactly the fixed layout and row indexes keep matching table rows.
            With CType(CType(Me.BindingContext.Item(ctlGrid.DataSource, ctlGrid.DataMember), CurrencyManager).List, DataView)
                .AllowNew = False
                .AllowDelete = False
            End With
        End Sub

        ''' <summary>
        ''' The order here is essential. The current cell is moved away first, so an edit in
        ''' progress ends and reaches the table. SaveAllChanges then writes the grid back using
        ''' _selectedPeriodDate, which still names the pair being left. Only then does fillDataSet
        ''' replace the grid and the date. The saved cell is restored afterwards.
        ''' </summary>
        Private Sub comboPeriod_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles comboPeriod.SelectedIndexChanged
            _savedCell = ctlGrid.CurrentCell
            ctlGrid.CurrentCell = New DataGridCell(0, 0)
            SaveAllChanges()
            fillDataSet()
            Me._periodChanged = True
            EnableToolBarCtrl()
            ctlGrid.Select()
            ctlGrid.CurrentCell = _savedCell
        End Sub

        ''' <summary>
        ''' Copies each changed grid line back by its field name: value_a into dataset row id and
        ''' value_b into row id+1, matching the pair fillDataSet showed for combo index id. With id
        ''' = 1, a changed b1150 line writes rows 1 and 2. Accepting the working changes afterwards
        ''' stops a later call from writing the same values again. The dataset rows stay modified
        ''' until OK stores them.
        ''' </summary>
        Private Sub AcceptingChanges(ByVal id As Integer)
            Dim currentPeriod As FInanalizDataNbDS.FinanalizDataNbRow = DirectCast(Me._finanalizDataSet.FinanalizDataNb(id), FInanalizDataNbDS.FinanalizDataNbRow)
            Dim connectedPeriod As FInanalizDataNbDS.FinanalizDataNbRow = DirectCast(Me._finanalizDataSet.FinanalizDataNb(id + 1), FInanalizDataNbDS.FinanalizDataNbRow)
            Dim rowData As InternalDS.MngFinanalizDataRow

            If Me._workingDataSet.HasChanges() Then
                For Each row As DataRow In Me._workingDataSet.GetChanges.Tables("MngFinanalizData").Rows
                    rowData = DirectCast(row, InternalDS.MngFinanalizDataRow)
                    currentPeriod(rowData.field) = rowData.value_a
                    connectedPeriod(rowData.field) = rowData.value_b
                Next row

                Me._workingDataSet.AcceptChanges()
            End If
        End Sub

        ''' <summary>
        ''' The first call, made when the first period is loaded, only arms _hasPendingSave. Every
        ''' later call writes the grid back into the period that was shown. It must run before
        ''' fillDataSet, which clears the grid table. index is the position of the shown period's
        ''' first date in _periodDates, which equals its combo index. With no period shown there is
        ''' nothing to write back.
        ''' </summary>
        Private Sub SaveAllChanges()
            Dim index As Integer = 0
            If Me._hasPendingSave AndAlso comboPeriod.SelectedIndex <> -1 Then
                For Each dateOfChange As DateTime In _periodDates
                    If Date.Compare(dateOfChange, Me._selectedPeriodDate) = 0 Then
                        Exit For
                    End If
                    index += 1
                Next
                AcceptingChanges(index)
            End If
            Me._hasPendingSave = True
        End Sub

        ''' <summary>
        ''' Without permission, the form closes with OK and nothing is stored. Otherwise the grid is
        ''' written back, all dated rows are stored, and the dataset's changes are accepted, so the
        ''' Closing handler finds nothing unsaved and does not prompt. The autocompute flag is then
        ''' stored on the analysis row if that row exists. On any exception the error is shown, and
        ''' DialogResult None keeps the form open with the data still in memory.
        ''' </summary>
        Private Sub SaveDataToDatabase(ByVal sender As Object, ByVal e As EventArgs) Handles btnOk.Click
            Cursor = Cursors.WaitCursor

            Try
                If Common.g_IsEnterprise AndAlso
                       Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, CommonEmployer.Update) Then
                    Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                    DialogResult = DialogResult.OK
                    _hasPendingSave = False
                    Me.Close()
                    Return
                End If

                _hasPendingSave = True
                SaveAllChanges()
                FinanalizDataBO.UpdateAll(Me._finanalizDataSet)
                Me._finanalizDataSet.AcceptChanges()

                Dim finanaliz = FinanalizBO.GetById(Me._finanalizId)
                If finanaliz.Finanaliz.Count <> 0 Then
                    finanaliz.Finanaliz(0).autocompute = Me.AutoCompute
                    FinanalizBO.Update(finanaliz)
                End If

                DialogResult = DialogResult.OK
                Me.Close()
            Catch ex As Exception
                Alert.ShowErrorBox(ex)
                DialogResult = DialogResult.None
            Finally
                Cursor = Cursors.Default
            End Try
        End Sub

        ''' <summary>
        ''' Runs on every close, including after OK. In enterprise mode without update permission,
        ''' the form closes with no check. Otherwise the grid is written back first, so an edit on
        ''' the shown period also counts. If the dated rows still hold unsaved changes, the user
        ''' must confirm leaving, and answering No cancels the close.
        ''' </summary>
        Private Sub FinanalizForm_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) _
        Handles MyBase.Closing
            Dim checkPermission = True
            If Common.g_IsEnterprise Then
                checkPermission = PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, CommonEmployer.Update)
                If Not checkPermission Then Exit Sub
            End If
            _hasPendingSave = True
            SaveAllChanges()
            If Me._finanalizDataSet.HasChanges Then
                If checkPermission AndAlso Alert.YesNo(Me,
                                                   "Данные формы были изменены! Вы уверены, что хотите выйти без сохранения?") =
                   False Then
                    e.Cancel = True
                End If
            End If
        End Sub

        ''' <summary>
        ''' Turns autocompute off before importing, so computed lines become editable and the b2421
        ''' cap is not applied. The user picks XML files, starting in the Personal folder. The
        ''' loader receives the dataset, the analysis id, the scale and the known period dates. Only
        ''' when TryToLoad reports success are its results merged and the grid rebuilt for the
        ''' current entry.
        ''' </summary>
        Private Sub ImportDataFromFileXML()
            Cursor = Cursors.WaitCursor

            If Common.g_IsEnterprise AndAlso
                   Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, CommonEmployer.Update) Then
                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                Cursor = Cursors.Default
                Exit Sub
            End If

            Try
                Me.AutoCompute = False

                Dim index As Integer = 0
                For Each dateOfChange As DateTime In _periodDates
                    If Date.Compare(dateOfChange, Me._selectedPeriodDate) = 0 Then Exit For
                    index += 1
                Next

                Dim fileNames() As String = UiCommandHelper.ShowOpenFileDialog(True, "Файл выгрузки данных 1С (*.xml)|*.xml",
                                                      Environment.GetFolderPath(Environment.SpecialFolder.Personal), True, Nothing, Nothing)
                ' A cancelled dialog yields Nothing; Exit Sub inside Try still runs the Finally
                ' block, which restores the cursor.
                If fileNames Is Nothing Then Exit Sub

                Dim reader As New XmlLoader1С(Me._finanalizDataSet, Me._finanalizId, fileNames)
                If reader.TryToLoad(_decimalScale, _periodDates) Then
                    reader.MergeDataSets()
                    fillDataSet()
                    Alert.Info(Nothing, "Данные успешно загружены")
                End If
            Finally
                Cursor = Cursors.Default
            End Try
        End Sub

        ''' <summary>
        ''' Recomputes all totals only when autocompute is on and the working table exists.
        ''' </summary>
        Private Sub ctlToolBar_ButtonRelease(ByVal sender As Object, ByVal e As EventArgs)
            If (Me.AutoCompute AndAlso Me._workingDataSet IsNot Nothing) Then
                ComputeTotalRow()
            End If
        End Sub

        ''' <summary>
        ''' The grid is written back first, so the copy dialog works on the current values of the
        ''' dated rows. The dialog receives the whole dataset and the selected combo index. The grid
        ''' is rebuilt only when the dialog returns OK, so the copied values appear.
        ''' </summary>
        Private Sub CopyDataToPeriod()
            If Common.g_IsEnterprise AndAlso
                   Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, CommonEmployer.Update) Then
                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                Exit Sub
            End If

            SaveAllChanges()
            Dim fcd As PeriodCopyForm = New PeriodCopyForm(Me._finanalizDataSet, comboPeriod.SelectedIndex)

            If (fcd.ShowDialog() = DialogResult.OK) Then
                fillDataSet()
            End If
        End Sub

        ''' <summary>
        ''' Needs at least three dated rows in the dataset; with fewer, only an information message
        ''' is shown. Otherwise the grid is written back, the dialog edits the dataset, and OK
        ''' rebuilds the grid.
        ''' </summary>
        Private Sub InterpolateDataToPeriod()
            If Common.g_IsEnterprise AndAlso
                   Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, CommonEmployer.Update) Then
                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                Exit Sub
            End If

            If Me._finanalizDataSet.FinanalizDataNb.Count >= 3 Then
                SaveAllChanges()
                Dim fid As DateInterpolateForm = New DateInterpolateForm(Me._finanalizDataSet)

                If (fid.ShowDialog() = DialogResult.OK) Then
                    fillDataSet()
                End If
            Else
                Alert.Info(Nothing, "Недостаточно данных для расчета средних. Необходимо как минимум два периода!")
            End If
        End Sub

        ''' <summary>
        ''' The grid is written back first, so unsaved edits are printed. The report is built from
        ''' the dataset rows at the selected combo index and the next one, plus the first analysis
        ''' row, which must exist. The document is produced under the "common::balance" key, gets a
        ''' balance element, and is generated by GenerationController.
        ''' </summary>
        Private Sub PrintFinanalizData()

            If Common.g_IsEnterprise AndAlso
                    Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, CommonEmployer.Update) Then
                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel())
                Exit Sub
            End If

            SaveAllChanges()
            Dim finanaliz As FinanalizDS = FinanalizBO.GetById(_finanalizId)
            Dim rowPeriod As FInanalizDataNbDS.FinanalizDataNbRow = CType(Me._finanalizDataSet.FinanalizDataNb(comboPeriod.SelectedIndex), FInanalizDataNbDS.FinanalizDataNbRow)
            Dim rowPrevPeriod As FInanalizDataNbDS.FinanalizDataNbRow = CType(Me._finanalizDataSet.FinanalizDataNb(comboPeriod.SelectedIndex + 1), FInanalizDataNbDS.FinanalizDataNbRow)
            Dim report As New CFinanaliz(rowPeriod, rowPrevPeriod, finanaliz.Finanaliz(0))
            report.PrepareData()
            Dim doc As IDocument = DocumentFactory.TheInstance.Produce("common::balance", report)
            doc.AddElement(New EBalance())
            Dim controller As New GenerationController(doc, False)
            controller.Generate()
        End Sub

        ''' <summary>
        ''' Opens the explanatory form modally, owned by this form.
        ''' </summary>
        Private Sub lnkBalanceAbout_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkBalanceAbout.LinkClicked
            Dim form As New FinanalizAboutForm
            form.ShowDialog(Me)
        End Sub

        ''' <summary>
        ''' Stretches the name column to fill the grid: its width is the grid width minus the other
        ''' columns' widths minus 25. With an 800-pixel grid and columns of 30, 110 and 110, the
        ''' name column becomes 800 - 250 - 25 = 525. Nothing happens before InitGrid has added the
        ''' table style.
        ''' </summary>
        Private Sub ctlGrid_ClientSizeChanged(sender As Object, e As EventArgs) Handles ctlGrid.ClientSizeChanged
            If ctlGrid.TableStyles.Count > 0 Then
                Dim width As Integer = ctlGrid.Size.Width
                Dim columnsWidth As Integer = 0
                For index As Integer = 1 To ctlGrid.TableStyles.Item(0).GridColumnStyles.Count - 1
                    columnsWidth += ctlGrid.TableStyles.Item(0).GridColumnStyles.Item(index).Width
                Next index
                Dim width0 = width - columnsWidth
                ctlGrid.TableStyles.Item(0).GridColumnStyles.Item(0).Width = width0 - 25
            End If
        End Sub
    End Class
End Namespace
