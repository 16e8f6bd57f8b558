/*
 * Appends rows built from a report DataTable to an existing Word table. Each data row becomes one
 * TableRow and each data cell becomes one TableCell. The borders, merges, font size, bold, italic
 * and alignment of a cell come from the flags and font of the report cell. A ContentAlignment
 * value is split in two: its row sets the cell's vertical alignment and its column sets the
 * paragraph's justification. A row holding a cell that asks to merge all cells is padded with
 * horizontal-continue cells up to the column count of the DataTable. Rows already in the table are
 * not touched.
 */
using System.Linq;
using OBVEVO.Reports.CS.ReportLib;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Wordprocessing;
using Office = OBVEVO.Reports.CS.ReportLib.Office;

namespace Docum.Extensions
{
    public static class TableExtension
    {


        /// <summary>
        /// Rows are appended at the end of tbl in the order of dataTable.Rows, so calling this
        /// twice adds the rows twice.
        /// </summary>
        public static void FillValueInTable(this Table tbl, DataTable dataTable)
        {
            foreach (var row in dataTable.Rows)
            {
                var tableRow = new TableRow();
                // These are reset for each row. mergedAllCells notes whether any cell asked for a
                // full-width merge, and countColumns counts the cells created, which the padding
                // step after the loop uses.
                var mergedAllCells = false;
                var countColumns = 0;
                foreach (var cell in row)
                {
                    // Clear shading with auto colour and fill gives no background. The vertical
                    // alignment comes from the row of the cell's ContentAlignment.
                    var tableCell = new TableCell
                    {
                        TableCellProperties = new TableCellProperties
                        {
                            Shading = new Shading() { Val = ShadingPatternValues.Clear, Color = "auto", Fill = "auto" },
                            TableCellVerticalAlignment = new TableCellVerticalAlignment() { Val = ConvertCellVerticalAlignment(cell.Alignment) }
                        }
                    };
                    // DrawingAllLines takes precedence over DrawingLine. Border Size is in eighths
                    // of a point, so 4 draws single half-point lines on all six edges.
                    if (cell.DrawingAllLines)
                    {
                        tableCell.TableCellProperties.TableCellBorders = new TableCellBorders
                        {
                            TopBorder = new TopBorder() { Val = BorderValues.Single, Size = (UInt32Value)4U, Space = (UInt32Value)0U, Color = "auto" },
                            BottomBorder = new BottomBorder() { Val = BorderValues.Single, Size = (UInt32Value)4U, Space = (UInt32Value)0U, Color = "auto" },
                            LeftBorder = new LeftBorder() { Val = BorderValues.Single, Size = (UInt32Value)4U, Space = (UInt32Value)0U, Color = "auto" },
                            RightBorder = new RightBorder() { Val = BorderValues.Single, Size = (UInt32Value)4U, Space = (UInt32Value)0U, Color = "auto" },
                            InsideHorizontalBorder = new InsideHorizontalBorder() { Val = BorderValues.Single, Size = (UInt32Value)4U, Space = (UInt32Value)0U, Color = "auto" },
                            InsideVerticalBorder = new InsideVerticalBorder() { Val = BorderValues.Single, Size = (UInt32Value)4U, Space = (UInt32Value)0U, Color = "auto" }
                        };
                    }
                    else if (cell.DrawingLine)
                    {
                        // Only a bottom border is drawn, which gives an underline under the cell.
                        tableCell.TableCellProperties.TableCellBorders = new TableCellBorders()
                        {
                            BottomBorder = new BottomBorder() { Val = BorderValues.Single, Size = (UInt32Value)4U, Space = (UInt32Value)0U, Color = "auto" }
                        };
                    }
                    if (cell.MergeAllCells)
                    {
                        // Restart opens a horizontal merge, and the Continue cells added after the
                        // loop join it.
                        tableCell.TableCellProperties.HorizontalMerge = new HorizontalMerge() { Val = MergedCellValues.Restart };
                        mergedAllCells = true;
                    }
                    // Start opens a vertical merge and Continue extends the one from the row
                    // above. Any other type leaves the cell out of vertical merging.
                    if (cell.MergeType == Office.CellRowMergeType.Start)
                    {
                        tableCell.TableCellProperties.VerticalMerge = new VerticalMerge() { Val = MergedCellValues.Restart };
                    }
                    else if (cell.MergeType == Office.CellRowMergeType.Continue)
                    {
                        tableCell.TableCellProperties.VerticalMerge = new VerticalMerge() { Val = MergedCellValues.Continue };
                    }
                    var run = new Run(new Text(cell.TextItem));
                    if (cell.FontItem != null)
                    {
                        // FontSize is measured in half-points, so the point size is doubled and
                        // then truncated. For example 10.5 pt gives "21" and 11.3 pt gives "22".
                        run.RunProperties = new RunProperties
                        {
                            FontSize = new FontSize
                            {
                                Val = ((int)(cell.FontItem.Size * 2)).ToString()
                            }
                        };
                        // Bold and italic are applied only when the flag equals exactly 1, and
                        // only when a font is given.
                        if (cell.BoldTextItem == 1)
                        {
                            run.RunProperties.Bold = new Bold();
                        }
                        if (cell.ItalicTextItem == 1)
                        {
                            run.RunProperties.Italic = new Italic();
                        }

                    }
                    var paragraph = new Paragraph(run);
                    // Without a font, no justification is set and the paragraph keeps its default
                    // alignment.
                    if (cell.FontItem != null)
                    {
                        paragraph.ParagraphProperties = new ParagraphProperties
                        {
                            Justification = new Justification
                            {
                                Val = ConvertCellHorizontalAlignment(cell.Alignment)
                            }
                        };
                    }
                    tableCell.Append(paragraph);
                    tableRow.Append(tableCell);
                    countColumns++;
                }
                // For example, with 5 columns and a merged row of 2 cells, 3 Continue cells are
                // appended. If the row has more cells than columns, the loop runs zero times.
                if (mergedAllCells && countColumns != dataTable.Columns)
                {
                    var lastCell = tableRow.LastChild as TableCell;
                    // The range is fixed before the loop starts, because the loop does not change
                    // countColumns.
                    for (int i = 0; i < dataTable.Columns - countColumns; i++)
                    {
                        var tableCell = new TableCell
                        {
                            TableCellProperties = new TableCellProperties
                            {
                                HorizontalMerge = new HorizontalMerge() { Val = MergedCellValues.Continue },
                            }
                        };
                        // The borders of the last real cell are cloned so the merged span keeps
                        // the same lines. A clone is needed because an OpenXml element can belong
                        // to only one parent.
                        if (lastCell?.TableCellProperties?.TableCellBorders != null)
                            tableCell.TableCellProperties.TableCellBorders = (TableCellBorders)lastCell.TableCellProperties.TableCellBorders.Clone(); ;

                        // A table cell must contain a paragraph, so each padding cell gets an
                        // empty one.
                        tableCell.Append(new Paragraph(
                            new Run(new Text(string.Empty))
                        ));
                        tableRow.Append(tableCell);
                    }
                }
                tbl.Append(tableRow);
            }
        }

        /// <summary>
        /// Maps the row of a ContentAlignment to the vertical alignment of the cell. An unknown
        /// value falls back to Top.
        /// </summary>
        private static TableVerticalAlignmentValues ConvertCellVerticalAlignment(System.Drawing.ContentAlignment align)
        {
            switch (align)
            {
                case System.Drawing.ContentAlignment.TopLeft:
                case System.Drawing.ContentAlignment.TopCenter:
                case System.Drawing.ContentAlignment.TopRight:
                    return TableVerticalAlignmentValues.Top;

                case System.Drawing.ContentAlignment.MiddleLeft:
                case System.Drawing.ContentAlignment.MiddleCenter:
                case System.Drawing.ContentAlignment.MiddleRight:
                    return TableVerticalAlignmentValues.Center;

                case System.Drawing.ContentAlignment.BottomLeft:
                case System.Drawing.ContentAlignment.BottomCenter:
                case System.Drawing.ContentAlignment.BottomRight:
                    return TableVerticalAlignmentValues.Bottom;

                default:
                    return TableVerticalAlignmentValues.Top;
            }
        }

        /// <summary>
        /// Maps the column of a ContentAlignment to the justification of the paragraph. An unknown
        /// value falls back to Left.
        /// </summary>
        private static JustificationValues ConvertCellHorizontalAlignment(System.Drawing.ContentAlignment align)
        {
            switch (align)
            {
                case System.Drawing.ContentAlignment.TopLeft:
                case System.Drawing.ContentAlignment.MiddleLeft:
                case System.Drawing.ContentAlignment.BottomLeft:
                    return JustificationValues.Left;

                case System.Drawing.ContentAlignment.TopCenter:
                case System.Drawing.ContentAlignment.MiddleCenter:
                case System.Drawing.ContentAlignment.BottomCenter:
                    return JustificationValues.Center;

                case System.Drawing.ContentAlignment.TopRight:
                case System.Drawing.ContentAlignment.MiddleRight:
                case System.Drawing.ContentAlignment.BottomRight:
                    return JustificationValues.Right;

                default:
                    return JustificationValues.Left;
            }
        }

    }



}
