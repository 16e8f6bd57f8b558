' Builds two four-column report tables, one for incoming and one for outgoing mail of a single
' process id, and returns them as HtmlTable objects. In each class, GetTable creates the font and
' table, loads the mail rows, adds a header row, and then adds either one body row per record or
' one blank row. The fill helpers write into the _dt and _textFont fields that GetTable sets. So
' they are only valid after GetTable has assigned those fields. Each GetTable call starts a new
' table, so repeated calls do not add to an earlier result.
Option Strict Off
Option Explicit On

Imports OBVEVO.Reports.CS.ReportLib

''' <summary>
''' Table of incoming mail: received date, number, sender and document name.
''' </summary>
Public Class MailInTable
    ' ========================================== =========================================================
    Private Property _manProcId As Guid
    Private Property _textFont As Font
    Private Property _dt As HtmlTable
    ''' <summary>
    ''' Header captions in column order; index i pairs with columnWidth(i).
    ''' </summary>
    Private ReadOnly columnsValues As String() = New String() {"Получено", "№", "От кого", "Документ"}
    ''' <summary>
    ''' Widths passed to every cell of a column, so header and body cells of the same index line up;
    ''' four entries to match Columns = 4.
    ''' </summary>
    Private ReadOnly columnWidth As Single() = New Single() {76.25, 49.6, 233, 119.62}
    '==========================================================================================================
    Public Sub New(manProcId As Guid)
        _manProcId = manProcId
    End Sub
    ''' <summary>
    ''' Returns a table whose first row is always the header, so callers get at least two rows even
    ''' when there is no mail.
    ''' </summary>
    Public Function GetTable() As HtmlTable
        _textFont = New Font("Times New Roman", 10)
        _dt = New HtmlTable()
        _dt.Columns = 4
        Dim ds As Data.MailDS = Data.BO.Mail.MailInBO.GetByManProcId(_manProcId, Nothing)
        Dim nm As Data.BO.MailNumberMaskHelper = New Data.BO.MailNumberMaskHelper()
        ' The helper receives the whole MailIn table before any row is sorted or read; the sort
        ' below orders by _mail_no, not by the displayed mail_number text.
        nm.DoConvertMailNumberToLong(ds.MailIn, _manProcId)

        ' The header is added first so it stays row zero ahead of every data row.
        hdrFilling()
        If ds.MailIn.Any Then
            ' Newest date first; a null date maps to Date.MinValue and sinks to the end. Within
            ' one date, a null number maps to Long.MaxValue and comes first. Example: numbers 5,
            ' null and 12 on the same day give the order null, 12, 5.
            Dim lstDs As List(Of Data.MailDS.MailInRow) = ds.MailIn.OrderByDescending(Function(x) If(x.Isreceipt_dateNull(), Date.MinValue, x.receipt_date)). _
                ThenByDescending(Function(x) If(x.Is_mail_noNull(), Long.MaxValue, x._mail_no)).ToList
            topFilling(lstDs)
        Else
            ' An empty result still gets one blank body row under the header.
            noDateRowsFilling()
        End If

        Return _dt
    End Function
    Private Sub noDateRowsFilling()
        emptyRowFilling()
    End Sub
    ''' <summary>
    ''' Adds rows in list order, so the sort order above becomes the row order.
    ''' </summary>
    Private Sub topFilling(lst As List(Of Data.MailDS.MailInRow))
        For i = 0 To lst.Count - 1
            filling(lst(i))
        Next
    End Sub
    ''' <summary>
    ''' Builds one body row of exactly four cells; each null field becomes an empty string so a cell
    ''' is never skipped and the columns do not shift.
    ''' </summary>
    Private Sub filling(row As Data.MailDS.MailInRow)
        Dim lstRows As New List(Of CellRow)
        'Date
        If Not row.Isreceipt_dateNull Then
            ' The date is written as zero-padded day.month.four-digit year, e.g. day 5 of month 3
            ' gives "05.03." followed by the year.
            lstRows.Add(New CellRow(row.receipt_date.ToString("dd.MM.yyyy"), _textFont, 0, 0, ContentAlignment.TopLeft, True, False, 0, columnWidth(0)))
        Else
            lstRows.Add(New CellRow("", _textFont, 0, 0, ContentAlignment.TopLeft, True, False, 0, columnWidth(0)))
        End If
        'Number
        If Not row.Ismail_numberNull Then
            lstRows.Add(New CellRow(row.mail_number, _textFont, 0, 0, ContentAlignment.TopLeft, True, False, 0, columnWidth(1)))
        Else
            lstRows.Add(New CellRow("", _textFont, 0, 0, ContentAlignment.TopLeft, True, False, 0, columnWidth(1)))
        End If
        'From
        If Not row.IssenderNull Then
            lstRows.Add(New CellRow(row.sender, _textFont, 0, 0, ContentAlignment.TopLeft, True, False, 0, columnWidth(2)))
        Else
            lstRows.Add(New CellRow("", _textFont, 0, 0, ContentAlignment.TopLeft, True, False, 0, columnWidth(2)))
        End If
        'Document
        If Not row.Isdocument_nameNull Then
            lstRows.Add(New CellRow(row.document_name, _textFont, 0, 0, ContentAlignment.TopLeft, True, False, 0, columnWidth(3)))
        Else
            lstRows.Add(New CellRow("", _textFont, 0, 0, ContentAlignment.TopLeft, True, False, 0, columnWidth(3)))
        End If
        ' The four-cell list is added as one table row.
        _dt.Rows.Add(lstRows)
    End Sub
    ''' <summary>
    ''' Placeholder row with the same widths and body styling as a data row.
    ''' </summary>
    Private Sub emptyRowFilling()
        Dim lstRows As New List(Of CellRow)
        lstRows.Add(New CellRow("", _textFont, 0, 0, ContentAlignment.TopLeft, True, False, 0, columnWidth(0)))
        lstRows.Add(New CellRow("", _textFont, 0, 0, ContentAlignment.TopLeft, True, False, 0, columnWidth(1)))
        lstRows.Add(New CellRow("", _textFont, 0, 0, ContentAlignment.TopLeft, True, False, 0, columnWidth(2)))
        lstRows.Add(New CellRow("", _textFont, 0, 0, ContentAlignment.TopLeft, True, False, 0, columnWidth(3)))
        _dt.Rows.Add(lstRows)
    End Sub
    ''' <summary>
    ''' Header cells differ from body cells only in the third argument (1 instead of 0) and centred
    ''' alignment.
    ''' </summary>
    Private Sub hdrFilling()
        Dim lstRows As New List(Of CellRow)
        lstRows.Add(New CellRow(columnsValues(0), _textFont, 1, 0, ContentAlignment.TopCenter, True, False, 0, columnWidth(0)))
        lstRows.Add(New CellRow(columnsValues(1), _textFont, 1, 0, ContentAlignment.TopCenter, True, False, 0, columnWidth(1)))
        lstRows.Add(New CellRow(columnsValues(2), _textFont, 1, 0, ContentAlignment.TopCenter, True, False, 0, columnWidth(2)))
        lstRows.Add(New CellRow(columnsValues(3), _textFont, 1, 0, ContentAlignment.TopCenter, True, False, 0, columnWidth(3)))
        _dt.Rows.Add(lstRows)
    End Sub
End Class

''' <summary>
''' Outgoing-mail counterpart of MailInTable with the same layout and flow; it reads MailOut rows
''' and the send date instead of the receipt date.
''' </summary>
Public Class MailOutTable
    ' ========================================== =========================================================
    Private Property _manProcId As Guid
    Private Property _textFont As Font
    Private Property _dt As HtmlTable
    Private ReadOnly columnsValues As String() = New String() {"Отправлено", "№", "Кому", "Документ"}
    Private ReadOnly columnWidth As Single() = New Single() {76.25, 49.6, 233, 119.62}
    '==========================================================================================================
    Public Sub New(manProcId As Guid)
        _manProcId = manProcId
    End Sub
    ''' <summary>
    ''' Same steps as MailInTable.GetTable: new font and table, load rows, pass the rows to the
    ''' helper, add the header, then the body rows or one blank row.
    ''' </summary>
    Public Function GetTable() As HtmlTable
        _textFont = New Font("Times New Roman", 10)
        _dt = New HtmlTable()
        _dt.Columns = 4
        Dim ds As Data.MailOutDS = Data.BO.MailOutBO.GetByManProcId(_manProcId, Nothing)
        Dim nm As Data.BO.MailNumberMaskHelper = New Data.BO.MailNumberMaskHelper()
        nm.DoConvertMailNumberToLong(ds.MailOut, _manProcId)

        hdrFilling()
        If ds.MailOut.Any Then
            ' Sorted by send_date descending with nulls last, then by _mail_no descending with
            ' null numbers first within a date.
            Dim lstDs As List(Of Data.MailOutDS.MailOutRow) = ds.MailOut.OrderByDescending(Function(x) If(x.Issend_dateNull(), Date.MinValue, x.send_date)). _
                ThenByDescending(Function(x) If(x.Is_mail_noNull(), Long.MaxValue, x._mail_no)).ToList
            topFilling(lstDs)
        Else
            ' With no outgoing mail, the output is the header plus one empty row.
            noDateRowsFilling()
        End If

        Return _dt
    End Function
    Private Sub noDateRowsFilling()
        emptyRowFilling()
    End Sub
    Private Sub topFilling(lst As List(Of Data.MailOutDS.MailOutRow))
        For i = 0 To lst.Count - 1
            filling(lst(i))
        Next
    End Sub
    ''' <summary>
    ''' Always yields four cells in column order; null values become empty strings.
    ''' </summary>
    Private Sub filling(row As Data.MailOutDS.MailOutRow)
        Dim lstRows As New List(Of CellRow)
        'Date
        If Not row.Issend_dateNull Then
            ' Same dd.MM.yyyy format as the incoming table, so both tables show dates alike.
            lstRows.Add(New CellRow(row.send_date.ToString("dd.MM.yyyy"), _textFont, 0, 0, ContentAlignment.TopLeft, True, False, 0, columnWidth(0)))
        Else
            lstRows.Add(New CellRow("", _textFont, 0, 0, ContentAlignment.TopLeft, True, False, 0, columnWidth(0)))
        End If
        'Number
        If Not row.Ismail_numberNull Then
            lstRows.Add(New CellRow(row.mail_number, _textFont, 0, 0, ContentAlignment.TopLeft, True, False, 0, columnWidth(1)))
        Else
            lstRows.Add(New CellRow("", _textFont, 0, 0, ContentAlignment.TopLeft, True, False, 0, columnWidth(1)))
        End If
        'To
        If Not row.IssenderNull Then
            lstRows.Add(New CellRow(row.sender, _textFont, 0, 0, ContentAlignment.TopLeft, True, False, 0, columnWidth(2)))
        Else
            lstRows.Add(New CellRow("", _textFont, 0, 0, ContentAlignment.TopLeft, True, False, 0, columnWidth(2)))
        End If
        'Document
        If Not row.Isdocument_nameNull Then
            lstRows.Add(New CellRow(row.document_name, _textFont, 0, 0, ContentAlignment.TopLeft, True, False, 0, columnWidth(3)))
        Else
            lstRows.Add(New CellRow("", _textFont, 0, 0, ContentAlignment.TopLeft, True, False, 0, columnWidth(3)))
        End If
        _dt.Rows.Add(lstRows)
    End Sub
    Private Sub emptyRowFilling()
        Dim lstRows As New List(Of CellRow)
        lstRows.Add(New CellRow("", _textFont, 0, 0, ContentAlignment.TopLeft, True, False, 0, columnWidth(0)))
        lstRows.Add(New CellRow("", _textFont, 0, 0, ContentAlignment.TopLeft, True, False, 0, columnWidth(1)))
        lstRows.Add(New CellRow("", _textFont, 0, 0, ContentAlignment.TopLeft, True, False, 0, columnWidth(2)))
        lstRows.Add(New CellRow("", _textFont, 0, 0, ContentAlignment.TopLeft, True, False, 0, columnWidth(3)))
        _dt.Rows.Add(lstRows)
    End Sub
    ''' <summary>
    ''' Captions come from columnsValues by index, so reordering that array also reorders the
    ''' header.
    ''' </summary>
    Private Sub hdrFilling()
        Dim lstRows As New List(Of CellRow)
        lstRows.Add(New CellRow(columnsValues(0), _textFont, 1, 0, ContentAlignment.TopCenter, True, False, 0, columnWidth(0)))
        lstRows.Add(New CellRow(columnsValues(1), _textFont, 1, 0, ContentAlignment.TopCenter, True, False, 0, columnWidth(1)))
        lstRows.Add(New CellRow(columnsValues(2), _textFont, 1, 0, ContentAlignment.TopCenter, True, False, 0, columnWidth(2)))
        lstRows.Add(New CellRow(columnsValues(3), _textFont, 1, 0, ContentAlignment.TopCenter, True, False, 0, columnWidth(3)))
        _dt.Rows.Add(lstRows)
    End Sub
End Class
