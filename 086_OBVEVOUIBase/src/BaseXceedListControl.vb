' Hosts an Xceed grid that lists rows for a controller and turns user input into command strings
' from Commands, sent through Controller.DoCommand. DataLoad must run first: it stores the
' settings, controller and data source, styles the grid through StyleHelper, wires the cell
' handlers and sets the cell viewers. Most handlers then call Controller without a null check and
' rely on that order. Grid resizes send ResizeCtrl, and DoResize stretches the visible columns to
' fill the grid width. The search region hides rows whose chosen cell text lacks a search word,
' then hides nested groups left without visible rows; ClearSearchResult shows everything again.
Imports Xceed.Grid
Imports OBVEVO.Common
Imports Xceed.UI
Imports System.Drawing.Drawing2D
Imports OBVEVO.Common.CS.DataMap
Imports OBVEVO.Data

Public Class BaseXceedListControl

    ''' <summary>
    ''' Shared by every instance and set by each DataLoad call; with the fixed 336 DPI dimensions it
    ''' is always 336 / 96 = 3.5. RefreshView passes it to StyleHelper.
    ''' </summary>
    Private Shared ScaleKoef As Double
    Private Shared log As log4net.ILog = log4net.LogManager.GetLogger(GetType(BaseXceedListControl))

    Public Sub New()
        WeakReferences.Instance.Add(Me)
        ' Both license keys are assigned before InitializeComponent, which creates the designer's
        ' grid components.
        Xceed.Grid.Licenser.LicenseKey = "<XCEED-GRID-LICENSE-KEY>"
        Xceed.SmartUI.Licenser.LicenseKey = "<XCEED-SMARTUI-LICENSE-KEY>"
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' String command names passed to Controller.DoCommand by the mouse, keyboard and resize
    ''' handlers below.
    ''' </summary>
    Public Class Commands
        Public Const RClick As String = "RClick"
        Public Const LClick As String = "LClick"
        Public Const DClick As String = "DClick"
        Public Const BEnter As String = "BEnter"
        Public Const BInsert As String = "BInsert"
        Public Const SInsert As String = "SInsert"

        Public Const BDelete As String = "BDelete"
        Public Const ResizeCtrl As String = "ResizeCtrl"

        Public Const BImport As String = "BImport"
    End Class
    ''' <summary>
    ''' Refresh repaints at once, so the loading panel shows even while the caller keeps the UI
    ''' thread busy loading.
    ''' </summary>
    Public Sub StartLoading()
        PanelLoading.Visible = True
        Refresh()
    End Sub
    Public Sub EndLoading()
        PanelLoading.Visible = False
        Refresh()
    End Sub
    Public m_QSearchEnabled As Boolean = True
    Protected GridInf As OBVEVO.Common.CS.USettings.GridSettings = Nothing
    Protected DataSource As Object = Nothing


    Protected Controller As IController = Nothing
    ''' <summary>
    ''' The steps run in a fixed order. Controller is assigned before SetEvents, so the handlers it
    ''' wires find a controller. SetCellViewers runs after SetUpGrid, so it covers whatever columns
    ''' the grid has at that point.
    ''' </summary>
    Public Overridable Sub DataLoad(ByVal gridInf As OBVEVO.Common.CS.USettings.GridSettings _
                       , ByVal controller As IController _
                       , ByVal dataSource As Object _
                       , Optional ByVal QSearchEnabled As Boolean = True)
        'Необходимо задать стандартные масштабы для приведения гридов в соответствие с DPI
        AutoScaleDimensions = New SizeF(336.0!, 336.0!)
        AutoScaleMode = Windows.Forms.AutoScaleMode.Dpi

        'Коэф. масштабирования
        ScaleKoef = AutoScaleDimensions.Height / 96.0!

        m_QSearchEnabled = QSearchEnabled
        Me.GridInf = gridInf
        Me.Controller = controller
        Me.DataSource = dataSource
        StyleHelper.SetGridSettings(Grid, gridInf)
        SetEvents()
        StyleHelper.SetUpGrid(Grid, gridInf, dataSource)
        SetCellViewers()
    End Sub
    ''' <summary>
    ''' Boolean columns keep the grid's own viewer; every other column is painted with ViewRowBase.
    ''' </summary>
    Protected Overridable Sub SetCellViewers()
        For Each column As Xceed.Grid.Column In Grid.Columns
            If column.DataType IsNot GetType(Boolean) Then
                column.CellViewer = New ViewRowBase()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Handlers go on the cells of the data row template. The two MouseMove handlers run in the
    ''' order added: drag selection first, then the group header update.
    ''' </summary>
    Protected Sub SetEvents()
        For Each cell As Cell In DataRowTemplate1.Cells
            AddHandler cell.DoubleClick, AddressOf OnDoubleClick
            AddHandler cell.Click, Sub(sender As Object, e As EventArgs) OnClick(sender, DirectCast(e, MouseEventArgs))
            AddHandler cell.MouseMove, AddressOf OnResize
            AddHandler cell.MouseMove, AddressOf OnMoveHover
            AddHandler cell.MouseLeave, AddressOf OnMoveHover
        Next
    End Sub

    Private Sub OnDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        If TypeOf e Is MouseEventArgs AndAlso DirectCast(e, MouseEventArgs).Button = MouseButtons.Left Then
            Controller.DoCommand(Commands.DClick)
        End If
    End Sub
    ''' <summary>
    ''' A right click on a row outside the selection replaces the selection with that row. A right
    ''' click on an already selected row keeps a multi-row selection, so the context command acts on
    ''' all of it. Other buttons send LClick only when the controller is an AMABaseController, which
    ''' also receives the clicked cell.
    ''' </summary>
    Private Sub OnClick(ByVal sender As Object, ByVal e As MouseEventArgs)
        If e.Button = MouseButtons.Right Then
            'Переводим курсор на строку, на которую кликнули правой кнопкой
            Dim row As CellRow = CType(sender, DataCell).ParentRow
            row.GridControl.CurrentRow = row
            If row.GridControl.SelectedRows.IndexOf(row) = -1 Then
                row.GridControl.SelectedRows.Clear()
                row.GridControl.SelectedRows.Add(row)
            End If
            Controller.DoCommand(Commands.RClick)
        Else
            Dim app As AMABaseController
            app = TryCast(Controller, AMABaseController)
            If app IsNot Nothing Then
                app.DoCommand(Commands.LClick, sender)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Each key test is independent. Ctrl+Shift+Insert still sends SInsert because Control is not
    ''' checked there, while Ctrl+Insert alone sends nothing. Ctrl+V sends BImport whatever other
    ''' modifiers are held.
    ''' </summary>
    Private Sub OnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Grid.KeyDown

        If e.KeyCode = Keys.Enter Then
            Controller.DoCommand(Commands.BEnter)
        End If
        If e.KeyCode = Keys.Insert AndAlso Not e.Shift AndAlso Not e.Control Then
            Controller.DoCommand(Commands.BInsert)
        End If
        If e.KeyCode = Keys.Insert And e.Shift Then
            Controller.DoCommand(Commands.SInsert)
        End If
        If e.KeyCode = Keys.V And (e.Modifiers And Keys.Control) > 0 Then
            Controller.DoCommand(Commands.BImport)
        End If
        If e.KeyCode = Keys.Delete Then
            Controller.DoCommand(Commands.BDelete)
        End If
    End Sub
    ''' <summary>
    ''' The null check matters because Grid.Resize can fire before DataLoad has set Controller.
    ''' </summary>
    Private Sub OnResize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Grid.Resize
        If Controller IsNot Nothing Then Controller.DoCommand(Commands.ResizeCtrl)
    End Sub
    ''' <summary>
    ''' Spreads the gap between the grid width and the columns' total width over the visible columns
    ''' in proportion to their current widths. Example: columns of 100 and 300 give shares 0.25 and
    ''' 0.75; with a 21-pixel scrollbar allowance, no groups and no row selector, a grid 502 wide
    ''' gives difference = 502 - (400 + 0 + 21 + 1) = 80. The columns become 120 and 360. A negative
    ''' difference shrinks them the same way.
    ''' </summary>
    Public Shared Sub SetXceedColumnWidth(ByVal grid As GridControl, Optional ByVal differenceScrollbar As Integer = 4)
        Dim columns As List(Of Column)
        Dim sumWidth As Integer = 0
        Dim persentWidth As New List(Of Decimal)
        If grid.Width <> 0 Then 'Решение проблемы с делением на 0 при сворачивании-развертывании компонентов grid
            columns = grid.Columns.Cast(Of Object).Select(Function(c) CType(c, Column)).Where(Function(c) c.Visible = True).ToList
            If columns.Count = 0 Then Exit Sub
            For i As Integer = 0 To columns.Count - 1
                sumWidth += columns.Item(i).Width
            Next
            'Достижение 100% ширины грида
            For i As Integer = 0 To columns.Count - 1
                persentWidth.Add(columns.Item(i).Width / sumWidth)
            Next
            ' Room for the scrollbar plus differenceScrollbar is kept only when ScrollBars is
            ' Vertical or Both.
            Dim ind_vScroll As Integer = IIf(grid.ScrollBars = GridScrollBars.Vertical _
                                             OrElse grid.ScrollBars = GridScrollBars.Both, _
                                             SystemInformation.VerticalScrollBarWidth + differenceScrollbar, _
                                             0)
            ' Each group template is given a 20-pixel indent, and a visible row selector pane adds
            ' its own width.
            Dim indentGroups As Integer = grid.GroupTemplates.Count * 20
            If grid.RowSelectorPane.Visible Then indentGroups = indentGroups + grid.RowSelectorPane.Width
            Dim difference As Integer = grid.Width - (sumWidth + indentGroups + ind_vScroll + 1)
            'Присвоение новой ширины
            If difference <> 0 Then
                For i As Integer = 0 To columns.Count - 1
                    columns.Item(i).Width = columns.Item(i).Width + difference * persentWidth.Item(i)
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Needs DataLoad to have run first, for GridInf, ScaleKoef and Controller. Sending ResizeCtrl
    ''' afterwards lets the column widths be recomputed for the restyled grid.
    ''' </summary>
    Public Sub RefreshView()
        StyleHelper.RefreshView(Grid, GridInf, ScaleKoef)
        Controller.DoCommand(Commands.ResizeCtrl)
    End Sub
    ''' <summary>
    ''' On mouse move or leave over a data cell, refreshes the CustomGroupManagerRow heading the
    ''' row's group, if the group's first header row is one.
    ''' </summary>
    Private Sub OnMoveHover(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim rowSelected = CType(CType(sender, Cell).ParentRow, DataRow)
        If rowSelected IsNot Nothing AndAlso TypeOf rowSelected.ParentGroup Is Group Then
            Dim groupSelected = CType(rowSelected.ParentGroup, Group)
            If groupSelected.HeaderRows.Count > 0 AndAlso TypeOf groupSelected.HeaderRows(0) Is CustomGroupManagerRow Then
                CType(groupSelected.HeaderRows(0), CustomGroupManagerRow).Update()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Wired to cell MouseMove, so dragging with the left button adds each row passed over to the
    ''' selection. It then selects every visible row between the first and last selected rows in
    ''' sorted order. Example: with sorted rows 2 and 5 selected, rows 2 through 5 become selected,
    ''' whichever direction the drag went.
    ''' </summary>
    Private Sub OnResize(ByVal sender As Object, ByVal e As MouseEventArgs)
        If e.Button = MouseButtons.Left Then
            Grid.SelectedRows.Add(CType(sender, Cell).ParentRow)
            If Grid.SelectedRows.Count > 1 Then
                Dim rows As Xceed.Grid.Collections.ReadOnlyDataRowList
                Dim indexStart As Integer
                Dim indexEnd As Integer
                rows = Grid.GetSortedDataRows(True)
                indexStart = rows.IndexOf(Grid.SelectedRows(0))
                indexEnd = rows.IndexOf(Grid.SelectedRows(Grid.SelectedRows.Count - 1))
                If indexEnd > indexStart Then
                    For i As Integer = indexStart To indexEnd
                        If rows(i).Visible Then
                            rows(i).IsSelected = True
                        End If
                    Next
                Else
                    For i As Integer = indexEnd To indexStart
                        If rows(i).Visible Then
                            rows(i).IsSelected = True
                        End If
                    Next
                End If
            End If
        End If
    End Sub
    Public Sub DoResize()
        BaseXceedListControl.SetXceedColumnWidth(Grid)
    End Sub
    ''' <summary>
    ''' The first row is made visible first because a search may have hidden it.
    ''' </summary>
    Public Sub SelectFirst()
        If Grid.DataRows.Count > 0 Then
            Grid.DataRows(0).Visible = True
            Grid.CurrentRow = Grid.DataRows(0)
        End If
    End Sub
    ''' <summary>
    ''' Leaves only this row selected and scrolls it to the top of the view.
    ''' </summary>
    Public Sub SetCurrentRow(ByVal row As DataRow)
        Grid.CurrentRow = row
        Grid.SelectedRows.Clear()
        Grid.SelectedRows.Add(row)
        Grid.FirstVisibleRow = row
    End Sub

    Public Overrides Function CreateObjRef(ByVal requestedType As System.Type) As System.Runtime.Remoting.ObjRef
        Return MyBase.CreateObjRef(requestedType)
    End Function

#Region "Search"
    ''' <summary>
    ''' A null search_text or empty column_name clears the search instead. Otherwise every
    ''' whitespace-separated word must occur in the cell, ignoring case. Splitting "  abc" also
    ''' yields an empty word, which matches any text, so an empty search_text shows all rows. A row
    ''' hidden by its own column can be shown again by fallback cells: _inn for _name or name_grid,
    ''' shortname then inn for ContactFullName, and the cell Tag for code_mark.
    ''' </summary>
    Public Overridable Sub DoSearchText(ByVal search_text As String, ByVal column_name As String)
        If search_text IsNot Nothing AndAlso Not String.IsNullOrEmpty(column_name) Then
            For Each group As Xceed.Grid.Group In Grid.Groups
                ResetVisible(group)
            Next

            Dim find_text() As String = System.Text.RegularExpressions.Regex.Split(search_text, "\s+")
            Dim col As Cell
            Dim row As DataRow
            Dim value_cell As String

            For Each row In Grid.DataRows
                col = row.Cells(column_name)
                If col IsNot Nothing Then
                    value_cell = GetCellValue(col)
                    row.Visible = ContainsText(value_cell, find_text)
                End If
                If (column_name = "_name" OrElse column_name = "name_grid") AndAlso Not row.Visible Then
                    col = row.Cells("_inn")
                    If col IsNot Nothing Then
                        value_cell = GetCellValue(col)
                        row.Visible = ContainsText(value_cell, find_text)
                    End If
                End If

                If column_name = "ContactFullName" AndAlso Not row.Visible Then
                    Dim col2 As Cell
                    col = row.Cells("shortname")
                    col2 = row.Cells("inn")
                    If col IsNot Nothing Then
                        value_cell = GetCellValue(col)
                        row.Visible = ContainsText(value_cell, find_text)
                    End If
                    If col2 IsNot Nothing AndAlso Not row.Visible Then
                        Dim value_cell2 As String
                        value_cell2 = GetCellValue(col2)
                        row.Visible = ContainsText(value_cell2, find_text)
                    End If
                End If

                If column_name = "code_mark" AndAlso Not row.Visible Then
                    Dim colMark As Cell = row.Cells("code_mark")
                    row.Visible = CStr(colMark.Tag) IsNot Nothing AndAlso ContainsText(CStr(colMark.Tag).ToString(), find_text)
                End If
            Next

            ' The recursion sets Visible only on nested groups; each top-level group is expanded
            ' so its matching rows can be seen.
            For Each group As Xceed.Grid.Group In Grid.Groups
                UpdateVisible(group, Grid.DataRows.Cast(Of DataRow).Where(Function(d As DataRow) d.Visible = True).ToArray)
                group.Expand()
            Next
        Else
            ClearSearchResult()
        End If
    End Sub
    ''' <summary>
    ''' Returns True for an empty word list. A single missing word makes the result False.
    ''' </summary>
    Protected Function ContainsText(ByVal text As String, ByVal find_text As String()) As Boolean
        For Each findText As String In find_text
            If text.IndexOf(findText, StringComparison.CurrentCultureIgnoreCase) = -1 Then
                Return False
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' A group counts as found when a visible row sits directly in it, and then its subgroups are
    ''' not visited. Otherwise each subgroup's Visible is set from its own result, and the group is
    ''' found when any subgroup is.
    ''' </summary>
    Protected Function UpdateVisible(ByVal gr As GroupBase, ByVal rows_visible As DataRow()) As Boolean
        Dim isFound As Boolean = False
        If rows_visible.FirstOrDefault(Function(d As DataRow) gr.Equals(d.ParentGroup)) IsNot Nothing Then
            isFound = True
        Else
            For Each group As GroupBase In gr.Groups
                group.Visible = UpdateVisible(group, rows_visible)
                If group.Visible Then isFound = True
            Next
        End If
        Return isFound
    End Function
    Protected Sub ResetVisible(ByVal group As GroupBase)
        group.ResetVisible()
        For Each groupInner As GroupBase In group.Groups
            ResetVisible(groupInner)
        Next
    End Sub
    ''' <summary>
    ''' Matches text as the user sees it. Boolean cells search as "ДА" or "НЕТ". For an
    ''' AnalyticsQueryDataTable source, status and type codes are turned into their StatusRequest or
    ''' TypeRequest descriptions. Every other cell uses its painted text.
    ''' </summary>
    Protected Function GetCellValue(ByVal cell As Cell) As String
        If TypeOf cell.Value Is Boolean Then
            Return CStr(IIf(CBool(cell.Value), "ДА", "НЕТ"))
        Else
            If TypeOf DataSource Is AnalyticsQueryDS.AnalyticsQueryDataTable Then
                If cell.ParentColumn.FieldName = "status" Then
                    Return CodeAndDescriptionAttribute.GetDescriptionByCode(cell.Value.ToString, GetType(StatusRequest))
                ElseIf cell.ParentColumn.FieldName = "type" Then
                    Return CodeAndDescriptionAttribute.GetDescriptionByCode(cell.Value.ToString, GetType(TypeRequest))
                End If
            End If
            Return cell.GetTextToPaint
        End If
    End Function

    ''' <summary> Очищаем результаты поиска. </summary>
    Public Overridable Sub ClearSearchResult()
        ' Group visibility is reset before the rows are shown, undoing both parts of DoSearchText.
        For Each group As Xceed.Grid.Group In Grid.Groups
            ResetVisible(group)
        Next
        For Each row As Xceed.Grid.DataRow In Grid.DataRows
            row.Visible = True
        Next
    End Sub
#End Region
End Class
