' Shows income transactions in a grid with groupings, per-category subtotals and a green grand
' total, and routes the commands for adding income. AccountingIncomeView reads its rows through
' AccountingIncomeViewState. That state's DS_AccountingIncome property loads the data set on first
' access using the current filter, then caches it until ClearDataSource drops it.
' AccountingIncomeController handles the insert command itself and passes all other commands to
' its base. AttachedFileCellViewer2 draws an attachment icon in the Boolean has_pinned_file
' column.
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
    Public Class AccountingIncomeView
        Inherits BaseRegistryContentView

        ''' <summary>
        ''' Default groupings, each pairing a caption with the column it groups on; only the
        ''' "category" grouping receives subtotals from OnGroupAdded.
        ''' </summary>
        Private Shared gi() As GroupingInfo = { _
            New GroupingInfo("По учётной группе", "account_name"), _
            New GroupingInfo("По источнику поступления", "category"), _
            New GroupingInfo("По подкатегории", "subcategory")}

        ''' <summary>
        ''' Default columns. The date sorts descending so the newest entries come first, and the
        ''' "amount" and "has_pinned_file" names must match the lookups by name in LoadInterface and
        ''' OnAddingDataRow.
        ''' </summary>
        Private Shared ci() As ColumnInfo = {New ColumnInfo("transaction_date", "Дата", 120, True, True, GridColumnTypes.ShortDate, SortDirection.Descending), _
         New ColumnInfo("account_name", "Учётная группа", 200), _
         New ColumnInfo("amount", "Доход", 120, True, True, GridColumnTypes.Currency), _
         New ColumnInfo("category", "Источник поступления", 200, True, False), _
            New ColumnInfo("notes", "Примечание", 200), _
            New ColumnInfo("subcategory", "Подкатегория", 150, True, False), _
            New ColumnInfo("has_pinned_file", "Файл", 50, True, True, GridColumnTypes.Boolean)}


        ''' <summary>
        ''' Typed view of the same state object ContentViewState returns, so callers reach
        ''' DS_AccountingIncome without casting.
        ''' </summary>
        Public ReadOnly Property ContentViewState2() As AccountingIncomeViewState
            Get
                Return CType(state, AccountingIncomeViewState)
            End Get

        End Property


        Protected Overrides ReadOnly Property CurrentState() As GridViewState
            Get
                Return New AccountingIncomeViewState(Me)
            End Get
        End Property
        Public Overrides ReadOnly Property ContentViewState() As GridViewState
            Get
                Return CType(state, AccountingIncomeViewState)
            End Get
        End Property
        Protected Overrides Function GetDefaultGroups() As System.Collections.IList
            Return AccountingIncomeView.gi
        End Function
        Protected Overrides Function GetDefaultColumns() As System.Collections.IList
            Return AccountingIncomeView.ci
        End Function


        Public Overrides ReadOnly Property GridName() As String
            Get
                Return "AccountingIncome grid"
            End Get

        End Property

        ''' <summary>
        ''' Colors each income amount green as its row is added; the cast assumes the grid supplies
        ''' cell rows.
        ''' </summary>
        Protected Overrides Sub OnAddingDataRow(ByVal sender As Object, ByVal e As AddingDataRowEventArgs)
            CType(e.DataRow, Xceed.Grid.CellRow).Cells("amount").ForeColor = Color.Green
        End Sub

        ''' <summary>
        ''' Sums the amount of every loaded row and rebuilds the bottom panel with this total
        ''' followed by the base label; clearing first keeps repeated calls from stacking labels.
        ''' For two rows of 1000 and 250.5 the label reads "+ 1,250.50 руб.", using separators from
        ''' the current culture. Reading DS_AccountingIncome here loads the data if it is not cached
        ''' yet.
        ''' </summary>
        Protected Overrides Sub ApplyDefaultState()
            Dim dtAccountingIncome As AccountingIncomeDataTable = Me.ContentViewState2.DS_AccountingIncome.AccountingIncome


            Dim totalS As Decimal = dtAccountingIncome.Sum(Function(row As AccountingIncomeRow) row.amount)

            Me.pnlBodyBottom.Controls.Clear()
            Me.ltotal3.Text = $"+ {totalS.ToString("n")} руб."
            Me.ltotal3.ForeColor = Color.Green
            Me.pnlBodyBottom.Controls.Add(Me.ltotal3)
            Me.pnlBodyBottom.Controls.Add(MyBase.ltotal1)
        End Sub

        ''' <summary>
        ''' Appends a subtotal to each non-empty category group title. It counts only rows whose
        ''' non-null category equals the title and that AccountingAllView.IsInParentGroups accepts
        ''' for this group. For a group titled X holding amounts 100 and 50, the title becomes "X:
        ''' 150 руб.". The sum uses the default decimal format, not the "n" format of the grand
        ''' total.
        ''' </summary>
        Protected Overrides Sub OnGroupAdded(ByVal sender As Object, ByVal e As Xceed.Grid.GroupAddedEventArgs)
            If Not String.IsNullOrEmpty(e.Group.Title) AndAlso _
            e.Group.GroupBy = "category" Then
                Dim dtAccountingIncome As AccountingIncomeDataTable = Me.ContentViewState2.DS_AccountingIncome.AccountingIncome
                Dim totalS As Decimal = dtAccountingIncome.Where(Function(row As AccountingIncomeRow) (Not row.IscategoryNull AndAlso row.category = e.Group.Title AndAlso AccountingAllView.IsInParentGroups(row, e.Group))).Select(Function(row As AccountingIncomeRow) row.amount).Sum()
                e.Group.Title &= ($": {totalS} руб.")
            End If

        End Sub

        ''' <summary>
        ''' Base loading runs first because it sets up the grid whose columns receive the custom
        ''' viewers.
        ''' </summary>
        Public Overrides Sub LoadInterface(ByVal reload As Boolean)
            MyBase.LoadInterface(reload)
            ContentViewGrid.Grid.Columns("has_pinned_file").CellViewer = New AttachedFileCellViewer2
            ContentViewGrid.Grid.Columns("amount").CellViewer = New CenteredTextRow
        End Sub
    End Class

    ''' <summary>
    ''' Cell viewer that draws the attachment icon for true values and leaves false cells blank.
    ''' </summary>
    Public Class AttachedFileCellViewer2
        Implements Xceed.Grid.ICellViewer

        ''' <summary>
        ''' Loaded from IconList on first use and reused by every later measurement and paint of
        ''' this viewer instance.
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

        ''' <summary>
        ''' Fitted size is the icon size whatever the cell holds, so rows without a file are sized
        ''' like rows with one.
        ''' </summary>
        Public Function GetFittedHeight(ByVal cell As Xceed.Grid.Cell, ByVal mode As Xceed.Grid.AutoHeightMode) As Integer Implements Xceed.Grid.ICellViewer.GetFittedHeight
            Return ImgLinked.Height
        End Function

        Public Function GetFittedWidth(ByVal cell As Xceed.Grid.Cell) As Integer Implements Xceed.Grid.ICellViewer.GetFittedWidth
            Return ImgLinked.Width
        End Function

        ''' <summary>
        ''' Centers the icon using integer division; in a 50-pixel-wide cell, a 16-pixel icon starts
        ''' at x = 17. Boolean values report True even when nothing is drawn, and any other value
        ''' reports False.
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
    ''' Each construction overwrites the shared instance, so AccountingIncomeControllerInstance
    ''' returns the most recently created controller.
    ''' </summary>
    Public Class AccountingIncomeController
        Inherits AccountingController

        Private Shared instance As AccountingIncomeController = Nothing

        Public Sub New(ByVal view As IView)
            MyBase.New(view)
            instance = Me
            Me.AnalyticsSectionName = "Доходы"
        End Sub

        Public Shared Property AccountingIncomeControllerInstance() As AccountingIncomeController
            Get
                Return instance
            End Get
            Set(ByVal value As AccountingIncomeController)
                instance = value
            End Set
        End Property

        Public Shared Sub CreateInstance(ByVal view As IView)
            instance = New AccountingIncomeController(view)
        End Sub

        Public Overrides ReadOnly Property ToolbarActions() As Action()
            Get
                Return New Action() {ActionCatalog.AddIncomeToolbarAction, _
                    ActionCatalog.CopyAction, ActionCatalog.ImportMenuAction, _
                    ActionCatalog.DeleteAction, _
                    ActionCatalog.OtherMenuAction}
            End Get
        End Property

        ''' <summary>
        ''' Runs only commands that EnabledCommand allows and shows the wait cursor meanwhile. Any
        ''' exception is shown in an error box instead of propagating, and Finally restores the
        ''' default cursor on every path.
        ''' </summary>
        Public Overrides Sub DoCommand(ByVal commandId As String)
            If EnabledCommand(commandId) Then
                GAppContext.Instance.MainForm.Cursor = Windows.Forms.Cursors.WaitCursor
                Try
                    Select Case commandId
                        Case "BInsert"
                            AddIncome()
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


    Public Class AccountingIncomeViewState
        Inherits AccountingViewState

        Private ds As InternalDS

        Public Sub New(ByVal view As IView)
            MyBase.New(view)
        End Sub

        Public Overrides ReadOnly Property DataSource() As DataTable
            Get
                Return Me.DS_AccountingIncome.AccountingIncome
            End Get
        End Property

        Public Property DS_AccountingIncome() As InternalDS
            Get
                Me.CheckFirstLoading()
                ' The WHERE clause and its parameters are rebuilt from both filter parts on each
                ' read but used only when the cache is empty. A changed filter therefore takes
                ' effect only after ClearDataSource.
                Dim wInfo As New CombinedFilterParams(Me.CurrentFilter.First, Me.CurrentFilter.Second, " WHERE ")
                If ds Is Nothing Then
                    ds = AccountTransactionBO.GetIncome(MyBase.AMAState.ManProcId, AccountingViewState.AccountingAccount, _
                    wInfo.FilterWhere, wInfo.FilterParams)
                End If
                Return ds
            End Get
            Set(ByVal value As InternalDS)
                ds = value
            End Set
        End Property

        ''' <summary>
        ''' Drops the cache so the next read queries again with whatever filter is current then.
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
                Return BO.AMAFilterTypes.AccountingIncome
            End Get
        End Property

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
