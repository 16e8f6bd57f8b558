' Shows each activity's documents in a grid grouped by activity name. Each group header is
' coloured by the activity's done, hidden and deadline state, and carries "Properties" and "Done"
' buttons. InitView and LoadInterface prepare the grid and a map of each group's expansion state
' keyed by header title. OnGroupAdded styles each new header and restores its collapsed state from
' that map, and GroupCollapsedChanged keeps the map up to date. OnGridLoading makes the activity
' column compare by activity priority through DocumentRowComparer, and AddNewRow paints the
' document-name cells, marking the add-template row with an icon.
Imports OBVEVO.Common.CS
Imports OBVEVO.Common.CS.UI.Grids
Imports OBVEVO.Data
Imports OBVEVO.UIBase
Imports Xceed.Grid

Namespace CreditorClaims
Public Class DocumentsGridView
    Inherits ExtGridControl
    ''' <summary>
    ''' Activity name column: the default grouping column, and the field DocumentRowComparer matches
    ''' rows by.
    ''' </summary>
    Friend Const ActivityNameColumn As String = "a_name"

    ''' <summary>
    ''' Default layout: document name first, then activity name, both ascending.
    ''' </summary>
    Private Shared columnsInfo As ColumnInfo() = { _
            New ColumnInfo("dd_document_name", "Название документа", 400, True, _
                True, SortDirection.Ascending, 0), _
            New ColumnInfo(ActivityNameColumn, "Мероприятие", 300, True, _
                False, SortDirection.Ascending, 1) _
            }
    Public Sub New()
        IsShowInstruction = True
    End Sub
    Public Overrides Property Controller() As IController
        Get
            ' The getter always returns the shared ActionController instance, whatever was
            ' assigned; the setter only stores the value on the base class.
            Return ActionController.ActionControllerInstance
        End Get
        Set(ByVal Value As IController)
            MyBase.Controller = Value
        End Set
    End Property

#Region " View Management Methods "

#Region " View States "

    Protected Overrides ReadOnly Property CurrentState() As GridViewState
        Get
            ' Each read builds a fresh ViewDocumentsController bound to this grid, while
            ' ContentViewState casts the existing State to that type.
            Return New ViewDocumentsController(Me)
        End Get
    End Property
    Public Overrides ReadOnly Property ContentViewState() As GridViewState
        Get
            Return CType(State, ViewDocumentsController)
        End Get
    End Property
#End Region
#End Region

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
            Return columnsInfo
        End Get
    End Property
    Public Overrides ReadOnly Property GridName() As String
        Get
            Return "Documents grid"
        End Get
    End Property

#Region " View Event Handlers "
    Protected Overrides Sub InitView()
        ' Emptied before the base initialisation, so a reinitialised view starts with every group
        ' collapsed by OnGroupAdded.
        ExpansionStates = New Dictionary(Of String, Boolean)
        MyBase.InitView()

        ' CurrentRow is Nothing when no row is current, hence the check.
        If Not ContentViewGrid.Grid.CurrentRow Is Nothing Then ContentViewGrid.Grid.CurrentRow.ParentGroup.Collapse()

        ' From here on every new group header passes through OnGroupAdded for its colour, buttons
        ' and collapsed state.
        AddHandler ContentViewGrid.Grid.GroupAdded, AddressOf OnGroupAdded
    End Sub

    Public Overrides Sub LoadInterface(ByVal reset As Boolean)

        ' An empty map is swapped for a new empty one; a map that already holds entries is kept,
        ' so groups keep their state across reloads.
        If Not ExpansionStates Is Nothing AndAlso ExpansionStates.Count <= 0 Then ExpansionStates = New Dictionary(Of String, Boolean)

        MyBase.LoadInterface(reset)

        ' Set after the base load, when the column exists; cells whose text equals this
        ' description are painted as the add-template row.
        ContentViewGrid.Grid.Columns("dd_document_name").CellViewer = New AddNewRow("Добавить шаблон документа")
    End Sub

    ''' <summary>
    ''' Stores, for every group, whether it is collapsed under its header title, adding titles not
    ''' seen before; OnGroupAdded reads the map back.
    ''' </summary>
    Private Sub GroupCollapsedChanged(ByVal sender As Object, ByVal e As EventArgs)
        For Each grp As GroupBase In ContentViewGrid.Grid.Groups
            If ExpansionStates.ContainsKey(CType(grp.HeaderRows(0), CustomGroupManagerRow).Title) Then
                ExpansionStates(CType(grp.HeaderRows(0), CustomGroupManagerRow).Title) = grp.Collapsed
            Else
                ExpansionStates.Add(CType(grp.HeaderRows(0), CustomGroupManagerRow).Title, grp.Collapsed)
            End If

        Next
    End Sub

    ''' <summary>
    ''' Действие выполняемое при создании заголовка группы. 
    ''' </summary>
    ''' <param name="sender">Не используется.</param>
    ''' <param name="e">Аргументы события.</param>
    Private Sub OnGroupAdded(ByVal sender As Object, ByVal e As GroupAddedEventArgs)
        ' Assumes the grid data row index equals the row position in the source DataTable, so the
        ' activity fields come from the data row passed with the event.
        Dim dr As ViewDocumentsDS.ViewDocumentsRow = _
            CType(CType(ContentViewGrid.Grid.DataSource, DataTable).Rows(e.DataRow.Index), ViewDocumentsDS.ViewDocumentsRow)

        Dim enumColor As Color = Color.Black
        Dim headerRow As CustomGroupManagerRow

        ' Done outranks hidden, and both outrank the deadline checks, so a done activity is muted
        ' even when overdue.
        If dr.a_done Then
            enumColor = ThemeColors.MutedColor
        ElseIf dr.a_is_hided Then
            enumColor = ThemeColors.LightBorderColor
        Else
            If Not dr.Isa_deadline_dateNull Then
                Dim _deadlineDate = dr.a_deadline_date
                ' A deadline before ToDate gives the alert colour; one at or after ToDate but
                ' before ReminderDate gives the accent colour, or the background colour if that
                ' row is selected; a later deadline, or none, stays black.
                If _deadlineDate < AMAState.ToDate Then
                    enumColor = ThemeColors.AlertColor
                ElseIf _deadlineDate < AMAState.ReminderDate Then
                    If ContentViewGrid.Grid.SelectedRows.IndexOf(e.DataRow) <> -1 Then
                        enumColor = ThemeColors.BackgroundColor
                    Else
                        enumColor = ThemeColors.AccentColor
                    End If
                End If
            End If
        End If

        ' The group's first header row is a CustomGroupManagerRow; subscribing its group means
        ' later collapse or expand changes update ExpansionStates.
        headerRow = CType(e.Group.HeaderRows()(0), CustomGroupManagerRow)
        AddHandler headerRow.ParentGroup.CollapsedChanged, AddressOf GroupCollapsedChanged
        headerRow.ForeColor = enumColor 'Цвет заголовка
        headerRow.IsInfoVisible = True
        ' Guests never see the Done button, and neither does the archive group; for guests the
        ' Done click handler is also never attached.
        headerRow.IsDoneVisible = Not WorkspaceState.IsGuest AndAlso Not headerRow.ParentGroup.Title = "Архив неактуальных документов"
        headerRow.TextInfo = "– Свойства"
        headerRow.TextDone = "– Сделано"

        ' Only a title recorded as expanded (False) stays open; an empty map, an unknown title or
        ' a title recorded as collapsed all lead to Collapse.
        If ExpansionStates.Count > 0 Then
            If ExpansionStates.ContainsKey(headerRow.Title) Then
                If ExpansionStates(headerRow.Title) = True Then
                    headerRow.ParentGroup.Collapse()
                End If
            Else
                headerRow.ParentGroup.Collapse()
            End If
        Else
            headerRow.ParentGroup.Collapse()
        End If


        ' The second title shows the deadline in short date format; without a deadline it is left
        ' unset.
        If Not dr.Isa_deadline_dateNull Then headerRow.Title2 = dr.a_deadline_date.ToShortDateString()

        AddHandler headerRow.ClickInfo, AddressOf HeaderRow_ClickInfo

        If Not WorkspaceState.IsGuest Then AddHandler headerRow.ClickDone, AddressOf HeaderRow_Done
    End Sub
    ''' <summary>
    ''' Действие выполняемое при нажатии на кнопку "Свойства".
    ''' </summary>
    ''' <param name="headerRow">Строка-заголовок с информацией о мероприятии.</param>
    Private Sub HeaderRow_ClickInfo(ByVal headerRow As CustomGroupManagerRow)
        ' The group's first row in sorted order stands for the activity; its index is mapped into
        ' the source DataTable as in OnGroupAdded.
        Dim itemRow As Xceed.Grid.DataRow = headerRow.ParentGroup.GetSortedDataRows(True)(0)
        Dim activity As Object = CType(ContentViewGrid.Grid.DataSource, DataTable).Rows(itemRow.Index)

        If Not activity Is Nothing AndAlso TypeOf (activity) Is ViewDocumentsDS.ViewDocumentsRow Then
            ActionController.ActionControllerInstance.EditAction(CType(activity, ViewDocumentsDS.ViewDocumentsRow))
        End If
    End Sub

    Private Sub HeaderRow_Done(ByVal headerRow As CustomGroupManagerRow)
        Dim itemRow As Xceed.Grid.DataRow = headerRow.ParentGroup.GetSortedDataRows(True)(0)
        Dim activity As Object = CType(ContentViewGrid.Grid.DataSource, DataTable).Rows(itemRow.Index)

        If Not activity Is Nothing AndAlso TypeOf (activity) Is ViewDocumentsDS.ViewDocumentsRow Then
            ' Flips the done flag of this activity under the current ManProcId, then asks the
            ' controller to run Refresh.
            ActionController.ToggleActionDone(CType(activity, ViewDocumentsDS.ViewDocumentsRow),
                                             AMAState.ManProcId)
            Controller.DoCommand("Refresh")
        End If
    End Sub

    Protected Overrides Sub OnGridLoading()
        ' Built from the data source present at this point; a source that is not a DataTable makes
        ' the constructor throw ArgumentException.
        ContentViewGrid.Grid.Columns("a_name").DataComparer = New DocumentRowComparer(ContentViewGrid.Grid.DataSource)
    End Sub
#End Region
End Class
''' <summary>
''' Orders activity names by the a_priority of the first row carrying each name, not alphabetically.
''' </summary>
Friend Class DocumentRowComparer
    Implements System.Collections.IComparer

    ' Ссылка на DataSource (таблицу ViewDocumentsDS.ViewDocumentsDataTable ) для получения 
    ' доступа ко всем строкам ViewDocumentsDS.ViewDocumentsRow .
    Private ReadOnly viewDocumentsCollection As IEnumerable(Of ViewDocumentsDS.ViewDocumentsRow)

    Public Sub New(ByVal dataSource As Object)
        Dim table As DataTable = TryCast(dataSource, DataTable)

        If table Is Nothing Then
            Throw New ArgumentException("DataSource должен быть объектом типа DataTable.", NameOf(dataSource))
        End If

        ' ToList forces the cast inside the Try, so a row of the wrong type fails here as
        ' InvalidOperationException rather than later during sorting; grouping by a_name keeps one
        ' row per activity, the first in table order.
        Try
            ' Преобразуем строки таблицы в IEnumerable(Of ViewDocumentsDS.ViewDocumentsRow)
            viewDocumentsCollection = table.AsEnumerable().Cast(Of ViewDocumentsDS.ViewDocumentsRow)() _
                                  .GroupBy(Function(item) item.a_name) _
                                  .Select(Function(g) g.First()) _
                                  .ToList()
        Catch ex As InvalidCastException
            Throw New InvalidOperationException("Не удалось привести строки DataTable к типу ViewDocumentsDS.ViewDocumentsRow. Проверьте соответствие схемы таблицы и типов данных.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' x and y are activity-name cell values, matched to rows by their text; if either is Nothing
    ''' the result is -1.
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        ' Проверяем, что x и y не равны Nothing (null)
        If x Is Nothing OrElse y Is Nothing Then Return -1

        Dim xString = x.ToString()
        Dim yString = y.ToString()

        ' Найдем первую строку, где название мероприятия совпадает со сравниваемым значением.
        Dim rowX = viewDocumentsCollection.FirstOrDefault(Function(item) item.a_name = xString)
        Dim rowY = viewDocumentsCollection.FirstOrDefault(Function(item) item.a_name = yString)

        ' Сравниваем по полю a_priority.
        Dim priorityX As Integer = If(rowX IsNot Nothing, rowX.a_priority, Integer.MaxValue)
        ' A name with no matching row gets Integer.MaxValue and sorts after every known name; two
        ' unknown names compare equal.
        Dim priorityY As Integer = If(rowY IsNot Nothing, rowY.a_priority, Integer.MaxValue)

        ' Example: priorities 2 and 5 give -1, so the first activity comes first; equal priorities
        ' give 0 whatever the names.
        Return priorityX.CompareTo(priorityY)
    End Function
End Class


''' <summary>
''' Cell viewer for the document-name column: draws the add-template row with an icon and grey text,
''' and other cells as plain left-aligned text.
''' </summary>
Public Class AddNewRow
    Inherits ViewRowBase

    Private m_imgNew As Image
    Private m_description As String

    Public ReadOnly Property ImgNew() As Image
        Get
            ' The icon is loaded once on first use and then cached.
            If m_imgNew Is Nothing Then
                m_imgNew = IconList.GetImage("new_item.png")
            End If

            Return m_imgNew
        End Get
    End Property
    Sub New(Optional ByVal _description As String = "Добавить шаблон документа")
        m_description = _description
    End Sub

    ''' <summary>
    ''' Добавить новую строку
    ''' </summary>
    Public ReadOnly Property IsAddNew(ByVal c As Cell) As Boolean
        Get
            ' A cell counts as the add row only when its text equals the description given to the
            ' constructor.
            If c Is Nothing OrElse c.Value Is Nothing Then Return False

            Return (c.Value.ToString = m_description)
        End Get
    End Property

    Protected Overrides Sub Paint(ByVal e As GridPaintEventArgs, ByVal cell As Cell)
        If cell.Value Is Nothing Then Exit Sub

        Dim bAddNew As Boolean = IsAddNew(cell)
        Dim x As Integer = 4 'По-умл. отступ от левого края в пикселах

        If bAddNew Then
            ' Plain cells start 4 pixels in; the add row starts at 12, draws the icon centred
            ' vertically, and its text begins right after the icon.
            x = 8 + 4 'По-умл. отступ от левого края в пикселах
            'Иконка добавления новой строки
            e.Graphics.DrawImage(ImgNew, x, (e.ClientRectangle.Height - ImgNew.Height) \ 2)
            x += ImgNew.Width 'Учтем ширину иконки
        End If

        ' IIf evaluates both branches and returns Object, hence the CType below.
        Dim textColor As Object = IIf(bAddNew, Color.Gray, cell.ForeColor)

        Using brush As New SolidBrush(CType(textColor, Color))
            Dim str As String = cell.Value.ToString
            Dim size As SizeF = e.Graphics.MeasureString(str, cell.Font)

            ' Add-row text is drawn directly, centred vertically by its measured height; other
            ' text goes through PaintString with left alignment.
            If bAddNew Then
                e.Graphics.DrawString(str, cell.Font, brush, x, (e.ClientRectangle.Height - size.Height) / 2)
            Else
                PaintString(e, cell, x, Xceed.Grid.HorizontalAlignment.Left)
            End If
        End Using
    End Sub

End Class
End Namespace
