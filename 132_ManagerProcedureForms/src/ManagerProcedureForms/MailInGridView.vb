' Shows incoming mail in a grid with preset columns and groups, and adds a legend of mail marks
' under it. Mark data comes from the shared MailInController instance. RefreshView rebuilds the
' legend and stores each matching mark model in the Tag of the code_mark cell; MarkCellViewer
' later reads that Tag to draw a coloured circle, and BuildView renames code_mark group headings
' to mark names. Row colours are set as rows are added, and MailNumberRowPainter shows the
' mail_number field in the number column. ModifyRow and the number painter both read the DataTable
' row at the grid row's index.
Imports GARTARO.MailMark.Model
Imports OBVEVO.Common
Imports OBVEVO.Common.CS.UI.Grids
Imports OBVEVO.Data
Imports OBVEVO.Data.MailDS
Imports OBVEVO.UI
Imports OBVEVO.UIBase

Namespace ManagerProcedureForms

    Public Class MailInGridView
        Inherits GridSectionControl

        ''' <summary>
        ''' Legend container, created on the first RebuildMarkPanel call and reused after that; its
        ''' contents are replaced on every rebuild.
        ''' </summary>
        Private _pnlMailMark As FlowLayoutPanel

        ''' <summary>
        ''' Default grouping by sender and by document name, returned by DefaultGroups.
        ''' </summary>
        Private Shared F8StateGroup() As GroupingInfo = {New GroupingInfo("По адресату", "sender"),
                                                         New GroupingInfo("По типу документа", "document_name")
                                                        }
        ''' <summary>
        ''' Default column set returned by DefaultColumns. Only receipt_date and _mail_no carry a
        ''' sort direction, both descending, with trailing values 0 and 1.
        ''' </summary>
        Private Shared F8StateColumn() As ColumnInfo = {New ColumnInfo("receipt_date", "Получено", 150, True, True, GridColumnTypes.ShortDate, Xceed.Grid.SortDirection.Descending, 0),
                                                        New ColumnInfo("send_date", "Отправлено", 100, True, False, GridColumnTypes.ShortDate),
                                                        New ColumnInfo("_mail_no", "№", 50, True, True, GridColumnTypes.String, Xceed.Grid.SortDirection.Descending, 1),
                                                        New ColumnInfo("code_mark", "Метка", 30, True, True),
                                                        New ColumnInfo("sender", "От кого", 300, True, True),
                                                        New ColumnInfo("document_name", "Документ", 200, True, True),
                                                        New ColumnInfo("_reply", "Ответ", 200, True, True),
                                                        New ColumnInfo("notes", "Заметки", 100, True, False),
                                                        New ColumnInfo("has_pinned_file", "Файл", 50, True, True, GridColumnTypes.Boolean),
                                                        New ColumnInfo("include_report", "В мерах", 50, True, True, GridColumnTypes.Boolean),
                                                        New ColumnInfo("include_report_other_data", "В иных сведениях", 50, True, True, GridColumnTypes.Boolean)}

        Public Sub New()
            MyBase.New
            IsShowInstruction = True

            ' Shown from the start; RefreshView hides it again when the code_mark column is
            ' missing or hidden, and RebuildMarkPanel hides it when there are no marks.
            pnlBodyBottom.Visible = True
        End Sub

        ''' <summary>
        ''' The mark work runs only when code_mark is a visible column. A cell whose code has no
        ''' matching mark keeps whatever Tag it had, and a null MailMarks list leaves every Tag
        ''' untouched.
        ''' </summary>
        Public Overrides Sub RefreshView()
            MyBase.RefreshView()
            Dim column As Xceed.Grid.Column = ContentViewGrid.Grid.Columns("code_mark")
            If column IsNot Nothing AndAlso column.Visible Then

                RebuildMarkPanel()

                For Each row As Xceed.Grid.DataRow In ContentViewGrid.Grid.DataRows
                    Dim cell As Xceed.Grid.DataCell
                    cell = row.Cells("code_mark")
                    If Not IsDBNull(cell.Value) Then
                        ' Compares CodeNumber with the raw cell value, so a cell holding 3 picks
                        ' the mark whose CodeNumber is 3.
                        Dim markModel = MailInController.MailInControllerInstance.MailMarks?.FirstOrDefault(Function(x) x.CodeNumber = cell.Value)
                        If markModel IsNot Nothing Then
                            cell.Tag = markModel
                        End If
                    End If
                Next

                ' Applies the search text and column kept in the search box's SearchGridState to
                ' the refreshed grid.
                Dim state = CType(m_SearchGrid.DataContext, SearchGridState)
                ContentViewGrid.DoSearchText(state.SearchText, state.SelectedColumn.FieldName)
            Else
                pnlBodyBottom.Visible = False
            End If
        End Sub

        ''' <summary>
        ''' Builds the legend with one entry per mark: a 16-by-16 circle, a dash and the mark name,
        ''' wrapping left to right. Old entries are detached with Clear before they are disposed,
        ''' and the bottom panel is shown only when at least one mark exists.
        ''' </summary>
        Public Sub RebuildMarkPanel()
            If _pnlMailMark Is Nothing Then
                Dim pnl = New FlowLayoutPanel
                _pnlMailMark = pnl
                pnlBodyBottom.AutoSize = True
                pnlBodyBottom.AutoSizeMode = AutoSizeMode.GrowAndShrink
                pnl.FlowDirection = FlowDirection.LeftToRight
                pnl.WrapContents = True
                pnl.Padding = New Padding(7, 5, 0, 0)
                pnl.AutoSize = True
                pnl.AutoSizeMode = AutoSizeMode.GrowAndShrink
                ' The width is the host width less the 7-pixel left padding, fixed when the panel
                ' is first created; the height is capped at 150 so a long list of marks cannot
                ' grow the panel past that.
                pnl.MaximumSize = New Size(pnlBodyBottom.Width - 7, 150)
                pnlBodyBottom.Controls.Add(pnl)
            End If

            ' Copied to a list before Clear so the old panels can still be reached for disposal.
            Dim oldMarks = _pnlMailMark.Controls.OfType(Of Control)().ToList()
            _pnlMailMark.Controls.Clear()
            DisposeMarkControls(oldMarks)

            Dim marks = MailInController.MailInControllerInstance.MailMarks
            If marks IsNot Nothing AndAlso marks.Any Then
                For Each model As MailMarkModel In marks
                    Dim pnlMark = New FlowLayoutPanel
                    pnlMark.AutoSize = True
                    pnlMark.AutoSizeMode = AutoSizeMode.GrowAndShrink
                    ' Each mark gets its own image and fonts, which DisposeMarkControls frees on
                    ' the next rebuild.
                    Dim markPicture = CreatePictureMark(ImageHelper.DrawCirle(model.ColorCode, 8, 1))
                    Dim separateSymb = New Label() With {
                                                                           .Text = "-",
                                                                           .TextAlign = Drawing.ContentAlignment.MiddleCenter,
                                                                           .Font = New Drawing.Font("Segoe UI", 9.5!, Drawing.FontStyle.Regular, Drawing.GraphicsUnit.Point, CType(204, Byte)),
                                                                           .AutoSize = True}
                    Dim markName = New Label() With {
                                                                           .Text = model.Name,
                                                                           .Margin = New Padding(0, 0, 0, 0),
                                                                           .TextAlign = Drawing.ContentAlignment.MiddleLeft,
                                                                           .AutoSize = True,
                                                                           .Font = New Drawing.Font("Segoe UI", 9.5!, Drawing.FontStyle.Regular, Drawing.GraphicsUnit.Point, CType(204, Byte))}
                    pnlMark.Controls.Add(markPicture)
                    pnlMark.Controls.Add(separateSymb)
                    pnlMark.Controls.Add(markName)
                    _pnlMailMark.Controls.Add(pnlMark)
                Next
                pnlBodyBottom.Visible = True
            Else
                pnlBodyBottom.Visible = False
            End If
        End Sub

        ''' <summary>
        ''' Disposes each old mark panel, along with the images and fonts held by its direct
        ''' children. These are collected first because disposing a control does not dispose the
        ''' Image or Font assigned to it. Only the first level of children is inspected.
        ''' </summary>
        Private Sub DisposeMarkControls(ByVal oldMarks As List(Of Control))
            For Each pnlOld As Control In oldMarks
                Dim resources As New List(Of IDisposable)
                For Each child As Control In pnlOld.Controls.OfType(Of Control)().ToList()
                    Dim pic = TryCast(child, PictureBox)
                    If pic IsNot Nothing AndAlso pic.Image IsNot Nothing Then resources.Add(pic.Image)
                    Dim lbl = TryCast(child, Label)
                    If lbl IsNot Nothing AndAlso lbl.Font IsNot Nothing Then resources.Add(lbl.Font)
                Next
                pnlOld.Dispose()
                For Each res As IDisposable In resources
                    res.Dispose()
                Next
            Next
        End Sub

        Private Function CreatePictureMark(ByVal picIm As Drawing.Image) As PictureBox
            Return New PictureBox With {.Image = picIm, .Height = 16, .Width = 16}
        End Function

        ''' <summary>
        ''' Reads always return the shared MailInController instance, whatever was set; the setter
        ''' only passes the value on to the base class.
        ''' </summary>
        Public Overrides Property Controller() As IController
            Get
                Return MailInController.MailInControllerInstance
            End Get
            Set(ByVal value As IController)
                MyBase.Controller = value
            End Set
        End Property

        ''' <summary>
        ''' A new MailInState for this view is created on every read.
        ''' </summary>
        Protected Overrides ReadOnly Property CurrentState() As GridViewState
            Get
                Return New App.Hashing.MailInState(Me)
            End Get
        End Property

        Public Overrides ReadOnly Property ContentViewState() As GridViewState
            Get
                ' Throws InvalidCastException if State is not a MailInState.
                Return CType(State, App.Hashing.MailInState)
            End Get
        End Property

        Public Overrides ReadOnly Property DefaultGroups() As IList
            Get
                Return F8StateGroup
            End Get
        End Property

        Public Overrides ReadOnly Property DefaultColumns() As IList
            Get
                Return F8StateColumn
            End Get
        End Property

        Public Overrides ReadOnly Property GridName() As String
            Get
                Return "MailIn grid"
            End Get
        End Property

        ''' <summary>
        ''' Gives receipt_date a DateStringComparer before the data arrives, so sorting on that
        ''' column goes through it.
        ''' </summary>
        Protected Overrides Sub OnBeforeGridDataLoad()
            ContentViewGrid.Grid.Columns("receipt_date").DataComparer = New DateStringComparer
        End Sub

        Protected Overrides Sub InitView()
            MyBase.InitView()
            ' Each InitView call adds another subscription, so ModifyRow runs once per
            ' subscription for every row added.
            AddHandler ContentViewGrid.Grid.AddingDataRow, New Xceed.Grid.AddingDataRowEventHandler(AddressOf ModifyRow)
        End Sub

        ''' <summary>
        ''' After the base class builds the columns, attaches the custom viewers. _mail_no is used
        ''' without a check, while the file and mark columns are checked first. Group headings are
        ''' renamed only when the code_mark column exists.
        ''' </summary>
        Public Overrides Sub BuildView(ByVal isReturn As Boolean)
            MyBase.BuildView(isReturn)
            ContentViewGrid.Grid.Columns("_mail_no").CellViewer = New MailNumberRowPainter
            If ContentViewGrid.Grid.Columns("has_pinned_file") IsNot Nothing Then
                ContentViewGrid.Grid.Columns("has_pinned_file").CellViewer = New AttachedFileCellViewer
            End If
            If ContentViewGrid.Grid.Columns("code_mark") IsNot Nothing Then
                ContentViewGrid.Grid.Columns("code_mark").CellViewer = New MarkCellViewer
                UpdateMailMarkGriging(ContentViewGrid.Grid.Groups)
            End If
        End Sub

        ''' <summary>
        ''' Walks the group tree. A group on code_mark with an empty title gets the no-mark caption;
        ''' a title that parses as Int16 is replaced with the matching mark's name, so title 2
        ''' becomes the name of the mark whose CodeNumber is 2. Titles that do not parse or match
        ''' stay as they are, and groups nested under a code_mark group are not visited.
        ''' </summary>
        Private Sub UpdateMailMarkGriging(ByVal groups As Xceed.Grid.Collections.ReadOnlyGroupList)
            For Each borderGroup As Xceed.Grid.Group In groups
                If borderGroup.GroupBy = "code_mark" Then
                    If String.IsNullOrEmpty(borderGroup.Title) Then
                        borderGroup.Title = "Без метки"
                    Else
                        Dim code As Int16
                        If Int16.TryParse(borderGroup.Title, code) Then
                            Dim markModel = MailInController.MailInControllerInstance.MailMarks?.FirstOrDefault(Function(x) x.CodeNumber = code)
                            If markModel IsNot Nothing Then
                                borderGroup.Title = markModel.Name
                            End If
                        End If
                    End If
                Else
                    If borderGroup.Groups.Count > 0 Then
                        UpdateMailMarkGriging(borderGroup.Groups)
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Row colours: black by default, gray once a reply is recorded. Electronic (evrono) rows
        ''' are blue with a reply and dark blue without. Assumes the grid row index equals the
        ''' DataTable row index.
        ''' </summary>
        Private Sub ModifyRow(ByVal sender As Object, ByVal e As Xceed.Grid.AddingDataRowEventArgs)
            Dim row As MailInRow = CType(Me.ContentViewGrid.Grid.DataSource, DataTable).Rows(e.DataRow.Index)
            e.DataRow.ForeColor = Drawing.Color.Black
            If Not row.Is_replyNull Then
                e.DataRow.ForeColor = Drawing.Color.Gray
            End If

            ' This check runs after the reply test, so electronic rows end up blue or dark blue
            ' even when gray was set.
            If row.evrono Then
                If Not row.Is_replyNull Then
                    e.DataRow.ForeColor = Drawing.Color.Blue
                Else
                    e.DataRow.ForeColor = Drawing.Color.DarkBlue
                End If
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Draws the number column from the typed row's mail_number field instead of the cell's own
    ''' value, finding the row by grid index in the bound DataTable.
    ''' </summary>
    Public Class MailNumberRowPainter
        Inherits ViewRowBase

        Public Overloads Overrides Function PaintCellValue(ByVal e As Xceed.Grid.GridPaintEventArgs, ByVal cell As Xceed.Grid.Cell) As Boolean
            Dim row As Xceed.Grid.DataRow = CType(cell.ParentRow, Xceed.Grid.DataRow)
            Dim mailRow As MailDS.MailInRow = CType(CType(cell.GridControl.DataSource, DataTable).Rows(row.Index), MailDS.MailInRow)

            Paint(e, cell, mailRow.mail_number)
            Return True
        End Function
    End Class

    ''' <summary>
    ''' Draws a mark as a coloured circle using the MailMarkModel that RefreshView stored in the
    ''' cell's Tag; cells without a Tag show nothing.
    ''' </summary>
    Public Class MarkCellViewer
        Implements Xceed.Grid.ICellViewer

        ''' <summary>
        ''' Both the fitted width and the fitted height report this 20-pixel size.
        ''' </summary>
        Private Const W As Integer = 20

        Public Function PaintCellValue(e As Xceed.Grid.GridPaintEventArgs, ByVal cell As Xceed.Grid.Cell) As Boolean Implements Xceed.Grid.ICellViewer.PaintCellValue
            If cell.Value IsNot Nothing AndAlso Not IsDBNull(cell.Value) Then
                Dim codeNumber As Short = CShort(cell.Value)
                Dim model As MailMarkModel = CType(cell.Tag, MailMarkModel)
                If model IsNot Nothing Then
                    Dim pic As Drawing.Image = ImageHelper.DrawCirle(model.ColorCode, 8, 1)

                    ' Drawn 5 pixels from the left and centred vertically: with a client height of
                    ' 20 and a 10-pixel image, y is (20 - 10) \ 2 = 5.
                    e.Graphics.DrawImage(pic, 5, (e.ClientRectangle.Height - pic.Height) \ 2)
                    cell.Tag = model
                    Return True
                End If
            End If

            ' Returns True on every path, including null, DBNull and untagged cells where nothing
            ' was drawn.
            Return True
        End Function

        Public Function GetFittedWidth(ByVal cell As Xceed.Grid.Cell) As Integer Implements Xceed.Grid.ICellViewer.GetFittedWidth
            Return W
        End Function

        Public Function GetFittedHeight(ByVal cell As Xceed.Grid.Cell, autoHeightMode As Xceed.Grid.AutoHeightMode) As Integer Implements Xceed.Grid.ICellViewer.GetFittedHeight
            Return W
        End Function

    End Class

End Namespace
