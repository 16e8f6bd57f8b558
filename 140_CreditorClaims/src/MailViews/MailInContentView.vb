' Defines the outgoing-mail grid view and the two cell viewers it installs. The view binds to
' MailOutState and the shared MailOutController2 instance. InitView subscribes to AddingDataRow so
' that each row is coloured as it is added. LoadInterface puts MailNumberCellViewer on _mail_no
' and MailStatusCellViewer on _status, and OnGridLoading sets the date comparer and the amount
' alignment. Row colouring and both viewers get the typed MailOutRow through the grid row's
' DataRowView source, so they rely on the grid being bound to a MailOut table.
Imports OBVEVO.UIBase
Imports OBVEVO.Common.CS.UI.Grids
Imports OBVEVO.Data.MailOutDS

Namespace MailViews
''' <summary>
''' Outgoing-mail grid. Rows are coloured from their return, reply and evrono fields. Number and
''' status cells are painted from the typed row, not from the bound value.
''' </summary>
Public Class MailOutContentView
    Inherits CreditorClaims.ExtGridControl

    Public Sub New()
        Me.IsShowInstruction = True
    End Sub

#Region "Grid definition"

    Private Shared DefaultGroupsList() As GroupingInfo = New GroupingInfo() {
        New GroupingInfo("По адресату", "sender"),
        New GroupingInfo("По типу документа", "document_name")
    }

    ''' <summary>
    ''' The grid sorts by send_date and then by _mail_no, both descending. _mail_no is the column's
    ''' bound value, while its viewer paints mail_number.
    ''' </summary>
    Private Shared DefaultColumnsList() As ColumnInfo = New ColumnInfo() {
            New ColumnInfo("send_date", "Отправлено", 100, True, True, GridColumnTypes.ShortDate, Xceed.Grid.SortDirection.Descending, 0),
            New ColumnInfo("receipt_date", "Получено", 100, True, False, GridColumnTypes.ShortDate),
            New ColumnInfo("_mail_no", "№", 50, True, True, GridColumnTypes.String, Xceed.Grid.SortDirection.Descending, 1),
            New ColumnInfo("sender", "Кому", 300, True, True),
            New ColumnInfo("document_name", "Документ", 200, True, True),
            New ColumnInfo("sender_address", "Адрес доставки", 100, True, False),
            New ColumnInfo("is_return", "Возврат", 75, True, False, GridColumnTypes.Boolean),
            New ColumnInfo("_status", "Состояние", 100, True, True),
            New ColumnInfo("post_track_number", "ШПИ", 100, True, False),
            New ColumnInfo("declared_amount", "Объявленная ценность, руб", 100, True, False, GridColumnTypes.Currency),
            New ColumnInfo("_reply", "Ответ", 100, True, True),
            New ColumnInfo("notes", "Заметки", 100, True, False),
            New ColumnInfo("_include_in_registry", "В реестре", 75, True, True, GridColumnTypes.Boolean),
            New ColumnInfo("has_pinned_file", "Файл", 50, True, True, GridColumnTypes.Boolean),
            New ColumnInfo("include_report", "В мерах", 50, True, True, GridColumnTypes.Boolean),
            New ColumnInfo("include_report_other_data", "В иных сведениях", 50, True, True, GridColumnTypes.Boolean)
        }

#End Region

    Public Overrides Property Controller() As IController
        Get
            ' Always returns the shared MailOutController2 instance, whatever the setter stored in
            ' the base class.
            Return App.Tuples.MailOutController2.MailOutControllerInstance
        End Get
        Set(ByVal Value As IController)
            MyBase.Controller = Value
        End Set
    End Property

    Protected Overrides ReadOnly Property CurrentState() As CreditorClaims.GridViewState
        Get
            ' Creates a new MailOutState on each read, while ContentViewState casts the State
            ' already held.
            Return New Addresses.MailOutState(Me)
        End Get
    End Property

    Public Overrides ReadOnly Property ContentViewState() As CreditorClaims.GridViewState
        Get
            Return CType(State, Addresses.MailOutState)
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultGroups() As System.Collections.IList
        Get
            Return DefaultGroupsList
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultColumns() As System.Collections.IList
        Get
            Return DefaultColumnsList
        End Get
    End Property

    Protected Overrides Sub InitView()
        MyBase.InitView()
        ' Each call adds one more subscription, so InitView must run once per grid or each row is
        ' coloured repeatedly.
        AddHandler ContentViewGrid.Grid.AddingDataRow, AddressOf Grid_AddingDataRow
    End Sub

    Public Overrides ReadOnly Property GridName() As String
        Get
            Return "MailOut grid"
        End Get
    End Property

    Public Overrides Sub LoadInterface(ByVal reload As Boolean)
        MyBase.LoadInterface(reload)

        ' There is no presence check here, unlike for the two columns below, so _mail_no must be
        ' in the grid's column set.
        ContentViewGrid.Grid.Columns("_mail_no").CellViewer = New MailNumberCellViewer

        If ContentViewGrid.Grid.Columns("has_pinned_file") IsNot Nothing Then
            ContentViewGrid.Grid.Columns("has_pinned_file").CellViewer = New CreditorClaims.AttachedFileCellViewer
        End If

        If ContentViewGrid.Grid.Columns("_status") IsNot Nothing Then
            ContentViewGrid.Grid.Columns("_status").CellViewer = New MailStatusCellViewer
        End If
    End Sub

    ''' <summary>
    ''' The typed row is taken from the grid row's bound source object.
    ''' </summary>
    Private Sub Grid_AddingDataRow(ByVal sender As Object, ByVal e As Xceed.Grid.AddingDataRowEventArgs)
        ' The double cast throws InvalidCastException if the source object is not a DataRowView
        ' over a MailOutRow.
        Dim drv As MailOutRow = CType(CType(e.DataRow.SourceObject, DataRowView).Row, MailOutRow)
        ' Later checks override earlier ones. Evrono wins over a reply, and a reply (gray) wins
        ' over a return (red) or the black default.
        If drv.is_return Then
            e.DataRow.ForeColor = Color.Red
        Else
            e.DataRow.ForeColor = Color.Black
        End If
        If Not drv.Is_replyNull() Then
            e.DataRow.ForeColor = Color.Gray
        End If
        ' With evrono set, blue marks a row that has a reply and dark blue a row without one.
        If drv.evrono Then
            ' Example: is_return True, no reply and evrono True gives Red first, skips Gray and
            ' ends DarkBlue. is_return True with a reply and evrono False ends Gray.
            If Not drv.Is_replyNull() Then
                e.DataRow.ForeColor = Color.Blue
            Else
                e.DataRow.ForeColor = Color.DarkBlue
            End If

        End If
    End Sub
    Protected Overrides Sub OnGridLoading()
        If ContentViewGrid.Grid.Columns("send_date") IsNot Nothing Then
            ' send_date is compared with DateStringComparer instead of the column's default
            ' comparer.
            ContentViewGrid.Grid.Columns("send_date").DataComparer = New CreditorClaims.DateStringComparer
        End If
        If ContentViewGrid.Grid.Columns("declared_amount") IsNot Nothing Then
            ' The currency column's alignment is reset to Default when the column exists.
            ContentViewGrid.Grid.Columns("declared_amount").HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Default
        End If
    End Sub
End Class

''' <summary>
''' Paints the row's mail_number text into the cell, looking the row up by the same source object rule as
''' Grid_AddingDataRow.
''' </summary>
Public Class MailNumberCellViewer
    Inherits OBVEVO.UIBase.ViewRowBase
    ''' <summary>
    ''' The cell's bound value is _mail_no, but the text painted comes from the row's mail_number
    ''' field.
    ''' </summary>
    Public Overrides Function PaintCellValue(ByVal e As Xceed.Grid.GridPaintEventArgs, ByVal cell As Xceed.Grid.Cell) As Boolean
        Dim PN As Xceed.Grid.DataRow = CType(cell.ParentRow, Xceed.Grid.DataRow)
        Dim mailRow As MailOutRow = CType(CType(PN.SourceObject, DataRowView).Row, MailOutRow)
        Paint(e, cell, mailRow.mail_number)
        Return True
    End Function
End Class

''' <summary>
''' Paints the _status code as a label, in a colour taken from a fixed map of codes 0 to 5; for
''' example, code 5 is drawn in red.
''' </summary>
Public Class MailStatusCellViewer
    Inherits OBVEVO.UIBase.ViewRowBase

    ''' <summary>
    ''' Built per viewer in the constructor and only read after that.
    ''' </summary>
    Private ReadOnly _mapMailOutStatus As Dictionary(Of Short, Tuple(Of String, Color))

    Public Sub New()
        _mapMailOutStatus = New Dictionary(Of Short, Tuple(Of String, Color)) From {
            {0, New Tuple(Of String, Color)("Черновик", Color.Black)},
            {1, New Tuple(Of String, Color)("Отправлено", Color.Green)},
            {2, New Tuple(Of String, Color)("Ожидает ответа", Color.Orange)},
            {3, New Tuple(Of String, Color)("Нет ответа", Color.Violet)},
            {4, New Tuple(Of String, Color)("Ответ получен", Color.Gray)},
            {5, New Tuple(Of String, Color)("Возвращено", Color.Red)}
        }
    End Sub

    Public Overrides Function PaintCellValue(ByVal e As Xceed.Grid.GridPaintEventArgs, ByVal cell As Xceed.Grid.Cell) As Boolean
        Dim PN As Xceed.Grid.DataRow = CType(cell.ParentRow, Xceed.Grid.DataRow)
        Dim row As MailOutRow = CType(CType(PN.SourceObject, DataRowView).Row, MailOutRow)

        ' A null status returns False without painting anything.
        If row.Is_statusNull() Then Return False

        ' The indexer throws KeyNotFoundException for a code outside 0 to 5. Code 2, for example,
        ' yields the orange label.
        Dim t = _mapMailOutStatus(row._status)
        ' The cell's ForeColor is set before Paint, so the label drawn next uses the status
        ' colour.
        cell.ForeColor = t.Item2
        Paint(e, cell, t.Item1)
        Return True
    End Function
End Class
End Namespace
