Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Drawing
Imports OBVEVO.Data

Namespace ManagerProcedureForms

    ''' <summary>
    ''' Определяет и обрабатывает стиль отображения ячейки
    ''' </summary>
    Public Class FormattedTextColumn
        Inherits DataGridTextBoxColumn

        ''' <summary>
        ''' Событие формирования виртуальной ячейки
        ''' </summary>
        Public Event SetCellFormat As ProcessStartedHandler

        ''' <summary>
        ''' Событие определения режима редактирования ячейки
        ''' </summary>
        Public Event SetCellEditState As ProcessErrorHandler

        ''' <summary>
        ''' Событие 'Коммит'
        ''' </summary>
        Public Event CellValueCommit As ProcessCancelHandler

        ''' <summary>
        ''' Событие изменения данных ячейки
        ''' </summary>
        Public Event CellValueChanging As ProcessWarningHandler

        ''' <summary>
        ''' Событие после изменения данных ячейки
        ''' </summary>
        Public Event CellValueChanged As ProcessEndedHandler

        ''' <summary>
        ''' Переопределение события редактирования ячейки
        ''' </summary>
        ''' <param name="source">менеджер записей</param>
        ''' <param name="rowNum">числовой номер строки</param>
        ''' <param name="bounds">Прямоугольная область ячейки</param>
        ''' <param name="readOnly">Признак режима только для чтения</param>
        ''' <param name="instantText">значение отображаемое в ячейке</param>
        ''' <param name="cellIsVisible">Признак видимости ячейки</param>
        Protected Overrides Sub Edit(ByVal source As System.Windows.Forms.CurrencyManager, _
            ByVal rowNum As Integer, ByVal bounds As System.Drawing.Rectangle, _
            ByVal [readOnly] As Boolean, ByVal instantText As String, ByVal cellIsVisible As Boolean)

            ' CellEditStateEventArgs starts with ReadOnly = True, so every edit is aborted unless
            ' a SetCellEditState handler sets ReadOnly to False.
            Dim args As CellEditStateEventArgs = Nothing
            ' This is the position among the table style's column styles, which need not match the
            ' column order of the bound data.
            Dim colIndex As Integer = Me.DataGridTableStyle.GridColumnStyles.IndexOf(DirectCast(Me, DataGridColumnStyle))
            args = New CellEditStateEventArgs(rowNum, colIndex, Me.GetColumnValueAtRow(source, rowNum), source)

            RaiseEvent SetCellEditState(Me, args)

            If args.ReadOnly Then
                ' Если разрешено только чтение - отменяем редактирование
                Me.Abort(rowNum)
            Else
                ' Иначе - стандартное поведение
                MyBase.Edit(source, rowNum, bounds, [readOnly], instantText, cellIsVisible)
            End If

        End Sub

        ''' <summary>
        ''' Переопределяет отображения содержимого ячейки
        ''' </summary>
        ''' <param name="g">устройство, на котором необходимо изобразить инструкции рисования</param>
        ''' <param name="bounds">Прямоугольник</param>
        ''' <param name="source">менеджер записей</param>
        ''' <param name="rowNum">числовой номер строки</param>
        ''' <param name="backBrush">Кисть заднего фона</param>
        ''' <param name="foreBrush">Кисть текста</param>
        ''' <param name="alignToRight">выравнивание содержимого ячейки</param>
        Protected Overrides Sub Paint(ByVal g As Graphics, _
            ByVal bounds As Rectangle, _
            ByVal source As CurrencyManager, _
            ByVal rowNum As Integer, _
            ByVal backBrush As Brush, _
            ByVal foreBrush As Brush, _
            ByVal alignToRight As Boolean)

            Dim args As CellFormatEventArgs = Nothing
            Dim charWidth As Integer

            Dim colIndex As Integer = Me.DataGridTableStyle.GridColumnStyles.IndexOf(DirectCast(Me, DataGridColumnStyle))
            args = New CellFormatEventArgs(rowNum, colIndex, Me.GetColumnValueAtRow(source, rowNum), source)

            ' Raised on every repaint of every cell, before the brushes are chosen, so handler
            ' settings take effect in this same paint.
            RaiseEvent SetCellFormat(Me, args)

            Try
                ' Устанавливаем подсвеченную строку
                ' и используем базовый метод рисования
                ' с подсвеченными кистями

                Dim useBaseDrawing As Boolean = True
                ' On the current row the background is always light gray, even if the handler set
                ' BackBrush; only the handler's ForeBrush replaces the dark-red default.
                If source.Position = rowNum Then
                    backBrush = Brushes2.LightGrayBrush
                    If args.ForeBrush IsNot Nothing Then
                        foreBrush = args.ForeBrush
                    Else
                        foreBrush = Brushes2.DarkRedBrush
                    End If
                Else
                    ' On other rows the handler's brushes replace the grid's only when set;
                    ' Nothing keeps the brush the grid passed in.
                    If args.BackBrush IsNot Nothing Then
                        backBrush = args.BackBrush
                    End If
                    If args.ForeBrush IsNot Nothing Then
                        foreBrush = args.ForeBrush
                    End If
                End If

                ' Setting Text or TextFont switches to drawing the cell here; the base drawing is
                ' then skipped whatever UseBaseClassDrawing says.
                If args.TextFont IsNot Nothing OrElse args.Text IsNot Nothing Then
                    ' Рисуем ячейку самостоятельно
                    g.FillRectangle(backBrush, bounds)
                    Try
                        ' Устанавливаем шрифт
                        Dim textFont As Font
                        If args.TextFont Is Nothing Then
                            textFont = Me.DataGridTableStyle.DataGrid.Font
                        Else
                            textFont = args.TextFont
                        End If
                        ' The width of one "c" serves as the average character width for
                        ' truncating the text below.
                        charWidth = CInt(System.Math.Ceiling(g.MeasureString("c", textFont, 20, StringFormat.GenericTypographic).Width))
                        'и текст
                        Dim text As String
                        ' Without handler text the value is formatted with the column's Format;
                        ' NullText plays no part in this path.
                        If args.Text Is Nothing Then
                            ' без форматирования
                            If Format <> "" Then
                                text = String.Format("{0:" & Format & "}", Me.GetColumnValueAtRow(source, rowNum))
                            Else
                                text = Me.GetColumnValueAtRow(source, rowNum).ToString
                            End If
                        Else
                            text = args.Text
                        End If

                        ' Рассчитываем колличество символов для вывода
                        Dim charCount As Integer = CInt(Math.Min(text.Length, bounds.Width / charWidth))
                        ' charCount example: a 100 px cell with charWidth 8 gives 100 / 8 = 12.5,
                        ' and CInt rounds half to even, so 12 characters; a 5-character text stays
                        ' 5.
                        Try
                            ' если выравнивание по левую сторону - рисуем в контексте обрезая строку по текущему размеру
                            ' иначе создаем контекст с символами в линию, выравниванием по указанной стороне и обрезанием строки
                            If Me.DataGridTableStyle.GridColumnStyles(colIndex).Alignment = HorizontalAlignment.Left Then
                                ' Left-aligned text is drawn from the cell's left edge, 2 px below
                                ' its top.
                                g.DrawString(text.Substring(0, charCount), textFont, foreBrush, bounds.X, bounds.Y + 2)
                            Else
                                ' NoWrap keeps the truncated text on one line; Right maps to Far
                                ' and Center to Center within the cell bounds.
                                Using sf As StringFormat = New StringFormat(StringFormatFlags.NoWrap)
                                Select Case Me.DataGridTableStyle.GridColumnStyles(colIndex).Alignment
                                    Case HorizontalAlignment.Right
                                        sf.Alignment = StringAlignment.Far
                                    Case HorizontalAlignment.Center
                                        sf.Alignment = StringAlignment.Center
                                End Select
                                g.DrawString(text.Substring(0, charCount), textFont, foreBrush, bounds, sf)
                                End Using
                            End If
                        Catch ex As Exception
                            ' A drawing failure is only written to the console; the cell keeps its
                            ' background fill and the exception does not leave Paint.
                            Console.WriteLine(ex.Message.ToString)
                        End Try

                    Catch
                    End Try

                    ' Set after the inner Try, so the base drawing is skipped even when measuring
                    ' or drawing failed.
                    useBaseDrawing = False

                End If

                ' Если не запрещено - используем метод стандартного
                ' рисования
                If Not args.UseBaseClassDrawing Then
                    ' If the handler clears UseBaseClassDrawing and sets neither Text nor
                    ' TextFont, nothing in this method paints the cell.
                    useBaseDrawing = False
                End If

                If useBaseDrawing Then
                    MyBase.Paint(g, bounds, source, rowNum, backBrush, foreBrush, alignToRight)
                End If

                'Finally для освобождения ресурсов
            Finally
                ' Objects the handler flags for disposal are disposed here after drawing, even if
                ' drawing threw; shared Brushes2 brushes must never be flagged.
                If Not args Is Nothing Then
                    If args.BackBrushDispose Then
                        args.BackBrush.Dispose()
                    End If
                    If args.ForeBrushDispose Then
                        args.ForeBrush.Dispose()
                    End If
                    If args.TextFontDispose Then
                        args.TextFont.Dispose()
                    End If
                End If
            End Try
        End Sub


        Protected Overrides Sub SetColumnValueAtRow(ByVal source As CurrencyManager, _
         ByVal rowNum As Integer, ByVal value As Object)
            ' CellValueChanging handlers may replace args1.Value; the replaced value, not the
            ' incoming one, is stored.
            Dim args1 As CellValueChangingEventArgs = Nothing
            Dim args2 As CellValueChangedEventArgs
            Dim colIndex As Integer = Me.DataGridTableStyle.GridColumnStyles.IndexOf(DirectCast(Me, DataGridColumnStyle))
            args1 = New CellValueChangingEventArgs(rowNum, colIndex, source, value)
            RaiseEvent CellValueChanging(Me, args1)
            MyBase.SetColumnValueAtRow(source, rowNum, args1.Value)

            args2 = Nothing
            ' Raised only after the base store returns, so CellValueChanged does not fire if
            ' storing throws.
            args2 = New CellValueChangedEventArgs(rowNum, colIndex, source)
            RaiseEvent CellValueChanged(Me, args2)
        End Sub


        ''' <summary>
        ''' Передает текст контрола на проверку событием CellValueCommit,
        ''' подставляет в контрол результат проверки и фиксирует значение.
        ''' </summary>
        Protected Overrides Function Commit(ByVal source As CurrencyManager, _
             ByVal rowNum As Integer) As Boolean
            Dim args As CellValueCommitEventArgs
            Dim colIndex As Integer

            ' With no text box there is no text to check and CellValueCommit is not raised.
            If Not (Me.TextBox Is Nothing) Then
                args = Nothing
                colIndex = Me.DataGridTableStyle.GridColumnStyles.IndexOf(DirectCast(Me, DataGridColumnStyle))
                args = New CellValueCommitEventArgs(rowNum, colIndex, source, Me.TextBox.Text)
                RaiseEvent CellValueCommit(Me, args)
                ' The handler's result goes back into the text box before the base commit, so the
                ' base class commits the replaced text; Nothing leaves the box empty.
                Me.TextBox.Text = args.Value
            End If

            Return MyBase.Commit(source, rowNum)
        End Function
    End Class
End Namespace
