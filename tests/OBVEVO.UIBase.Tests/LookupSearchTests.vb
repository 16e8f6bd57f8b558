Imports OBVEVO.Common.CS.UI.Grids
Imports OBVEVO.UIBase.Lookup
Imports OBVEVO.UIBase.Lookup.Searcher

''' <summary>
''' The search box of a lookup: the words typed are looked for in the filter's columns of its rows.
''' </summary>
Public Class LookupSearchTests

    ''' <summary>A filter over fixed rows, as the program's filters are over their tables.</summary>
    Private Class ContactsFilter
        Inherits LookupFilter

        Public Sub New()
            Title = "Контрагенты"
            Columns = {New ColumnInfo("name", "Наименование", 200, True, True), New ColumnInfo("inn", "ИНН", 100, True, True)}
        End Sub

        Public Overrides Function LoadData() As DataTable
            Dim table As New DataTable()
            table.Columns.Add("name")
            table.Columns.Add("inn")
            table.Rows.Add("ООО Ромашка", "7701000001")
            table.Rows.Add("ИП Иванов", "7702000002")
            table.Rows.Add("ИП Иванова", "5001000003")
            Return table
        End Function
    End Class

    Private Shared Function Search(text As String) As List(Of String)
        Dim searcher As New LookupDataBaseSearcher()
        searcher.LoadDataSearch(New ContactsFilter())
        Dim found As New List(Of String)
        For Each part In searcher.Find(text)
            ' The first part is the loaded table with its source rows; the others are the matches.
            If TypeOf part Is KeyValuePair(Of DataTable, ArrayList) Then Continue For
            found.AddRange(DirectCast(part, IEnumerable(Of KeyValuePair(Of DataRow, DataRow))).Select(Function(p) CStr(p.Key("name"))))
        Next
        Return found
    End Function

    <Fact>
    Public Sub EveryWordMustBeFoundInSomeColumn()
        Assert.Equal({"ИП Иванов", "ИП Иванова"}, Search("иванов"))
        ' "иванов" in the name and "77" in the INN of the same row.
        Assert.Equal({"ИП Иванов"}, Search("Иванов 77"))
        Assert.Empty(Search("петров"))
    End Sub

End Class
