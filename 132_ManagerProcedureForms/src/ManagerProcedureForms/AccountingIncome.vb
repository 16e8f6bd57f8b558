' Shows the income registry: a grid view, its controller and the view state that holds the data.
' The view state loads the income dataset on first read through AccountTransactionBO.GetIncome,
' using the current filter as a WHERE clause, and keeps it until ClearDataSource or the setter
' replaces it. The grid reads that dataset through ContentViewState2 to put a green total under
' the grid and to add per-category sums to group titles. BuildView gives the amount and
' has_pinned_file columns their own cell viewers. The controller opens the income edit form for
' "BInsert" and passes other enabled commands to its base, under a wait cursor and an error box.
Imports OBVEVO.Common.CS.UI
Imports OBVEVO.Common.CS.UI.Grids
Imports OBVEVO.Data.InternalDS
Namespace ManagerProcedureForms
'= = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =
' Список доходов
'= = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =
Public Class AccountingIncomeGrid
    Inherits RegistryContentView

#Region "Свойства"
    ''' <summary>
    ''' Casts the base State to the income view state so members can reach DS_AccountingIncome; the
    ''' cast throws if State holds another type.
    ''' </summary>
    Public ReadOnly Property ContentViewState2() As AccountingIncomeViewState
        Get
            Return CType(Me.State, AccountingIncomeViewState)
        End Get
    End Property

    ''' <summary>
    ''' Builds a new view state bound to this grid on every read; nothing is cached here.
    ''' </summary>
    Protected Overrides ReadOnly Property CurrentState As GridViewState
        Get
            Return New AccountingIncomeViewState(Me)
        End Get
    End Property

    ''' <summary>
    ''' Returns the same object as ContentViewState2, typed as the base GridViewState.
    ''' </summary>
    Public Overrides ReadOnly Property ContentViewState As GridViewState
        Get
            Return CType(Me.State, AccountingIncomeViewState)
        End Get
    End Property

    ''' <summary>
    ''' Default groupings as caption and column name; this shared array is returned itself, not
    ''' copied, so every grid instance sees the same objects. Only the "category" grouping gets sums
    ''' in OnGroupAdded.
    ''' </summary>
    Shared _groupbys() As GroupingInfo = {
            New GroupingInfo("По учётной группе", "account_name"),
            New GroupingInfo("По источнику поступления", "category"),
            New GroupingInfo("По подкатегории", "subcategory")
        }

    ''' <summary>
    ''' Field names here must match the ones used in OnAddingDataRow, BuildView and OnGroupAdded
    ''' ("amount", "category", "has_pinned_file"). The date column is the only one given a
    ''' descending sort direction.
    ''' </summary>
    Shared _columns() As ColumnInfo = {
            New ColumnInfo("transaction_date", "Дата", 120, True, True, GridColumnTypes.ShortDate,
                           Xceed.Grid.SortDirection.Descending, 0),
            New ColumnInfo("account_name", "Учётная группа", 200, True, True),
            New ColumnInfo("amount", "Доход", 120, True, True, GridColumnTypes.Currency),
            New ColumnInfo("category", "Источник поступления", 200, True, False),
            New ColumnInfo("notes", "Примечание", 200, True, True),
            New ColumnInfo("subcategory", "Подкатегория", 150, True, False),
            New ColumnInfo("has_pinned_file", "Файл", 50, True, True, GridColumnTypes.Boolean)
        }

    Protected Overrides Function GetDefaultGroups() As IList
        Return _groupbys
    End Function

    Protected Overrides Function GetDefaultColumns() As IList
        Return _columns
    End Function

    ''' <summary>
    ''' Наименование грида, по которому настраиваются колонки
    ''' </summary>
    Public Overrides ReadOnly Property GridName As String
        Get
            Return "AccountingIncome grid"
        End Get
    End Property

    ''' <summary>
    ''' Colours the amount cell of each data row green as it is added; the cast assumes every data
    ''' row is a CellRow.
    ''' </summary>
    Protected Overrides Sub OnAddingDataRow(ByVal sender As Object, ByVal e As Xceed.Grid.AddingDataRowEventArgs)
        With CType(e.DataRow, Xceed.Grid.CellRow)
            CType(.Cells("amount"), Xceed.Grid.GridElement).ForeColor = System.Drawing.Color.Green
        End With
    End Sub

    ''' <summary>
    ''' Reading DS_AccountingIncome loads the table if it is not loaded yet, and the sum then covers
    ''' every row in it. The bottom panel is emptied and refilled with ltotal3 followed by ltotal1;
    ''' ltotal1 keeps whatever text it already has.
    ''' </summary>
    Protected Overrides Sub ReloadRegistry()
        Dim list As AccountingIncomeDataTable = ContentViewState2.DS_AccountingIncome.AccountingIncome
        Dim sum As Decimal = list.Sum(Function(arow) arow.amount)
        pnlBodyBottom.Controls.Clear()
        ' The "n" format uses the current culture's grouping and two decimals. Rows of 1500 and
        ' 250.5 give "+ 1,750.50 руб." under an English culture, and an empty table gives "+ 0.00
        ' руб.".
        ltotal3.Text = String.Format("+ {0} руб.", sum.ToString("n"))
        ltotal3.ForeColor = Color.Green
        pnlBodyBottom.Controls.Add(ltotal3)
        pnlBodyBottom.Controls.Add(ltotal1)
    End Sub

#End Region
#Region "Грид"


    ''' <summary>
    ''' Every row of the whole table whose category equals the title and whose values match the keys
    ''' of the enclosing groups is summed. A category group nested under an account group therefore
    ''' shows only that account's total. Example: rows of 100 and 50 in "Rent" give "Rent: 150 руб." in the
    ''' decimal's default format, not "n".
    ''' </summary>
    Protected Overrides Sub OnGroupAdded(ByVal sender As Object, ByVal e As Xceed.Grid.GroupAddedEventArgs)

        'Для каждой группы по виду дохода посчитать сумму
        If Not String.IsNullOrEmpty(e.Group.Title) AndAlso e.Group.GroupBy = "category" Then
            Dim grp As Xceed.Grid.Group = e.Group
            ' Sum runs to completion before the += assigns, so each comparison inside the lambda
            ' reads the title without the appended total. Rows with a null category add 0.
            grp.Title +=
                String.Format(": {0} руб.",
                              ContentViewState2.DS_AccountingIncome.AccountingIncome.Sum(
                                  Function(row As AccountingIncomeRow) _
                                      If(Not row.IscategoryNull AndAlso row.category = e.Group.Title AndAlso
                                         MatchesParentGroups(row, grp),
                                         row.amount, 0D)))
        End If
    End Sub

    ''' <summary>
    ''' Walks up from the group's parent to the top, and each level that groups by a column must
    ''' hold this row's value as its key. A group with no parent matches every row. Example: a row
    ''' with account_name "Cash" matches under a parent keyed "Cash" and fails under one keyed
    ''' "Bank".
    ''' </summary>
    Private Function MatchesParentGroups(ByVal row As AccountingIncomeRow, ByVal grp As Xceed.Grid.Group) As Boolean
        ' TryCast ends the walk at the first ancestor that is not a Group.
        Dim parent As Xceed.Grid.Group = TryCast(grp.ParentGroup, Xceed.Grid.Group)
        While parent IsNot Nothing
            If Not String.IsNullOrEmpty(parent.GroupBy) Then
                Dim value As Object = row(parent.GroupBy)
                Dim key As Object = parent.Key
                ' DBNull on either side becomes Nothing, so a row with a null column matches a
                ' group whose key is null. Object.Equals compares the boxed values, and values of
                ' different runtime types count as unequal.
                If Convert.IsDBNull(value) Then value = Nothing
                If Convert.IsDBNull(key) Then key = Nothing
                If Not Object.Equals(value, key) Then Return False
            End If
            parent = TryCast(parent.ParentGroup, Xceed.Grid.Group)
        End While
        Return True
    End Function

    Public Overrides Sub BuildView(ByVal isFromDoc As Boolean)
        ' The base build runs first so the columns exist before their viewers are replaced.
        MyBase.BuildView(isFromDoc)
        Me.ContentViewGrid.Grid.Columns("has_pinned_file").CellViewer = New AttachmentCellViewer

        Me.ContentViewGrid.Grid.Columns("amount").CellViewer = New AlignedTextRow

    End Sub

#End Region
End Class

''' <summary>
''' Paints the attachment icon centred in a Boolean cell when the value is True. For False it draws
''' nothing but still returns True, and for a non-Boolean value it returns False without painting.
''' </summary>
Public Class AttachmentCellViewer
    Implements Xceed.Grid.ICellViewer

    Private _imgLinked As System.Drawing.Image = Nothing

    ''' <summary>
    ''' Loads the icon on first use and reuses it for the life of this viewer; BuildView creates a
    ''' new viewer, and so a fresh load, each time it runs.
    ''' </summary>
    Public ReadOnly Property ImgLinked() As System.Drawing.Image
        Get
            If _imgLinked Is Nothing Then
                _imgLinked = OBVEVO.UIBase.IconList.GetImage("attached.png")
            End If
            Return _imgLinked
        End Get

    End Property

    ''' <summary>
    ''' The fitted size is the icon's size whatever the cell holds.
    ''' </summary>
    Public Function GetFittedHeight(ByVal cell As Xceed.Grid.Cell, ByVal mode As Xceed.Grid.AutoHeightMode) As Integer Implements Xceed.Grid.ICellViewer.GetFittedHeight
        Return ImgLinked.Height
    End Function

    Public Function GetFittedWidth(ByVal cell As Xceed.Grid.Cell) As Integer Implements Xceed.Grid.ICellViewer.GetFittedWidth
        Return ImgLinked.Width
    End Function

    Public Function PaintCellValue(ByVal e As Xceed.Grid.GridPaintEventArgs, ByVal cell As Xceed.Grid.Cell) As Boolean Implements Xceed.Grid.ICellViewer.PaintCellValue
        If TypeOf cell.Value Is Boolean Then
            If (CBool(cell.Value)) Then
                ' Integer division centres the icon within the rectangle's size, not its position.
                ' Example: a 50-pixel-wide cell and a 16-pixel icon give x = 17.
                e.Graphics.DrawImage(ImgLinked, (e.ClientRectangle.Width - ImgLinked.Width) \ 2, (e.ClientRectangle.Height - ImgLinked.Height) \ 2)
            End If
            Return True
        Else
            Return False
        End If
    End Function
End Class

Public Class AccountingIncomeController
    Inherits AccountingController

    ''' <summary>
    ''' Holds the most recently constructed controller. The constructor and Create both write it,
    ''' and it is shared by everything in the process.
    ''' </summary>
    Shared _ContentViewControllerInstance As AccountingIncomeController = Nothing

    Public Sub New(ByVal viewParam As OBVEVO.UIBase.IView)
        MyBase.New(viewParam)
        _ContentViewControllerInstance = Me
        ContentViewName = "Доходы"
    End Sub

    Public Shared Property AccountingIncomeControllerInstance() As AccountingIncomeController
        Get
            Return _ContentViewControllerInstance
        End Get
        Set(ByVal value As AccountingIncomeController)
            _ContentViewControllerInstance = value
        End Set
    End Property


    ''' <summary>
    ''' The constructor has already stored the new instance, so the assignment here stores the same
    ''' object again.
    ''' </summary>
    Public Shared Sub Create(ByVal viewParam As OBVEVO.UIBase.IView)
        _ContentViewControllerInstance = New AccountingIncomeController(viewParam)
    End Sub

    ''' <summary>
    ''' A new array is built on each read. Insert, modify, filter, refresh and context menu are
    ''' offered.
    ''' </summary>
    Public Overrides ReadOnly Property ToolbarActions As OBVEVO.UIBase.Action()
        Get
            Return New OBVEVO.UIBase.Action() {
                COM_Insert,
                COM_Modify,
                COM_Filter,
                COM_Refresh,
                COM_Contextmenu
                }
        End Get
    End Property

    ''' <summary>
    ''' Commands that EnabledCommand rejects are ignored without notice. An exception from either
    ''' branch is shown in an error box and not rethrown, and Finally restores the default cursor
    ''' even after an error.
    ''' </summary>
    Public Overrides Sub DoCommand(ByVal KOdCommand As String)
        If EnabledCommand(KOdCommand) Then

            OBVEVO.Common.GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
            Try
                Select Case KOdCommand
                    Case "BInsert"
                        ' Only "BInsert" is handled here, by calling frmAccountingIncomeEdit;
                        ' every other command code goes to the base controller.
                        frmAccountingIncomeEdit()
                    Case Else
                        MyBase.DoCommand(KOdCommand)
                End Select
            Catch ex As Exception
                OBVEVO.Common.Alert.ShowErrorBox(ex, Nothing)
            Finally
                OBVEVO.Common.GAppContext.Instance.MainForm.Cursor = Cursors.Default
            End Try

        End If

    End Sub


End Class



'= = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =
' Представление
'= = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =
Public Class AccountingIncomeViewState
    Inherits AccountingModelBase

    Public Sub New(ByVal view As OBVEVO.UIBase.IView)
        MyBase.New(view)
    End Sub

    ''' <summary>
    ''' Reads through DS_AccountingIncome, so the first bind to the grid triggers the load.
    ''' </summary>
    Public Overrides ReadOnly Property DataSource As DataTable
        Get
            Return DS_AccountingIncome.AccountingIncome
        End Get
    End Property

    ''' <summary>
    ''' Nothing means the data has not been loaded or has been cleared.
    ''' </summary>
    Private DS_AccountingIncomeValue As OBVEVO.Data.InternalDS
    Public Property DS_AccountingIncome() As OBVEVO.Data.InternalDS
        Get
            ' CheckFirstLoading runs on every read, and the filter parameters are rebuilt each
            ' time even when the cached dataset is returned. A changed filter is therefore applied
            ' only after ClearDataSource empties the cache.
            CheckFirstLoading()

            ' Turns the current filter pair into a clause with a " WHERE " prefix and its
            ' parameters, for GetIncome along with the procedure id and the accounting account.
            Dim f As New NamedFilterParams(CurrentFilter.First, CurrentFilter.Second, " WHERE ")

            If DS_AccountingIncomeValue Is Nothing Then
                DS_AccountingIncomeValue = OBVEVO.Data.BO.AccountTransactionBO.GetIncome(AMAState.ManProcId, AccountingAccount, f.FilterWhere, f.FilterParams)
            End If
            Return DS_AccountingIncomeValue
        End Get
        Set(ByVal value As OBVEVO.Data.InternalDS)
            DS_AccountingIncomeValue = value
        End Set
    End Property

    ''' <summary>
    ''' The next read of DS_AccountingIncome queries again with the filter in force at that time.
    ''' </summary>
    Public Overrides Sub ClearDataSource()
        DS_AccountingIncomeValue = Nothing
    End Sub

    ''' <summary>
    ''' Rows are identified by transaction_id.
    ''' </summary>
    Public Overrides ReadOnly Property IndexColumnName As String
        Get
            Return "transaction_id"
        End Get
    End Property

    ''' <summary>
    ''' The filter type selects income. The filter spec and the two predefined filter lists come
    ''' from AccountingFO, the same sources the outcome view state uses.
    ''' </summary>
    Public Overrides ReadOnly Property AMAFilterType As OBVEVO.Data.BO.AMAFilterTypes
        Get
            Return OBVEVO.Data.BO.AMAFilterTypes.AccountingIncome
        End Get
    End Property

    Public Overrides ReadOnly Property FilterSpec As GARTARO.Filters.Core.FilterItemsSpecs
        Get
            Return OBVEVO.Data.AccountingFO.MyFilterSpecs
        End Get
    End Property

    Public Overrides ReadOnly Property PredefinedFilters As System.Collections.IList
        Get
            Return OBVEVO.Data.AccountingFO.Instance.PredefinedFilters
        End Get
    End Property
    Public Overrides ReadOnly Property SecondPredefinedFilters As System.Collections.IList
        Get
            Return OBVEVO.Data.AccountingFO.Instance.SecondPredefinedFilters
        End Get
    End Property
End Class

End Namespace
