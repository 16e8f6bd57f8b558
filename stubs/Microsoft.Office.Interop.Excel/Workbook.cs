// Stand-in for Microsoft Excel, a host program that is not on this machine, behind the Excel primary
// interop assembly (Microsoft.Office.Interop.Excel). It lets the callers run: a workbook is kept in
// memory as its worksheets' cell values; SaveAs writes them to the file the code names as an .xlsx
// package (DocumentFormat.OpenXml: numbers as numbers, everything else as text), and
// Workbooks.Open reads such a package back, or the tables of an HTML page into one sheet. Formats, borders, fonts, widths and merges are kept
// as set but not written. CreateObject("Excel.Application") finds ApplicationClass through its ProgId.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using S = DocumentFormat.OpenXml.Spreadsheet;

namespace Microsoft.Office.Interop.Excel
{
    [ComVisible(true), ProgId("Excel.Application"), Guid("00024500-0000-0000-C000-000000000046"), ClassInterface(ClassInterfaceType.None)]
    public class ApplicationClass : Application
    {
        private readonly WorkbooksImpl _workbooks = new WorkbooksImpl();
        public Workbooks Workbooks => _workbooks;
        public Workbook ActiveWorkbook => _workbooks.All.LastOrDefault();
        public dynamic ActiveSheet => ActiveWorkbook?.ActiveSheet;
        public bool Visible { get; set; }
        public bool DisplayAlerts { get; set; } = true;
        public bool ScreenUpdating { get; set; } = true;
        public Window ActiveWindow { get; } = new WindowImpl();
        public Microsoft.Office.Core.LanguageSettings LanguageSettings { get; } = new Microsoft.Office.Core.LanguageSettings();
        public void Quit() => _workbooks.All.Clear();
    }

    public class WindowImpl : Window
    {
        public bool DisplayGridlines { get; set; } = true;
        public dynamic Zoom { get; set; } = 100;
        public string Caption { get; set; } = "Microsoft Excel";
    }

    public class WorkbooksImpl : Workbooks
    {
        internal readonly List<WorkbookClass> All = new List<WorkbookClass>();
        public int Count => All.Count;

        public Workbook Add([Optional] object Template)
        {
            var workbook = new WorkbookClass { Owner = All };
            if (Template is string path && File.Exists(path)) XlsxFile.Read(workbook, path);
            if (workbook.SheetList.Count == 0) workbook.SheetList.Add(new WorksheetImpl(workbook, "Лист1"));
            All.Add(workbook);
            return workbook;
        }

        public Workbook Open(string Filename, [Optional] object UpdateLinks, [Optional] object ReadOnly, [Optional] object Format, [Optional] object Password,
            [Optional] object WriteResPassword, [Optional] object IgnoreReadOnlyRecommended, [Optional] object Origin, [Optional] object Delimiter, [Optional] object Editable,
            [Optional] object Notify, [Optional] object Converter, [Optional] object AddToMru, [Optional] object Local, [Optional] object CorruptLoad)
        {
            string path = Path.GetFullPath(Filename);
            if (!File.Exists(path)) throw new COMException("The file " + path + " does not exist.");
            var workbook = new WorkbookClass { FullName = path, Owner = All };
            XlsxFile.Read(workbook, path);
            All.Add(workbook);
            return workbook;
        }

        public void Close() => All.Clear();
    }

    public class WorkbookClass : Workbook
    {
        internal readonly List<WorksheetImpl> SheetList = new List<WorksheetImpl>();
        internal readonly Dictionary<string, RangeImpl> NameList = new Dictionary<string, RangeImpl>(StringComparer.OrdinalIgnoreCase);
        internal List<WorkbookClass> Owner;

        public string FullName { get; internal set; } = "Книга1";
        public Sheets Worksheets => new SheetsImpl(this);
        public Sheets Sheets => Worksheets;
        public dynamic ActiveSheet => SheetList.FirstOrDefault(s => s.Active) ?? SheetList.FirstOrDefault();
        public Names Names => new NamesImpl(this);
        public bool Saved { get; set; }

        public void Save() => XlsxFile.Write(this, FullName);

        public void SaveAs([Optional] object Filename, [Optional] object FileFormat, [Optional] object Password, [Optional] object WriteResPassword,
            [Optional] object ReadOnlyRecommended, [Optional] object CreateBackup, [Optional] XlSaveAsAccessMode AccessMode,
            [Optional] object ConflictResolution, [Optional] object AddToMru, [Optional] object TextCodepage, [Optional] object TextVisualLayout, [Optional] object Local)
        {
            if (Filename is string name) FullName = Path.GetFullPath(name);
            XlsxFile.Write(this, FullName);
            Saved = true;
        }

        public void Close([Optional] object SaveChanges, [Optional] object Filename, [Optional] object RouteWorkbook)
        {
            if (SaveChanges is bool save && save)
            {
                SaveAs(Filename is string ? Filename : FullName);
            }
        }

        /// <summary>Makes this the application's active workbook (its last one).</summary>
        public void Activate()
        {
            if (Owner != null && Owner.Remove(this)) Owner.Add(this);
        }
    }

    public class SheetsImpl : Sheets
    {
        private readonly WorkbookClass _workbook;

        internal SheetsImpl(WorkbookClass workbook)
        {
            _workbook = workbook;
        }

        public int Count => _workbook.SheetList.Count;
        [System.Runtime.CompilerServices.IndexerName("_Default")] public dynamic this[object Index] => Item(Index);

        public dynamic Item(object Index) => Index is string name
            ? _workbook.SheetList.First(s => s.Name == name)
            : _workbook.SheetList[Convert.ToInt32(Index) - 1];

        public dynamic Add([Optional] object Before, [Optional] object After, [Optional] object Count, [Optional] object Type)
        {
            var sheet = new WorksheetImpl(_workbook, "Лист" + (_workbook.SheetList.Count + 1));
            int index = Before is WorksheetImpl before ? _workbook.SheetList.IndexOf(before)
                : After is WorksheetImpl after ? _workbook.SheetList.IndexOf(after) + 1 : 0;
            _workbook.SheetList.Insert(index, sheet);
            foreach (var other in _workbook.SheetList) other.Active = other == sheet;
            return sheet;
        }

        public IEnumerator GetEnumerator() => _workbook.SheetList.GetEnumerator();
    }

    public class WorksheetImpl : Worksheet
    {
        internal readonly WorkbookClass Workbook;
        internal readonly Dictionary<(int Row, int Column), object> Values = new Dictionary<(int, int), object>();
        internal bool Active;

        internal WorksheetImpl(WorkbookClass workbook, string name)
        {
            Workbook = workbook;
            Name = name;
        }

        public string Name { get; set; }
        public Range Cells => new RangeImpl(this, 1, 1, 1048576, 16384, RangeKind.Cells);
        public Range Range => Cells;
        public Range Columns => new RangeImpl(this, 1, 1, 1048576, 16384, RangeKind.Columns);
        public Range Rows => new RangeImpl(this, 1, 1, 1048576, 16384, RangeKind.Rows);
        public Range get_Range(object Cell1, [Optional] object Cell2) => RangeImpl.Span(this, Cell1, Cell2);
        /// <summary>The rectangle from the first to the last filled cell (A1 on an empty sheet).</summary>
        public Range UsedRange => Values.Count == 0 ? new RangeImpl(this, 1, 1, 1, 1)
            : new RangeImpl(this, Values.Keys.Min(k => k.Row), Values.Keys.Min(k => k.Column), Values.Keys.Max(k => k.Row), Values.Keys.Max(k => k.Column));

        public void Activate()
        {
            foreach (var other in Workbook.SheetList) other.Active = other == this;
        }

        public void Delete() => Workbook.SheetList.Remove(this);
    }

    internal enum RangeKind { Cells, Rows, Columns }

    /// <summary>A rectangle of cells; its indexer takes (row, column) within it, or cell names and ranges to span.</summary>
    public class RangeImpl : Range
    {
        internal readonly WorksheetImpl Sheet;
        internal readonly int Top, Left, Bottom, Right;
        private readonly RangeKind _kind;

        internal RangeImpl(WorksheetImpl sheet, int top, int left, int bottom, int right, RangeKind kind = RangeKind.Cells)
        {
            Sheet = sheet;
            Top = top;
            Left = left;
            Bottom = Math.Max(top, bottom);
            Right = Math.Max(left, right);
            _kind = kind;
        }

        internal static RangeImpl Span(WorksheetImpl sheet, object cell1, object cell2)
        {
            var first = Resolve(sheet, cell1);
            var second = cell2 == null || cell2 is System.Reflection.Missing ? first : Resolve(sheet, cell2);
            return new RangeImpl(sheet, Math.Min(first.Top, second.Top), Math.Min(first.Left, second.Left), Math.Max(first.Bottom, second.Bottom), Math.Max(first.Right, second.Right));
        }

        private static RangeImpl Resolve(WorksheetImpl sheet, object cell)
        {
            if (cell is RangeImpl range) return range;
            var text = Convert.ToString(cell, CultureInfo.InvariantCulture).Replace("$", "");
            if (sheet.Workbook.NameList.TryGetValue(text, out var named)) return named;
            var parts = text.Split(':');
            var a = Address(parts[0]);
            var b = parts.Length > 1 ? Address(parts[1]) : a;
            // A column name alone ("A", "A:C") stands for the whole column.
            return new RangeImpl(sheet, a.Row == 0 ? 1 : a.Row, a.Column, b.Row == 0 ? 1048576 : b.Row, b.Column);
        }

        private static (int Row, int Column) Address(string address)
        {
            var match = Regex.Match(address.Trim(), "^([A-Za-z]+)([0-9]*)$");
            if (!match.Success) throw new COMException("Bad cell reference: " + address);
            int column = match.Groups[1].Value.ToUpperInvariant().Aggregate(0, (n, c) => n * 26 + c - 'A' + 1);
            return (match.Groups[2].Length == 0 ? 0 : int.Parse(match.Groups[2].Value), column);
        }

        internal static string ColumnName(int column)
        {
            string name = "";
            for (; column > 0; column = (column - 1) / 26) name = (char)('A' + (column - 1) % 26) + name;
            return name;
        }

        public dynamic this[object RowIndex, [Optional] object ColumnIndex]
        {
            get
            {
                bool noColumn = ColumnIndex == null || ColumnIndex is System.Reflection.Missing;
                if (RowIndex is string || RowIndex is RangeImpl) return Span(Sheet, RowIndex, ColumnIndex);
                int index = Convert.ToInt32(RowIndex);
                if (noColumn && _kind == RangeKind.Columns) return new RangeImpl(Sheet, Top, Left + index - 1, Bottom, Left + index - 1);
                if (noColumn && _kind == RangeKind.Rows) return new RangeImpl(Sheet, Top + index - 1, Left, Top + index - 1, Right);
                if (noColumn)
                {
                    int width = Right - Left + 1;
                    return new RangeImpl(Sheet, Top + (index - 1) / width, Left + (index - 1) % width, Top + (index - 1) / width, Left + (index - 1) % width);
                }
                int column = Convert.ToInt32(ColumnIndex);
                return new RangeImpl(Sheet, Top + index - 1, Left + column - 1, Top + index - 1, Left + column - 1);
            }
            set => ((RangeImpl)this[RowIndex, ColumnIndex]).Value = value is RangeImpl source ? source.Value : value;
        }

        /// <summary>One cell gives its value; a larger range gives an object[,] based at 1, as Excel does.</summary>
        public dynamic Value
        {
            get
            {
                if (Top == Bottom && Left == Right) return Sheet.Values.TryGetValue((Top, Left), out var one) ? one : null;
                var values = (object[,])Array.CreateInstance(typeof(object), new[] { Bottom - Top + 1, Right - Left + 1 }, new[] { 1, 1 });
                foreach (var cell in Sheet.Values.Where(c => Contains(c.Key.Row, c.Key.Column)))
                    values[cell.Key.Row - Top + 1, cell.Key.Column - Left + 1] = cell.Value;
                return values;
            }
            set
            {
                if (value is Array array && array.Rank == 2)
                {
                    for (int r = 0; r < array.GetLength(0); r++)
                        for (int c = 0; c < array.GetLength(1); c++)
                            Set(Top + r, Left + c, array.GetValue(r + array.GetLowerBound(0), c + array.GetLowerBound(1)));
                    return;
                }
                for (int r = Top; r <= Math.Min(Bottom, Top + 65535); r++)
                    for (int c = Left; c <= Math.Min(Right, Left + 1023); c++)
                        Set(r, c, value);
            }
        }

        private void Set(int row, int column, object value)
        {
            if (value == null || value is DBNull) Sheet.Values.Remove((row, column));
            else Sheet.Values[(row, column)] = value;
        }

        private bool Contains(int row, int column) => row >= Top && row <= Bottom && column >= Left && column <= Right;

        public dynamic Value2 { get => Value; set => Value = value; }
        public string Text => Convert.ToString(Sheet.Values.TryGetValue((Top, Left), out var v) ? v : "", CultureInfo.CurrentCulture);
        public dynamic Formula { get => Value; set => Value = value; }
        public int Row => Top;
        public int Column => Left;
        public Worksheet Worksheet => Sheet;
        public int Count => _kind == RangeKind.Columns ? Right - Left + 1 : _kind == RangeKind.Rows ? Bottom - Top + 1 : (Bottom - Top + 1) * (Right - Left + 1);
        public Range Cells => new RangeImpl(Sheet, Top, Left, Bottom, Right);
        public Range Rows => new RangeImpl(Sheet, Top, Left, Bottom, Right, RangeKind.Rows);
        public Range Columns => new RangeImpl(Sheet, Top, Left, Bottom, Right, RangeKind.Columns);
        public Range EntireColumn => new RangeImpl(Sheet, 1, Left, 1048576, Right, RangeKind.Columns);
        public Range EntireRow => new RangeImpl(Sheet, Top, 1, Bottom, 16384, RangeKind.Rows);
        public dynamic HorizontalAlignment { get; set; }
        public dynamic VerticalAlignment { get; set; }
        public dynamic NumberFormat { get; set; } = "General";
        public dynamic ColumnWidth { get; set; } = 8.43;
        public dynamic RowHeight { get; set; } = 15;
        public dynamic WrapText { get; set; } = false;
        public Borders Borders { get; } = new BordersImpl();
        public Font Font { get; } = new FontImpl();
        public Interior Interior { get; } = new InteriorImpl();
        public Characters Characters => new CharactersImpl();
        public dynamic Merge([Optional] object Across) => true;
        public dynamic AutoFit() => true;
        public dynamic Select() => true;
    }

    public class BordersImpl : Borders
    {
        public dynamic LineStyle { get; set; }
        public dynamic Weight { get; set; }
        public dynamic Color { get; set; }
    }

    public class FontImpl : Font
    {
        public dynamic Bold { get; set; } = false;
        public dynamic Italic { get; set; } = false;
        public dynamic Size { get; set; } = 11;
        public dynamic Name { get; set; } = "Calibri";
        public dynamic Color { get; set; }
    }

    /// <summary>Characters of a cell's text: their font is kept as set, not written.</summary>
    public class CharactersImpl : Characters
    {
        public Characters this[[Optional] object Start, [Optional] object Length] => new CharactersImpl();
        public Font Font { get; } = new FontImpl();
    }

    public class InteriorImpl : Interior
    {
        public dynamic Color { get; set; }
    }

    public class NameImpl : Name
    {
        internal NameImpl(string name, RangeImpl range)
        {
            Name = name;
            RefersToRange = range;
        }

        public string Name { get; }
        public Range RefersToRange { get; }
    }

    public class NamesImpl : Names
    {
        private readonly WorkbookClass _workbook;

        internal NamesImpl(WorkbookClass workbook)
        {
            _workbook = workbook;
        }

        public int Count => _workbook.NameList.Count;

        public Name Item([Optional] object Index, [Optional] object IndexLocal, [Optional] object RefersTo)
        {
            var entry = Index is string name ? _workbook.NameList.First(n => n.Key.Equals(name, StringComparison.OrdinalIgnoreCase))
                : _workbook.NameList.ElementAt(Convert.ToInt32(Index) - 1);
            return new NameImpl(entry.Key, entry.Value);
        }

        public Name Add([Optional] object Name, [Optional] object RefersTo)
        {
            var range = RefersTo as RangeImpl ?? throw new COMException("RefersTo must be a range.");
            _workbook.NameList[(string)Name] = range;
            return new NameImpl((string)Name, range);
        }

        public IEnumerator GetEnumerator() => _workbook.NameList.Select(n => new NameImpl(n.Key, n.Value)).ToList().GetEnumerator();
    }

    /// <summary>Reads and writes a workbook's cell values (and defined names) as an .xlsx package.</summary>
    internal static class XlsxFile
    {
        private static bool IsPackage(string path)
        {
            using (var stream = File.OpenRead(path))
            {
                return stream.ReadByte() == 'P' && stream.ReadByte() == 'K';
            }
        }

        /// <summary>Opens an HTML page as Excel does: the rows of its tables become the rows of one sheet, one cell per td/th (numbers as numbers).</summary>
        private static void ReadHtml(WorkbookClass workbook, string path)
        {
            var html = new HtmlAgilityPack.HtmlDocument();
            html.Load(path, System.Text.Encoding.UTF8, true);
            var sheet = new WorksheetImpl(workbook, Path.GetFileNameWithoutExtension(path));
            int row = 0;
            foreach (var tr in html.DocumentNode.Descendants("tr"))
            {
                row++;
                int column = 0;
                foreach (var td in tr.Elements("td").Concat(tr.Elements("th")))
                {
                    column++;
                    string text = Regex.Replace(HtmlAgilityPack.HtmlEntity.DeEntitize(td.InnerText), "\\s+", " ").Trim();
                    if (text.Length > 0)
                        sheet.Values[(row, column)] = double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, out var number) ? (object)number : text;
                    int span = td.GetAttributeValue("colspan", 1);
                    column += Math.Max(0, span - 1);
                }
            }
            workbook.SheetList.Add(sheet);
        }

        internal static void Read(WorkbookClass workbook, string path)
        {
            if (!IsPackage(path))
            {
                ReadHtml(workbook, path);
                return;
            }
            using (var package = SpreadsheetDocument.Open(path, false))
            {
                var part = package.WorkbookPart;
                var shared = part.SharedStringTablePart?.SharedStringTable.Elements<S.SharedStringItem>().Select(s => s.InnerText).ToList() ?? new List<string>();
                foreach (var sheet in part.Workbook.Sheets.Elements<S.Sheet>())
                {
                    var result = new WorksheetImpl(workbook, sheet.Name);
                    var data = ((WorksheetPart)part.GetPartById(sheet.Id)).Worksheet.GetFirstChild<S.SheetData>();
                    foreach (var cell in data?.Descendants<S.Cell>() ?? Enumerable.Empty<S.Cell>())
                    {
                        var at = RangeImpl.Span(result, cell.CellReference.Value, null);
                        string text = cell.CellValue?.Text;
                        object value = cell.DataType?.Value == S.CellValues.SharedString ? shared[int.Parse(text)]
                            : cell.DataType?.Value == S.CellValues.InlineString ? cell.InlineString?.InnerText
                            : cell.DataType?.Value == S.CellValues.String ? text
                            : double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, out var number) ? (object)number : text;
                        if (value != null) result.Values[(at.Top, at.Left)] = value;
                    }
                    workbook.SheetList.Add(result);
                }
                foreach (var name in part.Workbook.DefinedNames?.Elements<S.DefinedName>() ?? Enumerable.Empty<S.DefinedName>())
                {
                    var reference = name.Text.Split('!');
                    var sheet = workbook.SheetList.FirstOrDefault(s => s.Name == reference[0].Trim('\''));
                    if (sheet != null && reference.Length == 2) workbook.NameList[name.Name] = RangeImpl.Span(sheet, reference[1], null);
                }
            }
        }

        internal static void Write(WorkbookClass workbook, string path)
        {
            Directory.CreateDirectory(Path.GetDirectoryName(path) ?? ".");
            using (var package = SpreadsheetDocument.Create(path, SpreadsheetDocumentType.Workbook))
            {
                var part = package.AddWorkbookPart();
                part.Workbook = new S.Workbook(new S.Sheets());
                uint id = 1;
                foreach (var sheet in workbook.SheetList)
                {
                    var sheetPart = part.AddNewPart<WorksheetPart>();
                    var data = new S.SheetData();
                    foreach (var row in sheet.Values.GroupBy(v => v.Key.Row).OrderBy(g => g.Key))
                    {
                        var xmlRow = new S.Row { RowIndex = (uint)row.Key };
                        foreach (var cell in row.OrderBy(c => c.Key.Column))
                        {
                            string reference = RangeImpl.ColumnName(cell.Key.Column) + cell.Key.Row;
                            xmlRow.Append(IsNumber(cell.Value)
                                ? new S.Cell { CellReference = reference, CellValue = new S.CellValue(Convert.ToDouble(cell.Value).ToString("R", CultureInfo.InvariantCulture)) }
                                : new S.Cell { CellReference = reference, DataType = S.CellValues.InlineString, InlineString = new S.InlineString(new S.Text(Convert.ToString(cell.Value, CultureInfo.CurrentCulture))) });
                        }
                        data.Append(xmlRow);
                    }
                    sheetPart.Worksheet = new S.Worksheet(data);
                    part.Workbook.Sheets.Append(new S.Sheet { Id = part.GetIdOfPart(sheetPart), SheetId = id++, Name = sheet.Name });
                }
                if (workbook.NameList.Count > 0)
                {
                    part.Workbook.Append(new S.DefinedNames(workbook.NameList.Select(n => new S.DefinedName(
                        "'" + n.Value.Sheet.Name + "'!$" + RangeImpl.ColumnName(n.Value.Left) + "$" + n.Value.Top + ":$" + RangeImpl.ColumnName(n.Value.Right) + "$" + n.Value.Bottom) { Name = n.Key })));
                }
                part.Workbook.Save();
            }
        }

        private static bool IsNumber(object value) => value is double || value is int || value is long || value is decimal || value is float || value is short;
    }
}
