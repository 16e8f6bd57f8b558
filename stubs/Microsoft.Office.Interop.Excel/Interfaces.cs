// Stand-in for the Excel primary interop assembly (Microsoft.Office.Interop.Excel): the COM
// interfaces of Excel's object model, with only the members the callers use. They are [ComImport]
// like the real ones; variants are dynamic, as in embedded interop types. The classes in Workbook.cs
// implement them over workbooks kept in memory.
using System.Runtime.InteropServices;

namespace Microsoft.Office.Interop.Excel
{
    [ComImport, Guid("53a32b2b-ebd0-0a6b-6d8d-39888fad461b"), CoClass(typeof(ApplicationClass))]
    public interface Application
    {
        Workbooks Workbooks { get; }
        Workbook ActiveWorkbook { get; }
        dynamic ActiveSheet { get; }
        bool Visible { get; set; }
        bool DisplayAlerts { get; set; }
        bool ScreenUpdating { get; set; }
        Window ActiveWindow { get; }
        Microsoft.Office.Core.LanguageSettings LanguageSettings { get; }
        void Quit();
    }
    [ComImport, Guid("1bcc171b-1779-b352-7771-fc272f5d341c")]
    public interface Workbooks
    {
        int Count { get; }
        Workbook Add([Optional] object Template);
        Workbook Open(string Filename, [Optional] object UpdateLinks, [Optional] object ReadOnly, [Optional] object Format, [Optional] object Password, [Optional] object WriteResPassword, [Optional] object IgnoreReadOnlyRecommended, [Optional] object Origin, [Optional] object Delimiter, [Optional] object Editable, [Optional] object Notify, [Optional] object Converter, [Optional] object AddToMru, [Optional] object Local, [Optional] object CorruptLoad);
        void Close();
    }
    [ComImport, Guid("d3f83882-34c4-4840-2dd0-1a387b80a2ec"), CoClass(typeof(WorkbookClass))]
    public interface Workbook
    {
        string FullName { get; }
        Sheets Worksheets { get; }
        Sheets Sheets { get; }
        dynamic ActiveSheet { get; }
        Names Names { get; }
        bool Saved { get; set; }
        void Save();
        void SaveAs([Optional] object Filename, [Optional] object FileFormat, [Optional] object Password, [Optional] object WriteResPassword, [Optional] object ReadOnlyRecommended, [Optional] object CreateBackup, [Optional] XlSaveAsAccessMode AccessMode, [Optional] object ConflictResolution, [Optional] object AddToMru, [Optional] object TextCodepage, [Optional] object TextVisualLayout, [Optional] object Local);
        void Close([Optional] object SaveChanges, [Optional] object Filename, [Optional] object RouteWorkbook);
        void Activate();
    }
    [ComImport, Guid("744236b6-d920-7b2c-cd27-fc917eb43fa8")]
    public interface Sheets : System.Collections.IEnumerable
    {
        int Count { get; }
        [System.Runtime.CompilerServices.IndexerName("_Default")] dynamic this[object Index] { get; }
        dynamic Item(object Index);
        dynamic Add([Optional] object Before, [Optional] object After, [Optional] object Count, [Optional] object Type);
    }
    [ComImport, Guid("39cc648a-8ddd-1221-fcc2-c66a0ab4f8f8")]
    public interface Worksheet
    {
        string Name { get; set; }
        Range Cells { get; }
        Range Range { get; }
        Range Columns { get; }
        Range Rows { get; }
        Range get_Range(object Cell1, [Optional] object Cell2);
        Range UsedRange { get; }
        void Activate();
        void Delete();
    }
    [ComImport, Guid("7bd72dea-6456-b659-f553-238cdc50c459")]
    public interface Range
    {
        dynamic this[object RowIndex, [Optional] object ColumnIndex] { get; set; }
        dynamic Value { get; set; }
        dynamic Value2 { get; set; }
        string Text { get; }
        dynamic Formula { get; set; }
        int Row { get; }
        int Column { get; }
        Worksheet Worksheet { get; }
        int Count { get; }
        Range Cells { get; }
        Range Rows { get; }
        Range Columns { get; }
        Range EntireColumn { get; }
        Range EntireRow { get; }
        dynamic HorizontalAlignment { get; set; }
        dynamic VerticalAlignment { get; set; }
        dynamic NumberFormat { get; set; }
        dynamic ColumnWidth { get; set; }
        dynamic RowHeight { get; set; }
        dynamic WrapText { get; set; }
        Borders Borders { get; }
        Font Font { get; }
        Interior Interior { get; }
        Characters Characters { get; }
        dynamic Merge([Optional] object Across);
        dynamic AutoFit();
        dynamic Select();
    }
    [ComImport, Guid("4b8e0d57-3c07-4f35-9d3e-6f2a8f1c5b21")]
    public interface Characters
    {
        Characters this[[Optional] object Start, [Optional] object Length] { get; }
        Font Font { get; }
    }
    [ComImport, Guid("e472191e-2d8f-3802-565e-2e18138a3c69")]
    public interface Borders
    {
        dynamic LineStyle { get; set; }
        dynamic Weight { get; set; }
        dynamic Color { get; set; }
    }
    [ComImport, Guid("9b9854b7-44ce-33bc-5001-65857256647f")]
    public interface Font
    {
        dynamic Bold { get; set; }
        dynamic Italic { get; set; }
        dynamic Size { get; set; }
        dynamic Name { get; set; }
        dynamic Color { get; set; }
    }
    [ComImport, Guid("76f97a10-e9c7-1a08-90d3-ff21da2a8d9e")]
    public interface Interior
    {
        dynamic Color { get; set; }
    }
    [ComImport, Guid("be598fa2-5bf6-fb8f-1470-57ecdf91c22e")]
    public interface Window
    {
        bool DisplayGridlines { get; set; }
        string Caption { get; set; }
        dynamic Zoom { get; set; }
    }
    [ComImport, Guid("9f3ce17c-b162-be8e-0f3d-989b89da5289")]
    public interface Name
    {
        string Name { get; }
        Range RefersToRange { get; }
    }
    [ComImport, Guid("672224f4-9aef-810f-58e6-ed2768ca158d")]
    public interface Names : System.Collections.IEnumerable
    {
        int Count { get; }
        Name Item([Optional] object Index, [Optional] object IndexLocal, [Optional] object RefersTo);
        Name Add([Optional] object Name, [Optional] object RefersTo);
    }
}
