' Builds DataGrid table styles and columns. CreateTableStyle registers a read-only style with a
' grid, then AddBoolColumn and AddTextColumn append GridCheckColumn or GridTextColumn styles to
' it. Columns appear in the order they are added, which sets both their left-to-right order and
' the column index that GridTextColumn events report.
Namespace CreditorClaims

    Friend NotInheritable Class GridHelper2

        Public Shared Function CreateTableStyle(ByVal parentDataGrid As DataGrid, _
                ByVal mapingName As String) As DataGridTableStyle
            ' The grid applies a style only to the list whose name equals MappingName, so
            ' mapingName must match the bound table's name.
            Dim ts As DataGridTableStyle = New DataGridTableStyle
            ts.MappingName = mapingName
            ts.DataGrid = parentDataGrid
            ts.ReadOnly = True

            parentDataGrid.TableStyles.Add(ts)
            Return ts
        End Function

        Public Shared Function AddBoolColumn( _
                ByVal targetDataGridTableStyle As DataGridTableStyle, _
                ByVal columnHeaderText As String, _
                ByVal mapingName As String, _
                ByVal columnTextWidth As Integer, _
                Optional ByVal TrueValue As Object = True, _
                Optional ByVal FalseValue As Object = False _
                ) As GridCheckColumn
            ' TrueValue and FalseValue let columns stored as non-Boolean values, such as 1 and 0,
            ' show as checked or unchecked.
            Dim res As GridCheckColumn = New GridCheckColumn
            ' FB:9128 В ячейках появляются галки
            res.TrueValue = TrueValue
            res.FalseValue = FalseValue
            res.HeaderText = columnHeaderText
            res.MappingName = mapingName
            ' An empty NullText makes DBNull cells show blank instead of the grid's default
            ' "(null)".
            res.NullText = ""
            res.Width = columnTextWidth
            res.ReadOnly = True
            targetDataGridTableStyle.GridColumnStyles.Add(res)

            Return res
        End Function

        Public Shared Function AddTextColumn( _
                ByVal targetDataGridTableStyle As DataGridTableStyle, _
                ByVal columnHeaderText As String, _
                ByVal mapingName As String, _
                ByVal columnTextWidth As Integer, _
                Optional ByVal DBDataType As OBVEVO.Data.DBCommon.DBTypeEnum = OBVEVO.Data.DBCommon.DBTypeEnum.String _
                ) As GridTextColumn
            Dim TextBoxAlignment As HorizontalAlignment
            Dim res As GridTextColumn = New GridTextColumn
            Dim FormatString As String = ""
            ' Format and alignment are set only for columns with a positive width. A width of 0 or
            ' less leaves Format empty and alignment at its default, Left. String, and any type
            ' not listed, also falls through with no format and left alignment.
            If columnTextWidth > 0 Then
                Select Case CType(DBDataType, OBVEVO.Data.DBCommon.DBTypeEnum)
                    Case OBVEVO.Data.DBCommon.DBTypeEnum.Date
                        FormatString = "d"
                        TextBoxAlignment = HorizontalAlignment.Center
                    Case OBVEVO.Data.DBCommon.DBTypeEnum.Integer
                        FormatString = "n"
                        TextBoxAlignment = HorizontalAlignment.Right
                    Case OBVEVO.Data.DBCommon.DBTypeEnum.Currency
                        FormatString = "d"
                        TextBoxAlignment = HorizontalAlignment.Right

                    Case OBVEVO.Data.DBCommon.DBTypeEnum.Double
                        FormatString = "g"
                        TextBoxAlignment = HorizontalAlignment.Right
                End Select
            End If
            res.Format = FormatString
            'отключим определения культуры потому что нас интересуют значения из базы не учитывая региональные настройки
            res.FormatInfo = Nothing
            res.Alignment = TextBoxAlignment
            res.HeaderText = columnHeaderText
            res.MappingName = mapingName
            res.NullText = ""
            res.Width = columnTextWidth
            ' Every column starts read-only; callers can change ReadOnly on the returned column.
            res.ReadOnly = True
            targetDataGridTableStyle.GridColumnStyles.Add(res)

            Return res
        End Function

        Private Sub New()
        End Sub

    End Class

End Namespace
