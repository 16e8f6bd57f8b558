' Shows document templates in a grid grouped by activity name. Each group header is coloured by
' the activity's status and deadline and carries Properties and Done links. GroupStates records
' which groups are collapsed: CollapsedChangedHandler writes it and GridRowsAddedHandler reads it
' back whenever the grid rebuilds its groups. OnBeforeGridDataLoad installs DocumentRowComparer,
' which orders activity groups by priority rather than alphabetically. AddNewCellViewer draws the
' document-name column and marks the placeholder "add template" row with an icon.
Imports OBVEVO.UIBase

Namespace ManagerProcedureForms
    Public Class DocumentsGridView
        Inherits GridSectionControl
        ''' <summary>
        ''' Activity name column. It is both the default group column and the column whose comparer
        ''' sorts groups by priority.
        ''' </summary>
        Friend Const ActivityNameColumn As String = "a_name"

        ''' <summary>
        ''' Document name is 400 px wide at position 0; activity name is 300 px wide at position 1.
        ''' Both sort ascending.
        ''' </summary>
        Private Shared _columnSettings() As OBVEVO.Common.CS.UI.Grids.ColumnInfo = {New OBVEVO.Common.CS.UI.Grids.ColumnInfo("dd_document_name", "Название документа", 400, True, True, Xceed.Grid.SortDirection.Ascending, 0), _
                       New OBVEVO.Common.CS.UI.Grids.ColumnInfo(ActivityNameColumn, "Мероприятие", 300, True, False, Xceed.Grid.SortDirection.Ascending, 1)}

        Public Sub New()
            MyBase.New()
            IsShowInstruction = True
        End Sub
        ''' <summary>
        ''' The getter always returns the shared ActionController instance, whatever was assigned.
        ''' The setter still passes the value to the base class.
        ''' </summary>
        Public Overrides Property Controller() As IController
            Get
                Return ActionController.ActionControllerInstance
            End Get
            Set(ByVal value As IController)
                MyBase.Controller = value
            End Set
        End Property

        ''' <summary>
        ''' Each read builds a new ViewDocumentsController bound to this view.
        ''' </summary>
        Protected Overrides ReadOnly Property CurrentState() As GridViewState
            Get
                Return New ViewDocumentsController(Me)
            End Get
        End Property

        ''' <summary>
        ''' Throws InvalidCastException if State holds any other GridViewState type.
        ''' </summary>
        Public Overrides ReadOnly Property ContentViewState() As GridViewState
            Get
                Return CType(State, ViewDocumentsController)
            End Get
        End Property

        ''' <summary>
        ''' No default group list; grouping comes from DefaultGroupColumn alone.
        ''' </summary>
        Public Overrides ReadOnly Property DefaultGroups() As System.Collections.IList
            Get
                Return Nothing
            End Get
        End Property

        Public Overrides ReadOnly Property DefaultGroupColumn() As String
            Get
                Return ActivityNameColumn
            End Get
        End Property

        Public Overrides ReadOnly Property DefaultColumns() As System.Collections.IList
            Get
                Return _columnSettings
            End Get
        End Property

        Public Overrides ReadOnly Property GridName() As String
            Get
                Return "Documents grid"
            End Get
        End Property

        Protected Overrides Sub InitView()
            ' Cleared before the base initialisation, so groups added now see no saved states and
            ' start collapsed.
            GroupStates = New Dictionary(Of String, Boolean)
            MyBase.InitView()
            ' After the base build, the group holding the current row is collapsed as well.
            If ContentViewGrid.Grid.CurrentRow IsNot Nothing Then ContentViewGrid.Grid.CurrentRow.ParentGroup.Collapse()
            ' Attached after MyBase.InitView, so it styles groups added from this point on.
            AddHandler ContentViewGrid.Grid.GroupAdded, AddressOf GridRowsAddedHandler
        End Sub

        Public Overrides Sub BuildView(ByVal _isSonDoc As Boolean)
            ' A filled dictionary survives a rebuild, which lets collapse states be restored. Only
            ' an empty one is replaced, and Nothing stays Nothing.
            If GroupStates IsNot Nothing AndAlso GroupStates.Count <= 0 Then GroupStates = New Dictionary(Of String, Boolean)
            MyBase.BuildView(_isSonDoc)
            ' Done after the base build so the column exists. The placeholder text must match the
            ' data value exactly for AddNewCellViewer to detect it.
            ContentViewGrid.Grid.Columns.Item("dd_document_name").CellViewer = New AddNewCellViewer("Добавить шаблон документа")

        End Sub

        ''' <summary>
        ''' Any group's collapse change re-records the flag of every group under its header title.
        ''' Groups with equal titles share one entry, and the last one wins.
        ''' </summary>
        Private Sub CollapsedChangedHandler(ByVal sender As Object, ByVal e As EventArgs)
            For Each gr As Xceed.Grid.GroupBase In ContentViewGrid.Grid.Groups
                If GroupStates.ContainsKey(CType(CType(gr.HeaderRows(0), Xceed.Grid.GroupManagerRow), CustomGroupManagerRow).Title) Then
                    GroupStates.Item(CType(CType(gr.HeaderRows(0), Xceed.Grid.GroupManagerRow), CustomGroupManagerRow).Title) = gr.Collapsed
                Else
                    GroupStates.Add(CType(CType(gr.HeaderRows(0), Xceed.Grid.GroupManagerRow), CustomGroupManagerRow).Title, gr.Collapsed)
                End If
            Next

        End Sub

        Private Sub GridRowsAddedHandler(ByVal sender As Object, ByVal e As Xceed.Grid.GroupAddedEventArgs)
            ' Assumes the grid row index equals the DataTable row index.
            Dim dr As OBVEVO.Data.ViewDocumentsDS.ViewDocumentsRow = CType(CType(ContentViewGrid.Grid.DataSource, DataTable).Rows.Item(e.DataRow.Index), OBVEVO.Data.ViewDocumentsDS.ViewDocumentsRow)
            Dim Color As Color = System.Drawing.Color.Black
            ' Order matters: done beats hidden, and hidden beats any deadline. Only open, visible
            ' activities get the deadline colours.
            If dr.a_done Then
                Color = Palette.DarkGrayTone
            ElseIf dr.a_is_hided Then
                Color = Palette.LightGrayTone
            ElseIf Not dr.Isa_deadline_dateNull Then
                ' The first matching case wins. For example, a deadline before ToDate is red; one
                ' between ToDate and ReminderDate is blue, or white when the row is selected; one
                ' on or after ReminderDate stays black.
                Select Case dr.a_deadline_date
                    Case Is < AMAState.ToDate
                        Color = Palette.ErrorRed
                    Case Is < AMAState.ReminderDate

                        If ContentViewGrid.Grid.SelectedRows.IndexOf(e.DataRow) <> -1 Then
                            Color = Palette.White
                        Else
                            Color = Palette.InfoBlue
                        End If
                End Select


            End If

            Dim row As CustomGroupManagerRow = CType(e.Group.HeaderRows(0), CustomGroupManagerRow)

            ' Registered per group so that any group's collapse refreshes the whole saved
            ' snapshot.
            AddHandler row.ParentGroup.CollapsedChanged, AddressOf CollapsedChangedHandler
            row.ForeColor = Color

            row.IsInfoVisible = True
            ' Guests never see Done, and neither does the archive group titled "Архив неактуальных
            ' документов".
            row.IsDoneVisible = Not CreditorClaims.WorkspaceState.IsGuest AndAlso row.ParentGroup.Title <> "Архив неактуальных документов"
            row.TextInfo = "– Свойства"
            row.TextDone = "– Сделано"

            ' A saved True collapses the group, and a saved False leaves it untouched. A title not
            ' saved yet, or an empty dictionary, collapses it, so new groups always appear closed.
            If GroupStates.Count > 0 Then
                If GroupStates.ContainsKey(row.Title) Then
                    If GroupStates.Item(row.Title) Then row.ParentGroup.Collapse()
                Else
                    row.ParentGroup.Collapse()
                End If

            Else

                row.ParentGroup.Collapse()
            End If

            ' The header shows the deadline as a short date next to the title.
            If Not dr.Isa_deadline_dateNull Then row.Title2 = dr.a_deadline_date.ToShortDateString()

            AddHandler row.ClickInfo, AddressOf images_ClickInfo
            ' Wired only for non-guests, matching IsDoneVisible above.
            If Not CreditorClaims.WorkspaceState.IsGuest Then AddHandler row.ClickDone, AddressOf images_ClickDone


        End Sub

        Private Sub images_ClickInfo(ByVal groupRow As CustomGroupManagerRow)
            ' All rows in a group share one activity, so the first sorted row stands for it. It is
            ' mapped back to its DataTable row by index to open the activity editor.
            Dim firstAction As Xceed.Grid.DataRow = groupRow.ParentGroup.GetSortedDataRows(True)(0)
            Dim sender As Object = CType(ContentViewGrid.Grid.DataSource, DataTable).Rows.Item(firstAction.Index)
            If sender Is Nothing Then
                Exit Sub
            ElseIf TypeOf sender Is OBVEVO.Data.ViewDocumentsDS.ViewDocumentsRow Then
                ActionController.ActionControllerInstance.EditAction(CType(sender, OBVEVO.Data.ViewDocumentsDS.ViewDocumentsRow))
            End If
        End Sub

        Private Sub images_ClickDone(ByVal groupRow As CustomGroupManagerRow)

            Dim firstAction As Xceed.Grid.DataRow = groupRow.ParentGroup.GetSortedDataRows(True)(0)
            Dim sender As Object = CType(ContentViewGrid.Grid.DataSource, DataTable).Rows.Item(firstAction.Index)
            If sender Is Nothing Then
                Exit Sub
            ElseIf TypeOf sender Is OBVEVO.Data.ViewDocumentsDS.ViewDocumentsRow Then
                ' Toggles the done flag of the activity in the current procedure, then issues
                ' Refresh so colours and groups are rebuilt.
                ActionController.ToggleActionDone(CType(sender, OBVEVO.Data.ViewDocumentsDS.ViewDocumentsRow), AMAState.ManProcId)
                Controller.DoCommand("Refresh")
            End If
        End Sub

        Protected Overrides Sub OnBeforeGridDataLoad()
            ' Built from the data source bound at this moment. A source that is not a DataTable
            ' makes the constructor throw ArgumentException.
            ContentViewGrid.Grid.Columns.Item(ActivityNameColumn).DataComparer = New DocumentRowComparer(ContentViewGrid.Grid.DataSource)
        End Sub
    End Class
    ''' <summary>
    ''' Sorts activity-name values by the a_priority of the first row carrying that name; the first
    ''' row per name is kept when rows are grouped in the constructor.
    ''' </summary>
    Friend Class DocumentRowComparer
        Implements System.Collections.IComparer

        ' Поле, предоставляющее доступ только для чтения 
        Private ReadOnly Dict As IEnumerable(Of OBVEVO.Data.ViewDocumentsDS.ViewDocumentsRow)

        ' Конструктор. Список упорядоченных действий приходит как параметр
        Public Sub New(ByVal dataSource As Object)
            Dim rows As DataTable = TryCast(dataSource, DataTable)

            If rows Is Nothing Then
                ' Rejects anything other than a DataTable up front, naming the parameter.
                Throw New ArgumentException("DataSource должен быть объектом типа DataTable.", "dataSource")
            End If

            ' Пытаемся привести все строки к нужному типу ViewDocumentsRow
            Try

                ' сначала комбинируем документы, чтобы у нас не повторялись документы
                Dict = (From dv As OBVEVO.Data.ViewDocumentsDS.ViewDocumentsRow In rows Group dv By dv.a_name Into gr = Group Select gr.First()).ToList()
            Catch ex As System.InvalidCastException

                ' Если какая-то строка не приводится к ViewDocumentsRow, выбрасываем исключение
                Throw New InvalidOperationException("Не удалось привести строки DataTable к типу ViewDocumentsDS.ViewDocumentsRow. Проверьте соответствие схемы таблицы и типов данных.", ex)
            End Try
        End Sub

        Public Function Compare(ByVal a As Object, ByVal b As Object) As Integer Implements System.Collections.IComparer.Compare
            ' Returns -1 if either side is Nothing, including when both are, so nulls sort first.
            If a Is Nothing OrElse b Is Nothing Then Return -1

            Dim sa As String = a.ToString()
            Dim sb As String = b.ToString()

            ' Each comparison scans the deduplicated list linearly for an exact name match.
            Dim ra = Dict.FirstOrDefault(Function(r) r.a_name = sa)
            Dim rb = Dict.FirstOrDefault(Function(r) r.a_name = sb)

            ' Names with no row get Integer.MaxValue and sort last. For example, priorities 2 and
            ' 5 give a negative result, so the priority-2 activity comes first.
            Dim pa = If(ra IsNot Nothing, ra.a_priority, Integer.MaxValue)
            Dim pb = If(rb IsNot Nothing, rb.a_priority, Integer.MaxValue)

            Return pa.CompareTo(pb)

        End Function
    End Class
    ''' <summary>
    ''' Draws document-name cells. A cell whose text equals the placeholder string gets the
    ''' "new_item.png" icon and grey text; any other cell is drawn through PaintString.
    ''' </summary>
    Public Class AddNewCellViewer
        Inherits ViewRowBase

        Dim _ImgNew As Image

        Public ReadOnly Property ImgNew() As Image
            Get
                ' Loaded on first use and kept for the life of this viewer.
                If _ImgNew Is Nothing Then _ImgNew = IconList.GetImage("new_item.png")
                Return _ImgNew
            End Get
        End Property

        Private _addNewString As String

        Public Sub New(Optional ByVal AddNewString As String = "Добавить шаблон документа")
            _addNewString = AddNewString
        End Sub

        ''' <summary>
        ''' Default indexed property: true only for an exact text match with the placeholder. A null
        ''' cell or null value gives False.
        ''' </summary>
        Default Public ReadOnly Property IsAddNew(ByVal cell As Xceed.Grid.Cell) As Boolean
            Get
                If cell Is Nothing OrElse cell.Value Is Nothing Then
                    Return False
                End If

                Return cell.Value.ToString() = _addNewString
            End Get
        End Property

        Protected Overrides Sub Paint(ByVal e As Xceed.Grid.GridPaintEventArgs, ByVal cell As Xceed.Grid.Cell)
            If cell.Value Is Nothing Then Exit Sub
            Dim _IsAddNew As Boolean = IsAddNew(cell)

            ' Normal text starts at x = 4. A placeholder starts at 8 plus the icon width; a 16 px
            ' icon puts the text at 24. Icon and text are centred vertically, so a 16 px icon in a
            ' 20 px cell sits at y = 2.
            Dim posx As Integer = 4
            If _IsAddNew Then
                posx = 8
                e.Graphics.DrawImage(ImgNew, posx, (e.ClientRectangle.Height - ImgNew.Height) \ 2)
                posx += ImgNew.Width
            End If

            ' The brush is used only in the placeholder branch. Other cells are drawn by
            ' PaintString with the cell's own settings.
            Using brush As New SolidBrush(CType(IIf(_IsAddNew, Color.Gray, cell.ForeColor), System.Drawing.Color))
                Dim displayText As String = cell.Value.ToString()
                Dim sizeText As SizeF = e.Graphics.MeasureString(displayText, cell.Font)

                If _IsAddNew Then
                    e.Graphics.DrawString(displayText, cell.Font, brush, posx, (e.ClientRectangle.Height - sizeText.Height) / 2)
                Else
                    PaintString(e, cell, posx, Xceed.Grid.HorizontalAlignment.Left, 0, False, "")
                End If
            End Using
        End Sub

    End Class
End Namespace
