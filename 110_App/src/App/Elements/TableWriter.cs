/*
 * Writes a CellGrid to a TextWriter as text built from StringTable fragments;
 * WordSession.InsertGeneratedFile saves this text to a temporary file and inserts it into a
 * document range. WriteTo writes an opening fragment, then for each row a start fragment, one
 * WriteCell call per cell and an end fragment, and last a closing fragment. WriteCell turns the
 * cell's style flags, alignment, font, scale, rotation and hidden flag into a style string and a
 * number, then writes the cell text between optional width and height wrappers.
 */
using System.Drawing;
using System.Globalization;
using System.IO;
using App.Appointments;
using App.Resources;

namespace App.Elements;

/// <summary>
/// Класс-таблица, для заполнения через Word.
/// </summary>
public class TableWriter : CellGrid
{
    public void WriteTo(TextWriter writer)
    {
        writer.WriteLine(StringTable.dJL());
        for (var row = 0; row < Rows.Count; row++)
        {
            writer.WriteLine(StringTable.BoU());
            for (var column = 0; column < Rows[row].Count; column++)
            {
                var tmp = Rows[row][column];
                // Row and column 0 are flagged so that italic cells in the first row skip the
                // dJm/dJN pair and italic cells in the first column skip the dJn/dJO pair.
                WriteCell(writer, tmp, row == 0, column == 0);
            }
            writer.WriteLine(StringTable.BoY());
        }
        writer.WriteLine(StringTable.BoZ());
    }

    private void WriteCell(TextWriter writer, TextCell cell, bool firstRow, bool firstColumn)
    {
        var line = StringTable.ao();
        // IsItalic is checked before IsBold, so a cell with both flags gets only the italic
        // fragments; a bold cell gets all eight of its fragments, with no first-row or
        // first-column exception.
        if (cell.IsItalic)
        {
            line += StringTable.dJl();
            line += StringTable.dJM();
            if (!firstRow)
            {
                line += StringTable.dJm();
                line += StringTable.dJN();
            }
            if (!firstColumn)
            {
                line += StringTable.dJn();
                line += StringTable.dJO();
            }
            line += StringTable.dJo();
        }
        else if (cell.IsBold)
        {
            line += StringTable.dJl();
            line += StringTable.dJM();
            line += StringTable.dJn();
            line += StringTable.dJO();
            line += StringTable.dJP();
            line += StringTable.dJp();
            line += StringTable.dJm();
            line += StringTable.dJN();
        }

        // Bottom alignments match no case in either switch, so they add nothing to line.
        switch (cell.Alignment)
        {
            case ContentAlignment.TopLeft:
            case ContentAlignment.MiddleLeft:
                line += StringTable.dJQ();
                break;

            case ContentAlignment.TopRight:
            case ContentAlignment.MiddleRight:
                line += StringTable.dJq();
                break;

            case ContentAlignment.TopCenter:
            case ContentAlignment.MiddleCenter:
                line += StringTable.dJR();
                break;
        }
        switch (cell.Alignment)
        {
            case ContentAlignment.MiddleLeft:
            case ContentAlignment.MiddleCenter:
            case ContentAlignment.MiddleRight:
                line += StringTable.dJr();
                break;

            case ContentAlignment.TopLeft:
            case ContentAlignment.TopCenter:
            case ContentAlignment.TopRight:
                line += StringTable.dJS();
                break;
        }
        if (cell.CellFont != null)
        {
            line += string.Format(StringTable.dJs(), cell.CellFont.FontFamily.Name);
            line += string.Format(StringTable.dJT(), cell.CellFont.SizeInPoints.ToString(CultureInfo.InvariantCulture));
        }
        if (cell.Scale > 0)
        {
            line += string.Format(StringTable.dJt(), cell.Scale.ToString(CultureInfo.InvariantCulture));
        }
        // A hidden cell uses RowCount in place of Rotation. For example, Rotation 2 with the cell
        // hidden and RowCount 5 gives 5, while Rotation 0 on a cell that is not hidden gives 0.
        var input = 0;
        if ((cell.Rotation > 0)
            || cell.IsHidden)
        {
            input = cell.Rotation;
            if (cell.IsHidden)
            {
                input = RowCount;
            }
        }
        // One of four opening formats is chosen, depending on whether line is non-empty and
        // whether input is positive.
        if (!string.IsNullOrEmpty(line) && input > 0)
        {
            writer.Write(StringTable.dJU(), line, input);
        }
        else if (!string.IsNullOrEmpty(line))
        {
            writer.Write(StringTable.dJu(), line);
        }
        else if (input > 0)
        {
            writer.Write(StringTable.dJV(), input);
        }
        else
        {
            writer.Write(StringTable.BPC());
        }

        // Width and Height must equal exactly 1 to get their wrappers; the closing wrappers below
        // mirror the opening ones in reverse order.
        if (cell.Width == 1)
        {
            writer.Write(StringTable.aCO());
        }

        if (cell.Height == 1)
        {
            writer.Write(StringTable.dJv());
        }
        // Null or empty text writes bqT() instead; any other text is written unchanged.
        if (!string.IsNullOrEmpty(cell.Text))
        {
            writer.Write(cell.Text);
        }
        else
        {
            writer.Write(StringTable.bqT());
        }
        if (cell.Height == 1)
        {
            writer.Write(StringTable.dJW());
        }

        if (cell.Width == 1)
        {
            writer.Write(StringTable.aCo());
        }

        writer.Write(StringTable.BoV());
    }
}
