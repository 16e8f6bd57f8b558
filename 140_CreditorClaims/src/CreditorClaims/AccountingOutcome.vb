' Shows expense transactions in a grid with groupings, per-category subtotals and a red grand
' total, and routes the commands for adding expenses. AccountingOutcomeView gets its rows from
' AccountingOutcomeViewState. That state loads the data set through
' AccountTransactionBO.GetOutcome on first read of DS_AccountingOutcome and keeps it until
' ClearDataSource. AccountingOutcomeController chooses its add action from
' AMAState.IsPhysicalDeptor and handles insert itself. OutcomeAttachedFileCellViewer paints the
' attachment icon for rows whose has_pinned_file value is true.
Imports OBVEVO.UIBase
Imports OBVEVO.Common.CS.UI.Grids
Imports OBVEVO.Common.Commands
Imports OBVEVO.Data
Imports OBVEVO.Common
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.FO
Imports OBVEVO.Data.InternalDS
Imports GARTARO.Filters.Core
Imports Xceed.Grid
Imports System.Drawing

Namespace CreditorClaims
    Public Class AccountingOutcomeView
        Inherits BaseRegistryContentView

        ''' <summary>
        ''' Default groupings; the grouping on "category" is the one OnGroupAdded extends with
        ''' subtotals.
        ''' </summary>
        Private Shared gi() As GroupingInfo = { _
            New GroupingInfo("По учётной группе", "account_name"), _
            New GroupingInfo("По виду расходов", "category"), _
            New GroupingInfo("По цели расходов", "subcategory")}

        ''' <summary>
        ''' Default columns with newest dates first; "amount" and "has_pinned_file" are looked up by
        ''' name later, so renaming them here breaks LoadInterface and OnAddingDataRow.
        ''' </summary>
        Private Shared ci() As ColumnInfo = {New ColumnInfo("transaction_date", "Дата", 120, True, True, GridColumnTypes.ShortDate, SortDirection.Descending), _
         New ColumnInfo("account_name", "Учётная группа", 200), _
         New ColumnInfo("amount", "Расход", 120, True, True, GridColumnTypes.Currency), _
         New ColumnInfo("category", "Вид расходов", 200, True, False), _
            New ColumnInfo("notes", "Примечание", 200), _
            New ColumnInfo("subcategory", "Цель расходов", 150, True, False), _
            New ColumnInfo("has_pinned_file", "Файл", 50, True, True, GridColumnTypes.Boolean)}

        ''' <summary>
        ''' Same object as ContentViewState, typed so DS_AccountingOutcome is reachable directly.
        ''' </summary>
        Public ReadOnly Property ContentViewState2() As AccountingOutcomeViewState
            Get
                Return CType(state, AccountingOutcomeViewState)
            End Get

        End Property


        Protected Overrides ReadOnly Property CurrentState() As GridViewState
            Get
                Return New AccountingOutcomeViewState(Me)
            End Get
        End Property
        Public Overrides ReadOnly Property ContentViewState() As GridViewState
            Get
                Return CType(state, AccountingOutcomeViewState)
            End Get
        End Property
        Protected Overrides Function GetDefaultGroups() As System.Collections.IList
            Return AccountingOutcomeView.gi
        End Function
        Protected Overrides Function GetDefaultColumns() As System.Collections.IList
            Return AccountingOutcomeView.ci
        End Function


        Public Overrides ReadOnly Property GridName() As String
            Get
                Return "AccountingOutcome grid"
            End Get

        End Property

        ''' <summary>
        ''' Paints every expense amount red as its row is added, assuming the grid passes a cell
        ''' row.
        ''' </summary>
        Protected Overrides Sub OnAddingDataRow(ByVal sender As Object, ByVal e As AddingDataRowEventArgs)
            CType(e.DataRow, Xceed.Grid.CellRow).Cells("amount").ForeColor = Color.Red
        End Sub

        ''' <summary>
        ''' Totals the amount of all loaded rows and replaces the bottom panel contents with this
        ''' label and the base label, so repeated calls do not duplicate labels. Reading
        ''' DS_AccountingOutcome loads the data if nothing is cached.
        ''' </summary>
        Protected Overrides Sub ApplyDefaultState()
            Dim dtAccountingOutcome As AccountingOutcomeDataTable = Me.ContentViewState2.DS_AccountingOutcome.AccountingOutcome
            Dim totalS As Decimal = dtAccountingOutcome.Sum(Function(row As AccountingOutcomeRow) row.amount)

            Me.pnlBodyBottom.Controls.Clear()
            ' The sum is negated and written after a fixed minus sign, so a total of -500 prints
            ' as "- 500.00 руб.", with separators from the current culture.
            Me.ltotal4.Text = $"- {(Decimal.MinusOne * totalS).ToString("n")} руб."
            Me.ltotal4.ForeColor = Color.Red
            Me.pnlBodyBottom.Controls.Add(Me.ltotal4)
            Me.pnlBodyBottom.Controls.Add(MyBase.ltotal1)

        End Sub

        ''' <summary>
        ''' Adds a subtotal to non-empty category group titles, summing rows whose non-null category
        ''' equals the title and that AccountingAllView.IsInParentGroups accepts for this group.
        ''' Unlike the grand total, the sum is not negated and uses the default decimal format:
        ''' amounts -300 and -200 under title Y give "Y: -500 руб.".
        ''' </summary>
        Protected Overrides Sub OnGroupAdded(ByVal sender As Object, ByVal e As Xceed.Grid.GroupAddedEventArgs)
            If Not String.IsNullOrEmpty(e.Group.Title) AndAlso _
            e.Group.GroupBy = "category" Then

                Dim dtAccountingOutcome As AccountingOutcomeDataTable = Me.ContentViewState2.DS_AccountingOutcome.AccountingOutcome
                Dim totalS As Decimal = dtAccountingOutcome.Where(Function(row As AccountingOutcomeRow) (Not row.IscategoryNull AndAlso row.category = e.Group.Title AndAlso AccountingAllView.IsInParentGroups(row, e.Group))).Select(Function(row As AccountingOutcomeRow) row.amount).Sum()
                e.Group.Title &= ($": {totalS} руб.")
            End If

        End Sub

        ''' <summary>
        ''' Column viewers are replaced only after the base has loaded the grid they belong to.
        ''' </summary>
        Public Overrides Sub LoadInterface(ByVal reload As Boolean)
            MyBase.LoadInterface(reload)
            ContentViewGrid.Grid.Columns("has_pinned_file").CellViewer = New OutcomeAttachedFileCellViewer
            ContentViewGrid.Grid.Columns("amount").CellViewer = New CenteredTextRow
        End Sub

    End Class
    ''' <summary>
    ''' Viewer for has_pinned_file that draws the icon only for a true Boolean value.
    ''' </summary>
    Public Class OutcomeAttachedFileCellViewer
        Implements Xceed.Grid.ICellViewer

        ''' <summary>
        ''' Fetched once from IconList on first access and then reused.
        ''' </summary>
        Private linkedImage As Image = Nothing
        Public ReadOnly Property ImgLinked() As Image
            Get
                If linkedImage Is Nothing Then
                    linkedImage = IconList.GetImage("attached.png")
                End If
                Return linkedImage
            End Get
        End Property

#Region "Implementation of ICellViewer"

        Public Function GetFittedHeight(ByVal cell As Xceed.Grid.Cell, ByVal mode As Xceed.Grid.AutoHeightMode) As Integer Implements Xceed.Grid.ICellViewer.GetFittedHeight
            Return ImgLinked.Height
        End Function

        Public Function GetFittedWidth(ByVal cell As Xceed.Grid.Cell) As Integer Implements Xceed.Grid.ICellViewer.GetFittedWidth
            Return ImgLinked.Width
        End Function

        ''' <summary>
        ''' Integer division centers the icon, so a 16-pixel icon in a 40-pixel cell starts at x =
        ''' 12. True is returned for any Boolean, drawn or not, and False for other values.
        ''' </summary>
        Public Function PaintCellValue(ByVal e As Xceed.Grid.GridPaintEventArgs, ByVal cell As Xceed.Grid.Cell) As Boolean Implements Xceed.Grid.ICellViewer.PaintCellValue
            If TypeOf (cell.Value) Is Boolean Then
                If CType(cell.Value, Boolean) Then
                    e.Graphics.DrawImage(Me.ImgLinked, (e.ClientRectangle.Width - ImgLinked.Width) \ 2, (e.ClientRectangle.Height - ImgLinked.Height) \ 2)
                End If
                Return True
            Else
                Return False
            End If
        End Function

#End Region

    End Class

    ''' <summary>
    ''' The constructor stores itself in the shared instance, so a later controller replaces an
    ''' earlier one as AccountingOutcomeControllerInstance.
    ''' </summary>
    Public Class AccountingOutcomeController
        Inherits AccountingController

        Private Shared instance As AccountingOutcomeController = Nothing

        Public Sub New(ByVal view As IView)
            MyBase.New(view)
            instance = Me
            Me.AnalyticsSectionName = "Расходы"
        End Sub

        Public Shared Property AccountingOutcomeControllerInstance() As AccountingOutcomeController
            Get
                Return instance
            End Get
            Set(ByVal value As AccountingOutcomeController)
                instance = value
            End Set
        End Property

        Public Shared Sub CreateInstance(ByVal view As IView)
            instance = New AccountingOutcomeController(view)
        End Sub

        ''' <summary>
        ''' IIf evaluates both catalog actions before choosing: the full add menu when
        ''' IsPhysicalDeptor is true, the plain one otherwise. Unlike income, this toolbar also
        ''' offers post and confirm actions.
        ''' </summary>
        Public Overrides ReadOnly Property ToolbarActions() As Action()
            Get
                Return New Action() {CType(IIf(MyBase.AMAState.IsPhysicalDeptor, ActionCatalog.AddOutcomeFullMenuAction, ActionCatalog.AddOutcomeMenuAction), Action), ActionCatalog.PostOutcomeAction, _
                    ActionCatalog.CopyAction, ActionCatalog.ImportMenuAction, _
                    ActionCatalog.ConfirmAction, ActionCatalog.DeleteAction, _
                    ActionCatalog.OtherMenuAction}
            End Get
        End Property

        ''' <summary>
        ''' Only enabled commands run, under a wait cursor. "BInsert" adds an expense, other ids go
        ''' to the base, and errors are shown in a box, with Finally resetting the cursor.
        ''' </summary>
        Public Overrides Sub DoCommand(ByVal commandId As String)
            If EnabledCommand(commandId) Then
                GAppContext.Instance.MainForm.Cursor = Windows.Forms.Cursors.WaitCursor
                Try
                    Select Case commandId
                        Case "BInsert"
                            AddOutcome()
                        Case Else
                            MyBase.DoCommand(commandId)
                    End Select
                Catch ex As Exception
                    Alert.ShowErrorBox(ex)
                Finally
                    GAppContext.Instance.MainForm.Cursor = Windows.Forms.Cursors.Default
                End Try
            End If
        End Sub
    End Class


    Public Class AccountingOutcomeViewState
        Inherits AccountingViewState

        Private ds As InternalDS

        Public Sub New(ByVal view As IView)
            MyBase.New(view)
        End Sub

        Public Overrides ReadOnly Property DataSource() As DataTable
            Get
                Return Me.DS_AccountingOutcome.AccountingOutcome
            End Get
        End Property

        Public Property DS_AccountingOutcome() As InternalDS
            Get
                Me.CheckFirstLoading()
                ' The filter clause is recomputed on every read, yet the query below runs only
                ' when the cache is empty, so a new filter needs ClearDataSource first.
                Dim wInfo As New CombinedFilterParams(Me.CurrentFilter.First, Me.CurrentFilter.Second, " WHERE ")
                If ds Is Nothing Then
                    ds = AccountTransactionBO.GetOutcome(MyBase.AMAState.ManProcId, AccountingViewState.AccountingAccount, _
                    wInfo.FilterWhere, wInfo.FilterParams)
                End If
                Return ds
            End Get
            Set(ByVal value As InternalDS)
                ds = value
            End Set
        End Property

        ''' <summary>
        ''' Clearing forces the next DS_AccountingOutcome read to query with the filter current at
        ''' that time.
        ''' </summary>
        Public Overrides Sub ClearDataSource()
            ds = Nothing
        End Sub

        Public Overrides ReadOnly Property IndexColumnName() As String
            Get
                Return "transaction_id"
            End Get
        End Property

        Public Overrides ReadOnly Property AMAFilterType() As BO.AMAFilterTypes
            Get
                Return BO.AMAFilterTypes.AccountingOutcome
            End Get
        End Property

        ''' <summary>
        ''' Filters come from AccountingFO, the same source the income state uses, so both views
        ''' offer identical filter choices.
        ''' </summary>
        Public Overrides ReadOnly Property FilterSpec() As GARTARO.Filters.Core.FilterItemsSpecs
            Get
                Return AccountingFO.F
            End Get
        End Property

        Public Overrides ReadOnly Property PredefinedFilters() As System.Collections.IList
            Get
                Return AccountingFO.Instance.PredefinedFilters
            End Get
        End Property

        Public Overrides ReadOnly Property SecondPredefinedFilters() As System.Collections.IList
            Get
                Return AccountingFO.Instance.SecondPredefinedFilters
            End Get
        End Property
    End Class

End Namespace
