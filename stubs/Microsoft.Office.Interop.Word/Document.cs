// Stand-in for Microsoft Word, a host program that is not on this machine, behind the Word primary
// interop assembly (Microsoft.Office.Interop.Word). It lets the callers run: a document is kept in
// memory as its text (paragraphs end in '\r', as in Word), its fields (code and result), bookmarks
// and tables (cell texts). SaveAs writes it to the file the code names as a .docx package
// (DocumentFormat.OpenXml), as plain text for wdFormatText, as simple HTML for the HTML formats
// and as a PDF for wdFormatPDF (PdfFile.cs).
// Documents.Open and InsertFile read back such a package (text, fields, bookmarks, tables) or an
// HTML page (HtmlFile.cs); a file in another format opens as an empty document. Window, view,
// options, fonts, borders and pictures (InlineShapes) are kept but not rendered. CreateObject("Word.Application") finds ApplicationClass through its ProgId.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using Missing = System.Reflection.Missing;

namespace Microsoft.Office.Interop.Word
{
    [ComVisible(true), ProgId("Word.Application"), Guid("000209FF-0000-0000-C000-000000000046"), ClassInterface(ClassInterfaceType.None)]
    public class ApplicationClass : Application, ApplicationEvents2_Event
    {
        private readonly DocumentsImpl _documents;
        private SelectionImpl _selection;

        public ApplicationClass()
        {
            _documents = new DocumentsImpl(this);
        }

        public event ApplicationEvents2_DocumentBeforeSaveEventHandler DocumentBeforeSave;
        public event ApplicationEvents2_DocumentBeforeCloseEventHandler DocumentBeforeClose;

        public Microsoft.Office.Core.CommandBars CommandBars { get; } = new Microsoft.Office.Core.CommandBars();
        public Documents Documents => _documents;
        public Document ActiveDocument => _documents.Active ?? throw new COMException("No document is open.");
        public Selection Selection => _selection ?? (_selection = new SelectionImpl(_documents.Active ?? (DocumentImpl)_documents.Add()));
        public bool Visible { get; set; }
        public bool ScreenUpdating { get; set; } = true;
        public WdAlertLevel DisplayAlerts { get; set; }
        public Window ActiveWindow => _documents.Active?.ActiveWindow ?? throw new COMException("No document is open.");
        public Template NormalTemplate { get; } = new TemplateImpl();
        public Options Options { get; } = new OptionsImpl();
        public WdWindowState WindowState { get; set; }
        public string Version => "16.0";
        public string Name => "Microsoft Word";

        public void Activate()
        {
        }

        public void Quit([Optional] ref object SaveChanges, [Optional] ref object OriginalFormat, [Optional] ref object RouteDocument)
        {
            foreach (var document in _documents.All.ToList())
            {
                document.Close(ref SaveChanges, ref OriginalFormat, ref RouteDocument);
            }
        }

        internal void Select(RangeImpl range)
        {
            _selection = new SelectionImpl(range.Document) { Current = range };
        }

        internal bool BeforeSave(DocumentImpl document)
        {
            bool saveAsUI = false, cancel = false;
            DocumentBeforeSave?.Invoke(document, ref saveAsUI, ref cancel);
            return !cancel;
        }

        internal bool BeforeClose(DocumentImpl document)
        {
            bool cancel = false;
            DocumentBeforeClose?.Invoke(document, ref cancel);
            return !cancel;
        }
    }

    public class OptionsImpl : Options
    {
        public bool Pagination { get; set; } = true;
        public bool ConfirmConversions { get; set; } = true;
    }

    public class DocumentsImpl : Documents
    {
        private readonly ApplicationClass _application;
        internal readonly List<DocumentImpl> All = new List<DocumentImpl>();

        internal DocumentsImpl(ApplicationClass application)
        {
            _application = application;
        }

        internal DocumentImpl Active => All.LastOrDefault();
        public int Count => All.Count;

        public Document Item(ref object Index)
        {
            if (Index is string name)
            {
                return All.First(d => d.Name == name || d.FullName == name);
            }
            return All[Convert.ToInt32(Index) - 1];
        }

        public Document Open(ref object FileName, [Optional] ref object ConfirmConversions, [Optional] ref object ReadOnly, [Optional] ref object AddToRecentFiles,
            [Optional] ref object PasswordDocument, [Optional] ref object PasswordTemplate, [Optional] ref object Revert, [Optional] ref object WritePasswordDocument,
            [Optional] ref object WritePasswordTemplate, [Optional] ref object Format, [Optional] ref object Encoding, [Optional] ref object Visible,
            [Optional] ref object OpenAndRepair, [Optional] ref object DocumentDirection, [Optional] ref object NoEncodingDialog, [Optional] ref object XMLTransform)
        {
            string path = Path.GetFullPath(Convert.ToString(FileName));
            if (!File.Exists(path))
            {
                throw new COMException("The file " + path + " does not exist.");
            }
            var document = new DocumentImpl(_application) { FullName = path };
            DocxFile.Read(document, path);
            All.Add(document);
            return document;
        }

        public Document Add([Optional] ref object Template, [Optional] ref object NewTemplate, [Optional] ref object DocumentType, [Optional] ref object Visible)
        {
            var document = new DocumentImpl(_application) { FullName = "Document" + (All.Count + 1) };
            string template = Template as string;
            if (!string.IsNullOrEmpty(template) && File.Exists(template))
            {
                DocxFile.Read(document, Path.GetFullPath(template));
            }
            All.Add(document);
            return document;
        }

        internal Document Add()
        {
            object missing = Type.Missing;
            return Add(ref missing, ref missing, ref missing, ref missing);
        }

        public void Close([Optional] ref object SaveChanges, [Optional] ref object OriginalFormat, [Optional] ref object RouteDocument)
        {
            foreach (var document in All.ToList())
            {
                document.Close(ref SaveChanges, ref OriginalFormat, ref RouteDocument);
            }
        }
    }

    public class DocumentImpl : Document
    {
        internal readonly ApplicationClass App;
        internal readonly StringBuilder Text = new StringBuilder();
        internal readonly List<FieldImpl> FieldList = new List<FieldImpl>();
        internal readonly Dictionary<string, RangeImpl> BookmarkList = new Dictionary<string, RangeImpl>();
        internal readonly List<TableImpl> TableList = new List<TableImpl>();
        internal readonly List<InlineShapeImpl> PictureList = new List<InlineShapeImpl>();
        private readonly List<WeakReference> _ranges = new List<WeakReference>();
        private readonly WindowImpl _window = new WindowImpl();

        internal DocumentImpl(ApplicationClass application)
        {
            App = application;
        }

        public string FullName { get; internal set; }
        public string Name => System.IO.Path.GetFileName(FullName);
        public string Path => System.IO.Path.GetDirectoryName(FullName) ?? "";
        public bool Saved { get; set; }
        public Range Content => NewRange(0, Text.Length);
        public Fields Fields => new FieldsImpl(this, 0, int.MaxValue);
        public Bookmarks Bookmarks => new BookmarksImpl(this);
        public Tables Tables => new TablesImpl(this, 0, int.MaxValue);
        public Window ActiveWindow => _window;
        public Application Application => App;

        public Range Range([Optional] ref object Start, [Optional] ref object End)
        {
            int start = Start == null || Start is Missing ? 0 : Convert.ToInt32(Start);
            int end = End == null || End is Missing ? Text.Length : Convert.ToInt32(End);
            return NewRange(start, end);
        }

        public void Activate()
        {
            App.Select(NewRange(0, 0));
        }

        public void Save()
        {
            if (App.BeforeSave(this))
            {
                DocxFile.Write(this, FullName, WdSaveFormat.wdFormatDocument);
                Saved = true;
            }
        }

        /// <summary>Pages are counted when asked for (ComputeStatistics); nothing to lay out before.</summary>
        public void Repaginate() { }

        /// <summary>Pages counted as in a plain layout: 50 lines of 80 characters each.</summary>
        public int ComputeStatistics(WdStatistic Statistic, [Optional] ref object IncludeFootnotesAndEndnotes)
        {
            int lines = Text.ToString().Split('\r').Sum(p => Math.Max(1, (p.Length + 79) / 80)) + TableList.Sum(t => t.Cells.Count());
            return Math.Max(1, (lines + 49) / 50);
        }

        public void Unprotect([Optional] ref object Password)
        {
        }

        public void Protect(WdProtectionType Type, [Optional] ref object NoReset, [Optional] ref object Password, [Optional] ref object UseIRM, [Optional] ref object EnforceStyleLock)
        {
        }

        public void SaveAs([Optional] ref object FileName, [Optional] ref object FileFormat, [Optional] ref object LockComments, [Optional] ref object Password,
            [Optional] ref object AddToRecentFiles, [Optional] ref object WritePassword, [Optional] ref object ReadOnlyRecommended, [Optional] ref object EmbedTrueTypeFonts,
            [Optional] ref object SaveNativePictureFormat, [Optional] ref object SaveFormsData, [Optional] ref object SaveAsAOCELetter, [Optional] ref object Encoding,
            [Optional] ref object InsertLineBreaks, [Optional] ref object AllowSubstitutions, [Optional] ref object LineEnding, [Optional] ref object AddBiDiMarks)
        {
            string path = FileName == null || FileName is Missing ? FullName : System.IO.Path.GetFullPath(Convert.ToString(FileName));
            var format = FileFormat == null || FileFormat is Missing ? WdSaveFormat.wdFormatDocument : (WdSaveFormat)Convert.ToInt32(FileFormat);
            if (App.BeforeSave(this))
            {
                DocxFile.Write(this, path, format);
                FullName = path;
                Saved = true;
            }
        }

        public void SaveAs2([Optional] ref object FileName, [Optional] ref object FileFormat, [Optional] ref object LockComments, [Optional] ref object Password,
            [Optional] ref object AddToRecentFiles, [Optional] ref object WritePassword, [Optional] ref object ReadOnlyRecommended, [Optional] ref object EmbedTrueTypeFonts,
            [Optional] ref object SaveNativePictureFormat, [Optional] ref object SaveFormsData, [Optional] ref object SaveAsAOCELetter, [Optional] ref object Encoding,
            [Optional] ref object InsertLineBreaks, [Optional] ref object AllowSubstitutions, [Optional] ref object LineEnding, [Optional] ref object AddBiDiMarks,
            [Optional] ref object CompatibilityMode)
        {
            SaveAs(ref FileName, ref FileFormat, ref LockComments, ref Password, ref AddToRecentFiles, ref WritePassword, ref ReadOnlyRecommended, ref EmbedTrueTypeFonts,
                ref SaveNativePictureFormat, ref SaveFormsData, ref SaveAsAOCELetter, ref Encoding, ref InsertLineBreaks, ref AllowSubstitutions, ref LineEnding, ref AddBiDiMarks);
        }

        public void Close([Optional] ref object SaveChanges, [Optional] ref object OriginalFormat, [Optional] ref object RouteDocument)
        {
            if (!App.BeforeClose(this)) return;
            if (SaveChanges != null && !(SaveChanges is Missing) && Convert.ToInt32(SaveChanges) == -1 && File.Exists(FullName))
            {
                Save();
            }
            ((DocumentsImpl)App.Documents).All.Remove(this);
        }

        internal RangeImpl NewRange(int start, int end)
        {
            var range = new RangeImpl(this, Math.Max(0, Math.Min(start, Text.Length)), Math.Max(0, Math.Min(end, Text.Length)));
            _ranges.Add(new WeakReference(range));
            return range;
        }

        /// <summary>Replaces the text between start and end and moves every range after it.</summary>
        internal void Replace(int start, int end, string text)
        {
            text = text ?? "";
            Text.Remove(start, end - start).Insert(start, text);
            int delta = text.Length - (end - start);
            _ranges.RemoveAll(w => !w.IsAlive);
            foreach (var range in _ranges.Select(w => w.Target as RangeImpl).Where(r => r != null))
            {
                range.Shift(start, end, delta);
            }
            foreach (var table in TableList)
            {
                if (table.Anchor >= end && table.Anchor > start)
                {
                    table.Anchor += delta;
                }
            }
            Saved = false;
        }
    }

    public class WindowImpl : Window
    {
        public View View { get; } = new ViewImpl();
        public string Caption { get; set; }
    }

    public class ViewImpl : View
    {
        public WdViewType Type { get; set; }
        public WdFieldShading FieldShading { get; set; } = WdFieldShading.wdFieldShadingWhenSelected;
        public bool ShowBookmarks { get; set; }
    }

    /// <summary>The global template (Normal.dot); Word asks to save it on quitting unless it is marked saved.</summary>
    public class TemplateImpl : Template
    {
        public bool Saved { get; set; } = true;
    }

    public class RangeImpl : Range
    {
        internal readonly DocumentImpl Document;
        internal CellImpl Cell;

        internal RangeImpl(DocumentImpl document, int start, int end)
        {
            Document = document;
            Start = start;
            End = end;
        }

        public int Start { get; set; }
        public int End { get; set; }

        public string Text
        {
            get => Cell != null ? Cell.Text : Document.Text.ToString(Start, Math.Max(0, End - Start));
            set
            {
                if (Cell != null)
                {
                    Cell.Text = value ?? "";
                    return;
                }
                int start = Start;
                Document.Replace(Start, End, value);
                Start = start;
                End = start + (value ?? "").Length;
            }
        }

        public Fields Fields => new FieldsImpl(Document, Start, End);
        public Tables Tables => new TablesImpl(Document, Start, End);
        public Font Font { get; } = new FontImpl();
        public int Bold { get => Font.Bold; set => Font.Bold = value; }
        public int Italic { get => Font.Italic; set => Font.Italic = value; }
        public InlineShapes InlineShapes => new InlineShapesImpl(this);
        public Find Find => new FindImpl(this);
        public Words Words => new WordsImpl(this);
        public Cells Cells => new CellsImpl(Document.TableList.Where(InRange).SelectMany(t => t.Cells));
        public Rows Rows => Document.TableList.FirstOrDefault(InRange)?.Rows;
        public ParagraphFormat ParagraphFormat { get; } = new ParagraphFormatImpl();

        private bool InRange(TableImpl table) => table.Anchor >= Start && table.Anchor <= End;

        public void InsertAfter(string Text)
        {
            int start = Start;
            Document.Replace(End, End, Text);
            Start = start;
        }

        public void InsertBefore(string Text)
        {
            int end = End;
            Document.Replace(Start, Start, Text);
            End = end + (Text ?? "").Length;
            Start -= (Text ?? "").Length;
        }

        public void Select()
        {
            Document.App.Select(this);
        }

        public object Delete([Optional] ref object Unit, [Optional] ref object Count)
        {
            int length = End - Start;
            if (Cell == null && length > 0) Document.TableList.RemoveAll(t => t.Anchor >= Start && t.Anchor < End);
            Text = "";
            return length;
        }

        public void InsertFile(string FileName, [Optional] ref object Range, [Optional] ref object ConfirmConversions, [Optional] ref object Link, [Optional] ref object Attachment)
        {
            var source = new DocumentImpl(Document.App);
            DocxFile.Read(source, FileName);
            int start = Start;
            Text = source.Text.ToString();
            foreach (var table in source.TableList)
            {
                var copy = new TableImpl(Document, start + table.Anchor, 0, 0);
                foreach (var row in table.RowList)
                {
                    copy.AddRow(copy.RowList.Count, row.Count);
                    for (int c = 0; c < row.Count; c++) copy.RowList.Last()[c].Text = row[c].Text;
                }
                Document.TableList.Insert(Document.TableList.Count(t => t.Anchor <= copy.Anchor), copy);
            }
        }

        public void InsertBreak([Optional] ref object Type)
        {
            Text = "\f";
        }

        public Characters Characters => new CharactersImpl(End - Start);

        /// <summary>A collapsed range at the last table, or at the start of the last line (Which is wdGoToLast).</summary>
        public Range GoTo([Optional] ref object What, [Optional] ref object Which, [Optional] ref object Count, [Optional] ref object Name)
        {
            int at;
            if (What is WdGoToItem item && item == WdGoToItem.wdGoToTable)
            {
                at = Document.TableList.Count > 0 ? Document.TableList.Last().Anchor : Document.Text.Length;
            }
            else
            {
                string text = Document.Text.ToString().TrimEnd('\r');
                at = text.LastIndexOf('\r') + 1;
            }
            return Document.NewRange(at, at);
        }

        /// <summary>Moves the end (wdExtend) or the whole range (wdMove) to the end of the story.</summary>
        public object EndOf([Optional] ref object Unit, [Optional] ref object Extend)
        {
            int length = Document.Text.Length;
            int moved = length - End;
            End = length;
            if (!(Extend is WdMovementType type && type == WdMovementType.wdExtend)) Start = length;
            return moved;
        }

        /// <summary>Moves this range after the text between start and end became delta longer.</summary>
        internal void Shift(int start, int end, int delta)
        {
            if (Start >= end && !(Start == start && end == start && End > Start))
            {
                Start += delta;
            }
            else if (Start > start)
            {
                Start = Math.Min(Start, start + Math.Max(0, end - start + delta));
            }
            if (End >= end)
            {
                End += delta;
            }
            else if (End > start)
            {
                End = Math.Min(End, start + Math.Max(0, end - start + delta));
            }
        }
    }

    public class CharactersImpl : Characters
    {
        internal CharactersImpl(int count)
        {
            Count = count;
        }

        public int Count { get; }
    }

    public class WordsImpl : Words
    {
        private readonly List<Range> _words = new List<Range>();

        internal WordsImpl(RangeImpl range)
        {
            string text = range.Text;
            for (int i = 0; i < text.Length;)
            {
                int j = i;
                while (j < text.Length && !char.IsWhiteSpace(text[j])) j++;
                while (j < text.Length && char.IsWhiteSpace(text[j])) j++;
                _words.Add(range.Document.NewRange(range.Start + i, range.Start + j));
                i = j;
            }
        }

        public int Count => _words.Count;
        public IEnumerator GetEnumerator() => _words.GetEnumerator();
    }

    /// <summary>A picture added at a place of the document: the file's bytes are kept, not written out.</summary>
    public class InlineShapeImpl : InlineShape
    {
        internal InlineShapeImpl(RangeImpl range, byte[] data)
        {
            Range = range;
            Data = data;
        }

        public Range Range { get; }
        internal byte[] Data { get; }
    }

    public class InlineShapesImpl : InlineShapes
    {
        private readonly RangeImpl _range;

        internal InlineShapesImpl(RangeImpl range)
        {
            _range = range;
        }

        private List<InlineShapeImpl> List => _range.Document.PictureList.Where(p => p.Range.Start >= _range.Start && p.Range.Start <= _range.End).ToList();
        public int Count => List.Count;
        public IEnumerator GetEnumerator() => List.GetEnumerator();

        public InlineShape AddPicture(string FileName, [Optional] ref object LinkToFile, [Optional] ref object SaveWithDocument, [Optional] ref object Range)
        {
            var at = Range as RangeImpl ?? _range;
            var picture = new InlineShapeImpl(at.Document.NewRange(at.Start, at.Start), File.ReadAllBytes(FileName));
            at.Document.PictureList.Add(picture);
            return picture;
        }
    }

    public class FontImpl : Font
    {
        public int Bold { get; set; }
        public int Italic { get; set; }
        public float Size { get; set; } = 12;
        public string Name { get; set; } = "Times New Roman";
        public WdColor Color { get; set; }
        public Borders Borders { get; } = new BordersImpl();
    }

    public class ParagraphFormatImpl : ParagraphFormat
    {
        public WdParagraphAlignment Alignment { get; set; }
    }

    public class FieldImpl : Field
    {
        private readonly DocumentImpl _document;

        internal FieldImpl(DocumentImpl document, string code, RangeImpl result)
        {
            _document = document;
            Code = new RangeImpl(document, 0, 0) { Cell = new CellImpl(null, 0, 0) { Text = code } };
            Result = result;
        }

        public Range Code { get; set; }
        public Range Result { get; set; }
        public bool ShowCodes { get; set; }
        public WdFieldType Type => Code.Text.Trim().StartsWith("MERGEFIELD", StringComparison.OrdinalIgnoreCase) ? WdFieldType.wdFieldMergeField : (WdFieldType)(-1);
        internal RangeImpl ResultRange => (RangeImpl)Result;

        public void Select()
        {
            ResultRange.Select();
        }

        public void Delete()
        {
            ResultRange.Text = "";
            _document.FieldList.Remove(this);
        }

        public void Unlink()
        {
            _document.FieldList.Remove(this);
        }

        public bool Update() => true;
    }

    public class FieldsImpl : Fields
    {
        private readonly DocumentImpl _document;
        private readonly int _start, _end;

        internal FieldsImpl(DocumentImpl document, int start, int end)
        {
            _document = document;
            _start = start;
            _end = end;
        }

        private List<FieldImpl> List => _document.FieldList.Where(f => f.ResultRange.Start >= _start && f.ResultRange.End <= _end).OrderBy(f => f.ResultRange.Start).ToList();
        public int Count => List.Count;
        public Field Item(int Index) => List[Index - 1];
        public IEnumerator GetEnumerator() => List.GetEnumerator();

        public Field Add(Range Range, [Optional] ref object Type, [Optional] ref object Text, [Optional] ref object PreserveFormatting)
        {
            var range = (RangeImpl)Range;
            string code = (Type is WdFieldType type && type == WdFieldType.wdFieldMergeField ? "MERGEFIELD " : "") + (Text as string ?? "")
                + (PreserveFormatting is bool preserve && preserve ? " \\* MERGEFORMAT" : "");
            var field = new FieldImpl(_document, code, _document.NewRange(range.Start, range.End));
            _document.FieldList.Add(field);
            return field;
        }
    }

    public class BookmarkImpl : Bookmark
    {
        private readonly DocumentImpl _document;

        internal BookmarkImpl(DocumentImpl document, string name)
        {
            _document = document;
            Name = name;
        }

        public string Name { get; }
        public Range Range => _document.BookmarkList[Name];
        public int Start { get => _document.BookmarkList[Name].Start; set => _document.BookmarkList[Name].Start = value; }
        public int End { get => _document.BookmarkList[Name].End; set => _document.BookmarkList[Name].End = value; }
        public void Select() => ((RangeImpl)Range).Select();
        public void Delete() => _document.BookmarkList.Remove(Name);
    }

    public class BookmarksImpl : Bookmarks
    {
        private readonly DocumentImpl _document;

        internal BookmarksImpl(DocumentImpl document)
        {
            _document = document;
        }

        public int Count => _document.BookmarkList.Count;
        public WdBookmarkSortBy DefaultSorting { get; set; }
        public bool ShowHidden { get; set; }
        public bool Exists(string Name) => _document.BookmarkList.ContainsKey(Name);

        public Bookmark Item(ref object Index)
        {
            string name = Index as string ?? _document.BookmarkList.Keys.OrderBy(k => k).ElementAt(Convert.ToInt32(Index) - 1);
            if (!Exists(name))
            {
                throw new COMException("The requested member of the collection does not exist.");
            }
            return new BookmarkImpl(_document, name);
        }

        public Bookmark Add(string Name, [Optional] ref object Range)
        {
            var range = Range as RangeImpl ?? _document.NewRange(0, 0);
            _document.BookmarkList[Name] = _document.NewRange(range.Start, range.End);
            return new BookmarkImpl(_document, Name);
        }

        public IEnumerator GetEnumerator() => _document.BookmarkList.Keys.OrderBy(k => k).Select(k => new BookmarkImpl(_document, k)).ToList().GetEnumerator();
    }

    public class TableImpl : Table
    {
        internal readonly DocumentImpl Document;
        internal int Anchor;
        internal readonly List<List<CellImpl>> RowList = new List<List<CellImpl>>();

        internal TableImpl(DocumentImpl document, int anchor, int rows, int columns)
        {
            Document = document;
            Anchor = anchor;
            for (int r = 0; r < rows; r++)
            {
                AddRow(r, columns);
            }
        }

        internal IEnumerable<CellImpl> Cells => RowList.SelectMany(r => r);
        internal int ColumnCount => RowList.Count == 0 ? 0 : RowList.Max(r => r.Count);

        internal void AddRow(int index, int columns)
        {
            RowList.Insert(index, Enumerable.Range(0, columns).Select(c => new CellImpl(this, 0, c)).ToList());
            for (int r = 0; r < RowList.Count; r++)
            {
                foreach (var cell in RowList[r]) cell.RowIndex = r + 1;
            }
        }

        public Range Range => Document.NewRange(Anchor, Anchor);
        public Rows Rows => new RowsImpl(this);
        public Columns Columns => new ColumnsImpl(this);
        public Borders Borders { get; } = new BordersImpl();
        public bool AllowAutoFit { get; set; }
        public float TopPadding { get; set; }
        public float BottomPadding { get; set; }
        public Cell Cell(int Row, int Column) => RowList[Row - 1][Column - 1];
        public void Delete() => Document.TableList.Remove(this);
    }

    public class TablesImpl : Tables
    {
        private readonly DocumentImpl _document;
        private readonly int _start, _end;

        internal TablesImpl(DocumentImpl document, int start, int end)
        {
            _document = document;
            _start = start;
            _end = end;
        }

        private List<TableImpl> List => _document.TableList.Where(t => t.Anchor >= _start && t.Anchor <= _end).ToList();
        public int Count => List.Count;
        public Table Item(int Index) => List[Index - 1];
        public IEnumerator GetEnumerator() => List.GetEnumerator();

        public Table Add(Range Range, int NumRows, int NumColumns, [Optional] ref object DefaultTableBehavior, [Optional] ref object AutoFitBehavior)
        {
            var range = (RangeImpl)Range;
            range.Text = "";
            var table = new TableImpl(_document, range.Start, NumRows, NumColumns);
            int index = _document.TableList.Count(t => t.Anchor <= range.Start);
            _document.TableList.Insert(index, table);
            return table;
        }
    }

    public class RowImpl : Row
    {
        private readonly TableImpl _table;

        internal RowImpl(TableImpl table, int index)
        {
            _table = table;
            Index = index;
        }

        public int Index { get; }
        public Cells Cells => new CellsImpl(_table.RowList[Index - 1]);
        public Range Range => _table.Range;
        public void Delete() => _table.RowList.RemoveAt(Index - 1);
    }

    public class RowsImpl : Rows
    {
        private readonly TableImpl _table;

        internal RowsImpl(TableImpl table)
        {
            _table = table;
        }

        public int Count => _table.RowList.Count;
        public Row Item(int Index) => new RowImpl(_table, Index);

        public Row Add([Optional] ref object BeforeRow)
        {
            int index = BeforeRow is RowImpl before ? before.Index - 1 : _table.RowList.Count;
            _table.AddRow(index, _table.ColumnCount);
            return new RowImpl(_table, index + 1);
        }

        public IEnumerator GetEnumerator() => Enumerable.Range(1, Count).Select(Item).ToList().GetEnumerator();
    }

    public class ColumnsImpl : Columns
    {
        private readonly TableImpl _table;

        internal ColumnsImpl(TableImpl table)
        {
            _table = table;
        }

        public int Count => _table.ColumnCount;
    }

    public class CellImpl : Cell
    {
        private readonly TableImpl _table;
        internal string Text = "";

        internal CellImpl(TableImpl table, int row, int column)
        {
            _table = table;
            RowIndex = row + 1;
            ColumnIndex = column + 1;
        }

        public Range Range => new RangeImpl(_table.Document, _table.Anchor, _table.Anchor) { Cell = this };
        public int RowIndex { get; internal set; }
        public int ColumnIndex { get; }
        public Borders Borders { get; } = new BordersImpl();
        public float Width { get; set; }
        public float TopPadding { get; set; }
        public float BottomPadding { get; set; }
        public WdCellVerticalAlignment VerticalAlignment { get; set; }

        /// <summary>Merging keeps the texts of both cells in this one and empties the other.</summary>
        public void Merge(Cell MergeTo)
        {
            var other = (CellImpl)MergeTo;
            if (other != this && other.Text.Length > 0)
            {
                Text = Text.Length == 0 ? other.Text : Text + "\r" + other.Text;
                other.Text = "";
            }
        }
    }

    public class CellsImpl : Cells
    {
        private readonly List<CellImpl> _cells;

        internal CellsImpl(IEnumerable<CellImpl> cells)
        {
            _cells = cells.ToList();
        }

        public int Count => _cells.Count;
        public Cell Item(int Index) => _cells[Index - 1];
        public IEnumerator GetEnumerator() => _cells.GetEnumerator();
    }

    public class BordersImpl : Borders
    {
        private readonly Dictionary<WdBorderType, BorderImpl> _borders = new Dictionary<WdBorderType, BorderImpl>();
        public WdLineStyle OutsideLineStyle { get; set; }
        public WdLineStyle InsideLineStyle { get; set; }
        public WdColor OutsideColor { get; set; }

        public Border Item(WdBorderType Index)
        {
            if (!_borders.TryGetValue(Index, out var border))
            {
                _borders[Index] = border = new BorderImpl();
            }
            return border;
        }
    }

    public class BorderImpl : Border
    {
        public WdLineStyle LineStyle { get; set; }
    }

    public class ReplacementImpl : Replacement
    {
        public string Text { get; set; } = "";
        public void ClearFormatting() { }
    }

    /// <summary>Find over a range: Execute finds the next match (the range moves to it) or replaces one or all.</summary>
    public class FindImpl : Find
    {
        private readonly RangeImpl _range;

        internal FindImpl(RangeImpl range)
        {
            _range = range;
        }

        public string Text { get; set; } = "";
        public Replacement Replacement { get; } = new ReplacementImpl();
        public bool Forward { get; set; } = true;
        public WdFindWrap Wrap { get; set; }
        public bool Format { get; set; }
        public bool MatchCase { get; set; }
        public bool MatchWholeWord { get; set; }
        public bool MatchWildcards { get; set; }
        public bool MatchSoundsLike { get; set; }
        public bool MatchAllWordForms { get; set; }
        public void ClearFormatting() { }

        public bool Execute([Optional] ref object FindText, [Optional] ref object MatchCase, [Optional] ref object MatchWholeWord, [Optional] ref object MatchWildcards,
            [Optional] ref object MatchSoundsLike, [Optional] ref object MatchAllWordForms, [Optional] ref object Forward, [Optional] ref object Wrap, [Optional] ref object Format,
            [Optional] ref object ReplaceWith, [Optional] ref object Replace, [Optional] ref object MatchKashida, [Optional] ref object MatchDiacritics,
            [Optional] ref object MatchAlefHamza, [Optional] ref object MatchControl)
        {
            string what = FindText as string ?? Text;
            bool matchCase = MatchCase is bool mc ? mc : this.MatchCase;
            bool wholeWord = MatchWholeWord is bool mw ? mw : this.MatchWholeWord;
            string with = ReplaceWith as string ?? Replacement.Text;
            int replace = Replace == null || Replace is Missing ? 0 : Convert.ToInt32(Replace);
            if (string.IsNullOrEmpty(what))
            {
                return false;
            }
            var document = _range.Document;
            int from = _range.Start == _range.End ? _range.Start : _range.Start;
            int limit = _range.Start == _range.End ? document.Text.Length : _range.End;
            bool found = false;
            while (true)
            {
                int at = IndexOf(document.Text.ToString(), what, from, limit, matchCase, wholeWord);
                if (at < 0 && this.Wrap == WdFindWrap.wdFindContinue && !found && from > 0)
                {
                    at = IndexOf(document.Text.ToString(), what, 0, limit, matchCase, wholeWord);
                }
                if (at < 0)
                {
                    return found;
                }
                found = true;
                if (replace == 0)
                {
                    _range.Start = at;
                    _range.End = at + what.Length;
                    return true;
                }
                document.Replace(at, at + what.Length, with);
                limit += with.Length - what.Length;
                from = at + with.Length;
                if (replace == 1)
                {
                    return true;
                }
            }
        }

        private static int IndexOf(string text, string what, int from, int limit, bool matchCase, bool wholeWord)
        {
            var comparison = matchCase ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase;
            for (int at = text.IndexOf(what, Math.Min(from, text.Length), comparison); at >= 0 && at + what.Length <= limit; at = text.IndexOf(what, at + 1, comparison))
            {
                bool before = at == 0 || !char.IsLetterOrDigit(text[at - 1]);
                bool after = at + what.Length >= text.Length || !char.IsLetterOrDigit(text[at + what.Length]);
                if (!wholeWord || before && after)
                {
                    return at;
                }
            }
            return -1;
        }
    }

    /// <summary>The insertion point or selected text of the active document.</summary>
    public class SelectionImpl : Selection
    {
        internal RangeImpl Current;

        internal SelectionImpl(DocumentImpl document)
        {
            Current = document.NewRange(0, 0);
        }

        public Range Range => Current;
        public Bookmarks Bookmarks => new BookmarksImpl(Current.Document);
        public string Text { get => Current.Text; set => Current.Text = value; }
        public Find Find => new FindImpl(Current);
        public Fields Fields => Current.Fields;
        public Tables Tables => Current.Tables;
        public Font Font => Current.Font;
        public ParagraphFormat ParagraphFormat => Current.ParagraphFormat;

        public void TypeText(string Text)
        {
            Current.Text = Text;
            Current.Start = Current.End;
        }

        public void TypeParagraph() => TypeText("\r");
        public void InsertBreak([Optional] ref object Type) => TypeText("\f");

        public int EndKey([Optional] ref object Unit, [Optional] ref object Extend)
        {
            bool extend = Extend != null && !(Extend is Missing) && Convert.ToInt32(Extend) == (int)WdMovementType.wdExtend;
            Current.End = Current.Document.Text.Length;
            if (!extend) Current.Start = Current.End;
            return 0;
        }

        public int HomeKey([Optional] ref object Unit, [Optional] ref object Extend)
        {
            bool extend = Extend != null && !(Extend is Missing) && Convert.ToInt32(Extend) == (int)WdMovementType.wdExtend;
            Current.Start = 0;
            if (!extend) Current.End = 0;
            return 0;
        }

        public void InsertFile(string FileName, [Optional] ref object Range, [Optional] ref object ConfirmConversions, [Optional] ref object Link, [Optional] ref object Attachment)
        {
            Current.InsertFile(FileName, ref Range, ref ConfirmConversions, ref Link, ref Attachment);
            Current.Start = Current.End;
        }

        public void WholeStory()
        {
            Current.Start = 0;
            Current.End = Current.Document.Text.Length;
        }
    }
}
