' Builds an eight-column report table of investment items for one process id: a heading row, a
' column-number row, one row per selected item (or four numbered blank rows when none are
' selected), and a closing total row. GetTable is the entry point; it creates the font and table
' that every Fill helper writes into, so the helpers only work after GetTable has set these up.
' FillRowWithData adds to the two running sums, and FillTotalRow prints them, so the total row has
' to be added after all data rows. Only columns 1 to 4 ever receive values; columns 5 to 8 stay
' blank in every row.
Imports OBVEVO.Data
Imports OBVEVO.Reports.CS.ReportLib

Public Class InvestmentsFinancialTable
    ''' <summary>
    ''' Id given to the constructor and passed to GetItemList on each GetTable call.
    ''' </summary>
    Private Property _manProcId As Guid
    Private Property _textFont As Font
    Private Property _dt As DataTable
    ''' <summary>
    ''' Running totals for the total row. FillRowWithData adds to them on every call, and
    ''' GetTable resets them at the start of each call.
    ''' </summary>
    Private Property totalStartingSum As Double = 0.0
    Private Property totalInitialSum As Double = 0.0

    ''' <summary>
    ''' Groups thousands and always shows two decimals, so 1234567.5 prints as 1,234,567.50 under a
    ''' culture with comma grouping, and zero prints as 0.00.
    ''' </summary>
    Private ReadOnly sumFormat As String = "{0:#,0.00}"

    ''' <summary>
    ''' One heading per column in column order; FillTextHeader reads indexes 0 to 7, so the array
    ''' must stay at eight entries to match the column count.
    ''' </summary>
    Private ReadOnly headerTexts As String() = {
        "N по порядку",
        "Вид финансового вложения",
        "Первоначальная стоимость (руб., коп.)",
        "Текущая рыночная стоимость на последнюю отчетную дату (если имеется)",
        "Срок действия договора (в месяцах)",
        "Доходность (% годовых)",
        "Сумма дохода, признанного организацией на дату инвентаризации (кроме прироста стоимости) (руб., коп.)",
        "Сумма резерва под снижение стоимости (если резерв создавался) (руб., коп.)"
        }

    Public Sub New(manProcId As Guid)
        Me._manProcId = manProcId
    End Sub

    ''' <summary>
    ''' Rebuilds the font, the table and the totals on every call, so repeated calls give
    ''' independent tables and no sums carry over.
    ''' </summary>
    Public Function [GetTable]() As DataTable
        _textFont = New Font("Times New Roman", 10)
        _dt = New DataTable
        totalStartingSum = 0.0
        totalInitialSum = 0.0
        ' Every row built below adds exactly eight cells to match this count.
        _dt.Columns = 8
        totalStartingSum = 0.0
        totalInitialSum = 0.0

        Data.BO.ItemListBO.GetItemList(_manProcId)

        Dim ll = Data.BO.ItemListBO.GetItemList(_manProcId).ItemList
        ' Keeps only items in the long-term investments or stock system groups that are also
        ' available and on balance; the list order is kept, so row numbers follow it.
        Dim invList As List(Of ItemListDS.ItemListRow) = ll.ToList().Where(Function(x) (x.group_id = DBCommon.GetGuid(DBCommon.SystemItemGroups.LongInvestments) OrElse
            x.group_id = DBCommon.GetGuid(DBCommon.SystemItemGroups.Stock)) AndAlso x.is_available AndAlso x.at_balance).ToList()

        FillTextHeader()

        ' An empty selection still yields a complete table with four blank numbered rows and a
        ' total row of 0.00 in both sum columns.
        If invList.Count > 0 Then
            FillRowsWithData(invList)
        Else
            FillEmptyRows()
        End If

        FillTotalRow(totalStartingSum, totalInitialSum)

        Return _dt
    End Function

    Private Sub FillEmptyRows()
        For i As Integer = 1 To 4
            FillEmptyRow(i)
        Next
    End Sub

    Private Sub FillRowsWithData(list As List(Of ItemListDS.ItemListRow))
        For i As Integer = 0 To list.Count - 1
            FillRowWithData(i + 1, list(i))
        Next
    End Sub

    ''' <summary>
    ''' num is the 1-based display number. For example, a row with balance 150 and permanent price 0
    ''' shows 150.00 in column 3, leaves column 4 blank, and adds 150 to the starting sum only.
    ''' </summary>
    Private Sub FillRowWithData(num As Integer, item As ItemListDS.ItemListRow)
        Dim cells As New List(Of CellRow)

        cells.Add(New CellRow(CStr(num), _textFont, contentAligment:=ContentAlignment.TopCenter))
        cells.Add(New CellRow(item.name, _textFont, contentAligment:=ContentAlignment.TopLeft))
        ' A null balance is left blank and not counted; a zero balance, unlike column 4, is
        ' printed as 0.00 and added.
        If item.Isprice_balanceNull = True Then
            cells.Add(New CellRow("", _textFont, contentAligment:=ContentAlignment.TopLeft))
        Else
            cells.Add(New CellRow(String.Format(sumFormat, item.price_balance), _textFont, contentAligment:=ContentAlignment.TopRight))
            totalStartingSum += (item.price_balance)

        End If

        ' OrElse means price_permanent is read only when it is not null; null and zero both leave
        ' the cell blank and the sum unchanged.
        If item.Isprice_permanentNull OrElse item.price_permanent = 0 Then
            cells.Add(New CellRow("", _textFont, contentAligment:=ContentAlignment.TopLeft))
        Else
            cells.Add(New CellRow(String.Format(sumFormat, item.price_permanent), _textFont, contentAligment:=ContentAlignment.TopRight))
            totalInitialSum += (item.price_permanent)
        End If
        ' Columns 5 to 8 have no source field and are always empty.
        cells.Add(New CellRow("", _textFont, contentAligment:=ContentAlignment.TopLeft))
        cells.Add(New CellRow("", _textFont, contentAligment:=ContentAlignment.TopLeft))
        cells.Add(New CellRow("", _textFont, contentAligment:=ContentAlignment.TopLeft))
        cells.Add(New CellRow("", _textFont, contentAligment:=ContentAlignment.TopLeft))

        _dt.Rows.Add(cells)
    End Sub

    ''' <summary>
    ''' Placeholder row with only the number column filled, used when no items are selected.
    ''' </summary>
    Private Sub FillEmptyRow(num As Integer)
        Dim cells As New List(Of CellRow)

        cells.Add(New CellRow(CStr(num), _textFont, contentAligment:=ContentAlignment.TopCenter))
        cells.Add(New CellRow("", _textFont, contentAligment:=ContentAlignment.TopLeft))
        cells.Add(New CellRow("", _textFont, contentAligment:=ContentAlignment.TopLeft))
        cells.Add(New CellRow("", _textFont, contentAligment:=ContentAlignment.TopLeft))
        cells.Add(New CellRow("", _textFont, contentAligment:=ContentAlignment.TopLeft))
        cells.Add(New CellRow("", _textFont, contentAligment:=ContentAlignment.TopLeft))
        cells.Add(New CellRow("", _textFont, contentAligment:=ContentAlignment.TopLeft))
        cells.Add(New CellRow("", _textFont, contentAligment:=ContentAlignment.TopLeft))

        _dt.Rows.Add(cells)
    End Sub

    ''' <summary>
    ''' Adds two rows: the heading texts, then a row numbering the columns 1 to 8.
    ''' </summary>
    Private Sub FillTextHeader()
        Dim cells As New List(Of CellRow)
        cells.Add(New CellRow(headerTexts(0), _textFont, contentAligment:=ContentAlignment.TopCenter))
        cells.Add(New CellRow(headerTexts(1), _textFont, contentAligment:=ContentAlignment.TopCenter))
        cells.Add(New CellRow(headerTexts(2), _textFont, contentAligment:=ContentAlignment.TopCenter))
        cells.Add(New CellRow(headerTexts(3), _textFont, contentAligment:=ContentAlignment.TopCenter))
        cells.Add(New CellRow(headerTexts(4), _textFont, contentAligment:=ContentAlignment.TopCenter))
        cells.Add(New CellRow(headerTexts(5), _textFont, contentAligment:=ContentAlignment.TopCenter))
        cells.Add(New CellRow(headerTexts(6), _textFont, contentAligment:=ContentAlignment.TopCenter))
        cells.Add(New CellRow(headerTexts(7), _textFont, contentAligment:=ContentAlignment.TopCenter))
        _dt.Rows.Add(cells)

        cells = New List(Of CellRow)
        cells.Add(New CellRow("1", _textFont, contentAligment:=ContentAlignment.TopCenter))
        cells.Add(New CellRow("2", _textFont, contentAligment:=ContentAlignment.TopCenter))
        cells.Add(New CellRow("3", _textFont, contentAligment:=ContentAlignment.TopCenter))
        cells.Add(New CellRow("4", _textFont, contentAligment:=ContentAlignment.TopCenter))
        cells.Add(New CellRow("5", _textFont, contentAligment:=ContentAlignment.TopCenter))
        cells.Add(New CellRow("6", _textFont, contentAligment:=ContentAlignment.TopCenter))
        cells.Add(New CellRow("7", _textFont, contentAligment:=ContentAlignment.TopCenter))
        cells.Add(New CellRow("8", _textFont, contentAligment:=ContentAlignment.TopCenter))
        _dt.Rows.Add(cells)

    End Sub
    ''' <summary>
    ''' The parameters hide the properties of the same name; GetTable passes the accumulated values.
    ''' For example, balances of 100.5 and 200 give 300.50 in column 3.
    ''' </summary>
    Private Sub FillTotalRow(totalStartingSum As Decimal, totalInitialSum As Decimal)
        Dim cells As New List(Of CellRow)

        ' Only the first two cells of the total row use addSpace.
        cells.Add(New CellRow("", _textFont, contentAligment:=ContentAlignment.TopCenter, addSpace:=True))
        cells.Add(New CellRow("Итого:", _textFont, contentAligment:=ContentAlignment.MiddleLeft, addSpace:=True))
        cells.Add(New CellRow(String.Format(sumFormat, totalStartingSum), _textFont, contentAligment:=ContentAlignment.TopRight))
        cells.Add(New CellRow(String.Format(sumFormat, totalInitialSum), _textFont, contentAligment:=ContentAlignment.TopRight))
        cells.Add(New CellRow("", _textFont, contentAligment:=ContentAlignment.TopCenter))
        cells.Add(New CellRow("", _textFont, contentAligment:=ContentAlignment.TopCenter))
        cells.Add(New CellRow("", _textFont, contentAligment:=ContentAlignment.TopCenter))
        cells.Add(New CellRow("", _textFont, contentAligment:=ContentAlignment.TopCenter))

        _dt.Rows.Add(cells)
    End Sub
End Class
