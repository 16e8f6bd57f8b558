' Builds read-only DataGrid table styles and column styles. Callers first get a style from
' CreateTableStyle and then add columns to it one at a time. Each column is appended to
' GridColumnStyles, so call order sets its index. FormattedTextColumn looks up that index with
' IndexOf and passes it to its event handlers as Column. AddTextColumn picks the display format
' and alignment from the data type.
Imports OBVEVO.Data.DBCommon

Namespace ManagerProcedureForms

    ''' <summary>
    ''' Создание стилей таблиц и колонок грида
    ''' </summary>
    Friend NotInheritable Class GridFactory

        ''' <summary>
        ''' Создает стиль таблицы только для чтения и добавляет его в грид
        ''' </summary>
        Public Shared Function CreateTableStyle(ByVal grid As DataGrid, ByVal mappingName As String) As DataGridTableStyle
            Dim style As DataGridTableStyle = New DataGridTableStyle()
            ' The grid applies this style only to a table whose name equals mappingName.
            style.MappingName = mappingName
            style.DataGrid = grid
            style.ReadOnly = True
            ' The style is registered with the grid here, so callers must not add it again.
            grid.TableStyles.Add(style)
            Return style
        End Function

        ''' <summary>
        ''' Добавляет колонку-флажок только для чтения
        ''' </summary>
        Public Shared Function AddBoolColumn(ByVal style As DataGridTableStyle, ByVal headerText As String, ByVal mappingName As String, ByVal width As Integer, Optional ByVal trueValue As Object = True, Optional ByVal falseValue As Object = False) As SelectionBoolColumn
            Dim column As SelectionBoolColumn = New SelectionBoolColumn()
            column.TrueValue = trueValue
            column.FalseValue = falseValue
            column.HeaderText = headerText
            column.MappingName = mappingName
            ' An empty NullText shows DBNull cells as blank.
            column.NullText = ""
            column.Width = width
            ' SelectionBoolColumn also cancels every Edit call, so the cell stays unchanged even
            ' if this flag is later cleared.
            column.ReadOnly = True
            style.GridColumnStyles.Add(column)
            Return column
        End Function

        ''' <summary>
        ''' Добавляет текстовую колонку только для чтения с форматом по типу данных
        ''' </summary>
        Public Shared Function AddTextColumn(ByVal style As DataGridTableStyle, ByVal headerText As String, ByVal mappingName As String, ByVal width As Integer, Optional ByVal dbType As DBTypeEnum = DBTypeEnum.String) As FormattedTextColumn
            ' With no matching case this stays at its default, HorizontalAlignment.Left.
            Dim align As HorizontalAlignment
            Dim column As FormattedTextColumn = New FormattedTextColumn()
            Dim fmt As String = ""
            ' A zero or negative width skips formatting, leaving an empty format and left
            ' alignment. String and any type not listed below get the same result. For example,
            ' Decimal with width 80 gives format "n" aligned right, while Decimal with width 0
            ' gives "" aligned left.
            If width > 0 Then
                Select Case dbType
                    Case DBTypeEnum.DateTime
                        fmt = "d"
                        align = HorizontalAlignment.Center
                    Case DBTypeEnum.Decimal
                        fmt = "n"
                        align = HorizontalAlignment.Right
                    Case DBTypeEnum.Integer
                        ' Both dates and integers use "d": for a DateTime it means short date, and
                        ' for an integer it means plain decimal digits.
                        fmt = "d"
                        align = HorizontalAlignment.Right
                    Case DBTypeEnum.Double
                        fmt = "g"
                        align = HorizontalAlignment.Right
                End Select
            End If
            column.Format = fmt
            ' With no FormatInfo, the format is applied using the current culture.
            column.FormatInfo = Nothing
            column.Alignment = align
            column.HeaderText = headerText
            column.MappingName = mappingName
            column.NullText = ""
            column.Width = width
            column.ReadOnly = True
            style.GridColumnStyles.Add(column)
            Return column
        End Function

        ''' <summary>
        ''' Private so the class serves only as a holder for its shared factory methods.
        ''' </summary>
        Private Sub New()
        End Sub

    End Class

End Namespace
