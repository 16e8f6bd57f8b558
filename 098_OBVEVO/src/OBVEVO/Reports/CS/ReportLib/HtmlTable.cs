/*
 * Renders a grid of CellRow objects as an HTML table whose inline styles also carry Office mso-
 * border properties. HtmlTable inherits its row list and column count from the DataTable declared
 * below, which takes precedence over System.Data.DataTable because it sits in the same namespace.
 * WriteTableToHTML walks rows and cells in order and passes each cell to WriteCell with flags
 * telling whether it is in the first row or the first column. WriteCell turns a cell's border,
 * alignment, font, width and merge settings into one style string and colspan, then writes the
 * text wrapped in optional bold and italic tags.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.IO;
using System.Globalization;

namespace OBVEVO.Reports.CS.ReportLib
{
    /// <summary>
    /// Adds HTML output to the grid. The caller fills Rows with one list per table row and sets
    /// Columns, which WriteCell uses as the colspan of cells marked MergeAllCells.
    /// </summary>
    public class HtmlTable : DataTable
    {
        /// <summary>
        /// Writes one table element with one tr per inner list. Rows may differ in length because
        /// the cell loop uses each row's own Count, and an empty Rows gives an empty table.
        /// </summary>
        public void WriteTableToHTML(TextWriter writer)
        {
            writer.WriteLine(@"<table cellspacing=""0"" cellpadding=""0"" style=""border-collapse: collapse;"">");

            for (int r = 0; r < this.Rows.Count; r++)
            {
                writer.WriteLine("<tr>");

                for (int c = 0; c < this.Rows[r].Count; c++)
                {
                    CellRow cell = this.Rows[r][c];

                    // Only the first-row and first-column flags are passed, because they decide
                    // which shared borders a cell draws; cell (0,0) keeps all four.
                    WriteCell(writer, cell, r == 0, c == 0);
                }

                writer.WriteLine("</tr>");
            }

            writer.WriteLine("</table>");
        }

        /// <summary>
        /// Builds the cell style by appending CSS declarations to one string in a fixed order:
        /// borders, horizontal alignment, vertical alignment, font, width.
        /// </summary>
        private void WriteCell(TextWriter writer, CellRow cell, bool isFirstRow, bool isFirstColumn)
        {
            string tdStyle = "";


            // DrawingAllLines wins over DrawingLine when both are set. The mso-*-alt declarations
            // are Office-specific values written beside each plain CSS border value.
            if (cell.DrawingAllLines)
            {
                tdStyle += @"border: 1.0pt solid black;";
                tdStyle += @"mso-border-alt:solid black 0.5pt;";
                // если не первая строка, то отсекаем верхнею границу
                if (! isFirstRow)
                {
                    // Inner cells draw only their right and bottom edges, and the first row and
                    // first column add top and left, so each shared edge gets one line. In a 2×2
                    // grid, cell (1,1) draws right and bottom, and its top line comes from the
                    // bottom of cell (0,1).
                    tdStyle += @"border-top: none;";
                    tdStyle += @"mso-border-top-alt:solid black 0.5pt;";
                }
                // если не первая колонка, то отсекаем левую границу
                if (! isFirstColumn)
                {
                    tdStyle += @"border-left: none;";
                    tdStyle += @"mso-border-left-alt:solid black 0.5pt;";
                }
                tdStyle += @"padding:2.25pt 5.4pt 2.25pt 5.4pt;";
            }
            else if (cell.DrawingLine)
            {
                // A DrawingLine cell keeps only its bottom border, which draws a rule under the
                // text.
                tdStyle += @"border: 1.0pt solid black;";
                tdStyle += @"mso-border-alt:solid black 0.5pt;";
                tdStyle += @"border-left: none;";
                tdStyle += @"mso-border-left-alt:solid black 0.5pt;";
                tdStyle += @"border-right: none;";
                tdStyle += @"mso-border-right-alt:solid black 0.5pt;";
                tdStyle += @"border-top: none;";
                tdStyle += @"mso-border-top-alt:solid black 0.5pt;";
            }
            
            // Bottom alignments match no case in either switch, so such cells get no text-align or
            // vertical-align rule and fall back to the defaults.
            switch (cell.Alignment)
            {
                case ContentAlignment.TopLeft:
                case ContentAlignment.MiddleLeft:
                    tdStyle += @"text-align: left;";
                    break;

                case ContentAlignment.TopRight:
                case ContentAlignment.MiddleRight:
                    tdStyle += @"text-align: right;";
                    break;

                case ContentAlignment.TopCenter:
                case ContentAlignment.MiddleCenter:
                    tdStyle += @"text-align: center;";
                    break;
            }

            switch (cell.Alignment)
            {
                case ContentAlignment.MiddleLeft:
                case ContentAlignment.MiddleCenter:
                case ContentAlignment.MiddleRight:
                    tdStyle += @"vertical-align: middle;";
                    break;

                case ContentAlignment.TopLeft:
                case ContentAlignment.TopCenter:
                case ContentAlignment.TopRight:
                    tdStyle += @"vertical-align: top;";
                    break;
            }

            if (cell.FontItem != null)
            {
                tdStyle += string.Format(@"font-family: {0};", cell.FontItem.FontFamily.Name);
                // InvariantCulture keeps a dot as the decimal separator, so 10.5 becomes "10.5pt"
                // even under a culture that would print "10,5".
                tdStyle += string.Format(@"font-size: {0}pt;", cell.FontItem.SizeInPoints.ToString(CultureInfo.InvariantCulture));
            }

            // A width of zero or less writes no width, leaving the column size to the table.
            if (cell.ColumnWidth > 0)
            {
                tdStyle += string.Format(@"width: {0}pt;", cell.ColumnWidth.ToString(CultureInfo.InvariantCulture));
            }

            // A count of 0 means no colspan is written. MergeAllCells overrides MergeColumn with
            // the table's Columns: with Columns = 5 and MergeColumn = 2, a MergeAllCells cell
            // spans 5, and if Columns is 0 no colspan results.
            int columnsCount = 0;
            if (cell.MergeColumn > 0 || cell.MergeAllCells)
            {
                columnsCount = cell.MergeColumn;
                if (cell.MergeAllCells)
                {
                    columnsCount = this.Columns;
                }
            }

            // Four branches ensure that an empty style or colspan attribute is never written.
            // tdStyle is empty only for a cell with no borders, a bottom alignment, no font and no
            // width.
            if (!string.IsNullOrEmpty(tdStyle) && columnsCount > 0)
            {
                writer.Write(@"<td style=""{0}"" colspan=""{1}"">", tdStyle, columnsCount);
            }
            else if (!string.IsNullOrEmpty(tdStyle))
            {
                writer.Write(@"<td style=""{0}"">", tdStyle);
            }
            else if (columnsCount > 0)
            {
                writer.Write(@"<td colspan=""{0}"">", columnsCount);
            }
            else
            {
                writer.Write(@"<td>");
            }

            // Only the value 1 turns bold or italic on. The closing tags are written in reverse
            // order so the tags nest.
            if (cell.BoldTextItem == 1)
            {
                writer.Write(@"<b>");
            }
            if (cell.ItalicTextItem == 1)
            {
                writer.Write(@"<i>");
            }

            // TextItem is written as is, without HTML encoding, so any markup inside it reaches
            // the output. Empty or null text becomes a non-breaking space so the cell still
            // renders with its borders, and AddSpace pads only non-empty text.
            if (!String.IsNullOrEmpty(cell.TextItem) )
            {
                writer.Write(cell.TextItem);
                if (cell.AddSpace) writer.Write(@"&nbsp;");
            }
            else
            {
                writer.Write(@"&nbsp;");
            }

            if (cell.ItalicTextItem == 1)
            {
                writer.Write(@"</i>");
            }
            if (cell.BoldTextItem == 1)
            {
                writer.Write(@"</b>");
            }

            writer.Write(@"</td>");
        }
    }

    /// <summary>
    /// Holds the cell grid. Rows is a list of rows, each a list of cells, and Columns is the count
    /// used for full-width merges.
    /// </summary>
    public class DataTable
    {
        public List<List<CellRow>> Rows { get; set; }

        public int Columns { get; set; }

        public DataTable()
        {
            this.Rows = new List<List<CellRow>>();
        }
    }

    /// <summary>
    /// One table cell with its text, formatting, border mode and merge settings, as read by
    /// HtmlTable.WriteCell.
    /// </summary>
    public class CellRow
    {
        public Font FontItem { get; set; }

        /// <summary>
        /// Stored as an int; WriteCell treats only 1 as bold, and ItalicTextItem follows the same
        /// rule.
        /// </summary>
        public int BoldTextItem { get; set; }

        public int ItalicTextItem { get; set; }

        public string TextItem { get; set; }

        public ContentAlignment Alignment { get; set; }

        public bool DrawingLine { get; set; }

        public bool DrawingAllLines { get; set; }

        public bool DrawingWithoutLines { get; set; }

        public Bitmap FileLogo { get; set; } // Картинка - логотип

        public bool MergeAllCells { get; set; }

        public int MergeRows { get; set; }

        public Office.CellRowMergeType MergeType { get; set; }

        /// <summary>
        /// Number of columns the cell spans. Values of 0 or below write no colspan unless
        /// MergeAllCells is set.
        /// </summary>
        public int MergeColumn { get; set; }
        /// <summary>
        /// Cell width in points; 0 leaves the width unset.
        /// </summary>
        public float ColumnWidth { get; set; }

        public bool AddSpace { get; set; }


        /// <summary>
        /// Sets DrawingLine (bottom-only border) and forces DrawingAllLines off. A call with all
        /// seven arguments also matches the optional-parameter overload below, but C# prefers this
        /// one because it needs no default values.
        /// </summary>
        public CellRow(string text, Font font, int bold, int italic, ContentAlignment align, bool drawingLine, bool mergeCell)
        {
            TextItem = text;
            FontItem = font;
            BoldTextItem = bold;
            ItalicTextItem = italic;
            Alignment = align;
            DrawingLine = drawingLine;
            DrawingAllLines = false;
            MergeAllCells = mergeCell;
            MergeRows = 0;
            ColumnWidth = 0;
        }

        /// <summary>The arguments after the font may be left out.</summary>
        public CellRow(string text, Font font, int bold = 0, int italic = 0, ContentAlignment contentAligment = ContentAlignment.TopLeft, bool drawingAllLines = true, bool mergeColumn = false, int mergeRow = 0, float cellWidth = 0, Office.CellRowMergeType mergeType = Office.CellRowMergeType.None, bool addSpace = false)
        {
            TextItem = text;
            FontItem = font;
            BoldTextItem = bold;
            ItalicTextItem = italic;
            Alignment = contentAligment;
            AddSpace = addSpace;
            // In this overload drawingAllLines defaults to true, so a cell built from only text
            // and font gets full borders.
            DrawingAllLines = drawingAllLines;
            // The bool mergeColumn argument sets MergeAllCells, spanning the whole table, not a
            // column count.
            MergeAllCells = mergeColumn;
            MergeRows = mergeRow;
            ColumnWidth = cellWidth;
            MergeType = mergeType;

        }

        /// <summary>
        /// The font comes before the text, which sets this overload apart from the others. The int
        /// mergeColumn sets the colspan count directly.
        /// </summary>
        public CellRow(Font font, string text, int bold, int italic, ContentAlignment align, bool drawingAllLines, int mergeColumn, int mergeRow, float cellWidth)
        {
            TextItem = text;
            FontItem = font;
            BoldTextItem = bold;
            ItalicTextItem = italic;
            Alignment = align;
            DrawingAllLines = drawingAllLines;
            MergeColumn = mergeColumn;
            MergeRows = mergeRow;
            ColumnWidth = cellWidth;
        }

        /// <summary>
        /// Sets only text, font, alignment and DrawingWithoutLines. Both border flags stay false,
        /// so WriteCell draws no border for such a cell.
        /// </summary>
        public CellRow(string text, Font font, ContentAlignment align, bool drawingWithoutLines)
        {
            TextItem = text;
            FontItem = font;
            Alignment = align;
            DrawingWithoutLines = drawingWithoutLines;
        }
    }
}
