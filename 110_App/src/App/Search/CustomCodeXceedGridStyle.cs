/*
 * Sets up grid cell viewers so that every non-boolean column is drawn as plain text and the status
 * column is drawn by a viewer that paints a small green dot. ColumnViewerSetup picks a viewer for
 * each column, and StatusDotCellViewer decides for each cell, from the row's value column, whether
 * the dot appears.
 */
using System;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Xceed.Grid;
using System.Runtime.InteropServices;
using Dialogs2;

namespace App.Search
{
    [ComVisible(true)]
    public class ColumnViewerSetup : GridView
    {
        public ColumnViewerSetup() { }

        protected override void ApplyCellViewers()
        {
            foreach (Column column in this.Grid().Columns)
            {
                // Boolean columns keep whatever viewer they already had.
                if (column.DataType != typeof(bool))
                    column.CellViewer = new TextCellViewer();

                // This check runs after the text assignment, so the status column ends up with the
                // dot viewer whatever its data type.
                if (Operators.CompareString(column.FieldName, ContactSyncManager.ColumnKeys.StatusColumn, false) == 0)
                    // Колонка статуса отображается точкой
                    column.CellViewer = new StatusDotCellViewer();
            }
        }
    }

    [ComVisible(true)]
    public class StatusDotCellViewer : TextCellViewer
    {
        public StatusDotCellViewer() { }

        /// <summary>
        /// Переопределяем отрисовку ячейки
        /// </summary>
        public override bool PaintCellValue(GridPaintEventArgs e, Cell cell)
        {
            // The column is matched here by the cell's AccessibleName, while ApplyCellViewers
            // matches it by FieldName.
            if (Operators.CompareString(cell.AccessibleName, ContactSyncManager.ColumnKeys.StatusColumn, false) == 0)
            {
                // Если значение заполнено, то рисуем зеленую точку
                if (Information.IsDBNull(cell.ParentRow.Cells[ContactSyncManager.ColumnKeys.ValueColumn].Value) == false)
                {
                    // A DBNull value and an empty string both leave the cell blank.
                    if (Operators.CompareString(Conversions.ToString(cell.ParentRow.Cells[ContactSyncManager.ColumnKeys.ValueColumn].Value), "", false) != 0)
                    {
                        e.Graphics.PixelOffsetMode = System.Drawing.Drawing2D.PixelOffsetMode.HighQuality;
                        // The 5x5 dot is placed from the column and row size: a column 30 wide and
                        // a row 20 high give x = 20 and y = 8.
                        e.Graphics.FillEllipse(new System.Drawing.SolidBrush(System.Drawing.Color.LimeGreen), (int)System.Math.Round(checked(cell.ParentColumn.Width / 1.5)),
                            (int)System.Math.Round(checked(((Row)cell.ParentRow).Height / 2.5)), 5, 5);
                    }
                }
            }

            // True is returned in every case, including when nothing was drawn.
            return true;
        }
    }
}
