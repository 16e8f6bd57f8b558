' Builds a five-column report table of one debtor's bank cards: a header row, then one numbered
' row for each non-virtual card, or a single row of dashes when the debtor has no cards.
' GetTableDebtorBankCards sets the shared font, column widths and table, adds the header and
' resets the counter to 1, then calls FillTableDebtorBankCards. That method loads the cards and
' appends rows to the same shared table. It reads only those shared fields, so it must run after
' GetTableDebtorBankCards has set them.
Imports Xceed.Grid.Fixed
Imports OBVEVO.Reports.CS.ReportLib.Office

Public Class DebtorCardsTable

    ''' <summary>
    ''' All state is Shared. Each build sets the debtor back to its own instance's, but two tables
    ''' built concurrently would share _dt and the row counter.
    ''' </summary>
    Private Shared Property _debtorId As Guid

    ''' <summary>
    ''' Number shown in the first column. It counts only the rows actually added, so if the second
    ''' card is virtual, the third card gets number 2.
    ''' </summary>
    Private Shared Property _numberRow As Integer
    Private Shared Property _dt As CS.ReportLib.DataTable
    Private Shared Property _textFont As Font
    ''' <summary>
    ''' Widths are indexed 0 to 4 by column, and each cell takes the width of its column, so header
    ''' and data rows line up.
    ''' </summary>
    Private Shared Property _arrayOfColumnWidth As Single()
    ''' <summary>
    ''' Debtor given to this instance. It is copied into the shared _debtorId at the start of each
    ''' build.
    ''' </summary>
    Private ReadOnly _ownDebtorId As Guid

    Public Sub New(ByVal debtorId As Guid)
        _ownDebtorId = debtorId
        _debtorId = debtorId
    End Sub

    Public Function GetTableDebtorBankCards() As CS.ReportLib.DataTable

        ' Restores the shared debtor from this instance, because constructing another instance
        ' after this one overwrites _debtorId.
        _debtorId = _ownDebtorId
        _textFont = New Font("Times New Roman", 10)
        _dt = New CS.ReportLib.DataTable()
        _dt.Columns = 5
        _arrayOfColumnWidth = New Single() {30.8, 111.2, 83.2, 155.9, 97.5}

        Dim cells As New List(Of CS.ReportLib.CellRow)

        cells.Add(New CS.ReportLib.CellRow("№ п/п", _textFont, 0, 0, ContentAlignment.MiddleCenter, True, False, 0, _arrayOfColumnWidth(0), CellRowMergeType.None))
        cells.Add(New CS.ReportLib.CellRow("Наименование кредитной организации", _textFont, 0, 0, ContentAlignment.MiddleCenter, True, False, 0, _arrayOfColumnWidth(1), CellRowMergeType.None))
        cells.Add(New CS.ReportLib.CellRow("Вид карты", _textFont, 0, 0, ContentAlignment.MiddleCenter, True, False, 0, _arrayOfColumnWidth(2), CellRowMergeType.None))
        cells.Add(New CS.ReportLib.CellRow("Номер карты", _textFont, 0, 0, ContentAlignment.MiddleCenter, True, False, 0, _arrayOfColumnWidth(3), CellRowMergeType.None))
        cells.Add(New CS.ReportLib.CellRow("Срок действия карты", _textFont, 0, 0, ContentAlignment.MiddleCenter, True, False, 0, _arrayOfColumnWidth(4), CellRowMergeType.None))

        _dt.Rows.Add(cells)

        ' The header row is not counted, so the first card row is numbered 1 on every build.
        _numberRow = 1

        FillTableDebtorBankCards()

        Return _dt
    End Function

    Private Shared Sub FillTableDebtorBankCards()
        Dim debtorBankCardDS As OBVEVO.Data.DebtorBankCardDS = OBVEVO.Data.BO.DebtorBankCardBO.GetByDebtorId(_debtorId)
        Dim cells As List(Of CS.ReportLib.CellRow)

        ' The placeholder row is added only when the debtor has no cards at all. If every card is
        ' virtual, the loop adds nothing and the table holds just the header.
        If debtorBankCardDS.DebtorBankCard.Count = 0 Then
            cells = New List(Of CS.ReportLib.CellRow) From {New CS.ReportLib.CellRow("-", _textFont, 0, 0, ContentAlignment.TopCenter, True, False, 0, _arrayOfColumnWidth(0), CellRowMergeType.None), _
                                   New CS.ReportLib.CellRow("-", _textFont, 0, 0, ContentAlignment.TopCenter, True, False, 0, _arrayOfColumnWidth(1), CellRowMergeType.None), _
                                   New CS.ReportLib.CellRow("-", _textFont, 0, 0, ContentAlignment.TopCenter, True, False, 0, _arrayOfColumnWidth(2), CellRowMergeType.None), _
                                   New CS.ReportLib.CellRow("-", _textFont, 0, 0, ContentAlignment.TopCenter, True, False, 0, _arrayOfColumnWidth(3), CellRowMergeType.None), _
                                   New CS.ReportLib.CellRow("-", _textFont, 0, 0, ContentAlignment.TopCenter, True, False, 0, _arrayOfColumnWidth(4), CellRowMergeType.None)}
            _dt.Rows.Add(cells)
        Else
            For Each cardRow As Data.DebtorBankCardDS.DebtorBankCardRow In debtorBankCardDS.DebtorBankCard
                If Not cardRow.is_virtual Then
                    cells = New List(Of CS.ReportLib.CellRow) From {New CS.ReportLib.CellRow(_numberRow.ToString, _textFont, 0, 0, ContentAlignment.TopCenter, True, False, 0, _arrayOfColumnWidth(0), CellRowMergeType.None), _
                                           New CS.ReportLib.CellRow(cardRow.bank_name, _textFont, 0, 0, ContentAlignment.TopLeft, True, False, 0, _arrayOfColumnWidth(1), CellRowMergeType.None), _
                                           New CS.ReportLib.CellRow(String.Empty, _textFont, 0, 0, ContentAlignment.TopRight, True, False, 0, _arrayOfColumnWidth(2), CellRowMergeType.None), _
                                           New CS.ReportLib.CellRow(cardRow.card_num, _textFont, 0, 0, ContentAlignment.TopCenter, True, False, 0, _arrayOfColumnWidth(3), CellRowMergeType.None), _
                                           New CS.ReportLib.CellRow(cardRow.card_exp_date, _textFont, 0, 0, ContentAlignment.TopCenter, True, False, 0, _arrayOfColumnWidth(4), CellRowMergeType.None)}
                    _dt.Rows.Add(cells)
                    ' Advanced only after a row has been added, which keeps the numbering
                    ' continuous across skipped virtual cards.
                    _numberRow = _numberRow + 1
                End If
            Next
        End If

    End Sub

End Class
