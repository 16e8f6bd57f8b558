' Builds a six-column table of bank and cash account balances for one procedure id, as rows of
' CellRow cells. GetTable resets the table, font and widths, then loads the debtor accounts. It
' then gathers item rows from two groups: cash-asset items whose type6 equals DepositType, and all
' personal cash items. GetRepRows turns them into RepRow values, and GetTable writes three header
' rows, one row per item and a total row. _accounts and _contacts are kept between calls;
' _contacts works as a lookup cache.
Imports System.Drawing
Imports Newtonsoft.Json
Imports OBVEVO.Domain.PersonalProperty
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.Reports.CS.ReportLib
Imports OBVEVO.Reports.CS.ReportLib.Office

Public Class ItemListReportTable

    ''' <summary>
    ''' Only cash-asset items whose nullable type6 equals this value are taken into the report.
    ''' </summary>
    Private Const DepositType As Integer = 1

    Private Const DefaultAcc As String = "-1"

    ''' <summary>
    ''' Currency name taken as the default; after Trim and ToLower, a matching currency is left
    ''' blank instead of printed after the amount.
    ''' </summary>
    Private Const DefaultVal As String = "рубль"

    Private Property _manProcId As Guid


    Private _defFont As New Font("Times New Roman", 11.0F)
    Private _table As New DataTable() With {
        .Columns = 6
    }
    ''' <summary>
    ''' One width per column, in column order; merged cells use the sum of the widths they cover.
    ''' </summary>
    Private _cellWidths() As Single = New Single() {27.0F, 150.0F, 125.0F, 75.0F, 90.0F, 90.0F}


    Private _accounts As New List(Of DeptorAccountDS.DeptorAccountRow)
    ''' <summary>
    ''' Filled by GetAccoutContact and never cleared, so contacts found once are reused by later
    ''' calls.
    ''' </summary>
    Private _contacts As New List(Of ContactDS.ContactRow)

    Public Sub New(ByVal manProcId As Guid)
        _manProcId = manProcId
    End Sub

    ''' <summary>
    ''' The table, widths and font are rebuilt on each call so repeated calls don't append to an
    ''' earlier table. _accounts is only replaced when the query returns rows, so otherwise it keeps
    ''' its earlier content.
    ''' </summary>
    Public Function GetTable() As DataTable
        _table = New DataTable() With {
            .Columns = 6
        }
        _cellWidths = New Single() {27.0F, 150.0F, 125.0F, 75.0F, 90.0F, 90.0F}
        _defFont = New Font("Times New Roman", 11.0F)

        Dim accounts As DeptorAccountDS = DeptorAccountBO.GetByManprocId(_manProcId)
        If (accounts IsNot Nothing) AndAlso (accounts.DeptorAccount.Any()) Then
            _accounts = accounts.DeptorAccount.ToList()
        End If

        Dim itemlist As New List(Of ItemListDS.ItemListRow)

        Dim list As ItemListDS = ItemListBO.GetItemLisByManprocIdAndGroupId(_manProcId, GetGuid(DBCommon.SystemItemGroups.CashAssets))

        If ((list IsNot Nothing) AndAlso list.ItemList.Any()) Then
            itemlist.AddRange(list.ItemList.Where(Function(li) (Not li.Istype6Null()) AndAlso (li.type6 = DepositType)))
        End If

        list = ItemListBO.GetItemLisByManprocIdAndGroupId(_manProcId, GetGuid(DBCommon.SystemPersonalItemGroups.Cash))
        If ((list IsNot Nothing) AndAlso (list.ItemList.Any())) Then
            itemlist.AddRange(list.ItemList)
        End If

        ' GetRepRows returns a List, so enumerating rows here and again in AddSum reads the same
        ' RepRow objects.
        Dim rows As IEnumerable(Of RepRow) = GetRepRows(itemlist)

        ' Headers must be added before the data rows because rows are appended in order.
        AddHeaders()

        For Each row As RepRow In rows
            AddRow(row)
        Next
        AddSum(rows)

        Return _table

    End Function

    Private Sub AddRow(ByVal row As RepRow)
        Dim list As New List(Of CellRow)

        list.Add(New CellRow(CStr(row.Number), _defFont, 0, 0, ContentAlignment.TopCenter, True, False, 0, _cellWidths(0), CellRowMergeType.None))
        list.Add(New CellRow(row.Name, _defFont, 0, 0, ContentAlignment.TopLeft, True, False, 0, _cellWidths(1), CellRowMergeType.None))
        list.Add(New CellRow(row.AccNumber, _defFont, 0, 0, ContentAlignment.TopCenter, True, False, 0, _cellWidths(2), CellRowMergeType.None))
        list.Add(New CellRow(row.AccType, _defFont, 0, 0, ContentAlignment.TopCenter, True, False, 0, _cellWidths(3), CellRowMergeType.None))

        ' A leading space is added only when a currency is present, so default-currency amounts
        ' get no trailing space.
        Dim valuta As String = If(String.IsNullOrEmpty(row.Valuta), String.Empty, " " & row.Valuta)
        ' Columns 5 and 6 both show the same amount. For example, 1234.5 with valuta "usd" prints
        ' as 1,234.50 usd under a culture using comma grouping.
        list.Add(New CellRow($"{row.Sum:#,0.00}{valuta}", _defFont, 0, 0, ContentAlignment.TopCenter, True, False, 0, _cellWidths(4), CellRowMergeType.None))
        list.Add(New CellRow($"{row.Sum:#,0.00}{valuta}", _defFont, 0, 0, ContentAlignment.TopCenter, True, False, 0, _cellWidths(5), CellRowMergeType.None))
        _table.Rows.Add(list)
    End Sub

    ''' <summary>
    ''' Writes three header rows: a group caption over the last two columns, the column titles, and
    ''' a row numbering the columns 1 to 6.
    ''' </summary>
    Private Sub AddHeaders()
        Dim list As New List(Of CellRow)

        list.Add(New CellRow(String.Empty, _defFont, 0, 0, ContentAlignment.TopCenter, True, False, 0, _cellWidths(0), CellRowMergeType.None))
        list.Add(New CellRow(String.Empty, _defFont, 0, 0, ContentAlignment.TopCenter, True, False, 0, _cellWidths(1), CellRowMergeType.None))
        list.Add(New CellRow(String.Empty, _defFont, 0, 0, ContentAlignment.TopCenter, True, False, 0, _cellWidths(2), CellRowMergeType.None))
        list.Add(New CellRow(String.Empty, _defFont, 0, 0, ContentAlignment.TopCenter, True, False, 0, _cellWidths(3), CellRowMergeType.None))
        ' This overload makes a single cell spanning two columns, so its width is the sum of
        ' columns 5 and 6.
        list.Add(New CellRow(_defFont, "Остаток безналичных денежных средств на дату инвентаризации, руб.", 0, 0, ContentAlignment.TopCenter, True, 2, 0, _cellWidths(4) + _cellWidths(5)))
        _table.Rows.Add(list)

        list = New List(Of CellRow)
        list.Add(New CellRow("N п/п", _defFont, 0, 0, ContentAlignment.TopCenter, True, False, 2, _cellWidths(0), CellRowMergeType.None))
        list.Add(New CellRow("Наименование банка", _defFont, 0, 0, ContentAlignment.TopCenter, True, False, 2, _cellWidths(1), CellRowMergeType.None))
        list.Add(New CellRow("Номер счета", _defFont, 0, 0, ContentAlignment.TopCenter, True, False, 2, _cellWidths(2), CellRowMergeType.None))
        list.Add(New CellRow("Вид счета", _defFont, 0, 0, ContentAlignment.TopCenter, True, False, 2, _cellWidths(3), CellRowMergeType.None))
        list.Add(New CellRow("по данным бухгалтерского учета", _defFont, 0, 0, ContentAlignment.TopCenter, True, False, 0, _cellWidths(4), CellRowMergeType.None))
        list.Add(New CellRow("по данным банковских выписок", _defFont, 0, 0, ContentAlignment.TopCenter, True, False, 0, _cellWidths(5), CellRowMergeType.None))
        _table.Rows.Add(list)

        list = New List(Of CellRow)
        list.Add(New CellRow("1", _defFont, 0, 0, ContentAlignment.TopCenter, True, False, 0, _cellWidths(0), CellRowMergeType.None))
        list.Add(New CellRow("2", _defFont, 0, 0, ContentAlignment.TopCenter, True, False, 0, _cellWidths(1), CellRowMergeType.None))
        list.Add(New CellRow("3", _defFont, 0, 0, ContentAlignment.TopCenter, True, False, 0, _cellWidths(2), CellRowMergeType.None))
        list.Add(New CellRow("4", _defFont, 0, 0, ContentAlignment.TopCenter, True, False, 0, _cellWidths(3), CellRowMergeType.None))
        list.Add(New CellRow("5", _defFont, 0, 0, ContentAlignment.TopCenter, True, False, 0, _cellWidths(4), CellRowMergeType.None))
        list.Add(New CellRow("6", _defFont, 0, 0, ContentAlignment.TopCenter, True, False, 0, _cellWidths(5), CellRowMergeType.None))
        _table.Rows.Add(list)
    End Sub

    Private Sub AddSum(ByVal rows As IEnumerable(Of RepRow))
        Dim list As New List(Of CellRow)

        ' The label spans the first four columns, matching the summed widths.
        list.Add(New CellRow(_defFont, "Итого", 0, 0, ContentAlignment.MiddleLeft, True, 4, 0, _cellWidths(0) + _cellWidths(1) + _cellWidths(2) + _cellWidths(3)))

        ' Rows with a zero sum are ignored when checking currencies, so an empty account in
        ' another currency does not block the total.
        Dim data = rows.Where(Function(r) r.Sum <> 0)
        ' With more than one currency among non-zero rows, a single total would mix units, so both
        ' total cells stay empty.
        If data.GroupBy(Function(r) r.Valuta).Count() > 1 Then
            list.Add(New CellRow(String.Empty, _defFont, 0, 0, ContentAlignment.TopCenter, True, False, 0, _cellWidths(4), CellRowMergeType.None))
            list.Add(New CellRow(String.Empty, _defFont, 0, 0, ContentAlignment.TopCenter, True, False, 0, _cellWidths(5), CellRowMergeType.None))
        Else
            ' For example, rows of 100 usd, 0 eur and 20 usd give one group "usd" and print 120.00
            ' usd. The zero row adds nothing to the sum.
            Dim sum = rows.Sum(Function(r) r.Sum)
            Dim cur As RepRow = data.FirstOrDefault()
            Dim valuta As String = If(cur Is Nothing, String.Empty, " " & cur.Valuta)
            list.Add(New CellRow($"{sum:#,0.00}{valuta}", _defFont, 0, 0, ContentAlignment.TopCenter, True, False, 0, _cellWidths(4), CellRowMergeType.None))
            list.Add(New CellRow($"{sum:#,0.00}{valuta}", _defFont, 0, 0, ContentAlignment.TopCenter, True, False, 0, _cellWidths(5), CellRowMergeType.None))
        End If
        _table.Rows.Add(list)
    End Sub

    ''' <summary>
    ''' Converts each item into a RepRow. Personal items are read from their JSON; other items are
    ''' matched to a debtor account through item.bank.
    ''' </summary>
    Private Function GetRepRows(ByVal itemlist As List(Of ItemListDS.ItemListRow)) As List(Of RepRow)
        Dim result As New List(Of RepRow)

        For Each item As ItemListDS.ItemListRow In itemlist
            Dim row As New RepRow()
            If item.is_personal Then
                Dim propertyItem As PropertyItemsSerialization.AccountItem = JsonConvert.DeserializeObject(Of PropertyItemsSerialization.AccountItem)(item.json)
                ' Personal items with a non-zero sub-group are skipped entirely and produce no
                ' row.
                If propertyItem.AccountItemSubGroup <> 0 Then Continue For
                row.Name = item.name
                ' An account number of "-1" is treated as absent and the cell stays empty.
                If Not String.IsNullOrEmpty(propertyItem.AccountNumber) AndAlso propertyItem.AccountNumber <> "-1" Then row.AccNumber = propertyItem.AccountNumber
                If Not String.IsNullOrEmpty(propertyItem.ItemType) Then row.AccType = propertyItem.ItemType
                ' Balance is a string; if it does not parse, TryParse leaves Sum at 0.
                Double.TryParse(propertyItem.Balance, row.Sum)
                If Not (String.IsNullOrEmpty(propertyItem.CurrencyName) OrElse propertyItem.CurrencyName.Trim().ToLower() = DefaultVal) Then
                    row.Valuta = propertyItem.CurrencyName.Trim().ToLower()
                End If
            Else
                Dim acc As DeptorAccountDS.DeptorAccountRow = Nothing
                If (_accounts IsNot Nothing) AndAlso (Not item.IsbankNull()) AndAlso (item.bank <> Guid.Empty) Then
                    acc = _accounts.FirstOrDefault(Function(a) a.deptor_account_id = item.bank)
                End If
                If acc IsNot Nothing Then
                    Dim c As ContactDS.ContactRow = GetAccoutContact(acc)
                    If c IsNot Nothing Then
                        ' The bank name comes from the contact's short name when one is set,
                        ' otherwise from its last name.
                        row.Name = If(Not c.IsshortnameNull() AndAlso Not String.IsNullOrEmpty(c.shortname), c.shortname, c.lastname)
                    End If
                    If (Not acc.IsaccountNull()) AndAlso (Not String.IsNullOrEmpty(acc.account)) Then row.AccNumber = acc.account
                    If (Not acc.Isaccount_formNull()) AndAlso (Not String.IsNullOrEmpty(acc.account_form)) Then row.AccType = acc.account_form
                End If
                If Not item.Isitem_sumNull() Then
                    row.Sum = item.item_sum
                End If
                If (Not item.IsvalutaNull()) AndAlso (Not String.IsNullOrEmpty(item.valuta)) AndAlso (item.valuta.Trim().ToLower() <> DefaultVal) Then
                    row.Valuta = item.valuta.Trim().ToLower()
                End If
            End If
            ' The number is the item's position in the combined list, not in the result. Skipped
            ' personal items therefore leave gaps: if the second of three items is skipped, the
            ' rows are numbered 1 and 3.
            row.Number = itemlist.IndexOf(item) + 1
            result.Add(row)
        Next
        Return result

    End Function

    ''' <summary>
    ''' All string fields default to empty, so missing account or contact data prints as blank
    ''' cells.
    ''' </summary>
    Private Class RepRow
        Public Number As Integer
        Public Name As String = String.Empty
        Public AccNumber As String = String.Empty
        Public AccType As String = String.Empty
        Public [Sum] As Double
        Public Valuta As String = String.Empty
    End Class

    ''' <summary>
    ''' Returns Nothing when the account has no contact id. Otherwise it checks the cache first and
    ''' only queries ContactBO on a miss. A query that finds no contact caches nothing, so the next
    ''' lookup for that id queries again.
    ''' </summary>
    Private Function GetAccoutContact(ByVal acc As DeptorAccountDS.DeptorAccountRow) As ContactDS.ContactRow
        If acc.Isaccount_contact_idNull() OrElse acc.account_contact_id = Guid.Empty Then Return Nothing
        Dim contact As ContactDS.ContactRow = _contacts.FirstOrDefault(Function(c) c.contact_id = acc.account_contact_id)
        If contact Is Nothing Then
            Dim cts As ContactDS = ContactBO.GetById(acc.account_contact_id, Nothing, Nothing)
            If cts.Contact.Any() Then
                contact = cts.Contact(0)
                _contacts.Add(contact)
            End If
        End If
        Return contact
    End Function
End Class
