' Shows a grid of account transactions with grouping choices, footer totals, amount colouring and
' an attached-file icon, plus the controller that builds its toolbar and runs its commands. The
' view reads every row from the dataset held by AccountingAllViewState, so the footer sums, the
' row colours and the group-title totals all work on the same loaded table. OnGroupAdded relies on
' IsInParentGroups to limit each source total to the groups enclosing it. The controller keeps its
' most recently created instance in a shared field.
Imports OBVEVO.Common.CS.UI.Grids
Imports OBVEVO.Common
Imports OBVEVO.UIBase
Imports OBVEVO.Data

Namespace CreditorClaims

    Public Class AccountingAllView
        Inherits BaseRegistryContentView

#Region "Groupings"

        ''' <summary>
        ''' Each grouping pairs a caption with a field name; IsInParentGroups reads that name as a
        ''' column of the data row, so every field listed here must exist in the transactions table.
        ''' </summary>
        Private Shared GInfos() As GroupingInfo = New GroupingInfo() _
            {
                New GroupingInfo("По учётной группе", "account_name"),
                New GroupingInfo("По операции", "op"),
                New GroupingInfo("По типу документа", "doctype"),
                New GroupingInfo("По источнику", "category")
            }

#End Region

        ''' <summary>
        ''' transaction_date and payment_date carry descending directions with the numbers 0 and 1
        ''' in their trailing arguments.
        ''' </summary>
        Private Shared Columns() As ColumnInfo = New ColumnInfo() _
            {
                New ColumnInfo("transaction_date", "Дата", 120, True, True, , Xceed.Grid.SortDirection.Descending, 0),
                New ColumnInfo("account_name", "Учётная группа", 200, True, True),
                New ColumnInfo("amount", "Расход/Доход", 120, True, True, GridColumnTypes.Currency),
                New ColumnInfo("balance", "Остаток", 120, True, True, GridColumnTypes.Currency),
                New ColumnInfo("op", "Операция", 150, True, False),
                New ColumnInfo("_subcategory", "Цель", 150, True, True),
                New ColumnInfo("payer", "Получатель", 150, True, True),
                New ColumnInfo("payment_date", "Дата платежа", 100, True, True, , Xceed.Grid.SortDirection.Descending, 1),
                New ColumnInfo("notes", "Примечание", 200, True, True),
                New ColumnInfo("docnum", "Номер документа", 150, True, False),
                New ColumnInfo("doctype", "Тип документа", 150, True, False),
                New ColumnInfo("category", "Источник", 150, True, False),
                New ColumnInfo("subcategory", "Цель", 100, True, True),
                New ColumnInfo("date_created", "Дата создания", 150, True, False, Xceed.Grid.SortDirection.Descending, 1),
                New ColumnInfo("has_pinned_file", "Файл", 50, True, True, GridColumnTypes.Boolean)
            }

        ''' <summary>
        ''' Typed access to the same State object that ContentViewState returns; the cast fails if
        ''' State holds any other state type.
        ''' </summary>
        Public ReadOnly Property ContentViewState2() As AccountingAllViewState
            Get
                Return CType(State, AccountingAllViewState)
            End Get
        End Property

        ''' <summary>
        ''' A new state object is built on every read, so callers get a snapshot rather than a
        ''' shared instance.
        ''' </summary>
        Protected Overrides ReadOnly Property CurrentState() As GridViewState
            Get
                Return New AccountingAllViewState(Me)
            End Get
        End Property

        Public Overrides ReadOnly Property ContentViewState() As GridViewState
            Get
                Return CType(State, AccountingAllViewState)
            End Get
        End Property

        Protected Overrides Function GetDefaultGroups() As System.Collections.IList
            Return GInfos
        End Function

        Protected Overrides Function GetDefaultColumns() As System.Collections.IList
            Return Columns
        End Function

        Public Overrides ReadOnly Property GridName() As String
            Get
                Return "AccountingAll grid"
            End Get
        End Property

        Protected Overrides Sub OnGridLoading()
            ' Sorting of the docnum column goes through this comparer instead of the grid's
            ' default value comparison.
            ContentViewGrid.Grid.Columns("docnum").DataComparer = New Global.Collections.NumericSuffixComparer
        End Sub

        ''' <summary>
        ''' Fills the footer from the whole loaded table. For example, an opening balance of 1000,
        ''' an income of 500 and an expense of -200 give "1,000.00", "+ 500.00", "- 200.00" and
        ''' "1,300.00 руб.", with separators following the current culture.
        ''' </summary>
        Protected Overrides Sub ApplyDefaultState()
            ' Despite the variable name, this sums only the opening-balance rows.
            Dim AllNegativAmount As Decimal = ContentViewState2.DS_AccountingAll.AccountingAll.Where(Function(gg) gg.op = "Начальное сальдо").Sum(Function(bb) bb.amount)
            ' Rows with an amount of exactly zero fall into neither this sum nor the next one.
            Dim AllPlasAmount As Decimal = ContentViewState2.DS_AccountingAll.AccountingAll.Where(Function(gg) gg.op <> "Начальное сальдо" And gg.amount > 0).Sum(Function(bb) bb.amount)
            Dim allMinusAmount As Decimal = ContentViewState2.DS_AccountingAll.AccountingAll.Where(Function(gg) gg.op <> "Начальное сальдо" And gg.amount < 0).Sum(Function(bb) bb.amount)
            ' The remainder is the sum over all rows, opening balances included, so it equals the
            ' first sum plus the two movement sums.
            Dim AllRemainderAmount As Decimal = ContentViewState2.DS_AccountingAll.AccountingAll.Sum(Function(bb) bb.amount)

            ' The labels are cleared and then re-added in a fixed order on every call, so the
            ' panel never holds duplicates from an earlier run.
            pnlBodyBottom.Controls.Clear()

            ltotal2.Text = AllNegativAmount.ToString("n")
            ltotal3.Text = String.Format("+ {0}", AllPlasAmount.ToString("n"))
            ' The negative sum is flipped so the label shows a minus sign followed by a positive
            ' number.
            ltotal4.Text = String.Format("- {0}", (allMinusAmount * -1).ToString("n"))
            ltotal6.Text = AllRemainderAmount.ToString("n") & " руб."
            ltotal3.ForeColor = Color.Green
            ltotal4.ForeColor = Color.Red

            pnlBodyBottom.Controls.Add(ltotal6)
            ' When there is no income and no expense, only ltotal6 and ltotal1 are shown, and the
            ' opening-balance label is left out as well.
            If allMinusAmount <> 0 Or AllPlasAmount <> 0 Then pnlBodyBottom.Controls.Add(ltotal5)
            If allMinusAmount <> 0 Then pnlBodyBottom.Controls.Add(ltotal4)
            If AllPlasAmount <> 0 Then pnlBodyBottom.Controls.Add(ltotal3)
            If allMinusAmount <> 0 Or AllPlasAmount <> 0 Then pnlBodyBottom.Controls.Add(ltotal2)
            pnlBodyBottom.Controls.Add(ltotal1)
        End Sub

        Protected Overrides Sub OnAddingDataRow(ByVal sender As Object, ByVal e As Xceed.Grid.AddingDataRowEventArgs)
            ' The op value is read from the grid row's own "op" cell. Opening-balance rows keep
            ' the default colour.
            If Convert.ToString(CType(e.DataRow, Xceed.Grid.CellRow).Cells("op").Value) <> "Начальное сальдо" Then
                ' A zero amount takes the Else branch and is painted red.
                If CType(CType(e.DataRow, Xceed.Grid.CellRow).Cells("amount").Value, Decimal) > 0 Then
                    CType(e.DataRow, Xceed.Grid.CellRow).Cells("amount").ForeColor = Color.Green
                Else
                    CType(e.DataRow, Xceed.Grid.CellRow).Cells("amount").ForeColor = Color.Red
                End If
            End If
        End Sub

        ''' <summary>
        ''' Only groups made by the category field with a non-empty title get a total, and each such
        ''' group scans the entire table once.
        ''' </summary>
        Protected Overrides Sub OnGroupAdded(ByVal sender As Object, ByVal e As Xceed.Grid.GroupAddedEventArgs)
            If Not String.IsNullOrEmpty(e.Group.Title) AndAlso e.Group.GroupBy = "category" Then
                Dim group_title = e.Group
                ' The total covers the loaded rows whose category equals the title and that fall in
                ' the enclosing groups, and rows with a null category add zero. For example, rows
                ' of 500 and -200 in one source turn the title "X" into "X: 300 руб.", with the
                ' decimals following the stored values.
                group_title.Title = group_title.Title & String.Format(": {0} руб.", ContentViewState2.DS_AccountingAll.AccountingAll.Sum(Function(row) If(Not row.IscategoryNull AndAlso row.category = e.Group.Title AndAlso IsInParentGroups(row, e.Group), row.amount, 0D)))
            End If
        End Sub

        ''' <summary>
        ''' Whether the row's values match the keys of the groups that enclose the group.
        ''' </summary>
        Friend Shared Function IsInParentGroups(ByVal row As DataRow, ByVal group As Xceed.Grid.Group) As Boolean
            ' A top-level group has no parent, so the loop is skipped and the function returns
            ' True.
            Dim parent As Xceed.Grid.Group = TryCast(group.ParentGroup, Xceed.Grid.Group)
            While parent IsNot Nothing
                Dim value As Object = row(parent.GroupBy)
                Dim key As Object = parent.Key
                ' DBNull on either side is turned into Nothing, so a null cell matches a null
                ' group key, while a null never equals a real value.
                If Convert.IsDBNull(value) Then value = Nothing
                If Convert.IsDBNull(key) Then key = Nothing
                If Not Object.Equals(value, key) Then Return False
                parent = TryCast(parent.ParentGroup, Xceed.Grid.Group)
            End While
            Return True
        End Function

        ''' <summary>
        ''' The cell viewers are assigned after the base load has run.
        ''' </summary>
        Public Overrides Sub LoadInterface(ByVal applyFilter As Boolean)
            MyBase.LoadInterface(applyFilter)
            ContentViewGrid.Grid.Columns("has_pinned_file").CellViewer = New AttachedFileCellViewer
            ContentViewGrid.Grid.Columns("amount").CellViewer = New CenteredTextRow()
            ContentViewGrid.Grid.Columns("balance").CellViewer = New CenteredTextRow()
        End Sub
    End Class

    ''' <summary>
    ''' Draws a centred icon for cells whose value is True and leaves False cells empty.
    ''' </summary>
    Public Class AttachedFileCellViewer
        Implements Xceed.Grid.ICellViewer

        ''' <summary>
        ''' The image is loaded lazily on first use and then cached for the lifetime of this viewer
        ''' instance.
        ''' </summary>
        Dim imgLinkedImage As System.Drawing.Image = Nothing
        Public ReadOnly Property ImgLinked() As System.Drawing.Image
            Get
                If imgLinkedImage Is Nothing Then
                    imgLinkedImage = IconList.GetImage("attached.png")
                End If
                Return imgLinkedImage
            End Get
        End Property

        Public Function GetFittedHeight(ByVal cel As Xceed.Grid.Cell, ByVal fittingMode As Xceed.Grid.AutoHeightMode) As Integer Implements Xceed.Grid.ICellViewer.GetFittedHeight
            Return ImgLinked.Height
        End Function

        Public Function GetFittedWidth(ByVal cel As Xceed.Grid.Cell) As Integer Implements Xceed.Grid.ICellViewer.GetFittedWidth
            Return ImgLinked.Width
        End Function

        ''' <summary>
        ''' Returns True for any Boolean value, whether or not an icon was drawn, and returns False
        ''' for every other value, including DBNull.
        ''' </summary>
        Function PaintCellValue(ByVal e As Xceed.Grid.GridPaintEventArgs, ByVal cel As Xceed.Grid.Cell) As Boolean Implements Xceed.Grid.ICellViewer.PaintCellValue
            If TypeOf cel.Value Is Boolean Then
                If CType(cel.Value, Boolean) Then
                    ' The icon is centred by integer division; a cell 50 pixels wide with a
                    ' 16-pixel icon places it at x = 17.
                    e.Graphics.DrawImage(ImgLinked,
                        (e.ClientRectangle.Width - ImgLinked.Width) \ 2,
                        (e.ClientRectangle.Height - ImgLinked.Height) \ 2)
                End If
                Return True
            Else
                Return False
            End If
        End Function

    End Class

    Public Class CenteredTextRow2
        Inherits ViewRowBase

        Public Sub New()
            MyBase.New()
        End Sub

        Protected Overrides Sub Paint(ByVal e As Xceed.Grid.GridPaintEventArgs, ByVal cel As Xceed.Grid.Cell)
            ' Passes StringAlignment.Near, right horizontal alignment and 10 to the base string
            ' painter.
            MyBase.PaintString(e, cel, StringAlignment.Near, Xceed.Grid.HorizontalAlignment.Right, 10, False, "")
        End Sub

    End Class

    Public Class AccountingAllController
        Inherits AccountingController

        ''' <summary>
        ''' Each constructor call overwrites this field, so it always points to the most recently
        ''' created controller unless the setter replaces it.
        ''' </summary>
        Private Shared _instance As AccountingAllController = Nothing

        Public Sub New(ByVal v As OBVEVO.UIBase.IView)
            MyBase.New(v)
            _instance = Me
        End Sub

        Public Shared Property AccountingAllControllerInstance() As AccountingAllController
            Get
                Return _instance
            End Get
            Set(ByVal value As AccountingAllController)
                _instance = value
            End Set
        End Property

        Public Shared Sub CreateInstance(ByVal v As OBVEVO.UIBase.IView)
            _instance = New AccountingAllController(v)
        End Sub

        Public Overrides ReadOnly Property ToolbarActions() As OBVEVO.UIBase.Action()
            Get
                Dim newActions = New List(Of OBVEVO.UIBase.Action)

                ' The procedure type is queried again each time the toolbar is read.
                Dim procedureTypeReport As String = OBVEVO.Data.DBCommon.GetProcedureType(AMAState.ProcedureID, Nothing)
                Dim procedureTypeIsCustom = False
                ' The custom check runs only for property realization; for every other type the
                ' flag stays False.
                If procedureTypeReport = OBVEVO.Data.DBCommon.ManagerProcedureType.PropertyRealization Then
                    procedureTypeIsCustom = OBVEVO.Data.DBCommon.IsProcedureCustom(AMAState.ProcedureID)
                End If
                ' Non-custom property realization and debt restructuring (the procedure types 10 and 9, as
                ' AccountingAllController2 has them) get the full outcome menu; all others the shorter one.
                If (procedureTypeReport = OBVEVO.Data.DBCommon.ManagerProcedureType.PropertyRealization And procedureTypeIsCustom = False) _
                    OrElse procedureTypeReport = OBVEVO.Data.DBCommon.ManagerProcedureType.DebtRestructuring Then
                    newActions.Add(ActionCatalog.AddOutcomeFullMenuAction)
                Else
                    newActions.Add(ActionCatalog.AddOutcomeMenuAction)
                End If

                ' The actions appear in the order they are added: the outcome menu first, then
                ' these, then import, delete and the other menu.
                newActions.AddRange(New OBVEVO.UIBase.Action() _
                {
                    ActionCatalog.PostOutcomeAction,
                    ActionCatalog.AddIncomeToolbarAction,
                    ActionCatalog.MassRepaymentAction,
                    ActionCatalog.TransferAction,
                    ActionCatalog.CopyAction,
                    ActionCatalog.ConfirmAction
                })

                newActions.Add(ActionCatalog.ImportMenuAction)

                newActions.AddRange(New OBVEVO.UIBase.Action() _
                {
                    ActionCatalog.DeleteAction,
                    ActionCatalog.OtherMenuAction
                })

                Return newActions.ToArray()
            End Get
        End Property

        Public Overrides Sub DoCommand(ByVal commandName As String)
            ' Commands that are not enabled are ignored silently.
            If EnabledCommand(commandName) Then
                GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
                Try
                    ' "BInsert" is handled here as a transfer; every other command goes to the
                    ' base controller.
                    Select Case commandName
                        Case "BInsert"
                            Me.AddTransfer()
                        Case Else
                            MyBase.DoCommand(commandName)
                    End Select
                Catch ex As Exception
                    Alert.ShowErrorBox(ex)
                Finally
                    GAppContext.Instance.MainForm.Cursor = Cursors.Default
                End Try
            End If
        End Sub

    End Class

End Namespace
