/*
 * Form contract for Excel export: get data, confirm with a JSON string, or close.
 */
namespace GARTARO.Data.CS.Documents.ExportExcel
{
    public interface IExportExcelProps
    {
        string GetData();
        void OkForm(string json);
        void CloseForm();
    }
}
