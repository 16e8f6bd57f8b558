' Turns an Xceed grid into report elements. EGridRow renders one data row as a "row" tag holding
' one ECell per visible column, and EGridColumn renders a "column" tag with the column's width,
' title and alignment. Both fill themselves only when evaluated with a CGridContext; any other
' context leaves their attribute defaults as they are. An EGridRow built from a caption stands for
' a group header and carries no cells.
Imports OBVEVO.Reports
Imports OBVEVO.Reports.CS.ReportLib
Imports OBVEVO.Common.CS.Reports
Imports OBVEVO.Data

Namespace Global.A

    Friend Class EGridRow
        Inherits Element

        ''' <summary>
        ''' Nothing for rows made by the caption constructor, which is what makes _Eval skip them.
        ''' </summary>
        Protected _row As Xceed.Grid.DataRow

        Public Const field_is_claim_statement As String = "is_claim_statement"

        <ElementAttribute("is_grouped", "0")>
        Friend is_grouped As Attribute

        <ElementAttribute("group_header", "[ЗАГОЛОВОК]")>
        Friend group_header As Attribute

        Public Sub New(ByVal row As Xceed.Grid.DataRow)
            MyBase.New("row", ElementKind.tag, "Данные строки")
            _row = row
        End Sub

        ''' <summary>
        ''' Group header row: is_grouped becomes "1" and the caption goes to group_header, while
        ''' _row stays Nothing, so evaluation adds no cells.
        ''' </summary>
        Public Sub New(ByVal header As String)
            MyBase.New("row", ElementKind.tag, "Данные строки")
            is_grouped.Value = "1"
            group_header.Value = header
        End Sub

        Protected Overrides Sub _Eval(ByVal context As Object)
            If TypeOf (context) Is CGridContext = True AndAlso Not _row Is Nothing Then
                Dim c As CGridContext = CType(context, CGridContext)

                ' Cells follow the order of c.visColumns, and every visible column yields exactly
                ' one ECell, with an empty value and General format when the cell value is
                ' Nothing.
                For iterator As Integer = 0 To c.visColumns.Count - 1
                    Dim col As Xceed.Grid.Column = CType(c.visColumns.GetByIndex(iterator), Xceed.Grid.Column)
                    ' The cell is picked by the column's grid Index, so the row must belong to the
                    ' grid the columns come from.
                    Dim _cell As Xceed.Grid.Cell = CType(_row, Xceed.Grid.CellRow).Cells(col.Index)
                    Dim _Value As String = String.Empty
                    Dim _format As String = "General"
                    If Not _cell.Value Is Nothing Then
                        ' Only these exact specifiers are mapped: both date patterns become a
                        ' quoted Short Date and both number patterns become 0.00; anything else
                        ' keeps General.
                        Select Case col.FormatSpecifier
                            Case "dd/MM/yyyy HH:mm", "dd/MM/yyyy"
                                _format = """Short Date"""

                            Case "#,##0.00; ; "
                                _format = "0.00"
                            Case "#,##0.00"
                                _format = "0.00"
                        End Select
                        If TypeOf (_cell.Value) Is DateTime = True Then
                            Dim _v As DateTime = CType(_cell.Value, DateTime)
                            ' DateTime.MinValue counts as no date and prints empty; other dates
                            ' use the short date pattern plus a trailing space.
                            If _v > DateTime.MinValue Then
                                _Value = String.Format("{0:d} ", _v)
                            Else
                                _Value = ""
                            End If

                        ElseIf TypeOf (_cell.Value) Is Boolean = True Then
                            _Value = If(CType(_cell.Value, Boolean) = True, "Да", "Нет")

                        ElseIf TypeOf (_cell.Value) Is DBNull = True Then
                            _Value = ""
                        Else
                            _Value = _cell.Value.ToString


                        End If
                    End If
                    Me.AppendChild(New OBVEVO.Common.CS.Reports.Gartaro.ECell(_format, _Value))
                Next
            End If

        End Sub
        ''' <summary>
        ''' Returns False when the table lacks the is_claim_statement column or the value is DBNull,
        ''' so it also works on tables loaded without that field.
        ''' </summary>
        Private Function GetClaim_is_claim_statement(rowClaim As CreditorRegistryDS.CreditorClaimRow) As Boolean
            Dim _Return As Boolean = False
            Dim fieldName As String = field_is_claim_statement
            If rowClaim.Table.Columns.Contains(fieldName) = True AndAlso
             Not rowClaim(fieldName).Equals(DBNull.Value) Then
                _Return = CType(rowClaim(fieldName), Boolean)
            End If
            Return _Return
        End Function

    End Class
    Friend Class EGridColumn
        Inherits Element

        Protected col As Xceed.Grid.Column

        <ElementAttribute("width", "40")>
        Friend width As Attribute

        <ElementAttribute("align", "left")>
        Friend align As Attribute

        <ElementAttribute("title", "[ЗАГОЛОВОК]")>
        Friend title As Attribute

        Public Sub New(ByVal col As Xceed.Grid.Column, ByVal iwidth As Double)
            MyBase.New("column", ElementKind.tag, "Описание колонки")
            Me.col = col
            width.Value = iwidth.ToString
        End Sub

        Protected Overrides Sub _Eval(ByVal context As Object)
            If TypeOf (context) Is CGridContext = True Then
                title.Value = col.Title
                ' Any other alignment leaves align at its default "left".
                Select Case col.HorizontalAlignment
                    Case Xceed.Grid.HorizontalAlignment.Left
                        align.Value = "left"
                    Case Xceed.Grid.HorizontalAlignment.Center
                        align.Value = "center"
                    Case Xceed.Grid.HorizontalAlignment.Right
                        align.Value = "right"
                End Select
            End If

        End Sub

    End Class

End Namespace
