namespace GARTARO.Data.CS.Documents.ExportExcel
{
    /// <summary>
    /// One row as cell values, in column order.
    /// </summary>
    public interface IExportExcelRow
    {
        object[] GetExcelRow();
    }

    /// <summary>
    /// Form properties pass data as strings; OkForm takes JSON.
    /// </summary>
    public interface IExportExcelProps
    {
        string GetData();
        void OkForm(string json);
        void CloseForm();
    }
}
