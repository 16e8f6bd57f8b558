using System.Collections.Generic;
using System.Data;
using OBVEVO.SharpUtils.AsyncSearch;
using Xunit;

/// <summary>Searching a lookup's rows for a text fragment.</summary>
public class SynchronousSearcherTests
{
    static DataTable Contacts()
    {
        var table = new DataTable();
        table.Columns.Add("name");
        table.Columns.Add("inn");
        table.Rows.Add("Иванов", "7701");
        table.Rows.Add("Петров 77", "7702");
        table.Rows.Add("Сидоров", "5001");
        return table;
    }

    static List<DataRow> Found(SynchronousSearcher searcher, string text)
    {
        var rows = new List<DataRow>();
        foreach (List<DataRow> batch in searcher.Find(text))
            rows.AddRange(batch);
        return rows;
    }

    [Fact]
    public void A_searcher_given_only_rows_searches_the_first_column()
    {
        var table = Contacts();
        Assert.Equal(new[] { table.Rows[1] }, Found(new SynchronousSearcher(table.Rows), "петров"));
    }

    [Fact]
    public void A_row_matching_in_two_columns_is_found_once()
    {
        var table = Contacts();
        var searcher = new SynchronousSearcher();
        searcher.LoadRows(table.Rows, new List<string> { "name", "inn" });
        Assert.Equal(new[] { table.Rows[0], table.Rows[1] }, Found(searcher, "77"));
    }
}
