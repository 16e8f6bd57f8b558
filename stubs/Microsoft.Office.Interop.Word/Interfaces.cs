// Stand-in for the Word primary interop assembly (Microsoft.Office.Interop.Word): the COM
// interfaces of Word's object model, with only the members the callers use. They are [ComImport]
// like the real ones, so callers may leave out "ref" and optional arguments; the classes in
// Document.cs implement them over a document kept in memory.
using System.Runtime.InteropServices;

namespace Microsoft.Office.Interop.Word
{
    [ComImport, Guid("56b062b2-fcf5-44a6-af09-b61ee0bc9a83")]
    public interface _Application
    {
        Documents Documents { get; }
        bool Visible { get; set; }
        void Quit([Optional] ref object SaveChanges, [Optional] ref object OriginalFormat, [Optional] ref object RouteDocument);
    }
    [ComImport, Guid("319d6839-31ae-2ba5-cfd7-d7d14a6b08e8"), CoClass(typeof(ApplicationClass))]
    public interface Application : _Application
    {
        Microsoft.Office.Core.CommandBars CommandBars { get; }
        Document ActiveDocument { get; }
        Selection Selection { get; }
        bool ScreenUpdating { get; set; }
        WdAlertLevel DisplayAlerts { get; set; }
        Window ActiveWindow { get; }
        Template NormalTemplate { get; }
        Options Options { get; }
        WdWindowState WindowState { get; set; }
        string Version { get; }
        string Name { get; }
        void Activate();
    }
    [ComImport, Guid("c9dbde4e-350f-04c4-bf58-b88b4094ef4a")]
    public interface Documents
    {
        int Count { get; }
        Document Item(ref object Index);
        Document Open(ref object FileName, [Optional] ref object ConfirmConversions, [Optional] ref object ReadOnly, [Optional] ref object AddToRecentFiles, [Optional] ref object PasswordDocument, [Optional] ref object PasswordTemplate, [Optional] ref object Revert, [Optional] ref object WritePasswordDocument, [Optional] ref object WritePasswordTemplate, [Optional] ref object Format, [Optional] ref object Encoding, [Optional] ref object Visible, [Optional] ref object OpenAndRepair, [Optional] ref object DocumentDirection, [Optional] ref object NoEncodingDialog, [Optional] ref object XMLTransform);
        Document Add([Optional] ref object Template, [Optional] ref object NewTemplate, [Optional] ref object DocumentType, [Optional] ref object Visible);
        void Close([Optional] ref object SaveChanges, [Optional] ref object OriginalFormat, [Optional] ref object RouteDocument);
    }
    [ComImport, Guid("0002096b-0000-0000-c000-000000000046")]
    public interface _Document
    {
        void Repaginate();
        int ComputeStatistics(WdStatistic Statistic, [Optional] ref object IncludeFootnotesAndEndnotes);
        void Close([Optional] ref object SaveChanges, [Optional] ref object OriginalFormat, [Optional] ref object RouteDocument);
    }
    [ComImport, Guid("cac93ca7-2812-55e7-cf9f-1982cef9a335")]
    public interface Document : _Document
    {
        string FullName { get; }
        string Name { get; }
        string Path { get; }
        bool Saved { get; set; }
        Range Content { get; }
        Fields Fields { get; }
        Bookmarks Bookmarks { get; }
        Tables Tables { get; }
        Window ActiveWindow { get; }
        Application Application { get; }
        Range Range([Optional] ref object Start, [Optional] ref object End);
        void Activate();
        void Save();
        void Unprotect([Optional] ref object Password);
        void Protect(WdProtectionType Type, [Optional] ref object NoReset, [Optional] ref object Password, [Optional] ref object UseIRM, [Optional] ref object EnforceStyleLock);
        void SaveAs([Optional] ref object FileName, [Optional] ref object FileFormat, [Optional] ref object LockComments, [Optional] ref object Password, [Optional] ref object AddToRecentFiles, [Optional] ref object WritePassword, [Optional] ref object ReadOnlyRecommended, [Optional] ref object EmbedTrueTypeFonts, [Optional] ref object SaveNativePictureFormat, [Optional] ref object SaveFormsData, [Optional] ref object SaveAsAOCELetter, [Optional] ref object Encoding, [Optional] ref object InsertLineBreaks, [Optional] ref object AllowSubstitutions, [Optional] ref object LineEnding, [Optional] ref object AddBiDiMarks);
        void SaveAs2([Optional] ref object FileName, [Optional] ref object FileFormat, [Optional] ref object LockComments, [Optional] ref object Password, [Optional] ref object AddToRecentFiles, [Optional] ref object WritePassword, [Optional] ref object ReadOnlyRecommended, [Optional] ref object EmbedTrueTypeFonts, [Optional] ref object SaveNativePictureFormat, [Optional] ref object SaveFormsData, [Optional] ref object SaveAsAOCELetter, [Optional] ref object Encoding, [Optional] ref object InsertLineBreaks, [Optional] ref object AllowSubstitutions, [Optional] ref object LineEnding, [Optional] ref object AddBiDiMarks, [Optional] ref object CompatibilityMode);
    }
    [ComImport, Guid("d16346b4-66fe-1b00-739d-7922af155827")]
    public interface Range
    {
        string Text { get; set; }
        int Start { get; set; }
        int End { get; set; }
        Fields Fields { get; }
        Tables Tables { get; }
        Font Font { get; }
        int Bold { get; set; }
        int Italic { get; set; }
        InlineShapes InlineShapes { get; }
        Find Find { get; }
        Words Words { get; }
        Cells Cells { get; }
        Rows Rows { get; }
        ParagraphFormat ParagraphFormat { get; }
        void InsertAfter(string Text);
        void InsertBefore(string Text);
        void Select();
        object Delete([Optional] ref object Unit, [Optional] ref object Count);
        void InsertFile(string FileName, [Optional] ref object Range, [Optional] ref object ConfirmConversions, [Optional] ref object Link, [Optional] ref object Attachment);
        void InsertBreak([Optional] ref object Type);
        Characters Characters { get; }
        Range GoTo([Optional] ref object What, [Optional] ref object Which, [Optional] ref object Count, [Optional] ref object Name);
        object EndOf([Optional] ref object Unit, [Optional] ref object Extend);
    }
    [ComImport, Guid("0a4b4a5c-5d3e-4f35-9c1e-1f6d6c2b7a10")]
    public interface Characters
    {
        int Count { get; }
    }
    [ComImport, Guid("eb2f4b6b-f2c4-bb5c-f407-0e546c6ccd3e")]
    public interface Words : System.Collections.IEnumerable
    {
        int Count { get; }
    }
    [ComImport, Guid("75c214a2-c951-c269-9c00-7138d3d56819")]
    public interface Field
    {
        Range Code { get; set; }
        Range Result { get; set; }
        WdFieldType Type { get; }
        bool ShowCodes { get; set; }
        void Select();
        void Delete();
        void Unlink();
        bool Update();
    }
    [ComImport, Guid("8083c33a-67fd-320e-2e90-78c717af2ac6")]
    public interface Fields : System.Collections.IEnumerable
    {
        int Count { get; }
        Field Item(int Index);
        Field Add(Range Range, [Optional] ref object Type, [Optional] ref object Text, [Optional] ref object PreserveFormatting);
    }
    [ComImport, Guid("353c3210-ff9c-1b8a-1d4f-34265be2cfbb")]
    public interface Bookmark
    {
        string Name { get; }
        Range Range { get; }
        int Start { get; set; }
        int End { get; set; }
        void Select();
        void Delete();
    }
    [ComImport, Guid("917f91f6-bada-3dbb-5243-9a39decc369d")]
    public interface Bookmarks : System.Collections.IEnumerable
    {
        int Count { get; }
        WdBookmarkSortBy DefaultSorting { get; set; }
        bool ShowHidden { get; set; }
        Bookmark Item(ref object Index);
        bool Exists(string Name);
        Bookmark Add(string Name, [Optional] ref object Range);
    }
    [ComImport, Guid("b89e6122-7de0-d7c6-dc13-66a664f60603")]
    public interface Table
    {
        Range Range { get; }
        Rows Rows { get; }
        Columns Columns { get; }
        Borders Borders { get; }
        bool AllowAutoFit { get; set; }
        float TopPadding { get; set; }
        float BottomPadding { get; set; }
        Cell Cell(int Row, int Column);
        void Delete();
    }
    [ComImport, Guid("f194bdcb-7c79-b182-c4fc-07fafe50cdb2")]
    public interface Tables : System.Collections.IEnumerable
    {
        int Count { get; }
        Table Item(int Index);
        Table Add(Range Range, int NumRows, int NumColumns, [Optional] ref object DefaultTableBehavior, [Optional] ref object AutoFitBehavior);
    }
    [ComImport, Guid("fce5d7dc-3d40-14b6-22e2-4fc53ef17c88")]
    public interface Row
    {
        int Index { get; }
        Cells Cells { get; }
        Range Range { get; }
        void Delete();
    }
    [ComImport, Guid("6cdefd24-c277-d3ac-c421-d578c36d9309")]
    public interface Rows : System.Collections.IEnumerable
    {
        int Count { get; }
        Row Item(int Index);
        Row Add([Optional] ref object BeforeRow);
    }
    [ComImport, Guid("4c06eba6-1765-0e9c-1b09-2eac0368a233")]
    public interface Columns
    {
        int Count { get; }
    }
    [ComImport, Guid("feee7bc7-6b5e-fe00-21eb-ef7883ebb1e9")]
    public interface Cell
    {
        Range Range { get; }
        int RowIndex { get; }
        int ColumnIndex { get; }
        Borders Borders { get; }
        float Width { get; set; }
        float TopPadding { get; set; }
        float BottomPadding { get; set; }
        WdCellVerticalAlignment VerticalAlignment { get; set; }
        void Merge(Cell MergeTo);
    }
    [ComImport, Guid("7b752b65-8ea7-e76c-2d00-d9ee480753ae")]
    public interface Cells : System.Collections.IEnumerable
    {
        int Count { get; }
        Cell Item(int Index);
    }
    [ComImport, Guid("f47fd0de-2aa4-5ed0-30ff-66ab10282e6b")]
    public interface Borders
    {
        WdLineStyle OutsideLineStyle { get; set; }
        WdLineStyle InsideLineStyle { get; set; }
        WdColor OutsideColor { get; set; }
        Border Item(WdBorderType Index);
    }
    [ComImport, Guid("587801c6-b8a2-d36e-014b-a07103572987")]
    public interface Border
    {
        WdLineStyle LineStyle { get; set; }
    }
    [ComImport, Guid("8d005a85-d8a8-5abd-5416-aa5377e5fbf0")]
    public interface Font
    {
        int Bold { get; set; }
        int Italic { get; set; }
        float Size { get; set; }
        string Name { get; set; }
        WdColor Color { get; set; }
        Borders Borders { get; }
    }
    [ComImport, Guid("79987828-d019-93f5-328f-bf14867a3509")]
    public interface ParagraphFormat
    {
        WdParagraphAlignment Alignment { get; set; }
    }
    [ComImport, Guid("21c7dab5-5e2d-719e-7a1e-a14d6cb489e0")]
    public interface Find
    {
        string Text { get; set; }
        Replacement Replacement { get; }
        bool Forward { get; set; }
        WdFindWrap Wrap { get; set; }
        bool Format { get; set; }
        bool MatchCase { get; set; }
        bool MatchWholeWord { get; set; }
        bool MatchWildcards { get; set; }
        bool MatchSoundsLike { get; set; }
        bool MatchAllWordForms { get; set; }
        void ClearFormatting();
        bool Execute([Optional] ref object FindText, [Optional] ref object MatchCase, [Optional] ref object MatchWholeWord, [Optional] ref object MatchWildcards, [Optional] ref object MatchSoundsLike, [Optional] ref object MatchAllWordForms, [Optional] ref object Forward, [Optional] ref object Wrap, [Optional] ref object Format, [Optional] ref object ReplaceWith, [Optional] ref object Replace, [Optional] ref object MatchKashida, [Optional] ref object MatchDiacritics, [Optional] ref object MatchAlefHamza, [Optional] ref object MatchControl);
    }
    [ComImport, Guid("daa89cc4-fd99-613f-06dc-d42a93f3a8ee")]
    public interface Replacement
    {
        string Text { get; set; }
        void ClearFormatting();
    }
    [ComImport, Guid("46dc3e75-50c2-0db5-56cc-771409f80515")]
    public interface Selection
    {
        Range Range { get; }
        Bookmarks Bookmarks { get; }
        string Text { get; set; }
        Find Find { get; }
        Fields Fields { get; }
        Tables Tables { get; }
        Font Font { get; }
        ParagraphFormat ParagraphFormat { get; }
        void TypeText(string Text);
        void TypeParagraph();
        void InsertBreak([Optional] ref object Type);
        int EndKey([Optional] ref object Unit, [Optional] ref object Extend);
        int HomeKey([Optional] ref object Unit, [Optional] ref object Extend);
        void InsertFile(string FileName, [Optional] ref object Range, [Optional] ref object ConfirmConversions, [Optional] ref object Link, [Optional] ref object Attachment);
        void WholeStory();
    }
    [ComImport, Guid("bb0acdc3-7b7e-4177-8d85-77d617cf3e73")]
    public interface InlineShapes : System.Collections.IEnumerable
    {
        int Count { get; }
        InlineShape AddPicture(string FileName, [Optional] ref object LinkToFile, [Optional] ref object SaveWithDocument, [Optional] ref object Range);
    }
    [ComImport, Guid("d60d6bf3-86f2-43f4-9f3e-a8347491fb55")]
    public interface InlineShape
    {
        Range Range { get; }
    }
    [ComImport, Guid("0e302976-06da-ba60-729a-99ffdedba599")]
    public interface Window
    {
        View View { get; }
        string Caption { get; set; }
    }
    [ComImport, Guid("eb1f764b-ac59-9822-36e2-04cba266d6a2")]
    public interface View
    {
        WdViewType Type { get; set; }
        WdFieldShading FieldShading { get; set; }
        bool ShowBookmarks { get; set; }
    }
    [ComImport, Guid("0d3b3b7a-5f0e-4c27-9a43-3f0b8e2a6c11")]
    public interface Template
    {
        bool Saved { get; set; }
    }
    [ComImport, Guid("21ede463-c39d-438d-bce5-640e13b2941d")]
    public interface Options
    {
        bool Pagination { get; set; }
        bool ConfirmConversions { get; set; }
    }
    [ComImport, Guid("000209FE-0000-0000-C000-000000000046")]
    public interface ApplicationEvents2_Event
    {
        event ApplicationEvents2_DocumentBeforeSaveEventHandler DocumentBeforeSave;
        event ApplicationEvents2_DocumentBeforeCloseEventHandler DocumentBeforeClose;
    }
    public delegate void ApplicationEvents2_DocumentBeforeSaveEventHandler(Document Doc, ref bool SaveAsUI, ref bool Cancel);
    public delegate void ApplicationEvents2_DocumentBeforeCloseEventHandler(Document Doc, ref bool Cancel);
}
