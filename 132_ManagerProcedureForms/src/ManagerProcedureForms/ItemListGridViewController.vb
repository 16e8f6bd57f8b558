' Shows an item list in an Xceed grid section, builds its columns from the shared ColumnInfos
' table, and gives each column a cell viewer. After data loads, it writes bold "Итого" totals into
' a footer for each group and into one fixed grand-total row. InitView hooks GroupAdded. For
' custom groups, the header gets an info link that passes the group's first source row to the
' EstateController for editing. BuildView runs after the base has built the grid, because it looks
' up columns by field name. AttachmentCellViewer2 and ItemRowCellViewer handle the attachment icon
' and the alignment of numeric columns.
Imports System.Drawing.Drawing2D
Imports Microsoft.Win32
Imports log4net
Imports OBVEVO.BackgroundTasks
Imports OBVEVO.Common.CS.Clock
Imports OBVEVO.Common.CS.UI
Imports OBVEVO.Data
Imports OBVEVO.Domain
Imports OBVEVO.UIBase
Imports Xceed.Grid
Imports OBVEVO.Data.ItemListDS
Imports OBVEVO.Common.CS
Imports OBVEVO.Common.CS.UI.Grids

Namespace ManagerProcedureForms

    Public Class ItemListView
        Inherits GridSectionControl

        Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(ItemListView))

        ''' <summary>
        ''' Field names summed by SetColumnTotal, both per group and in the grand total. The list is
        ''' public and mutable, so a change takes effect on the next OnGridDataLoaded.
        ''' ItemRowCellViewer right-aligns these same five fields.
        ''' </summary>
        Public TotalColumns As String() = {"quantity",
                       "price_balance",
                       "price_permanent", 'Остаточная стоимость
                       "price_estimation", 'Рыночная стоимость
                       "price_sold" 'Стоимость продажи
        }

        Public Sub New()
            IsShowInstruction = True
        End Sub

        ''' <summary>
        '''     Текущий контроллер таблицы
        ''' </summary>
        Public Overrides Property Controller As IController
            Get
                ' The getter returns EstateController.MassaAllControllerInstance whatever was
                ' assigned, while the setter still forwards the value to the base.
                Return EstateController.MassaAllControllerInstance
            End Get
            Set
                MyBase.Controller = Value
            End Set
        End Property

        Protected Overrides ReadOnly Property CurrentState As GridViewState
            Get
                ' Each read builds a new ItemListPresenter around this view, so two reads never
                ' give the same object.
                Return New ItemListPresenter(Me)
            End Get
        End Property

        Protected ReadOnly Property CurrentController As EstateController
            Get
                ' The controller is converted to EstateController, so the conversion fails at run
                ' time if it is some other type.
                Return Controller
            End Get
        End Property

        ''' <summary>
        ''' Состояние грида и тулбара
        ''' </summary>
        Public Overrides ReadOnly Property ContentViewState As GridViewState
            Get
                Return State
            End Get
        End Property

        ''' <summary>
        ''' Возвращает выбранные столбцы для отображения в гриде
        ''' </summary>
        Public Overrides ReadOnly Property DefaultColumns As IList
            Get
                ' Every instance returns the same shared ColumnInfos array.
                Return ColumnInfos
            End Get
        End Property

        ''' <summary>
        ''' Инициализация view
        ''' </summary>
        Protected Overrides Sub InitView()
            MyBase.InitView()
            ' The handler is attached after base initialization, when ContentViewGrid.Grid exists;
            ' OnGroupAdded then runs for each group the grid creates.
            AddHandler ContentViewGrid.Grid.GroupAdded, AddressOf OnGroupAdded
        End Sub


        ''' <summary>
        ''' These legend controls are created in BuildView and placed in pnlBodyBottom.
        ''' </summary>
        Private WithEvents tblBottomHint As TableLayoutPanel
        Private WithEvents lblStar As Label
        Private WithEvents lblTblMarkers As Label

        ''' <summary>
        '''    Инициализирует таблицу
        ''' </summary>
        Public Overrides Sub BuildView(ByVal onDoc As Boolean)
            MyBase.BuildView(onDoc)

            ContentViewGrid.Grid.Columns("name").CellViewer = New AddNewCellViewer("Добавить объект")

            ContentViewGrid.Grid.GridLineColor = Color.FromArgb(225, 225, 225)
            ContentViewGrid.Grid.GridLineStyle = DashStyle.Solid

            ' has_pinned_file is tested first because it is also Boolean and would otherwise get
            ' BooleanSimpleViewer. Other Boolean columns get BooleanSimpleViewer, and every
            ' remaining column, "name" included, ends up with ItemRowCellViewer.
            For Each item As Column In ContentViewGrid.Grid.Columns
                If item.FieldName = "has_pinned_file" Then
                    item.CellViewer = New AttachmentCellViewer2()
                ElseIf item.DataType Is GetType(Boolean) Then
                    item.CellViewer = New BooleanSimpleViewer()
                Else
                    item.CellViewer = New ItemRowCellViewer
                End If
            Next

            ' Both legend labels share one 10-point font built from the grid's font family.
            Dim fontInSummaryGrid = New Font(ContentViewGrid.Font.FontFamily, 10)

            tblBottomHint = New TableLayoutPanel
            lblStar = New Label()
            lblTblMarkers = New Label()

            tblBottomHint.ColumnCount = 3
            tblBottomHint.ColumnStyles.Add(New ColumnStyle())
            ' The star sits in column 0 and the explanation in column 1, so the "*" reads as the
            ' legend for the "*" header of the at_dm_for_bidding column.
            tblBottomHint.Controls.Add(lblStar, 0, 0)
            tblBottomHint.Controls.Add(lblTblMarkers, 1, 0)
            tblBottomHint.Dock = DockStyle.Fill
            tblBottomHint.Location = New Point(0, 0)
            tblBottomHint.Margin = New Padding(0)
            tblBottomHint.Name = "tblBottomHint"
            tblBottomHint.RowCount = 1
            tblBottomHint.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
            tblBottomHint.Size = New Size(1305, 40)
            tblBottomHint.TabIndex = 0
            ' 
            ' lblStar
            ' 
            lblStar.AutoSize = True
            lblStar.Font = fontInSummaryGrid
            lblStar.Location = New Point(10, 5)
            ' The star's top margin is 13 and the text's is 10, so the star sits 3 pixels lower
            ' than the text.
            lblStar.Margin = New Padding(3, 13, 0, 0)
            lblStar.Name = "lblStar"
            lblStar.TabIndex = 0
            lblStar.Text = "*"
            ' 
            ' lblTblMarkers
            ' 
            lblTblMarkers.AutoSize = True
            lblTblMarkers.Font = fontInSummaryGrid
            lblTblMarkers.Location = New Point(33, 5)
            lblTblMarkers.Margin = New Padding(3, 10, 0, 0)
            lblTblMarkers.Name = "lblTblMarkers"
            lblTblMarkers.Size = New Size(460, 16)
            lblTblMarkers.TabIndex = 1
            lblTblMarkers.Text = "- объекты переданы на Витрину данных LORDATEC для подготовки к торгам"

            ' Height 40 matches tblBottomHint. OnGridDataLoaded also copies this panel's height
            ' and back color onto the grand-total row so the two look alike.
            pnlBodyBottom.Size = New Size(100, 40)
            pnlBodyBottom.Dock = DockStyle.Bottom
            pnlBodyBottom.Controls.Add(tblBottomHint)
            pnlBodyBottom.Visible = True
        End Sub

        Private Sub OnGroupAdded(sender As Object, e As GroupAddedEventArgs)
            ' The source row is taken from the grid row's bound object. A null g_iscustom counts as not
            ' custom, and the typed accessor would throw on a null value, so the Is...Null check
            ' must come first.
            Dim itemRow As OBVEVO.Data.ItemListDS.ItemListRow = DirectCast(e.DataRow.SourceObject, System.Data.DataRowView).Row
            ' A group gets the info link only if the row that raised GroupAdded is custom.
            If Not itemRow.Isg_iscustomNull AndAlso itemRow.g_iscustom Then
                ' The cast expects the grid's group header template to produce
                ' CustomGroupManagerRow; any other header type throws InvalidCastException here.
                Dim headerRow As CustomGroupManagerRow = DirectCast(e.Group.HeaderRows(0), CustomGroupManagerRow)
                headerRow.IsInfoVisible = True
                headerRow.TextInfo = "– свойства группы"
                AddHandler headerRow.ClickInfo, AddressOf OnGroupInfoClick
            End If
        End Sub

        Private Sub OnGroupInfoClick(groupRow As CustomGroupManagerRow)

            ' The group must hold at least one data row, since element 0 of the sorted list is
            ' read. That row stands for the whole group when editing.
            Dim firstRow As DataRow = groupRow.ParentGroup.GetSortedDataRows(True)(0)
            Dim sourceRow As Object = DirectCast(firstRow.SourceObject, System.Data.DataRowView).Row
            ' A source row of any other type is ignored, and nothing is edited.
            If TypeOf (sourceRow) Is OBVEVO.Data.ItemListDS.ItemListRow Then
                CurrentController.EditRow(CType(sourceRow, System.Data.DataRow))
            End If
        End Sub

        ''' <summary>
        ''' Отображает итоги
        ''' </summary>
        Protected Overrides Sub OnGridDataLoaded()
            ' Snapshot of every data row. It feeds the grand total and is filtered per group by
            ' GetGroupRows.
            Dim allRows As IList(Of Xceed.Grid.DataRow) = ContentViewGrid.Grid.DataRows.Cast(Of Xceed.Grid.DataRow)().ToList()

            For Each item As Group In ContentViewGrid.Grid.Groups.Cast(Of Group)()
                ' Footers are labelled in the "name" column, so no group footers are added unless
                ' that column exists.
                If ContentViewGrid.Grid.Columns.Cast(Of Column)().LongCount(Function(col) col.FieldName = "name") > 0 Then
                    Dim groupRows As IList(Of Xceed.Grid.DataRow) = Me.GetGroupRows(allRows, item)
                    ' The "Добавить объект" placeholder row does not count. A group holding only
                    ' that row gets no footer; a group with two real rows plus the placeholder
                    ' gets one.
                    If groupRows.LongCount(Function(row) Not "Добавить объект".Equals(row.Cells("name").Value)) > 0 Then
                        Dim footerRow As Xceed.Grid.ValueRow = New Xceed.Grid.ValueRow()
                        item.FooterRows.Add(CType(footerRow, Row))
                        Me.SetCellValue(footerRow, "name", "Итого")

                        For Each columnName As String In TotalColumns
                            Me.SetColumnTotal(groupRows, footerRow, columnName)
                        Next

                    End If
                End If
            Next

            Dim totalRow As New Xceed.Grid.ValueRow With {
                   .BackColor = Me.pnlBodyBottom.BackColor,
                   .Height = pnlBodyBottom.Height,
                   .VerticalAlignment = Xceed.Grid.VerticalAlignment.Center}
            ' Clearing first keeps exactly one grand-total row when data is reloaded.
            ContentViewGrid.Grid.FixedFooterRows.Clear()
            ContentViewGrid.Grid.FixedFooterRows.Add(totalRow)

            Me.SetCellValue(totalRow, "name", "Итого")

            For Each columnName As String In TotalColumns
                ' The grand total runs over allRows, placeholder included; its cells add only
                ' values that parse as numbers.
                Me.SetColumnTotal(allRows, totalRow, columnName)
            Next
        End Sub

        Private Function GetGroupRows(rows As IList(Of Xceed.Grid.DataRow), group As Xceed.Grid.Group) As IList(Of Xceed.Grid.DataRow)
            ' Rows match a group when the text of their GroupBy cell equals the group title. For
            ' example, with grouping by g_name, a group titled "Мебель" collects rows whose g_name
            ' is "Мебель". A null cell becomes an empty string.
            Return rows.Where(Function(row As Xceed.Grid.DataRow) (Convert.ToString(row.Cells(group.GroupBy).Value) = group.Title)).ToList()
        End Function

        Private Sub SetColumnTotal(rows As IList(Of Xceed.Grid.DataRow), totalRow As Xceed.Grid.ValueRow, columnName As String)
            Dim total As Double = 0
            ' A column not in the grid keeps the total at 0. That zero is still written if the
            ' footer row has a cell with that name.
            If ContentViewGrid.Grid.Columns.IndexOf(columnName) >= 0 Then
                Dim column As Column = ContentViewGrid.Grid.Columns(columnName)
                For Each row As CellRow In rows
                    Dim cell As Cell = row.Cells(columnName)
                    Dim cellValue As Double
                    ' Values are parsed from their text under the current culture, and nulls or
                    ' unparsable values are skipped. For example, 1500.5, Nothing and 200 give
                    ' 1700.5, which "n" formats with two decimals, such as 1,700.50 under en-US
                    ' separators.
                    If cell.Value IsNot Nothing AndAlso Double.TryParse(cell.Value.ToString(), cellValue) Then
                        total += cellValue
                    End If
                Next
            End If

            Me.SetCellValue(totalRow, columnName, total.ToString("n"))
        End Sub

        Private Sub SetCellValue(totalRow As Xceed.Grid.ValueRow, columnName As String, value As Object)
            Dim cell As Xceed.Grid.Cell = totalRow.Cells(columnName)
            ' Writing is skipped when the row has no cell for the column.
            If cell IsNot Nothing Then
                ' A bold font is derived from the cell's current font on every write.
                cell.Font = New Font(cell.Font, FontStyle.Bold)
                cell.Value = value
            End If
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            MyBase.Dispose(disposing)
        End Sub

        ''' <summary>
        ''' Each entry gives field name, header, width and two flags, then an optional column type
        ''' or sort direction and index; "name" is sorted ascending. Field names must match those
        ''' used above, such as "name", "has_pinned_file" and the TotalColumns entries.
        ''' </summary>
        Private Shared ReadOnly ColumnInfos As ColumnInfo() = {
           New ColumnInfo("item_number", "№", 50, True, True),
           New ColumnInfo("inventory_number", "Инв. №", 50, True, False),
           New ColumnInfo("name", "Наименование", 250, True, True, Xceed.Grid.SortDirection.Ascending, 0),
           New ColumnInfo("quantity", "Единиц", 100, True, True),
           New ColumnInfo("price_balance", "Первонач. стоим.", 120, True, True, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.Currency),
           New ColumnInfo("price_permanent", "Остат. стоимость", 120, True, True, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.Currency),
           New ColumnInfo("price_estimation", "Рыночная стоимость", 120, True, True, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.Currency),
           New ColumnInfo("price_sold", "Цена продажи", 120, True, True, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.Currency),
           New ColumnInfo("date_sold", "Дата продажи", 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.ShortDate),
           New ColumnInfo("item_exclude", "Искл. из КМ", 90, True, True, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.Boolean),
           New ColumnInfo("item_deposit", "Залог", 50, True, True, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.Boolean),
           New ColumnInfo("is_available", "В наличии", 80, True, True, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.Boolean),
           New ColumnInfo("is_write_off", "Списано", 70, True, True, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.Boolean),
           New ColumnInfo("at_balance", "На балансе", 80, True, True, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.Boolean),
           New ColumnInfo("at_dm_for_bidding", "*", 30, True, True, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.Boolean),
           New ColumnInfo("g_name", "Группа", 100, True, False),
           New ColumnInfo("has_pinned_file", "Файл", 50, True, True, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.Boolean),
           New ColumnInfo("comment", "Примечание", 250, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String),
           New ColumnInfo("owned_by_mortgagee", "Оставлено за залоговым кредитором", 100, True, True, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.Boolean)
        }
    End Class

    ''' <summary>
    ''' Draws the attached.png icon centered for True, draws nothing for False, and returns False
    ''' for non-Boolean values so the painting is left unhandled.
    ''' </summary>
    Public Class AttachmentCellViewer2
        Implements ICellViewer

        Private m_viewImgLinked As Image = Nothing

        Public ReadOnly Property ImgLinked As Image
            Get
                If m_viewImgLinked Is Nothing Then
                    ' The icon is loaded once per viewer instance, on first use, and reused for
                    ' sizing and painting.
                    m_viewImgLinked = IconList.GetImage("attached.png")
                End If
                Return m_viewImgLinked
            End Get
        End Property

        Public Function GetFittedHeight(ByVal cell As Xceed.Grid.Cell, ByVal mode As Xceed.Grid.AutoHeightMode) As Integer Implements ICellViewer.GetFittedHeight
            ' The fitted height and width are the icon's size whatever the cell's value.
            Return ImgLinked.Height
        End Function

        Public Function GetFittedWidth(ByVal cell As Xceed.Grid.Cell) As Integer Implements ICellViewer.GetFittedWidth
            Return ImgLinked.Width
        End Function

        Public Function PaintCellValue(ByVal e As Xceed.Grid.GridPaintEventArgs, ByVal cell As Xceed.Grid.Cell) As Boolean Implements ICellViewer.PaintCellValue
            If TypeOf cell.Value Is Boolean Then
                If CBool(cell.Value) Then
                    ' Integer division centers the icon; for a 50-pixel-wide cell and a 16-pixel
                    ' icon, x is (50 - 16) \ 2 = 17.
                    e.Graphics.DrawImage(ImgLinked, (e.ClientRectangle.Width - ImgLinked.Width) \ 2, (e.ClientRectangle.Height - ImgLinked.Height) \ 2)
                End If
                Return True
            End If

            Return False
        End Function
    End Class

    ''' <summary>
    ''' Paints cell text through the base PaintString. The five numeric fields are right-aligned
    ''' with an offset of 12, and the other fields are left-aligned, with a 4-pixel indent on the
    ''' first cell of a row.
    ''' </summary>
    Public Class ItemRowCellViewer
        Inherits ViewRowBase

        Public Const FirstCellIndent = 4

        Protected Overrides Sub Paint(ByVal e As Xceed.Grid.GridPaintEventArgs, ByVal cell As Xceed.Grid.Cell)
            Dim offset As Integer
            ' IIf returns Object, so the chosen value is converted to Integer on assignment.
            offset = IIf(IsFirst(cell), FirstCellIndent, 0)
            ' These five fields are exactly the TotalColumns entries, so the summed columns and
            ' their footers line up on the right.
            If (cell.FieldName = "price_balance") Or
                (cell.FieldName = "price_permanent") Or
                (cell.FieldName = "price_estimation") Or
                (cell.FieldName = "price_sold") Or
                (cell.FieldName = "quantity") Then
                PaintString(e, cell, 12, Xceed.Grid.HorizontalAlignment.Right, 0, False, "")
            Else

                PaintString(e, cell, offset, Xceed.Grid.HorizontalAlignment.Left, 0, False, "")
            End If
        End Sub

    End Class


End Namespace
