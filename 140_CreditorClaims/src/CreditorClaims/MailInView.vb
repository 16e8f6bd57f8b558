' Shows incoming mail in a grid. It defines the default columns and groupings, colours each row as
' it is added, installs cell viewers for the number, attachment and mark columns, and keeps a
' legend of mail marks in the bottom panel. Mark data comes from
' MailInController.MailInControllerInstance.MailMarks, and that same controller is the one this
' view always reports. InitView hooks the row colouring and LoadInterface installs the viewers and
' renames the mark groups. RefreshView links each mark cell to its MailMarkModel through the cell
' Tag, which MailMarkCellViewer then paints, and then rebuilds the legend and reapplies the
' search.
Imports OBVEVO.Data
Imports OBVEVO.UIBase
Imports OBVEVO.Common
Imports OBVEVO.Common.CS.UI.Grids
Imports GARTARO.MailMark.Model

Namespace CreditorClaims
''' <summary>
''' Управление визуальным представлением раздела почты
''' </summary>
Public Class MailInView
    Inherits ExtGridControl

    ''' <summary>
    ''' Legend container, created by the first RebuildMarkLegend call and reused by later calls.
    ''' </summary>
    Dim m_flwMails As FlowLayoutPanel

    ''' <summary>
    ''' Вид раздела
    ''' </summary>
    Private Shared m_DefaultGroups As GroupingInfo() = {New GroupingInfo("По адресату", "sender"),
                                                        New GroupingInfo("По типу документа", "document_name")}

    ''' <summary>
    ''' receipt_date and _mail_no are the only columns given a sort direction. Both are Descending,
    ''' followed by 0 and 1 respectively.
    ''' </summary>
    Private Shared m_DefaultColumns As ColumnInfo() = _
                        {New ColumnInfo("receipt_date", "Получено", 150, True, True, GridColumnTypes.ShortDate, _
                                      Xceed.Grid.SortDirection.Descending, 0),
                         New ColumnInfo("send_date", "Отправлено", 100, True, False, GridColumnTypes.ShortDate),
                         New ColumnInfo("_mail_no", "№", 50, True, True, GridColumnTypes.String, _
                                       Xceed.Grid.SortDirection.Descending, 1),
                         New ColumnInfo("code_mark", "Метка", 30, True, True),
                         New ColumnInfo("sender", "От кого", 300, True, True),
                         New ColumnInfo("document_name", "Документ", 200, True, True),
                         New ColumnInfo("_reply", "Ответ", 200, True, True),
                         New ColumnInfo("notes", "Заметки", 100, True, False),
                         New ColumnInfo("has_pinned_file", "Файл", 50, True, True, GridColumnTypes.Boolean),
                         New ColumnInfo("include_report", "В мерах", 50, True, True, GridColumnTypes.Boolean),
                         New ColumnInfo("include_report_other_data", "В иных сведениях", 50, True, True, GridColumnTypes.Boolean)}


    ''' <summary>
    ''' Экземпляр вида
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' The bottom panel starts visible. RefreshView hides it when there is no mark column, and
        ' RebuildMarkLegend hides it when there are no marks.
        Me.IsShowInstruction = True
        Me.pnlBodyBottom.Visible = True
    End Sub

    ''' <summary>
    ''' Отображение
    ''' </summary>
    Public Overrides Sub RefreshView()
        MyBase.RefreshView()

        ' Mark handling runs only when the code_mark column exists and is visible.
        Dim mailMarkColumn As Xceed.Grid.Column = Me.ContentViewGrid.Grid.Columns("code_mark")
        If mailMarkColumn IsNot Nothing AndAlso mailMarkColumn.Visible Then

            RebuildMarkLegend()
            For Each row As Xceed.Grid.DataRow In Me.ContentViewGrid.Grid.DataRows
                Dim cell As Xceed.Grid.DataCell = row.Cells("code_mark")

                If Not IsDBNull(cell.Value) Then
                    ' The comparison matches the cell value against CodeNumber. If MailMarks is
                    ' Nothing or no mark matches, the cell's Tag stays as it was.
                    Dim mailMark = MailInController.MailInControllerInstance.MailMarks?.FirstOrDefault(Function(model) model.CodeNumber = cell.Value)
                    If (mailMark IsNot Nothing) Then cell.Tag = mailMark
                End If
            Next row
            ' After the refresh, the search text is applied again on the column selected in the
            ' search grid's state.
            Dim searchState = DirectCast(m_SearchGrid.DataContext, OBVEVO.UI.SearchGridState)
            Me.ContentViewGrid.DoSearchText(searchState.SearchText, searchState.SelectedColumn.FieldName)

        Else
            ' Hides the legend area when marks are not shown in the grid.
            Me.pnlBodyBottom.Visible = False
        End If

    End Sub

    Public Sub RebuildMarkLegend()

        If Me.m_flwMails Is Nothing Then

            Dim flwMails = New FlowLayoutPanel()
            Me.m_flwMails = flwMails
            ' Auto-size lets the bottom panel grow and shrink with the wrapped legend.
            Me.pnlBodyBottom.AutoSize = True
            Me.pnlBodyBottom.AutoSizeMode = AutoSizeMode.GrowAndShrink


            flwMails.FlowDirection = FlowDirection.LeftToRight
            flwMails.WrapContents = True
            flwMails.Padding = New Padding(7, 5, 0, 0)
            Me.m_flwMails.AutoSize = True
            Me.m_flwMails.AutoSizeMode = AutoSizeMode.GrowAndShrink
            ' Width is the bottom panel's width minus the 7-pixel left padding, and height is
            ' capped at 150. Long legends therefore wrap into rows and stop growing past 150
            ' pixels.
            Me.m_flwMails.MaximumSize = New Size(Me.pnlBodyBottom.Width - 7, 150)
            Me.pnlBodyBottom.Controls.Add(flwMails)

        End If

        ' Removes the previous entries so repeated refreshes do not duplicate the legend. The
        ' removed entries are disposed together with their circle images and fonts.
        Dim oldEntries = Me.m_flwMails.Controls.OfType(Of Control)().ToList()
        Me.m_flwMails.Controls.Clear()
        For Each oldEntry As Control In oldEntries
            Dim resources As New List(Of IDisposable)
            ' Images and fonts are gathered before Dispose, while the child controls can still be
            ' reached.
            resources.AddRange(oldEntry.Controls.OfType(Of PictureBox)().Select(Function(pic) pic.Image))
            resources.AddRange(oldEntry.Controls.OfType(Of Label)().Select(Function(lbl) lbl.Font))
            oldEntry.Dispose()
            resources.ForEach(Sub(res) res.Dispose())
        Next

        Dim mailMarks = MailInController.MailInControllerInstance.MailMarks
        ' An empty or missing mark list leaves the legend empty and hides the bottom panel.
        If mailMarks IsNot Nothing AndAlso mailMarks.Any Then
            For Each mailMark In mailMarks
                ' One auto-sized row per mark, holding the circle, the hyphen and the name in that
                ' order.
                Dim pnlMark As New System.Windows.Forms.FlowLayoutPanel()
                pnlMark.AutoSize = True
                pnlMark.AutoSizeMode = AutoSizeMode.GrowAndShrink

                ' Drawn with the same 8 and 1 arguments as MailMarkCellViewer, so the legend
                ' circle matches the circle in the grid cell.
                Dim pic As PictureBox = GetPicture(ImageHelper.DrawCirle(mailMark.ColorCode, 8, 1))
                Dim lblHyphen As New Label With {
                    .Text = "-",
                    .TextAlign = ContentAlignment.MiddleCenter,
                    .Font = New Font("Segoe UI", 9.5F, FontStyle.Regular, GraphicsUnit.Point, 204),
                    .AutoSize = True
                }
                Dim lblName As New Label With {
                    .Text = mailMark.Name,
                    .Margin = New Padding(0, 0, 0, 0),
                    .TextAlign = ContentAlignment.MiddleLeft,
                    .AutoSize = True,
                    .Font = New Font("Segoe UI", 9.5F, FontStyle.Regular, GraphicsUnit.Point, 204)
                }


                pnlMark.Controls.Add(pic)
                pnlMark.Controls.Add(lblHyphen)
                pnlMark.Controls.Add(lblName)
                m_flwMails.Controls.Add(pnlMark)
            Next mailMark

            pnlBodyBottom.Visible = True


        Else
            pnlBodyBottom.Visible = False
        End If
    End Sub

    Private Function GetPicture(image As Image) As PictureBox
        ' A fixed 16 by 16 box. The circle image stays attached to it until the legend is rebuilt.
        Return New PictureBox With {.Image = image, .Height = 16, .Width = 16}
    End Function
#Region "Свойства представления"

    Public Overrides Property Controller As IController
        Get
            ' Always returns the shared MailInController instance. The setter only stores its
            ' value in the base class and does not change what is returned here.
            Return MailInController.MailInControllerInstance
        End Get
        Set(Value As IController)
            MyBase.Controller = Value
        End Set
    End Property


    ''' <summary>
    ''' Вид раздела
    ''' </summary>
    Protected Overrides ReadOnly Property CurrentState() As GridViewState
        Get
            ' Builds a new MailInState from this view on every read.
            Return New App.Hashing.MailInState(Me)
        End Get
    End Property

    Public Overrides ReadOnly Property ContentViewState() As GridViewState
        Get
            ' CType throws if the stored State is not a MailInState.
            Return CType(Me.State, App.Hashing.MailInState)
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultGroups() As IList
        Get
            Return m_DefaultGroups
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultColumns() As System.Collections.IList
        Get
            Return m_DefaultColumns
        End Get
    End Property

    Public Overrides ReadOnly Property GridName() As String
        Get
            Return "MailIn grid"
        End Get
    End Property

#End Region
#Region "Переопределенные методы"

    ''' <summary>
    ''' Устанавливаем собственные компараторы
    ''' </summary>
    Protected Overrides Sub OnGridLoading()
        ' Sorting on receipt_date goes through DateStringComparer instead of the grid's default
        ' comparison.
        Me.ContentViewGrid.Grid.Columns("receipt_date").DataComparer = New DateStringComparer
    End Sub

    ''' <summary>
    ''' Инициализировать представление
    ''' </summary>
    Protected Overrides Sub InitView()
        MyBase.InitView()
        ' Each InitView call adds the handler again. Row colouring happens as each data row is
        ' added.
        AddHandler Me.ContentViewGrid.Grid.AddingDataRow, AddressOf AddBackColor
    End Sub

    ''' <summary>
    ''' Отображение представления
    ''' </summary>
    Public Overrides Sub LoadInterface(enable As Boolean)
        MyBase.LoadInterface(enable)
        ' Unlike the file and mark columns, _mail_no is used without a Nothing check.
        Me.ContentViewGrid.Grid.Columns("_mail_no").CellViewer = New MailNumberCellRenderer()

        ' Показ файлов
        If Me.ContentViewGrid.Grid.Columns("has_pinned_file") IsNot Nothing Then
            Me.ContentViewGrid.Grid.Columns("has_pinned_file").CellViewer = New AttachedFileCellViewer
        End If

        If Me.ContentViewGrid.Grid.Columns("code_mark") IsNot Nothing Then
            Me.ContentViewGrid.Grid.Columns("code_mark").CellViewer = New MailMarkCellViewer()
            ' Group titles are renamed only after the mark viewer is set, and only when the
            ' code_mark column exists.
            FillMailMarks(Me.ContentViewGrid.Grid.Groups)
        End If
    End Sub

    ''' <summary>
    ''' Перевод группировок на названия меток
    ''' </summary>
    Private Sub FillMailMarks(groups As Xceed.Grid.Collections.ReadOnlyGroupList)

        ' Walks the group tree. A code_mark group is renamed and not descended into; any other
        ' group is searched recursively through its subgroups.
        For Each group As Xceed.Grid.Group In groups

            If group.GroupBy = "code_mark" Then

                If String.IsNullOrEmpty(group.Title) Then
                    ' An empty title is shown as "Без метки".
                    group.Title = "Без метки"
                Else
                    Dim mailMarkID As Short
                    ' Example: the title "3" parses to 3 and becomes the name of the mark with
                    ' CodeNumber 3. A title such as "x" fails to parse and stays unchanged, and so
                    ' does a number with no matching mark.
                    If Not Short.TryParse(group.Title, mailMarkID) Then Continue For
                    Dim mailMark = MailInController.MailInControllerInstance.MailMarks?.FirstOrDefault(Function(model) model.CodeNumber = mailMarkID)
                    If mailMark IsNot Nothing Then
                        group.Title = mailMark.Name
                    End If
                End If

            Else

                If group.Groups.Count > 0 Then FillMailMarks(group.Groups)

            End If

        Next group

    End Sub

    ''' <summary>
    ''' Добавление цвета строки
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub AddBackColor(sender As Object, e As Xceed.Grid.AddingDataRowEventArgs)

        ' The source object is taken as a DataRowView whose row is a MailInRow; any other source
        ' type makes the casts throw.
        Dim row As OBVEVO.Data.MailDS.MailInRow = CType(CType(e.DataRow.SourceObject, DataRowView).Row, OBVEVO.Data.MailDS.MailInRow)

        ' Black is the default and gray marks a letter with a reply. For evrono rows, blue
        ' (replied) or dark blue (no reply) overrides gray.
        e.DataRow.ForeColor = Color.Black

        If (Not row.Is_replyNull()) Then e.DataRow.ForeColor = Color.Gray
        If (row.evrono) Then
            If (Not row.Is_replyNull()) Then
                e.DataRow.ForeColor = Color.Blue
            Else
                e.DataRow.ForeColor = Color.DarkBlue
            End If
        End If

    End Sub

#End Region
End Class
End Namespace
