' Builds two report tables for one outgoing letter. The first is a single 14-cell row holding the
' postal track number, one character per cell. The second is an inventory of the letter's
' contents. The inventory lists the letter's own document first, with its declared value, then
' every file in the letter's folder by name, and stores the item count in InventorySubjectsCount.
' GetCurrentFilesPath finds the letter's folder, creating it if needed, and GetDocuments fills the
' shared documents list from it; GetInventoryTable then reads that list.
Imports Xceed.Grid.Fixed
Imports OBVEVO.Reports.CS.ReportLib.Office

Partial Public Class InventoryTable

    ''' <summary>
    ''' Shared across instances, so it holds the files of whichever letter was most recently passed
    ''' to GetDocuments. GetInventoryTable fills it just before reading it.
    ''' </summary>
    Private Shared documents As List(Of String)
    ''' <summary>
    ''' Set only by GetInventoryTable, and zero until that call.
    ''' </summary>
    Public InventorySubjectsCount As Integer

    ''' <summary>
    ''' The letter this table lists, one per instance.
    ''' </summary>
    Private outLetter As OBVEVO.Data.MailOutDS.MailOutRow

    Public Sub New(ByVal mailOutRow As OBVEVO.Data.MailOutDS.MailOutRow)
        outLetter = mailOutRow
    End Sub

    Public Function GetPostNumberTable() As CS.ReportLib.DataTable
        Dim innerFont As New Font("Times New Roman", 8.5)

        Dim dt As New CS.ReportLib.DataTable
        Dim numberString As String = outLetter.post_track_number
        Dim len = numberString.Length

        Dim cells As New List(Of CS.ReportLib.CellRow)

        ' An empty track number still yields 14 blank cells, so the row always has the width of
        ' the 14-column grid.
        If len = 0 Then
            For i As Integer = 0 To 13
                cells.Add(New CS.ReportLib.CellRow(String.Empty, _
                              innerFont, 0, 0, ContentAlignment.MiddleCenter, _
                              True, False, 0, 12.3, CellRowMergeType.None))
            Next
        Else
            ' One cell per character. For example, a 10-character number fills cells 0 to 9 and
            ' cells 10 to 13 are then padded blank. A number longer than 14 characters gets one
            ' cell per character and no padding.
            For i As Integer = 0 To len - 1
                cells.Add(New CS.ReportLib.CellRow(numberString(i), _
                              innerFont, 0, 0, ContentAlignment.MiddleCenter, _
                              True, False, 0, 12.3, CellRowMergeType.None))
            Next
            If len < 14 Then
                For i As Integer = len To 13
                    cells.Add(New CS.ReportLib.CellRow(String.Empty, _
                                            innerFont, 0, 0, ContentAlignment.MiddleCenter, _
                                            True, False, 0, 12.3, CellRowMergeType.None))
                Next
            End If

        End If
        dt.Rows.Add(cells)
        dt.Columns = 14
        Return dt
    End Function

    Public Function GetInventoryTable() As CS.ReportLib.DataTable
        Dim innerFont As New Font("Times New Roman", 8.5)
        Dim dt As New CS.ReportLib.DataTable
        Dim cells As New List(Of CS.ReportLib.CellRow)

        '№№ п/п	Наименование предметов	Количество предметов	Объявленная ценность, руб.
        cells.Add(New CS.ReportLib.CellRow("№№ п/п", innerFont, 0, 0, ContentAlignment.MiddleCenter, True, False, 0, 37.2, CellRowMergeType.None))
        cells.Add(New CS.ReportLib.CellRow("Наименование предметов", innerFont, 0, 0, ContentAlignment.MiddleCenter, True, False, 0, 121.1, CellRowMergeType.None))
        cells.Add(New CS.ReportLib.CellRow("Количество предметов", innerFont, 0, 0, ContentAlignment.MiddleCenter, True, False, 0, 55.9, CellRowMergeType.None))
        cells.Add(New CS.ReportLib.CellRow("Объявленная ценность, руб.", innerFont, 0, 0, ContentAlignment.MiddleCenter, True, False, 0, 61.0, CellRowMergeType.None))
        dt.Rows.Add(cells)

        ' Must run before the loop below, which reads the shared list this call fills. It also
        ' creates the letter folder when it is absent.
        GetDocuments(GetCurrentFilesPath(outLetter.manproc_id, outLetter.mail_id))

        Dim rowNumber As Integer = 1
        cells = New List(Of CS.ReportLib.CellRow)
        ' Row 1 is always the letter's own document, with quantity 1 and the declared amount. The
        ' folder files follow from row 2.
        cells.Add(New CS.ReportLib.CellRow(rowNumber, innerFont, 0, 0, ContentAlignment.MiddleCenter, True, False, 0, 37.2, CellRowMergeType.None))
        cells.Add(New CS.ReportLib.CellRow(outLetter.document_name, innerFont, 0, 0, ContentAlignment.MiddleCenter, True, False, 0, 121.1, CellRowMergeType.None))
        cells.Add(New CS.ReportLib.CellRow(1, innerFont, 0, 0, ContentAlignment.MiddleCenter, True, False, 0, 55.9, CellRowMergeType.None))

        cells.Add(New CS.ReportLib.CellRow(outLetter.declared_amount.ToString(), innerFont, 0, 0, ContentAlignment.MiddleCenter, True, False, 0, 61.0, CellRowMergeType.None))

        dt.Rows.Add(cells)

        For Each doc As String In documents
            rowNumber += 1
            cells = New List(Of CS.ReportLib.CellRow)
            cells.Add(New CS.ReportLib.CellRow(rowNumber, innerFont, 0, 0, ContentAlignment.MiddleCenter, True, False, 0, 37.2, CellRowMergeType.None))
            cells.Add(New CS.ReportLib.CellRow(doc, innerFont, 0, 0, ContentAlignment.MiddleCenter, True, False, 0, 121.1, CellRowMergeType.None))
            cells.Add(New CS.ReportLib.CellRow(1, innerFont, 0, 0, ContentAlignment.MiddleCenter, True, False, 0, 55.9, CellRowMergeType.None))
            ' Only the first row carries a declared value; the cells for the enclosed files stay
            ' empty.
            cells.Add(New CS.ReportLib.CellRow(String.Empty, innerFont, 0, 0, ContentAlignment.MiddleCenter, True, False, 0, 61.0, CellRowMergeType.None))
            dt.Rows.Add(cells)
        Next
        ' Adds one for the letter's own row; for example, three files give 4.
        InventorySubjectsCount = documents.Count + 1
        dt.Columns = 4

        Return dt
    End Function

    ''' <summary>
    ''' Returns the full path of the folder named after the letter id inside the procedure's
    ''' "Исходящие" folder. Because a missing folder is created here, the later GetFiles call finds
    ''' an existing directory.
    ''' </summary>
    Public Shared Function GetCurrentFilesPath(manProcID As Guid, mailID As Guid) As String
        Dim currentFilesPath As String
        Dim path As String = IO.Path.Combine(OBVEVO.Data.BO.FileStorageBO.CreateCorespondenceFolder(manProcID), "Исходящие")
        Dim dInfo As New IO.DirectoryInfo(path)
        ' GetDirectories uses the id as a search pattern, and FirstOrDefault then requires an
        ' exact name match.
        Dim di As IO.DirectoryInfo = dInfo.GetDirectories(mailID.ToString()).FirstOrDefault(Function(x) x.Name = mailID.ToString())

        If di Is Nothing Then
            dInfo.CreateSubdirectory(mailID.ToString())
            currentFilesPath = IO.Path.Combine(path, mailID.ToString())
        Else
            currentFilesPath = di.FullName
        End If
        Return currentFilesPath
    End Function

    ''' <summary>The files put into the letter (the documents of its folder), by name.</summary>
    Private Shared Sub GetDocuments(ByVal folder As String)
        ' Reads only files at the top level of the folder, drops their paths and sorts the names
        ' with the default string comparer.
        documents = IO.Directory.GetFiles(folder).Select(Function(file) IO.Path.GetFileName(file)).OrderBy(Function(name) name).ToList()
    End Sub

End Class
