' Shows inventory items in an Xceed grid: columns come from a fixed default list, and each column
' gets a custom cell viewer. A legend bar sits at the bottom, and footer rows total the numeric
' columns. InitView hooks group creation so that custom groups get an info link, and clicking it
' passes the group's first item to the shared estate controller for editing. Each LoadInterface
' call sets the cell viewers and rebuilds the legend. OnGridDataLoaded writes bold sums into a
' subtotal footer for each group and into one fixed grand-total footer. AttachedIconViewer draws a
' centred icon for true flags, and PriceRowView right-aligns the quantity and price fields.
#Region " Imports "

Imports System.Data
Imports OBVEVO.Common.CS.UI.Grids
Imports OBVEVO.Data
Imports Xceed.Grid
Imports OBVEVO.Common.CS
Imports OBVEVO.UIBase
Imports System.Drawing

#End Region

Namespace CreditorClaims

    Public Class ItemListView
        Inherits ExtGridControl

#Region " Static fields "

        ' The logger
        Private Shared m_log As log4net.ILog = log4net.LogManager.GetLogger(GetType(ItemListView))

        ' The default columns
        Private Shared m_defaultColumns As ColumnInfo() = New ColumnInfo() { _
            New ColumnInfo("item_number", "№", 50, True, True), _
            New ColumnInfo("inventory_number", "Инв. №", 50, True, False), _
            New ColumnInfo("name", "Наименование", 250, True, True, Xceed.Grid.SortDirection.Ascending, 0), _
            New ColumnInfo("quantity", "Единиц", 100, True, True), _
            New ColumnInfo("price_balance", "Первонач. стоим.", 120, True, True, GridColumnTypes.Currency), _
            New ColumnInfo("price_permanent", "Остат. стоимость", 120, True, True, GridColumnTypes.Currency), _
            New ColumnInfo("price_estimation", "Рыночная стоимость", 120, True, True, GridColumnTypes.Currency), _
            New ColumnInfo("price_sold", "Цена продажи", 120, True, True, GridColumnTypes.Currency), _
            New ColumnInfo("date_sold", "Дата продажи", 100, True, False, GridColumnTypes.ShortDate), _
            New ColumnInfo("item_exclude", "Искл. из КМ", 90, True, True, GridColumnTypes.Boolean), _
            New ColumnInfo("item_deposit", "Залог", 50, True, True, GridColumnTypes.Boolean), _
            New ColumnInfo("is_available", "В наличии", 80, True, True, GridColumnTypes.Boolean), _
            New ColumnInfo("is_write_off", "Списано", 70, True, True, GridColumnTypes.Boolean), _
            New ColumnInfo("at_balance", "На балансе", 80, True, True, GridColumnTypes.Boolean), _
            New ColumnInfo("at_dm_for_bidding", "*", 30, True, True, GridColumnTypes.Boolean), _
            New ColumnInfo("g_name", "Группа", 100, True, False), _
            New ColumnInfo("has_pinned_file", "Файл", 50, True, True, GridColumnTypes.Boolean), _
            New ColumnInfo("comment", "Примечание", 250, True, False, GridColumnTypes.String), _
            New ColumnInfo("owned_by_mortgagee", "Оставлено за залоговым кредитором", 100, True, True, GridColumnTypes.Boolean)}

#End Region

#Region " Fields "

        ''' <summary>
        ''' Lists the fields whose values are summed into each group subtotal and the grand-total
        ''' row. A field that is not a grid column gets 0 if the footer row has such a cell, and is
        ''' skipped otherwise.
        ''' </summary>
        Public TotalColumns As String() = New String() {"quantity", "price_balance", "price_permanent", "price_estimation", "price_sold"}
#End Region

#Region " Overrides "

        ' Gets the controller
        ''' <summary>
        ''' Gets and set the controller.
        ''' </summary>
        Public Overrides Property Controller() As IController
            Get
                ' The getter ignores whatever the setter stored and returns the shared instance.
                ' CurrentController therefore always casts that instance, not the assigned value.
                Return EstateController.MassaAllControllerInstance
            End Get
            Set(ByVal value As IController)
                MyBase.Controller = value
            End Set
        End Property

#End Region

#Region " Constructor "

        ' Constructor
        Public Sub New()
            MyBase.New()

            Me.IsShowInstruction = True
        End Sub

#End Region

#Region " Protected "

        ' Gets the current state
        Protected Overrides ReadOnly Property CurrentState As GridViewState
            Get
                ' A new presenter wrapping this view is built on every read. Nothing is cached.
                Return New ItemListPresenter(Me)
            End Get
        End Property

        Protected ReadOnly Property CurrentController As EstateController
            Get
                Return CType(Controller, EstateController)
            End Get
        End Property

#End Region

#Region " Public "

        ' Gets the content view state
        Public Overrides ReadOnly Property ContentViewState As GridViewState
            Get
                ' The CType cast throws InvalidCastException if State holds any other
                ' GridViewState type.
                Return CType(State, ItemListPresenter)
            End Get
        End Property

        Public Overrides ReadOnly Property DefaultColumns As System.Collections.IList
            Get
                Return m_defaultColumns
            End Get
        End Property

        Protected Overrides Sub InitView()
            MyBase.InitView()

            ' Group headers are only decorated through this handler, so custom-group info links
            ' depend on InitView having run before the grid groups its rows.
            AddHandler Me.ContentViewGrid.Grid.GroupAdded, AddressOf Me.OnGroupAdded
        End Sub

        Private WithEvents tblBottomHint As TableLayoutPanel
        Private WithEvents lblStar As Label
        Private WithEvents lblTblMarkers As Label
        ' Initializes the item content control
        Public Overrides Sub LoadInterface(ByVal isGroupChanging As Boolean)
            MyBase.LoadInterface(isGroupChanging)
            ' "name" is excluded from the loop below, so this add-row viewer is the one that stays
            ' on that column.
            Me.ContentViewGrid.Grid.Columns.Item("name").CellViewer = New AddNewRow("Добавить объект")

            Me.ContentViewGrid.Grid.GridLineColor = System.Drawing.Color.FromArgb(225, 225, 225)
            Me.ContentViewGrid.Grid.GridLineStyle = Drawing2D.DashStyle.Solid


            ' Sets the default cell viewer for all columns
            For Each objColumn As Xceed.Grid.Column In Me.ContentViewGrid.Grid.Columns
                ' Viewers are chosen by field name first, then by data type. The attachment flag
                ' gets an icon, other boolean columns get the simple boolean viewer, and
                ' everything else gets PriceRowView.
                If objColumn.FieldName = "has_pinned_file" Then
                    objColumn.CellViewer = New AttachedIconViewer()
                ElseIf objColumn.FieldName <> "name" Then
                    If objColumn.DataType Is GetType(System.Boolean) Then
                        objColumn.CellViewer = New BooleanSimpleViewer
                    Else
                        objColumn.CellViewer = New PriceRowView()
                    End If
                End If
            Next
            ' On a repeat call, the previous legend is taken off the panel and disposed. Disposing
            ' the table also disposes its labels. The shared font is freed separately because
            ' disposing a Label does not dispose the Font assigned to it.
            If tblBottomHint IsNot Nothing Then
                Dim oldFont As Font = lblStar.Font
                Me.pnlBodyBottom.Controls.Remove(tblBottomHint)
                tblBottomHint.Dispose()
                oldFont.Dispose()
            End If
            ' Both labels share this one font, so freeing lblStar.Font on the next rebuild
            ' releases it for both.
            Dim baseFont = New Font(Me.ContentViewGrid.Font.FontFamily, 10)
            tblBottomHint = New TableLayoutPanel()
            lblStar = New Label()
            lblTblMarkers = New Label()

            tblBottomHint.ColumnCount = 3
            tblBottomHint.ColumnStyles.Add(New ColumnStyle())
            tblBottomHint.Controls.Add(lblStar, 0, 0)
            tblBottomHint.Controls.Add(lblTblMarkers, 1, 0)
            tblBottomHint.Dock = DockStyle.Fill
            tblBottomHint.Location = New Point(0, 0)
            tblBottomHint.Margin = New Padding(0, 0, 0, 0)
            tblBottomHint.Name = "tblBottomHint"
            tblBottomHint.RowCount = 1
            tblBottomHint.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
            tblBottomHint.Size = New Size(1305, 40)
            tblBottomHint.TabIndex = 0
            'lblStar
            lblStar.AutoSize = True
            lblStar.Font = baseFont
            lblStar.Location = New Point(10, 5)
            lblStar.Margin = New Padding(3, 13, 0, 0)
            lblStar.Name = "lblStar"
            lblStar.TabIndex = 0
            lblStar.Text = "*"
            'lblTblMarkers
            lblTblMarkers.AutoSize = True
            lblTblMarkers.Font = baseFont
            lblTblMarkers.Location = New Point(33, 5)
            lblTblMarkers.Margin = New Padding(3, 10, 0, 0)
            lblTblMarkers.Name = "lblTblMarkers"
            lblTblMarkers.Size = New Size(460, 16)
            lblTblMarkers.TabIndex = 1
            lblTblMarkers.Text = "- объекты переданы на Витрину данных LORDATEC для подготовки к торгам"

            ' The totals row built in OnGridDataLoaded copies this panel's height and back colour.
            ' Changing the size here also changes that row.
            Me.pnlBodyBottom.Size = New System.Drawing.Size(100, 40)
            Me.pnlBodyBottom.Dock = DockStyle.Bottom
            Me.pnlBodyBottom.Controls.Add(tblBottomHint)
            Me.pnlBodyBottom.Visible = True
        End Sub

        ''' <summary>
        ''' e.DataRow is the data row that caused the group to be created. Its ItemListRow decides
        ''' whether the group is custom, and a null g_iscustom counts as not custom.
        ''' </summary>
        Private Sub OnGroupAdded(ByVal sender As Object, ByVal e As GroupAddedEventArgs)
            ' The source row is taken from the grid row's bound object.
            Dim itemListRow As ItemListDS.ItemListRow = CType(CType(e.DataRow.SourceObject, DataRowView).Row, ItemListDS.ItemListRow)

            ' Group has been added
            If Not itemListRow.Isg_iscustomNull() AndAlso itemListRow.g_iscustom Then
                ' This cast expects the first header row of every custom group to be a
                ' CustomGroupManagerRow. Any other header type throws here.
                Dim managerRow As CustomGroupManagerRow = CType(e.Group.HeaderRows(0), CustomGroupManagerRow)
                managerRow.IsInfoVisible = True
                managerRow.TextInfo = "– свойства группы"
                AddHandler managerRow.ClickInfo, AddressOf Me.OnGroupInfoClick
            End If
        End Sub

        ''' <summary>
        ''' Any data row in a group can represent it, because the controller is given only that row.
        ''' The first row of the sorted list is taken, and the call is skipped if its source is not
        ''' an ItemListRow.
        ''' </summary>
        Private Sub OnGroupInfoClick(ByVal groupRow As CustomGroupManagerRow)
            ' На строке уточнения показа получаем значение строки текущей группы 
            Dim dataRow As Xceed.Grid.DataRow = groupRow.ParentGroup.GetSortedDataRows(True)(0)
            Dim row As Object = CType(dataRow.SourceObject, DataRowView).Row
            If TypeOf row Is ItemListDS.ItemListRow Then
                CurrentController.EditRow(CType(row, ItemListDS.ItemListRow))
            End If
        End Sub


        ''' <summary>
        ''' The data rows are copied to a list once, so the same snapshot serves every group lookup
        ''' and the grand total.
        ''' </summary>
        Protected Overrides Sub OnGridDataLoaded()
            ' Find sub-totals
            Dim dataRows As IList(Of Xceed.Grid.DataRow) = Me.ContentViewGrid.Grid.DataRows.Cast(Of Xceed.Grid.DataRow)().ToList()

            For Each group As Xceed.Grid.Group In Me.ContentViewGrid.Grid.Groups.Cast(Of Xceed.Grid.Group)()
                ' The check for a "name" column is repeated for each group. With no such column,
                ' no subtotals are added at all, because both the placeholder filter and the
                ' "Итого" label need that column.
                If Me.ContentViewGrid.Grid.Columns.Cast(Of Xceed.Grid.Column)().LongCount(Function(col) col.FieldName = "name") > 0 Then
                    Dim groupedRows As IList(Of Xceed.Grid.DataRow) = Me.GetGroupRows(dataRows, group)
                    ' Rows showing the add-new placeholder text set in LoadInterface do not count.
                    ' A group holding only that placeholder gets no subtotal, though placeholder
                    ' rows are still passed to AddColumnSum, where non-numeric values add nothing.
                    If groupedRows.LongCount(Function(row) Not "Добавить объект".Equals(row.Cells("name").Value)) > 0 Then
                        Dim subtotalRow As New ValueRow()
                        group.FooterRows.Add(subtotalRow)

                        Me.SetCellValue(subtotalRow, "name", "Итого")
                        For Each columnName As String In TotalColumns
                            Me.AddColumnSum(groupedRows, subtotalRow, columnName)
                        Next

                    End If

                End If

            Next

            Dim totalsRow As New ValueRow()
            totalsRow.BackColor = Me.pnlBodyBottom.BackColor
            totalsRow.Height = Me.pnlBodyBottom.Height
            totalsRow.VerticalAlignment = Xceed.Grid.VerticalAlignment.Center
            ' The fixed footer is cleared before the new totals row is added, so reloading data
            ' leaves exactly one grand-total row.
            Me.ContentViewGrid.Grid.FixedFooterRows.Clear()
            Me.ContentViewGrid.Grid.FixedFooterRows.Add(totalsRow)
            Me.SetCellValue(totalsRow, "name", "Итого")
            For Each s As String In TotalColumns
                Me.AddColumnSum(dataRows, totalsRow, s)
            Next
        End Sub

        ''' <summary>
        ''' Group membership is decided by text. A row belongs to the group when its cell in the
        ''' group-by column, converted with Convert.ToString, equals the group title. For example,
        ''' with grouping on g_name and a title of "Tools", only rows whose g_name reads "Tools" are
        ''' returned. A null cell becomes an empty string and only matches an empty title.
        ''' </summary>
        Private Function GetGroupRows(ByVal rows As IList(Of Xceed.Grid.DataRow), ByVal group As Xceed.Grid.Group) As IList(Of Xceed.Grid.DataRow)
            Dim groupByField As String = group.GroupBy
            Dim groupTitle As String = group.Title
            Return rows.Where(Function(row)
                                  Return Convert.ToString(CType(row, Xceed.Grid.DataRow).Cells.Item(groupByField).Value) = groupTitle
                              End Function).ToList()
        End Function

        ''' <summary>
        ''' Each cell is summed through its string form and Double.TryParse under the current
        ''' culture. Null or unparsable values are skipped. For example, values 1500, Nothing and
        ''' 250.25 give 1750.25, written as "1,750.25" under en-US. A column missing from the grid
        ''' writes "0.00" in that culture.
        ''' </summary>
        Private Sub AddColumnSum(ByVal rows As IList(Of Xceed.Grid.DataRow), ByVal valueRow As Xceed.Grid.ValueRow, ByVal columnName As String)
            Dim fSum As Double = 0

            If Me.ContentViewGrid.Grid.Columns.IndexOf(columnName) >= 0 Then
                Dim column As Xceed.Grid.Column = Me.ContentViewGrid.Grid.Columns.Item(columnName)
                For Each cellRow As Xceed.Grid.CellRow In rows
                    Dim cell = DirectCast(cellRow, Xceed.Grid.CellRow).Cells.Item(columnName)
                    If cell.Value IsNot Nothing Then
                        Dim fVal As Double
                        If Double.TryParse(cell.Value.ToString(), fVal) Then
                            fSum = fSum + fVal
                        End If
                    End If
                Next
            End If
            ' Set the value to the row
            Me.SetCellValue(valueRow, columnName, fSum.ToString("n"))
        End Sub

        ''' <summary>
        ''' Footer values are written in bold through a new Font built from the cell's current one.
        ''' If the row has no cell for the field, the call does nothing and raises no error.
        ''' </summary>
        Private Sub SetCellValue(ByVal valueRow As Xceed.Grid.ValueRow, ByVal fieldName As String, ByVal value As Object)
            Dim c As Xceed.Grid.Cell = valueRow.Cells.Item(fieldName)
            If c IsNot Nothing Then
                c.Font = New System.Drawing.Font(c.Font, Drawing.FontStyle.Bold)
                c.Value = value
            End If
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            MyBase.Dispose(disposing)
        End Sub
#End Region
    End Class


    ''' <summary>
    ''' Shows the "has_pinned_file" flag as an icon instead of a checkbox.
    ''' </summary>
    Public Class AttachedIconViewer
        Implements ICellViewer

        Private m_imgLinked As Image = Nothing


        ''' <summary>
        ''' The image is fetched from IconList on first use and then kept for the life of this
        ''' viewer instance.
        ''' </summary>
        Public ReadOnly Property ImgLinked As Image
            Get
                If m_imgLinked Is Nothing Then
                    m_imgLinked = IconList.GetImage("attached.png")

                End If

                Return m_imgLinked
            End Get

        End Property

        ''' <summary>
        ''' The fitted height and width are simply the icon's size, so auto-sizing fits the column
        ''' to the image.
        ''' </summary>
        Public Function GetFittedHeight(ByVal cell As Xceed.Grid.Cell, ByVal mode As Xceed.Grid.AutoHeightMode) As Integer Implements Xceed.Grid.ICellViewer.GetFittedHeight

            Return Me.ImgLinked.Height

        End Function


        Public Function GetFittedWidth(ByVal cell As Xceed.Grid.Cell) As Integer Implements Xceed.Grid.ICellViewer.GetFittedWidth

            Return Me.ImgLinked.Width

        End Function


        ''' <summary>
        ''' For a Boolean value, returns True whether or not the icon is drawn, so a False value
        ''' shows as an empty cell. Any other value type returns False without painting.
        ''' </summary>
        Public Function PaintCellValue(ByVal painter As Xceed.Grid.GridPaintEventArgs, ByVal cell As Xceed.Grid.Cell) As Boolean Implements Xceed.Grid.ICellViewer.PaintCellValue


            If TypeOf cell.Value Is Boolean Then
                If CBool(cell.Value) Then
                    ' Integer division centres the icon. For example, a 50-pixel-wide cell and a
                    ' 16-pixel icon give x = (50 - 16) \ 2 = 17.
                    painter.Graphics.DrawImage(Me.ImgLinked, (painter.ClientRectangle.Width - Me.ImgLinked.Width) \ 2, (painter.ClientRectangle.Height - Me.ImgLinked.Height) \ 2)
                End If
                Return True
            End If

            Return False

        End Function

    End Class

    ''' <summary>
    ''' Aligns text by field and adds a small indent when the base class reports the cell as first.
    ''' </summary>
    Public Class PriceRowView
        Inherits ViewRowBase

        Public Const FirstIndent As Integer = 4
        ''' <summary>
        ''' Paints the value of a cell.
        ''' </summary>
        ''' <param name="painter">Contains the Graphics
        ''' object and the ClientRectangle to draw into.</param>
        ''' <param name="cell">The Cell to paint.</param>
        Protected Overrides Sub Paint(ByVal painter As Xceed.Grid.GridPaintEventArgs, ByVal cell As Xceed.Grid.Cell)

            ' The 4-pixel indent applies only to left-aligned fields. Numeric fields always use a
            ' fixed offset of 12.
            Dim offset As Integer = IIf(MyBase.IsFirst(cell), PriceRowView.FirstIndent, 0)

            ' These are the same five fields listed in TotalColumns, so the summed columns are the
            ' ones drawn right-aligned.
            If cell.FieldName = "price_balance" Or cell.FieldName = "price_permanent" Or cell.FieldName = "price_estimation" Or cell.FieldName = "price_sold" Or cell.FieldName = "quantity" Then
                MyBase.PaintString(painter, cell, 12, Xceed.Grid.HorizontalAlignment.Right, 0, False, "")
            Else
                MyBase.PaintString(painter, cell, offset, Xceed.Grid.HorizontalAlignment.Left, 0, False, "")
            End If

        End Sub
    End Class

End Namespace
