' Builds the HTML estate report for one procedure, identified by ItemGroupId. BuildAssetsReport
' loads the item list once and computes group totals. It wraps the ExtrafloatingAssets and
' FloatingAssets subtotals in a grand total, then walks up to four nested levels of AssetsTotals,
' writing one table row per node. When the shared AIsExpandMassa setting is on, it also writes a
' detail row for each item of a node after that node's children. The grand total and a separate
' deposit total close the table, and GetReportHtml adds the page head for the WebBrowser view.
Imports System.Text

Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.UIBase

Namespace ManagerProcedureForms
    Public Class ItemsState
        Inherits BaseState

        'Открытая задача Конкурсные процедуры
        Public ItemGroupId As Guid

        ''' <summary>
        ''' The procedure id passed in becomes ItemGroupId, which scopes every query and filter in
        ''' this class.
        ''' </summary>
        Public Sub New(ByVal view As IView, ByVal manProcId As Guid)
            MyBase.New(view)
            ItemGroupId = manProcId
        End Sub

        Public Function LoadItemList() As ItemListDS
            ' Queries again on each call; BuildAssetsReport calls it once and passes the same list
            ' to every detail lookup.
            Return ItemListBO.GetList(ItemGroupId)
        End Function

        Public Function GetStyleSheet() As String
            Return ReportStyles.StyleSheet
        End Function

        Public Function BuildAssetsReport() As String
            Dim htmlText As New StringBuilder()

            Dim itemList As ItemListDS = LoadItemList()

            Dim aitgGroup As IList = AssetsTotals.CalculateGroupKm(ItemGroupId, itemList, True)

            Dim totExtrafloating As AssetsTotals = AssetsTotals.ExtrafloatingAssets(aitgGroup)
            Dim totFloating As AssetsTotals = AssetsTotals.FloatingAssets(aitgGroup)

            ' The grand total uses Guid.Empty as its id and holds the two subtotals added next as
            ' its subgroups, which the loop below walks.
            Dim totTotal As New AssetsTotals(Guid.Empty, "Всего имущества", DBCommon.AssetsType.Estate, DBCommon.AssetsTag.All)
            totTotal.AddSubGroup(totExtrafloating)
            totTotal.AddSubGroup(totFloating)

            htmlText.Append("<table width='100%' cellspacing='0' cellpadding='0'>")
            AppendHead(htmlText)

            ' Levels map to the CSS classes left, left2, left4, left6 and left8, whose stylesheet
            ' padding grows from none to 4em and gives the visual indent; the first level gets the
            ' highlight color, classes and categories the plain row color, and the fourth level an
            ' empty bgcolor.
            For Each itgGroup As AssetsTotals In totTotal.SubGroup
                AppendItog(htmlText, itgGroup, ReportStyles.RowHighlightColor, False, 0, False, "", "left")
                For Each itgClass As AssetsTotals In itgGroup.SubGroup
                    AppendItog(htmlText, itgClass, ReportStyles.RowColor, False, 0, True, "", "left2")
                    For Each itgCategory As AssetsTotals In itgClass.SubGroup
                        AppendItog(htmlText, itgCategory, ReportStyles.RowColor, False, 0, True, "", "left4")
                        For Each asstg4level As AssetsTotals In itgCategory.SubGroup
                            ' With the expand mode on, fourth-level names are shown in blue so
                            ' they stand apart from the item rows written under them.
                            AppendItog(htmlText, asstg4level, "", False, 0, False, "", "left6", "", False, Settings.Instance.AIsExpandMassa)
                            If Settings.Instance.AIsExpandMassa Then
                                AppendItog(htmlText, itemList, asstg4level, "left8")
                            End If
                        Next
                        ' A node's detail rows come after its child nodes, so a category's own
                        ' items follow its fourth-level groups and their items.
                        If Settings.Instance.AIsExpandMassa Then
                            AppendItog(htmlText, itemList, itgCategory, "left6")
                        End If
                    Next
                    If Settings.Instance.AIsExpandMassa Then
                        AppendItog(htmlText, itemList, itgClass, "left4")
                    End If
                Next
            Next

            ' The grand total row goes after the whole hierarchy, at the bottom of the table.
            AppendItog(htmlText, totTotal, ReportStyles.RowHighlightColor, False, 0, True, "", "left")

            ' Deposit totals are computed straight from the item list and are not part of the
            ' grand total.
            Dim ndsDeposit As AssetsTotals = AssetsTotals.CreateDepositTotals(itemList)

            AppendItog(htmlText, ndsDeposit, "", False, 0, False, "", "left")

            If Settings.Instance.AIsExpandMassa Then
                ' Deposit detail rows use the item_deposit filter, so they list every item with a
                ' nonzero deposit regardless of its group.
                AppendItog(htmlText, itemList, ndsDeposit, "left2")
            End If

            htmlText.Append("</table>")

            Return htmlText.ToString
        End Function

        ''' <summary>
        ''' Writes one detail row for each data row that belongs to totals. For the debtors' debt
        ''' system group, rows come from DeptorDebtsBO instead of the item list; otherwise a
        ''' DataTable.Select filter picks rows by group_id and tag. Each row is wrapped in an
        ''' AssetsTotals and written through the other overload, so detail rows share the same nine
        ''' numeric columns.
        ''' </summary>
        Private Sub AppendItog(ByVal htmlText As StringBuilder, ByVal itemList As ItemListDS, ByVal totals As AssetsTotals, Optional ByVal cssClass As String = "left6")
            Dim expr As String = ""
            Dim rows As DataRow() = Nothing
            If totals.grpId = DBCommon.GetGuid(DBCommon.SystemItemGroups.DeptorsDebt) Then 'Список дебиторок для должников
                rows = DeptorDebtsBO.GetDeptors(ItemGroupId, False).Tables(0).Select()
            Else
                Select Case totals.CurrentAssetsTag
                    Case DBCommon.AssetsTag.All
                        ' The All tag also pulls rows tagged ToReturn; the Guid uses the D format,
                        ' which is hyphenated without braces and quoted for comparison with
                        ' group_id.
                        expr = String.Format("group_id = '{0}' AND (tag={1} OR tag={2})", totals.grpId.ToString("D"), CInt(totals.CurrentAssetsTag), CInt(DBCommon.AssetsTag.ToReturn))
                    Case DBCommon.AssetsTag.Deposit
                        ' Deposit ignores group and tag entirely.
                        expr = "item_deposit <> 0"
                    Case Else
                        expr = String.Format("group_id = '{0}' AND tag = {1}", totals.grpId.ToString("D"), CInt(totals.CurrentAssetsTag))
                End Select
                ' A group with no matching rows produces an empty array, and no detail rows are
                ' written for it.
                rows = itemList.Tables(0).Select(expr)
            End If

            For Each row As DataRow In rows
                Dim itg As New AssetsTotals(row)
                AppendItog(htmlText, itg, "", False, 0, True, "", cssClass, "", True)
            Next
        End Sub

        Public Function GetReportHtml() As String
            ' HtmlHeader already carries the doctype, the meta charset and the stylesheet and
            ' opens the body, so the result can be written directly as a document.
            Return ReportStyles.HtmlHeader & BuildAssetsReport()
        End Function

        ''' <summary>
        ''' Three header rows spanning ten columns: in the first row the name cell spans three rows,
        ''' followed by five included and four excluded columns, 1 + 5 + 4 = 10. The second row
        ''' splits each count into a colspan-2 pair, and the third row fills those pairs with Об.
        ''' and Ед., matching the nine cells FormatTotalsCells writes after the name cell.
        ''' </summary>
        Private Sub AppendHead(ByVal htmlText As StringBuilder)
            htmlText.Append("<tr bgcolor='#eeeeee'>")
            htmlText.Append("<th rowspan='3'>Имущество</th>")
            htmlText.Append("<th colspan='5'>Включается в конкурсную массу</th>")
            htmlText.Append("<th colspan='4'>Исключается из конкурсной массы</th>")
            htmlText.Append("</tr>")

            htmlText.Append("<tr bgcolor='#eeeeee' class='secondrow'>")
            htmlText.Append("<th colspan='2'>Кол-во</th>")
            htmlText.Append("<th rowspan='2'>Остаточная стоимость (руб.)</th>")
            htmlText.Append("<th rowspan='2'>Рыночная стоимость (руб.)</th>")
            htmlText.Append("<th rowspan='2'>Цена продажи (руб.)</th>")
            htmlText.Append("<th colspan='2'>Кол-во</th>")
            htmlText.Append("<th rowspan='2'>Остаточная стоимость (руб.)</th>")
            htmlText.Append("<th rowspan='2'>Рыночная стоимость (руб.)</th>")
            htmlText.Append("</tr>")

            htmlText.Append("<tr bgcolor='#eeeeee' class='secondrow'>")

            htmlText.Append("<th>Об.</th>")
            htmlText.Append("<th>Ед.</th>")
            htmlText.Append("<th>Об.</th>")
            htmlText.Append("<th>Ед.</th>")
            htmlText.Append("</tr>")
        End Sub

        ''' <summary>
        ''' Writes one row: a name cell styled by cssClass, then the nine numeric cells from
        ''' FormatTotalsCells; prefix is placed directly before the group name.
        ''' </summary>
        Private Sub AppendItog(ByVal htmlText As StringBuilder, ByVal totals As AssetsTotals, ByVal bgColor As String, Optional ByVal isBold As Boolean = False, Optional ByVal indent As Integer = 0, Optional ByVal showLink As Boolean = True, Optional ByVal prefix As String = "", Optional ByVal cssClass As String = "", Optional ByVal cellClass As String = "", Optional ByVal isDetail As Boolean = False, Optional ByVal highlightName As Boolean = False)
            showLink = False

            ' An empty bgColor still writes bgcolor='', which leaves the row uncoloured.
            htmlText.AppendFormat("<tr bgcolor='{0}'>", bgColor)

            htmlText.Append("<td ")
            ' cssClass supplies the indent level through the stylesheet's left classes; an empty
            ' value writes no class.
            If cssClass.Length > 0 Then htmlText.AppendFormat("class='{0}' ", cssClass)
            htmlText.Append(">")

            If isBold Then htmlText.Append("<b>")

            ' The bound is inclusive, so indent 0 still writes one &nbsp; and indent 2 writes
            ' three.
            For i As Integer = 0 To indent
                htmlText.Append("&nbsp;")
            Next

            If showLink Then
                htmlText.AppendFormat("<a href='{0}' style='color: {1}'>", totals.grpId, IIf(isDetail, "black", "blue"))
            End If
            If highlightName Then
                htmlText.AppendFormat("<font color='blue'>{0}{1}</font>", prefix, totals.grpName)
            Else
                htmlText.AppendFormat("{0}{1}", prefix, totals.grpName)
            End If
            If showLink Then
                htmlText.Append("</a>")
            End If

            If isBold Then htmlText.Append("</b>")

            htmlText.Append("</td>")
            ' cellClass is passed through to every numeric cell.
            htmlText.Append(FormatTotalsCells(totals, cellClass))
            htmlText.Append("</tr>")

        End Sub

        ''' <summary>
        ''' Returns nine right-aligned cells in header order, five for included assets and then four
        ''' for excluded ones. Counts are written unformatted. Units use ##0.000, so 2.5 becomes
        ''' 2.500. Money uses #,##0.00 with the current culture's separators, so 1234567.891 becomes
        ''' 1,234,567.89 under the invariant culture.
        ''' </summary>
        Public Function FormatTotalsCells(ByVal totals As AssetsTotals, Optional ByVal cellClass As String = "") As String
            Dim htmlText As New StringBuilder()

            Dim plainCell As String = ItemsState.BuildCellOpenTag(False, cellClass)
            ' Formatted amounts use the nowrap variant so a number is never split across lines;
            ' plain counts may wrap.
            Dim nowrapCell As String = ItemsState.BuildCellOpenTag(True, cellClass)

            htmlText.AppendFormat("{0}{1}</td>", plainCell, totals.ItogCountInc)
            htmlText.AppendFormat("{0}{1:##0.000}</td>", nowrapCell, totals.ItogUnitInc)
            htmlText.AppendFormat("{0}{1:#,##0.00}</td>", nowrapCell, totals.ItogBalancedInc)
            htmlText.AppendFormat("{0}{1:#,##0.00}</td>", nowrapCell, totals.ItogEstimatedInc)
            htmlText.AppendFormat("{0}{1:#,##0.00}</td>", nowrapCell, totals.ItogSoldInc)

            htmlText.AppendFormat("{0}{1}</td>", plainCell, totals.ItogCountExc)
            htmlText.AppendFormat("{0}{1:##0.000}</td>", nowrapCell, totals.ItogUnitExc)
            htmlText.AppendFormat("{0}{1:#,##0.00}</td>", nowrapCell, totals.ItogBalancedExc)
            htmlText.AppendFormat("{0}{1:#,##0.00}</td>", nowrapCell, totals.ItogEstimatedExc)

            Return htmlText.ToString()
        End Function

        ''' <summary>
        ''' Builds the opening td tag with an optional class, right alignment and optional nowrap;
        ''' for noWrap True and cellClass x it returns the class, align and nowrap attributes in
        ''' that order, separated by doubled spaces that HTML ignores.
        ''' </summary>
        Public Shared Function BuildCellOpenTag(ByVal noWrap As Boolean, Optional ByVal cellClass As String = "") As String
            Dim result As String = "<td "
            If cellClass.Length > 0 Then result += String.Format("class='{0}' ", cellClass)

            result += " align=""right"" "
            If noWrap Then result += " nowrap=""nowrap"" "

            result += ">"
            Return result
        End Function
    End Class
End Namespace
