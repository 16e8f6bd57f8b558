' Renders the assets table for one project group as an HTML string. It loads the item list once
' and derives a totals tree from it, then walks that tree four levels deep, writing one summary
' row per node. When the shared expand setting is on, it also writes item rows under nodes. A
' deposits total row follows the tree. The header's column layout and the nine cells from
' BuildRowCells must stay in the same order, and indentation comes from the left… CSS classes in
' HtmlStyles.
Imports System.Text

Imports OBVEVO.Common
Imports OBVEVO.Data.BO
Imports OBVEVO.UIBase
Imports OBVEVO.Data
Imports OBVEVO.Data.DBCommon

Namespace CreditorClaims
Public Class AssetsState
    Inherits BaseState

    ''' <summary>
    ''' Key used for the item list, the debtors query and the group totals; the constructor fills it
    ''' from its CreditId argument.
    ''' </summary>
    Public ProjectGroupId As Guid

    Public Sub New(ByVal liViewId As IView, ByVal CreditId As Guid)
        MyBase.New(liViewId)
        Me.ProjectGroupId = CreditId
    End Sub

    Public Function GetItemList() As ItemListDS
        Dim ILDS As ItemListDS = ItemListBO.GetList(ProjectGroupId)
        Return ILDS
    End Function

    Public Function GetHtmlStyles() As String
        Return HtmlStyles.AllStyles
    End Function

    ''' <summary>
    ''' The same ItemDS feeds the totals calculation, every ItemText call and the deposit totals, so
    ''' the database is read for the item list only once per render.
    ''' </summary>
    Public Function BuildAssetsTable() As String
        Dim s As StringBuilder = New StringBuilder
        Dim ItemDS As ItemListDS = GetItemList()

        Dim ts As IList = AssetsTotals.CalculateGroupKm(ProjectGroupId, ItemDS, True)
        Dim TMove As AssetsTotals = AssetsTotals.ExtrafloatingAssets(ts)
        Dim TNoMove As AssetsTotals = AssetsTotals.FloatingAssets(ts)

        ' Synthetic root with an empty id; its two children are the totals returned by
        ' ExtrafloatingAssets and FloatingAssets.
        Dim TD As New AssetsTotals(Guid.Empty, "Всего имущества", AssetsType.Summary, 0)
        TD.AddSubGroup(TMove)
        TD.AddSubGroup(TNoMove)

        s.Append("<table width='100%' cellspacing='0' cellpadding='0'>")
        AddMassaHead(s)
        ' Exactly four nesting levels are walked (D, G, GP, H5). Subgroups below H5 are never
        ' written.
        For Each D As AssetsTotals In TD.SubGroup
            AddMassaSum(s, D, HtmlStyles.RowHighlightColor, False, 0, False, "", "left")

            For Each G As AssetsTotals In D.SubGroup
                AddMassaSum(s, G, HtmlStyles.WhiteColor, False, 0, True, "", "left2")

                For Each GP As AssetsTotals In G.SubGroup
                    'Категория 
                    AddMassaSum(s, GP, HtmlStyles.WhiteColor, False, 0, True, "", "left4")

                    For Each H5 As AssetsTotals In GP.SubGroup
                        ' H5 rows pass the expand setting as IsHideChilren, so their names turn
                        ' blue exactly when item rows are shown beneath them.
                        AddMassaSum(s, H5, "", False, 0, False, "", "left6", "", False, Settings.Instance.AIsExpandMassa)
                        If Settings.Instance.AIsExpandMassa Then
                            ItemText(s, ItemDS, H5, "left8")
                        End If
                    Next

                    ' Item rows for GP and G are written after all of their subgroup rows. Only at
                    ' the H5 level do items follow their own row directly.
                    If Settings.Instance.AIsExpandMassa Then
                        ItemText(s, ItemDS, GP, "left6")
                    End If
                Next
                If Settings.Instance.AIsExpandMassa Then
                    ItemText(s, ItemDS, G, "left4")
                End If
            Next
        Next

        ' The root's row comes after the whole tree, so the grand total sits at the bottom.
        AddMassaSum(s, TD, HtmlStyles.RowHighlightColor, False, 0, True, "", "left")

        ' Deposit totals are built separately and are not added to TD, so they are not part of the
        ' grand total row.
        Dim DEP As AssetsTotals = AssetsTotals.CreateDepositTotals(ItemDS)
        AddMassaSum(s, DEP, "", False, 0, False, "", "left")

        If Settings.Instance.AIsExpandMassa Then
            ItemText(s, ItemDS, DEP, "left2")
        End If

        s.Append("</table>")
        Return s.ToString
    End Function

    Private Sub ItemText(ByVal s As StringBuilder, ByVal idx As ItemListDS, ByVal rw As AssetsTotals, Optional ByVal At As String = "left6")
        Dim DRS() As DataRow
        Dim RowFilter As String = ""

        ' The system debtors-debt group takes its rows from the debtors query, ignoring the item
        ' list and the tag.
        If rw.grpId = DBCommon.GetGuid(DBCommon.SystemItemGroups.DeptorsDebt) Then
            DRS = DeptorDebtsBO.GetDeptors(ProjectGroupId, False).Tables(0).Select()
        Else
            Select Case rw.CurrentAssetsTag
                Case AssetsTag.FA
                    ' For FA the filter accepts rows whose tag equals the FA value or the literal
                    ' 5.
                    RowFilter = String.Format("group_id = '{0}' AND (tag={1} OR tag={2})", rw.grpId.ToString("D"), CInt(rw.CurrentAssetsTag), CInt(&H5))

                Case AssetsTag.Deposit
                    ' The deposit filter has no group condition: any row with a nonzero
                    ' item_deposit is listed.
                    RowFilter = "item_deposit <> 0"
                Case Else
                    ' Example: a group id with tag value 2 gives "group_id = '<hyphenated id>' AND
                    ' tag = 2". The "D" format yields the hyphenated form without braces.
                    RowFilter = String.Format("group_id = '{0}' AND tag = {1}", rw.grpId.ToString("D"), CInt(rw.CurrentAssetsTag))
            End Select
            DRS = idx.Tables(0).Select(RowFilter)
        End If

        For Each rx As DataRow In DRS
            Dim ass As AssetsTotals = New AssetsTotals(rx)
            ' Item rows get no background colour, IsTitle True and the indentation class passed in
            ' by the caller.
            AddMassaSum(s, ass, "", False, , , , At, , True)
        Next
    End Sub

    Public Function GetFullPage() As String
        ' HtmlHeader already contains the style block and the opening body tag, so the table is
        ' appended straight after it.
        Return HtmlStyles.HtmlHeader + BuildAssetsTable()
    End Function

    ''' <summary>
    ''' Ten columns in all: the property name, then five included columns (count, unit, residual,
    ''' market, sale price), then four excluded columns (count, unit, residual, market). The third
    ''' header row splits each "Кол-во" pair into Об. and Ед.
    ''' </summary>
    Private Sub AddMassaHead(ByVal s As StringBuilder)
        s.Append("<tr bgcolor='#eeeeee'>")

        s.Append("<th rowspan='3'>Имущество</th>")
        s.Append("<th colspan='5'>Включается в конкурсную массу</th>")
        s.Append("<th colspan='4'>Исключается из конкурсной массы</th>")

        s.Append("</tr>")
        s.Append("<tr bgcolor='#eeeeee' class='secondrow'>")

        s.Append("<th colspan='2'>Кол-во</th>")
        s.Append("<th rowspan='2'>Остаточная стоимость (руб.)</th>")
        s.Append("<th rowspan='2'>Рыночная стоимость (руб.)</th>")
        s.Append("<th rowspan='2'>Цена продажи (руб.)</th>")
        s.Append("<th colspan='2'>Кол-во</th>")
        s.Append("<th rowspan='2'>Остаточная стоимость (руб.)</th>")
        s.Append("<th rowspan='2'>Рыночная стоимость (руб.)</th>")

        s.Append("</tr>")
        s.Append("<tr bgcolor='#eeeeee' class='secondrow'>")

        s.Append("<th>Об.</th>")
        s.Append("<th>Ед.</th>")
        s.Append("<th>Об.</th>")
        s.Append("<th>Ед.</th>")

        s.Append("</tr>")
    End Sub

    'totals - сумма, BGColor - Цвет фона строки, ItogItem - итоговая строка, TextFrom - Text до суммы, TextTd - класс ячейки, TextTo - класс ячеек сумм
    'IsTitle - ячейки заголовков, IsHideChilren - выделение строки цветом
    Private Sub AddMassaSum(ByVal s As StringBuilder,
                         ByVal totals As AssetsTotals,
                         ByVal BGColor As String,
                         Optional ItogItem As Boolean = False,
                         Optional MaxProcent As Integer = 0,
                         Optional CalcProcent As Boolean = True,
                         Optional TextFrom As String = "",
                         Optional TextTd As String = "", Optional TextTo As String = "",
                         Optional IsTitle As Boolean = False, Optional IsHideChilren As Boolean = False)

        CalcProcent = False

        s.AppendFormat("<tr bgcolor='{0}'>", BGColor)

        s.Append("<td ")
        If TextTd.Length > 0 Then
            s.AppendFormat("class='{0}' ", TextTd)
        End If

        s.Append(">")

        If ItogItem Then
            s.Append("<b>")
        End If

        ' The loop runs MaxProcent+1 times, so the default 0 still writes one leading &nbsp;.
        For i As Integer = 0 To MaxProcent
            s.Append("&nbsp;")
        Next

        If CalcProcent Then
            s.AppendFormat("<a href='{0}' style='color: {1}'>", totals.grpId, IIf(IsTitle, "black", "blue"))
        End If

        If IsHideChilren Then
            s.AppendFormat("<font color='blue'>{0}{1}</font>", TextFrom, totals.grpName)
        Else
            s.AppendFormat("{0}{1}", TextFrom, totals.grpName)
        End If

        If CalcProcent Then
            s.Append("</a>")
        End If

        If ItogItem Then
            s.Append("</b>")
        End If

        s.Append("</td>")

        s.Append(BuildRowCells(totals, TextTo))

        s.Append("</tr>")
    End Sub

    ''' <summary>
    ''' The cell order must match AddMassaHead. Counts are written unformatted; units use three
    ''' decimals and money two. For example, 2.5 becomes "2.500" and 1234.5 becomes "1,234.50", with
    ''' separators taken from the current culture.
    ''' </summary>
    Public Function BuildRowCells(ByVal totals As AssetsTotals, Optional add As String = "") As String
        Dim s As StringBuilder = New StringBuilder

        ' Count cells may wrap; the value cells are opened with nowrap.
        Dim td_s As String = BuildCellOpenTag(False, add)
        Dim td_s_sum As String = BuildCellOpenTag(True, add)

        s.AppendFormat("{0}{1}</td>", td_s, totals.ItogCountInc)
        s.AppendFormat("{0}{1:##0.000}</td>", td_s_sum, totals.ItogUnitInc)
        s.AppendFormat("{0}{1:#,##0.00}</td>", td_s_sum, totals.ItogBalancedInc)
        s.AppendFormat("{0}{1:#,##0.00}</td>", td_s_sum, totals.ItogEstimatedInc)
        s.AppendFormat("{0}{1:#,##0.00}</td>", td_s_sum, totals.ItogSoldInc)

        s.AppendFormat("{0}{1}</td>", td_s, totals.ItogCountExc)
        s.AppendFormat("{0}{1:##0.000}</td>", td_s_sum, totals.ItogUnitExc)
        s.AppendFormat("{0}{1:#,##0.00}</td>", td_s_sum, totals.ItogBalancedExc)
        s.AppendFormat("{0}{1:#,##0.00}</td>", td_s_sum, totals.ItogEstimatedExc)

        Return s.ToString
    End Function

    ''' <summary>
    ''' Example: BuildCellOpenTag(True, "x") returns `&lt;td class='x'  align="right"
    ''' nowrap="nowrap" &gt;`. With an empty data argument the class attribute is left out.
    ''' </summary>
    Public Shared Function BuildCellOpenTag(noWrap As Boolean, Optional data As String = "") As String
        Dim s As String = "<td "

        If data.Length > 0 Then
            s &= String.Format("class='{0}' ", data)
        End If

        s &= " align=""right"" "

        If noWrap Then
            s &= " nowrap=""nowrap"" "
        End If
        s &= ">"
        Return s
    End Function

End Class

End Namespace
