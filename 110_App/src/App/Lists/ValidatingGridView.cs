/*
 * Adds name checks to a two-column grid, treating column 0 as the name and column 1 as the value.
 * ValidateRows reads each row's name and value, taking uncommitted text from an open editor. It
 * colours invalid names, removes rows where both cells are empty, and reports an error unless
 * every remaining row passed.
 */
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using System.Drawing;
using App.Grid;

namespace App.Lists
{
    class ValidatingGridView : DataGridView
    {
        /// <summary>
        /// Committed values are trimmed, and null is read as empty. If a TextBox editor is open on
        /// this row, its trimmed live text replaces the value of the column being edited, so the
        /// checks see what the user has typed but not yet committed.
        /// </summary>
        private void ReadRowValues(DataGridViewRow dataGridViewRow, ref string name, ref string value)
        {
            name = dataGridViewRow.Cells[0].Value != null ? (dataGridViewRow.Cells[0].Value as string).Trim() : string.Empty;
            value = dataGridViewRow.Cells[1].Value != null ? (dataGridViewRow.Cells[1].Value as string).Trim() : string.Empty;

            if (EditingControl != null)
            {
                TextBox textbox = EditingControl as TextBox;
                if (textbox != null)
                {
                    DataGridViewCell cell = CurrentCell;
                    if (cell.RowIndex == dataGridViewRow.Index)
                    {
                        switch (cell.ColumnIndex)
                        {
                            case 0:
                                name = textbox.Text.Trim();
                                break;
                            case 1:
                                value = textbox.Text.Trim();
                                break;
                        }
                    }
                }
            }
        }

        private void SetCellColor(DataGridViewCell dataGridViewCell, global::System.Drawing.Color color)
        {
            // While a cell is being edited, the editing control and its panel cover it, so those
            // are coloured instead of the cell style.
            if (CurrentCell == dataGridViewCell && CurrentCell.IsInEditMode && EditingControl != null && EditingPanel != null)
            {
                this.EditingPanel.BackColor = color;
                this.EditingControl.BackColor = color;
            }
            else
            {
                dataGridViewCell.Style.BackColor = color;
            }
        }

        #region - - - ConditionalValidation - - -
        public void ValidateRows(FormValidator validator)
        {
            IList<string> aAlreadyFound = new List<string>();

            IList<DataGridViewRow> aRemovableRows = new List<DataGridViewRow>();

            foreach (DataGridViewRow dataGridViewRow in Rows)
            {
                if (!dataGridViewRow.IsNewRow)
                {
                    string sName = String.Empty;
                    string sVal = String.Empty;

                    ReadRowValues(dataGridViewRow, ref sName, ref sVal);

                    if (String.IsNullOrEmpty(sName) &&
                        String.IsNullOrEmpty(sVal))
                    {
                        // Fully empty rows are collected here and removed after the loop, because
                        // removing from Rows while enumerating it would break the enumeration.
                        aRemovableRows.Add(dataGridViewRow);
                    }

                    // A name fails if it is empty, already seen earlier in the grid (an exact,
                    // case-sensitive match), or does not match KeyPattern. The first occurrence of
                    // a duplicate stays white and later ones turn salmon.
                    if (String.IsNullOrEmpty(sName) // Required Field
                        || aAlreadyFound.Contains(sName) // Unique ?
                        || !Regex.IsMatch(sName, global::App.Controls.PairListEditor.KeyPattern)) // Denomination
                    {
                        SetCellColor(dataGridViewRow.Cells[0], Color.Salmon); // marked Cell
                    } // unique, not empty und a valid identifier
                    else
                    {
                        aAlreadyFound.Add(sName);
                        SetCellColor(dataGridViewRow.Cells[0], Color.White); // normal Cell
                    }
                }
            }

            foreach (DataGridViewRow removableRow in aRemovableRows)
            {
                try
                {
                    // If a removal throws, the exception is ignored and that row stays.
                    Rows.Remove(removableRow);
                }
                catch
                {
                }
            }

            // The rows passed only if the count of valid names plus one for the new-input row
            // equals Rows.Count. Three valid rows give 3 + 1 = 4, so no error; with one duplicate
            // among them, 2 + 1 is not 4, and that mismatch is passed as the error condition.
            validator.ShowErrorIf(this, ((aAlreadyFound.Count + 1) != Rows.Count), string.Empty);
        }
        #endregion
    }
}
