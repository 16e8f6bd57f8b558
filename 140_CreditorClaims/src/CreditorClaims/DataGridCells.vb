' Extends the Windows Forms DataGrid column styles so that the owning form can decide, per cell,
' how the cell is painted, whether it may be edited and what value is stored. For each call from
' the grid (Edit, Paint, SetColumnValueAtRow, Commit), GridTextColumn builds an event-args object,
' raises an event with it and reads back the fields the handler changed before it calls or skips
' the base implementation. The column index in every args object is the column's position in its
' table style. GridCheckColumn is a check-box column that never enters edit mode and highlights
' the current row.
Namespace CreditorClaims

    ''' <summary>
    ''' Carries one cell's paint request to SetCellFormat handlers and brings their answer back to
    ''' GridTextColumn.Paint. A null brush or font means the grid's own is kept; setting TextFont or
    ''' Text switches Paint to its own text drawing. The Dispose flags hand over ownership: when a
    ''' flag is set, Paint disposes that object after drawing, so set it only for objects created
    ''' for this one call, never for shared ones such as GridBrushes.
    ''' </summary>
    Public Class CellFormatEventArgs
        Inherits System.EventArgs

        Private fColumn As Integer
        Private fRow As Integer
        Private fTextFont As Font
        Private fBackBrush As Brush
        Private fForeBrush As Brush
        Private fTextFontDispose As Boolean
        Private fBackBrushDispose As Boolean
        Private fForeBrushDispose As Boolean
        Private fUseBaseClassDrawing As Boolean
        Private fCurrentCellValue As Object
        Private fSource As CurrencyManager
        Private fText As String

        Public Sub New(ByVal rowIndex As Integer, ByVal columnIndex As Integer, ByVal cellValue As Object, ByVal manager As CurrencyManager)
            Me.fRow = rowIndex
            Me.fColumn = columnIndex
            Me.fTextFont = Nothing
            Me.fBackBrush = Nothing
            Me.fForeBrush = Nothing
            Me.fTextFontDispose = False
            Me.fBackBrushDispose = False
            Me.fForeBrushDispose = False
            ' Base drawing is on by default. A handler that clears it and sets no Text or TextFont
            ' leaves the cell unpainted by this column.
            Me.fUseBaseClassDrawing = True
            Me.fCurrentCellValue = cellValue
            Me.fSource = manager
            Me.fText = Nothing
        End Sub

        Public ReadOnly Property Source() As CurrencyManager
            Get
                Return fSource
            End Get
        End Property

        Public Property Column() As Integer
            Get
                Return fColumn
            End Get
            Set(ByVal value As Integer)
                fColumn = value
            End Set
        End Property

        Public Property Row() As Integer
            Get
                Return fRow
            End Get
            Set(ByVal value As Integer)
                fRow = value
            End Set
        End Property

        Public Property TextFont() As Font
            Get
                Return fTextFont
            End Get
            Set(ByVal value As Font)
                fTextFont = value
            End Set
        End Property

        Public Property BackBrush() As Brush
            Get
                Return fBackBrush
            End Get
            Set(ByVal value As Brush)
                fBackBrush = value
            End Set
        End Property

        Public Property ForeBrush() As Brush
            Get
                Return fForeBrush
            End Get
            Set(ByVal value As Brush)
                fForeBrush = value
            End Set
        End Property

        Public Property TextFontDispose() As Boolean
            Get
                Return fTextFontDispose
            End Get
            Set(ByVal value As Boolean)
                fTextFontDispose = value
            End Set
        End Property

        Public Property BackBrushDispose() As Boolean
            Get
                Return fBackBrushDispose
            End Get
            Set(ByVal value As Boolean)
                fBackBrushDispose = value
            End Set
        End Property

        Public Property ForeBrushDispose() As Boolean
            Get
                Return fForeBrushDispose
            End Get
            Set(ByVal value As Boolean)
                fForeBrushDispose = value
            End Set
        End Property

        Public Property UseBaseClassDrawing() As Boolean
            Get
                Return fUseBaseClassDrawing
            End Get
            Set(ByVal value As Boolean)
                fUseBaseClassDrawing = value
            End Set
        End Property

        Public ReadOnly Property CurrentCellValue() As Object
            Get
                Return fCurrentCellValue
            End Get
        End Property

        Public Property Text() As String
            Get
                Return fText
            End Get
            Set(ByVal value As String)
                fText = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Asks SetCellEditState handlers whether a cell may be edited before GridTextColumn opens its
    ''' text box.
    ''' </summary>
    Public Class CellEditStateEventArgs
        Inherits System.EventArgs

        Private fColumn As Integer
        Private fRow As Integer
        Private fCurrentCellValue As Object
        Private fSource As CurrencyManager
        Private fReadOnly As Boolean

        Public Sub New(ByVal rowIndex As Integer, ByVal columnIndex As Integer, ByVal cellValue As Object, ByVal manager As CurrencyManager)
            Me.fRow = rowIndex
            Me.fColumn = columnIndex
            Me.fCurrentCellValue = cellValue
            Me.fSource = manager
            ' Starts as read-only, so with no handler, or one that leaves this untouched,
            ' GridTextColumn.Edit aborts and the cell is never edited. A handler must set ReadOnly
            ' to False to allow editing.
            Me.fReadOnly = True
        End Sub

        Public ReadOnly Property Source() As CurrencyManager
            Get
                Return fSource
            End Get
        End Property

        Public Property Column() As Integer
            Get
                Return fColumn
            End Get
            Set(ByVal value As Integer)
                fColumn = value
            End Set
        End Property

        Public Property Row() As Integer
            Get
                Return fRow
            End Get
            Set(ByVal value As Integer)
                fRow = value
            End Set
        End Property

        Public ReadOnly Property CurrentCellValue() As Object
            Get
                Return fCurrentCellValue
            End Get
        End Property

        Public Property [ReadOnly]() As Boolean
            Get
                Return fReadOnly
            End Get
            Set(ByVal value As Boolean)
                fReadOnly = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Passes the text typed into the cell editor to CellValueCommit handlers. Whatever Value holds
    ''' afterwards is written back to the text box before the base Commit runs.
    ''' </summary>
    Public Class CellValueCommitEventArgs
        Inherits System.EventArgs

        Private fColumn As Integer
        Private fRow As Integer
        Private fSource As CurrencyManager
        Private fValue As String

        Public Sub New(ByVal rowIndex As Integer, ByVal columnIndex As Integer, ByVal manager As CurrencyManager, ByVal newValue As String)
            Me.fRow = rowIndex
            Me.fColumn = columnIndex
            Me.fSource = manager
            Me.fValue = newValue
        End Sub

        Public ReadOnly Property Source() As CurrencyManager
            Get
                Return fSource
            End Get
        End Property

        Public Property Column() As Integer
            Get
                Return fColumn
            End Get
            Set(ByVal value As Integer)
                fColumn = value
            End Set
        End Property

        Public Property Row() As Integer
            Get
                Return fRow
            End Get
            Set(ByVal value As Integer)
                fRow = value
            End Set
        End Property

        Public Property Value() As String
            Get
                Return fValue
            End Get
            Set(ByVal newValue As String)
                fValue = newValue
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Lets CellValueChanging handlers see, and replace, the value about to be stored in the row.
    ''' </summary>
    Public Class CellValueChangingEventArgs
        Inherits System.EventArgs

        Private fColumn As Integer
        Private fRow As Integer
        Private fSource As CurrencyManager
        Private fValue As Object

        Public Sub New(ByVal rowIndex As Integer, ByVal columnIndex As Integer, ByVal manager As CurrencyManager, ByVal newValue As Object)
            Me.fRow = rowIndex
            Me.fColumn = columnIndex
            Me.fSource = manager
            Me.fValue = newValue
        End Sub

        Public ReadOnly Property Source() As CurrencyManager
            Get
                Return fSource
            End Get
        End Property

        Public Property Column() As Integer
            Get
                Return fColumn
            End Get
            Set(ByVal value As Integer)
                fColumn = value
            End Set
        End Property

        Public Property Row() As Integer
            Get
                Return fRow
            End Get
            Set(ByVal value As Integer)
                fRow = value
            End Set
        End Property

        Public Property Value() As Object
            Get
                Return fValue
            End Get
            Set(ByVal newValue As Object)
                fValue = newValue
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Raised after the value is written and carries only the position, so handlers re-read the row
    ''' through Source.
    ''' </summary>
    Public Class CellValueChangedEventArgs
        Inherits System.EventArgs

        Private fColumn As Integer
        Private fRow As Integer
        Private fSource As CurrencyManager

        Public Sub New(ByVal rowIndex As Integer, ByVal columnIndex As Integer, ByVal manager As CurrencyManager)
            Me.fRow = rowIndex
            Me.fColumn = columnIndex
            Me.fSource = manager
        End Sub

        Public ReadOnly Property Source() As CurrencyManager
            Get
                Return fSource
            End Get
        End Property

        Public Property Column() As Integer
            Get
                Return fColumn
            End Get
            Set(ByVal value As Integer)
                fColumn = value
            End Set
        End Property

        Public Property Row() As Integer
            Get
                Return fRow
            End Get
            Set(ByVal value As Integer)
                fRow = value
            End Set
        End Property

    End Class


    ''' <summary>
    ''' Boolean column created by GridHelper2.AddBoolColumn. Edit aborts at once, so the cell never
    ''' enters edit mode.
    ''' </summary>
    Public Class GridCheckColumn
        Inherits DataGridBoolColumn

        Public Sub New()
        End Sub

        Protected Overrides Sub Edit(ByVal [source] As CurrencyManager, _
           ByVal rowNum As Integer, _
           ByVal bounds As Rectangle, _
           ByVal isReadOnly As Boolean, _
           ByVal instantText As String, _
           ByVal cellIsVisible As Boolean)
            Abort(rowNum)
        End Sub


        Protected Overrides Sub Paint(ByVal g As System.Drawing.Graphics, ByVal bounds As System.Drawing.Rectangle, ByVal [source] As System.Windows.Forms.CurrencyManager, ByVal rowNum As Integer, ByVal backBrush As System.Drawing.Brush, ByVal foreBrush As System.Drawing.Brush, ByVal alignToRight As Boolean)
            Try
                ' Position is the current row of the bound list, and that row is painted light
                ' grey with dark red text, matching GridTextColumn. The base Paint sits in Finally
                ' so it still draws if this check throws.
                If [source].Position = rowNum Then
                    backBrush = GridBrushes.LightGrayBrush
                    foreBrush = GridBrushes.DarkRedBrush
                End If
            Finally
                MyBase.Paint(g, bounds, [source], rowNum, backBrush, foreBrush, alignToRight)
            End Try

        End Sub

    End Class

    Public Class GridTextColumn
        Inherits DataGridTextBoxColumn

        Public Event SetCellFormat As ItemEventHandler
        Public Event SetCellEditState As ValueEventHandler
        Public Event CellValueCommit As StateEventHandler
        Public Event CellValueChanging As ChangeEventHandler
        Public Event CellValueChanged As ValueChangedHandler

        Public Sub New()
        End Sub

        Protected Overrides Sub Edit(ByVal [source] As CurrencyManager, _
            ByVal rowNum As Integer, _
            ByVal bounds As Rectangle, _
            ByVal isReadOnly As Boolean, _
            ByVal instantText As String, _
            ByVal cellIsVisible As Boolean)

            '#### сброс в режим нередактируемой ячейки грида для возможности менять строки
            Dim ecea As CellEditStateEventArgs = Nothing
            ' IndexOf gives this column's position in its table style, or -1 if the column is not
            ' in it. Handlers receive this index, not the mapping name.
            Dim column As Integer = Me.DataGridTableStyle.GridColumnStyles.IndexOf(Me)
            ecea = New CellEditStateEventArgs(rowNum, column, MyBase.GetColumnValueAtRow([source], rowNum), [source])
            RaiseEvent SetCellEditState(Me, ecea)
            ' Returning before MyBase.Edit means the editing text box is never shown for this
            ' cell.
            If ecea.ReadOnly Then
                Abort(rowNum)
                Return
            End If
            '####

            MyBase.Edit([source], rowNum, bounds, isReadOnly, instantText, cellIsVisible)

        End Sub

        Protected Overrides Sub Paint(ByVal g As System.Drawing.Graphics, ByVal bounds As System.Drawing.Rectangle, ByVal [source] As System.Windows.Forms.CurrencyManager, ByVal rowNum As Integer, ByVal backBrush As System.Drawing.Brush, ByVal foreBrush As System.Drawing.Brush, ByVal alignToRight As Boolean)
            '#### Установка шрифта и цвета при созыве события для возможности перекрашивания
            Dim ecfa As CellFormatEventArgs = Nothing
            Dim column As Integer = Me.DataGridTableStyle.GridColumnStyles.IndexOf(Me)
            ecfa = New CellFormatEventArgs(rowNum, column, MyBase.GetColumnValueAtRow([source], rowNum), [source])
            ' The handler runs before any brush is chosen, so everything it sets on ecfa is
            ' available to the choices below.
            RaiseEvent SetCellFormat(Me, ecfa)
            Try
                Dim base_call As Boolean = True

                ' On the current row the background is always light grey, even if the handler set
                ' BackBrush. Only the handler's ForeBrush is honoured there; without it the text
                ' is dark red.
                If [source].Position = rowNum Then ' в случае выделенности ряда
                    backBrush = GridBrushes.LightGrayBrush
                    If Not ecfa.ForeBrush Is Nothing Then
                        foreBrush = ecfa.ForeBrush
                    Else
                        foreBrush = GridBrushes.DarkRedBrush
                    End If
                Else
                    If Not ecfa.BackBrush Is Nothing Then
                        backBrush = ecfa.BackBrush
                    End If

                    If Not ecfa.ForeBrush Is Nothing Then
                        foreBrush = ecfa.ForeBrush
                    End If
                End If

                ' Custom drawing is used when the handler supplies a font or replacement text. The
                ' cell is filled and the text drawn here, and the base Paint is skipped.
                If Not ecfa.TextFont Is Nothing OrElse Not ecfa.Text Is Nothing Then
                    g.FillRectangle(backBrush, bounds)
                    ' поскольку .net не умеет отрисовывать ячейки табличного контрола если не задан шрифт , то
                    'пришлось его переопределить как у самого грида при пустых св-вах для свойства ColStyle
                    Try

                        Dim textfont As Font
                        If ecfa.TextFont Is Nothing Then
                            textfont = Me.DataGridTableStyle.DataGrid.Font
                        Else
                            textfont = ecfa.TextFont
                        End If

                        ' Надо отрисовать текст, но только до конца ячейки
                        Dim x As Integer = CInt(Math.Ceiling(g.MeasureString("c", textfont, 20, StringFormat.GenericTypographic).Width))
                        Dim strval As String
                        If ecfa.Text Is Nothing Then
                            ' Without handler text, the column's Format string is applied through
                            ' String.Format, so Format "d" becomes "{0:d}". With no Format, the
                            ' raw value's ToString is used.
                            If Me.Format <> "" Then
                                strval = String.Format("{0:" & Me.Format & "}", MyBase.GetColumnValueAtRow([source], rowNum))
                            Else
                                strval = MyBase.GetColumnValueAtRow([source], rowNum).ToString()
                            End If
                        Else
                            strval = ecfa.Text
                        End If
                        ' For example, bounds 100 px wide with x = 7 gives 100 / 7 ≈ 14.29, which
                        ' CType rounds to 14. A 20-character string then shows its first 14
                        ' characters, and a 10-character string is shown whole. Wide letters can
                        ' still overrun the cell.
                        Dim j As Integer = CType(Math.Min(strval.Length, bounds.Width / x), Int32)
                        Try
                            ' при сдвиге колонок вправо изменялось выравнивание текста в заголовках колонок.
                            If Me.DataGridTableStyle.GridColumnStyles.Item(column).Alignment = HorizontalAlignment.Left Then
                                ' Left-aligned text is drawn from the cell's top-left corner, 2 px
                                ' down, with no layout rectangle, so only the character cut limits
                                ' its length.
                                g.DrawString(strval.Substring(0, j), textfont, foreBrush, bounds.X, bounds.Y + 2)

                            Else

                                ' Centre and right alignment draw inside bounds with NoWrap so the
                                ' text stays on one line. Left is handled above, so the Select
                                ' needs no Left case.
                                Using sFormat As New StringFormat(StringFormatFlags.NoWrap)

                                Select Case Me.DataGridTableStyle.GridColumnStyles.Item(column).Alignment
                                    Case HorizontalAlignment.Center
                                        sFormat.Alignment = StringAlignment.Center
                                    Case HorizontalAlignment.Right
                                        sFormat.Alignment = StringAlignment.Far
                                End Select

                                g.DrawString(strval.Substring(0, j), textfont, foreBrush, bounds, sFormat)
                                End Using
                            End If
                        Catch ex As Exception
                            Console.WriteLine(ex.Message.ToString)
                        End Try
                    Catch e As Exception
                        ' в строке выше может генерироваться исключение, еслли в дата-форме отобразить
                        ' грид только с одним столбом.
                    End Try
                    base_call = False
                End If

                ' A handler can turn off base drawing without supplying text; in that case this
                ' method paints nothing for the cell.
                If Not ecfa.UseBaseClassDrawing Then base_call = False
                If base_call Then MyBase.Paint(g, bounds, [source], rowNum, backBrush, foreBrush, alignToRight)

            Finally
                ' Runs even if drawing threw, so the objects the handler flagged are released
                ' after each paint. ecfa is always set here because it is built before the Try.
                If Not (ecfa Is Nothing) Then
                    If ecfa.BackBrushDispose Then ecfa.BackBrush.Dispose()
                    If ecfa.ForeBrushDispose Then ecfa.ForeBrush.Dispose()
                    If ecfa.TextFontDispose Then ecfa.TextFont.Dispose()
                End If
            End Try
        End Sub

        Protected Overrides Sub SetColumnValueAtRow(ByVal [source] As CurrencyManager, ByVal rowNum As Integer, ByVal value As Object)
            '#### Event
            Dim ecea As CellValueChangingEventArgs = Nothing
            Dim column As Integer = Me.DataGridTableStyle.GridColumnStyles.IndexOf(Me)
            ' Handlers may replace ecea.Value, and the base stores whatever it holds after the
            ' event. This lets the form coerce or substitute typed and pasted input before it
            ' reaches the row.
            ecea = New CellValueChangingEventArgs(rowNum, column, [source], value)
            RaiseEvent CellValueChanging(Me, ecea)
            MyBase.SetColumnValueAtRow([source], rowNum, ecea.Value)
            '####

            '#### Событие грид не бросает после вставки записываения строки из буфера обмена, поэтому бросаем сами
            Dim ecvd As CellValueChangedEventArgs = Nothing
            ecvd = New CellValueChangedEventArgs(rowNum, column, [source])
            RaiseEvent CellValueChanged(Me, ecvd)
            '####

        End Sub


        Protected Overrides Function Commit(ByVal [dataSource] As CurrencyManager, ByVal rowNum As Integer) As Boolean
            ' Runs only when the grid's edit text box exists; otherwise the base Commit runs with
            ' no event.
            If Me.TextBox Is Nothing = False Then
                '#### Foreign
                Dim ccea As CellValueCommitEventArgs = Nothing
                Dim column As Integer = Me.DataGridTableStyle.GridColumnStyles.IndexOf(Me)
                ccea = New CellValueCommitEventArgs(rowNum, column, [dataSource], TextBox.Text)
                RaiseEvent CellValueCommit(Me, ccea)
                ' Writing the handler's value back into the text box makes the change take effect,
                ' because the base Commit reads the value from TextBox.Text.
                TextBox.Text = ccea.Value
                '####
            End If

            Return MyBase.Commit([dataSource], rowNum)

        End Function

    End Class

End Namespace
