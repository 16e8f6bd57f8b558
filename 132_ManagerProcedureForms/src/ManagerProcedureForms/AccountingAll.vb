' Shows the account transactions loaded for the current procedure, accounting account and filter
' in an Xceed grid, with coloured amounts, per-source group totals and a footer of opening,
' income, spending and balance sums. AccountingAllView gets its rows through AccountingAllModel,
' whose dataset loads on first use, and ReloadRegistry computes the footer labels from that same
' table. BuildView attaches the custom cell viewers only after the base has created the columns.
' AccountingAllController keeps the most recently created instance in a shared field and builds
' its toolbar from the procedure type it reads from the database.
Option Strict Off
Imports Xceed.Grid
Imports OBVEVO.Common.CS
Imports OBVEVO.UIBase
Imports OBVEVO.Data
Imports OBVEVO.Common
Imports OBVEVO.Common.CS.UI.Grids
Imports OBVEVO.Filters
Imports OBVEVO.Data.Services
Imports OBVEVO.Data.InternalDSTableAdapters
Imports OBVEVO.Data.InternalDS
Imports OBVEVO.ActionDescriptions

Namespace ManagerProcedureForms
    Public Class AccountingAllView
#Region "Fields"
        Inherits RegistryContentView
        ''' <summary>
        ''' Grouping choices offered for the grid; each pairs a caption with the data column to
        ''' group by, and "category" is the only one OnGroupAdded adds a sum to.
        ''' </summary>
        Private Shared _groupByInfo As GroupingInfo() = {
                                       New GroupingInfo("По учётной группе", "account_name"),
                                       New GroupingInfo("По операции", "op"),
                                       New GroupingInfo("По типу документа", "doctype"),
                                       New GroupingInfo("По источнику", "category")}
        ''' <summary>
        ''' Shared column layout returned by GetDefaultColumns; each first argument names a column
        ''' of the loaded table, and "docnum", "amount", "balance" and "has_pinned_file" are looked
        ''' up by that name later in this class.
        ''' </summary>
        Private Shared _columnsInfo As ColumnInfo() = {
            New ColumnInfo("transaction_date", "Дата", 120, True, True, GridColumnTypes.ShortDate, SortDirection.Descending, 0),
            New ColumnInfo("account_name", "Учётная группа", 200, True, True), _
            New ColumnInfo("amount", "Расход/Доход", 120, True, True, GridColumnTypes.Currency), _
            New ColumnInfo("balance", "Остаток", 120, True, True, GridColumnTypes.Currency), _
            New ColumnInfo("op", "Операция", 150, True, False), _
            New ColumnInfo("_subcategory", "Цель", 150, True, True), _
            New ColumnInfo("payer", "Получатель", 150, True, True), _
            New ColumnInfo("payment_date", "Дата платежа", 100, True, True, GridColumnTypes.ShortDate, SortDirection.Descending, 1), _
            New ColumnInfo("notes", "Примечание", 200, True, True), _
            New ColumnInfo("docnum", "Номер документа", 150, True, False), _
            New ColumnInfo("doctype", "Тип документа", 150, True, False),
            New ColumnInfo("category", "Источник", 150, True, False), _
            New ColumnInfo("subcategory", "Цель", 100, True, True), _
            New ColumnInfo("date_created", "Дата создания", 150, True, False, SortDirection.Descending, 1),
            New ColumnInfo("has_pinned_file", "Файл", 50, True, True, GridColumnTypes.Boolean)}
#End Region
#Region "Properties"

        ''' <summary>
        ''' Typed access to the base State; the CType throws if State holds a model of any other
        ''' type.
        ''' </summary>
        Public ReadOnly Property ContentViewState2() As AccountingAllModel
            Get
                Return CType(Me.State, AccountingAllModel)
            End Get
        End Property

        ''' <summary>
        ''' Builds a fresh model bound to this view on every read, so nothing is cached by this
        ''' property itself.
        ''' </summary>
        Protected Overrides ReadOnly Property CurrentState() As GridViewState
            Get
                Return New AccountingAllModel(Me)
            End Get
        End Property

        Public Overrides ReadOnly Property ContentViewState() As GridViewState
            Get
                Return Me.ContentViewState2
            End Get
        End Property
#End Region
#Region "Base ContentView members implementation"

        Protected Overrides Function GetDefaultGroups() As System.Collections.IList
            Return _groupByInfo
        End Function
        Protected Overrides Function GetDefaultColumns() As System.Collections.IList
            Return _columnsInfo
        End Function
        Public Overrides ReadOnly Property GridName() As String
            Get
                Return "AccountingAll grid"
            End Get
        End Property
        ''' <summary>
        ''' Comparisons on the document number column use DocumentNumberComparer instead of the
        ''' grid's default; it is set before data loads so the first sort already uses it.
        ''' </summary>
        Protected Overrides Sub OnBeforeGridDataLoad()
            ContentViewGrid.Grid.Columns("docnum").DataComparer = New Global.[Assembly].Views.DocumentNumberComparer
        End Sub
        ''' <summary>
        ''' Подсчет итого записей по расходам и доходам
        ''' </summary>
        Protected Overrides Sub ReloadRegistry()
            ' All four sums are taken over this one table, so they follow whatever filter the
            ' model loaded with; Sum over an empty table yields zero.
            Dim dsAccountingAll As InternalDS.AccountingAllDataTable = ContentViewState2.DS_AccountingAll.AccountingAll

            ' Example: an opening-balance row of 1000 and other rows of +500, +200 and -300 give
            ' total 1000, totalIncome 700, totalSpends -300 and balance 1400; non-opening rows
            ' with amount zero count in neither income nor spending.
            Dim total As Decimal = Aggregate r In dsAccountingAll Where r.op = "Начальное сальдо" Into Sum(r.amount)
            Dim totalIncome As Decimal = Aggregate r In dsAccountingAll Where r.op <> "Начальное сальдо" And r.amount > 0 Into Sum(r.amount)
            Dim totalSpends As Decimal = Aggregate r In dsAccountingAll Where r.op <> "Начальное сальдо" And r.amount < 0 Into Sum(r.amount)

            Dim balance As Decimal = Aggregate r In dsAccountingAll Into Sum(r.amount)


            ' The panel is emptied and refilled on every reload, so a label whose sum is now zero
            ' drops out instead of lingering from the previous load.
            Me.pnlBodyBottom.Controls.Clear()

            Me.ltotal2.Text = total.ToString("n")
            Me.ltotal3.Text = String.Format("+ {0}", totalIncome.ToString("n"))
            ' totalSpends is zero or negative, so multiplying by -1 and taking Abs both yield its
            ' magnitude: -300 is shown as "- 300" plus the culture's decimal part, with the sign
            ' coming from the prefix.
            Me.ltotal4.Text = String.Format("- {0}", (System.Math.Abs(Decimal.MinusOne * totalSpends).ToString("n")))
            Me.ltotal6.Text = (balance.ToString("n")) + " руб."


            Me.ltotal3.ForeColor = Color.Green
            Me.ltotal4.ForeColor = Color.Red

            ' Labels are added from ltotal6 down to ltotal1; ltotal6 and ltotal1 go in on every
            ' reload, the rest depend on the sums.
            Me.pnlBodyBottom.Controls.Add(ltotal6)

            ' ltotal5 and the opening-sum label ltotal2 appear only when some non-opening row has
            ' a non-zero amount.
            If totalSpends <> Decimal.Zero Or totalIncome <> Decimal.Zero Then
                Me.pnlBodyBottom.Controls.Add(ltotal5)
            End If


            If totalSpends <> Decimal.Zero Then
                Me.pnlBodyBottom.Controls.Add(ltotal4)
            End If


            If totalIncome <> Decimal.Zero Then
                Me.pnlBodyBottom.Controls.Add(ltotal3)
            End If


            If totalSpends <> Decimal.Zero Or totalIncome <> Decimal.Zero Then
                Me.pnlBodyBottom.Controls.Add(ltotal2)
            End If
            Me.pnlBodyBottom.Controls.Add(ltotal1)

        End Sub
        Protected Overrides Sub OnAddingDataRow(ByVal sender As Object, ByVal e As Xceed.Grid.AddingDataRowEventArgs)
            ' The op value is read from the grid row's own "op" cell. Opening
            ' balance rows keep the default colour. For other rows a zero amount falls to the red
            ' branch, like spending.
            If Not (Convert.ToString(CType(e.DataRow, Xceed.Grid.CellRow).Cells("op").Value) = "Начальное сальдо") Then
                If CType(CType(e.DataRow, Xceed.Grid.CellRow).Cells("amount").Value, Decimal) > Decimal.Zero Then
                    e.DataRow.Cells("amount").ForeColor = Color.Green
                Else
                    e.DataRow.Cells("amount").ForeColor = Color.Red
                End If

            End If
        End Sub
        ''' <summary>
        ''' For "category" groups, sums amounts over the whole table for rows whose category equals
        ''' the current title, skipping null categories; e.g. rows of 100 and -40 append ": 60 руб."
        ''' (default decimal formatting, not the "n" format of the footer). The title is compared
        ''' before it is changed here.
        ''' </summary>
        Protected Overrides Sub OnGroupAdded(ByVal sender As Object, ByVal e As Xceed.Grid.GroupAddedEventArgs)
            If (Not String.IsNullOrEmpty(e.Group.Title)) AndAlso e.Group.GroupBy = "category" Then
                e.Group.Title += String.Format(": {0} руб.", Aggregate row In Me.ContentViewState2.DS_AccountingAll.AccountingAll Into Sum(If(Not row.IscategoryNull() AndAlso row.category = e.Group.Title, row.amount, 0D)))
            End If
        End Sub
        ''' <summary>
        ''' Base BuildView runs first because it creates the grid columns; the custom viewers then
        ''' replace the defaults, so they are reapplied on every rebuild, reInit or not.
        ''' </summary>
        Public Overrides Sub BuildView(ByVal reInit As Boolean)
            MyBase.BuildView(reInit)
            ContentViewGrid.Grid.Columns("has_pinned_file").CellViewer = New PinnedFileCellViewer
            ContentViewGrid.Grid.Columns("amount").CellViewer = New AlignedTextRow
            ContentViewGrid.Grid.Columns("balance").CellViewer = New AlignedTextRow
        End Sub
#End Region

    End Class
    ''' <summary>
    ''' Draws an attachment icon centred in cells whose value is True and leaves False cells blank.
    ''' </summary>
    Public Class PinnedFileCellViewer
        Implements Xceed.Grid.ICellViewer

#Region "Properties"
        ''' <summary>
        ''' Loaded once on first access through ImgLinked and reused by every later call on this
        ''' viewer instance.
        ''' </summary>
        Private _imgLinked As Image = Nothing

        ReadOnly Property ImgLinked() As Image
            Get
                If _imgLinked Is Nothing Then _imgLinked = IconList.GetImage("attached.png")
                Return _imgLinked
            End Get
        End Property

#End Region

#Region "ICellViewer Members"

        ''' <summary>
        ''' Height and width come from the icon alone, whatever the cell holds, so auto-sizing
        ''' reserves room for it even on rows without a file.
        ''' </summary>
        Function GetFittedHeight(cell As Xceed.Grid.Cell, heightMode As Xceed.Grid.AutoHeightMode) As Integer Implements Xceed.Grid.ICellViewer.GetFittedHeight
            Return ImgLinked.Height
        End Function

        Function GetFittedWidth(cell As Xceed.Grid.Cell) As Integer Implements Xceed.Grid.ICellViewer.GetFittedWidth
            Return ImgLinked.Width
        End Function

        Function PaintCellValue(e As Xceed.Grid.GridPaintEventArgs, _
                                cell As Xceed.Grid.Cell) As Boolean Implements Xceed.Grid.ICellViewer.PaintCellValue
            ' Centring: a 60x20 client area and a 16x16 icon give offsets (60-16)\2 = 22 and
            ' (20-16)\2 = 2. True is returned for both boolean values, so False counts as painted
            ' and stays empty; non-boolean values such as DBNull return False.
            If TypeOf cell.Value Is [Boolean] Then
                If CType(cell.Value, Boolean) Then e.Graphics.DrawImage(ImgLinked, ((e.ClientRectangle.Width - ImgLinked.Width) \ 2), _
                     ((e.ClientRectangle.Height - ImgLinked.Height) \ 2))
                Return True
            End If
            Return False
        End Function

#End Region
    End Class

    ''' <summary>
    ''' Paints the cell text horizontally centred through the base PaintString helper.
    ''' </summary>
    Public Class CenteredTextRow
        Inherits ViewRowBase
#Region "Base ViewElement members"

        Protected Overrides Sub Paint(e As Xceed.Grid.GridPaintEventArgs, cell As Xceed.Grid.Cell)
            MyBase.PaintString(e, cell, 0, Xceed.Grid.HorizontalAlignment.Center, 10, False, "")
        End Sub

#End Region

    End Class

    Public Class AccountingAllController
        Inherits AccountingController
#Region "Fields"

        ''' <summary>
        ''' Holds the last controller built; the constructor overwrites it, so creating another
        ''' controller replaces the previous one for every reader of
        ''' AccountingAllControllerInstance.
        ''' </summary>
        Private Shared _instance As AccountingAllController = Nothing
#End Region
#Region "Properties"
        Public Shared Property AccountingAllControllerInstance() As AccountingAllController
            Get
                Return _instance
            End Get
            Set(ByVal value As AccountingAllController)
                _instance = value
            End Set
        End Property
#End Region
        Sub New(ByVal view As IView)
            MyBase.New(view)
            _instance = Me
        End Sub
        Public Shared Sub Initialize(ByVal view As IView)
            _instance = New AccountingAllController(view)
        End Sub


#Region "Base Controller members implementation"

        ''' <summary>
        ''' Rebuilt on every read, querying the procedure type each time. A non-custom MP_BANKRUPTCY
        ''' or any MP_IND_BANKRUPTCY procedure gets AccountingViewModeAction first; every other
        ''' type, including a custom bankruptcy, gets AccountList. The remaining actions follow in
        ''' fixed order.
        ''' </summary>
        Public Overrides ReadOnly Property ToolbarActions() As Action()
            Get
                Dim actionsList As List(Of Action) = New List(Of Action)
                Dim mp_type As String = DBCommon.GetProcedureType(AMAState.ProcedureID)
                Dim isProcCustom As Boolean = False
                ' Customness is looked up only for MP_BANKRUPTCY; for other types isProcCustom
                ' stays False.
                If mp_type = mp_types.MP_BANKRUPTCY Then
                    isProcCustom = DBCommon.IsProcedureCustom(AMAState.ProcedureID)
                End If
                If (mp_type = mp_types.MP_BANKRUPTCY And Not isProcCustom) OrElse (mp_type = mp_types.MP_IND_BANKRUPTCY) Then
                    actionsList.Add(Actions.AccountingViewModeAction)
                Else
                    actionsList.Add(Actions.AccountList)
                End If
                actionsList.AddRange({Actions.FiltersAction,
                                      Actions.PrintDocumentsAction,
                                      Actions.AccountSubMenuAction,
                                      Actions.OtherMenuAction,
                                      Actions.AccountAll,
                                      Actions.PrintExpenseInventory})
                actionsList.Add(Actions.BudgetMenuAction)
                actionsList.AddRange({Actions.NewsChainProps})
                Return actionsList.ToArray()

            End Get
        End Property


        ''' <summary>
        ''' Disabled commands return before the cursor changes. Finally restores the default cursor
        ''' even when a command throws, and any exception from BInsert or the base handler is shown
        ''' in an error box instead of propagating.
        ''' </summary>
        Public Overrides Sub DoCommand(ByVal command As String)
            If Not EnabledCommand(command) Then Exit Sub
            GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
            Try

                Select Case command
                    Case Actions.BInsertAction.CommandID
                        BInsert()
                    Case Else
                        MyBase.DoCommand(command)
                End Select
            Catch ex As Exception
                Alert.ShowErrorBox(ex)
            Finally
                GAppContext.Instance.MainForm.Cursor = Cursors.Default
            End Try
        End Sub

#End Region

    End Class
End Namespace
