/*
 * A user control for editing a list of name/value custom fields in a grid. DataLoad fills the name
 * auto-complete list from the home's custom field names and the grid rows from the given fields.
 * DataSave clears the target collection and rebuilds it from every row except the new-row
 * placeholder. Typing, finishing an edit and deleting a row each raise the handler registered
 * through InitializeValidation. ValidateControls runs Internal_DGV.Validate, which colours name
 * cells, drops rows that are empty in both columns, and reports to the validation context whether
 * any row failed. The group box labels show the selected row's name and value.
 */
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using System.ComponentModel;

namespace GALRIRIX.Economic.Subjects.UI
{
    public class UCCustomFields : UserControl, IClearable
    {

        #region ------ Number Criteria --------


        /// <summary>
        /// A valid name is made entirely of Latin or Cyrillic letters, digits, commas and spaces. ё
        /// and Ё are listed separately because they lie outside the а-я and А-Я ranges. For
        /// example, "Код 1" matches, while "a-b" fails because of the hyphen.
        /// </summary>
        public static string CustomFieldNamePattern = @"^([a-z]|[A-Z]|[а-я]|[А-Я]|\d|,| |ё|Ё)+$";

        #endregion

        /// <summary>
        /// Stays null until InitializeValidation adds a handler, which is why each raise checks for
        /// null first.
        /// </summary>
        EventHandler _onEndEdit = null;

        /// <summary>
        /// FillAutoCompleteVariants only appends to this collection and never clears it, so
        /// repeated loads keep adding names.
        /// </summary>
        AutoCompleteStringCollection _variantsAC = new AutoCompleteStringCollection();

        private System.Windows.Forms.Button btnAdd;
        private System.Windows.Forms.Button btnDel;
        private Internal_DGV dgvCustomFields;
        private System.Windows.Forms.Label lblCustomFieldName;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.Label lblCustomFieldValue;
        private System.Windows.Forms.DataGridViewTextBoxColumn colName;
        private System.Windows.Forms.DataGridViewTextBoxColumn colValue;

        private System.ComponentModel.IContainer components = null;

        //------------------------------------------------------

        public UCCustomFields()
        {
           InitializeComponent();
        }

        //-----------------------------------------------------------

        public AutoCompleteStringCollection AutoCompleteVariants
        {
            get { return _variantsAC; }
        }

        //-----------------------------------------------------------

        public void DataLoad(GALRIRIX.Economic.Import.ICustomFields fields, IESHome home)
        {
            // The home is passed where ICustomFields is expected, so its own custom field names
            // become the suggestions. A null home or null fields argument skips that part.
            if (home != null && home.CustomFields != null)
            {
                FillAutoCompleteVariants(home);
            }

            if (fields != null )
            {
                FillTable(fields);
            }
        }

        public void FillAutoCompleteVariants(Economic.Import.ICustomFields variants)
        {
            foreach (Economic.Import.ICustomField field in variants.CustomFields)
            {
                _variantsAC.Add(field.Name);
            }
        }

        public void FillTable(Economic.Import.ICustomFields fields)
        {
            // Existing rows are cleared first. Each cell is cloned from its column's template so
            // it matches the column's cell type; a column other than the two known ones gets a
            // cell with no value.
            dgvCustomFields.Rows.Clear();

            foreach (Economic.Import.ICustomField field in fields.CustomFields)
            {
                DataGridViewRow row = new DataGridViewRow();

                foreach (DataGridViewColumn column in dgvCustomFields.Columns)
                {
                    DataGridViewCell cell = (DataGridViewCell)column.CellTemplate.Clone();

                    if (column == this.colName)
                    {
                        cell.Value = field.Name;
                    }
                    else if (column == this.colValue)
                    {
                        cell.Value = field.Value;
                    }

                    row.Cells.Add(cell);
                }

                dgvCustomFields.Rows.Add(row);
            }
        }

        //-----------------------------------------------------------

        public void DataSave(Economic.Import.ICustomFields fields)
        {
            // The target collection is emptied before the rows are copied, so fields removed in
            // the grid disappear from it. Cells are located through each column's index. A null
            // value is stored as an empty string, but a null name is kept as null.
            fields.CustomFields.Clear();

            var cellNames = dgvCustomFields.Columns;

            foreach (DataGridViewRow row in dgvCustomFields.Rows)
            {
                if (row.IsNewRow)
                    continue;

                Economic.Import.ICustomField field = new Economic.Import.CustomField();

                field.Name = row.Cells[cellNames.IndexOf(colName)].Value as string; 
                field.Value = row.Cells[cellNames.IndexOf(colValue)].Value as string;

                if (field.Value == null)
                {
                    field.Value = String.Empty;
                }

                fields.CustomFields.Add(field);
            }
        }

        //------------------------------------------------------

        private void dgvCustomFields_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            DataGridView dgv = sender as DataGridView;
            TextBox tb = e.Control as TextBox;

            if (tb != null)
            {
                // This makes every keystroke in any cell raise the validation handler, not only
                // the end of an edit.
                tb.TextChanged += new EventHandler(dgvColumn_TextChanged);
            }

            // The grid's editing TextBox can be shown for either column, so suggestions are
            // switched on for the name column and explicitly switched off otherwise.
            if (tb != null && dgv != null && dgv.CurrentCell.ColumnIndex == dgv.Columns.IndexOf(this.colName))
            {
                tb.AutoCompleteMode = AutoCompleteMode.Suggest;
                tb.AutoCompleteCustomSource = _variantsAC;
                tb.AutoCompleteSource = AutoCompleteSource.CustomSource;
            }
            else
            {
                tb.AutoCompleteMode = AutoCompleteMode.None;
            }
        }

        //------------------------------------------------------

          private void dgvColumn_TextChanged(object sender, EventArgs e)
          {
              if (_onEndEdit != null)
              { 
                 _onEndEdit(dgvCustomFields, e);
              }
          }


        private void btnDel_Click(object sender, EventArgs e)
        {
            // Nothing is deleted when there is no current row, when it is the new-row placeholder,
            // or when the first row has an empty name.
            if (dgvCustomFields.CurrentRow == null || dgvCustomFields.CurrentRow.IsNewRow || (dgvCustomFields.CurrentRow.Index == 0 && dgvCustomFields.CurrentRow.Cells[0].Value == null))
                return;

            // The handler runs after the removal so validation sees the remaining rows.
            dgvCustomFields.Rows.Remove(dgvCustomFields.CurrentRow);
            if (_onEndEdit != null)
            {
                _onEndEdit(dgvCustomFields, e);
            }
        }

        private void btnAdd_Click(object sender, EventArgs e)
        {
            // No row is added here. The last row is the grid's new-row placeholder, which becomes
            // a real row only once the user types into it. The button scrolls to that row, makes
            // its name cell current and opens it for editing.
            DataGridViewRow row = dgvCustomFields.Rows[dgvCustomFields.Rows.Count - 1];
            row.Visible = true;
            dgvCustomFields.FirstDisplayedScrollingRowIndex = row.Index;
            row.Selected = true;

            DataGridViewCell cell = row.Cells[dgvCustomFields.Columns.IndexOf(this.colName)];
            cell.Selected = true;
            dgvCustomFields.CurrentCell = cell;
            dgvCustomFields.BeginEdit(false);
        }

        private void dgvCustomFields_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
           if (_onEndEdit != null)
           {
               _onEndEdit(dgvCustomFields, e);
               // After an edit the selection does not change, so the details labels are refreshed
               // by hand. This happens only when a handler is registered.
               dgvCustomFields_SelectionChanged(null, null);
           }
        }

        /// <summary>
        /// Handlers are combined with +=, so each call adds another one rather than replacing the
        /// previous.
        /// </summary>
        public void InitializeValidation(EventHandler handler)
        {
            _onEndEdit += handler;
        }

        public void ValidateControls(OBVEVO.Common.CS.ValidationContext validator)
        {
            dgvCustomFields.Validate(validator);
        }

        private void dgvCustomFields_SelectionChanged(object sender, EventArgs e)
        {
            // FullRowSelect with MultiSelect off leaves at most one selected row, so the first
            // entry is the current selection. Cells are looked up by column name.
            if (dgvCustomFields.SelectedRows.Count > 0)
            { 
                var row = dgvCustomFields.SelectedRows[0];

                if (row != null)
                {
                    var name = row.Cells[colName.Name].Value;
                    var val  = row.Cells[colValue.Name].Value;
                    lblCustomFieldName.Text  = String.Format("Название: {0}", name != null ? name.ToString() : String.Empty);
                    lblCustomFieldValue.Text = String.Format("Значение: {0}", val  != null ?  val.ToString() : String.Empty);
                }
            }
        }

        /// <summary>
        /// The auto-complete list is kept; only the rows and the details labels are reset.
        /// </summary>
        public void Clear()
        {
            dgvCustomFields.Rows.Clear();
            lblCustomFieldName.Text = lblCustomFieldValue.Text = String.Empty;
        }

        //-----------------------------------------------------------

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.btnAdd = new System.Windows.Forms.Button();
            this.btnDel = new System.Windows.Forms.Button();
            this.lblCustomFieldName = new System.Windows.Forms.Label();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.lblCustomFieldValue = new System.Windows.Forms.Label();
            this.dgvCustomFields = new Internal_DGV();
            this.colName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colValue = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.groupBox1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvCustomFields)).BeginInit();
            this.SuspendLayout();
            // 
            // btnAdd
            // 
            this.btnAdd.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnAdd.Location = new System.Drawing.Point(3, 550);
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.Size = new System.Drawing.Size(75, 23);
            this.btnAdd.TabIndex = 1;
            this.btnAdd.Text = "Добавить";
            this.btnAdd.UseVisualStyleBackColor = true;
            this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
            // 
            // btnDel
            // 
            this.btnDel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnDel.Location = new System.Drawing.Point(84, 550);
            this.btnDel.Name = "btnDel";
            this.btnDel.Size = new System.Drawing.Size(75, 23);
            this.btnDel.TabIndex = 2;
            this.btnDel.Text = "Удалить";
            this.btnDel.UseVisualStyleBackColor = true;
            this.btnDel.Click += new System.EventHandler(this.btnDel_Click);
            // 
            // lblCustomFieldName
            // 
            this.lblCustomFieldName.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.lblCustomFieldName.AutoSize = true;
            this.lblCustomFieldName.Location = new System.Drawing.Point(6, 16);
            this.lblCustomFieldName.Name = "lblCustomFieldName";
            this.lblCustomFieldName.Size = new System.Drawing.Size(0, 13);
            this.lblCustomFieldName.TabIndex = 3;
            // 
            // groupBox1
            // 
            this.groupBox1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)
                | System.Windows.Forms.AnchorStyles.Right)));
            this.groupBox1.Controls.Add(this.lblCustomFieldValue);
            this.groupBox1.Controls.Add(this.lblCustomFieldName);
            this.groupBox1.Location = new System.Drawing.Point(6, 484);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(274, 60);
            this.groupBox1.TabIndex = 4;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Подробнее";
            // 
            // lblCustomFieldValue
            // 
            this.lblCustomFieldValue.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.lblCustomFieldValue.AutoSize = true;
            this.lblCustomFieldValue.Location = new System.Drawing.Point(6, 37);
            this.lblCustomFieldValue.Name = "lblCustomFieldValue";
            this.lblCustomFieldValue.Size = new System.Drawing.Size(0, 13);
            this.lblCustomFieldValue.TabIndex = 4;
            // 
            // dgvCustomFields
            // 
            this.dgvCustomFields.AllowUserToResizeRows = false;
            this.dgvCustomFields.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                | System.Windows.Forms.AnchorStyles.Left)
                | System.Windows.Forms.AnchorStyles.Right)));
            this.dgvCustomFields.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvCustomFields.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.colName,
            this.colValue});
            this.dgvCustomFields.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
            this.dgvCustomFields.Location = new System.Drawing.Point(6, 3);
            this.dgvCustomFields.MultiSelect = false;
            this.dgvCustomFields.Name = "dgvCustomFields";
            this.dgvCustomFields.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dgvCustomFields.Size = new System.Drawing.Size(274, 475);
            this.dgvCustomFields.TabIndex = 0;
            this.dgvCustomFields.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvCustomFields_CellEndEdit);
            this.dgvCustomFields.EditingControlShowing += new System.Windows.Forms.DataGridViewEditingControlShowingEventHandler(this.dgvCustomFields_EditingControlShowing);
            this.dgvCustomFields.SelectionChanged += new System.EventHandler(this.dgvCustomFields_SelectionChanged);
            // 
            // colName
            // 
            this.colName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.colName.HeaderText = "Название";
            this.colName.MaxInputLength = 255;
            this.colName.Name = "colName";
            // 
            // colValue
            // 
            this.colValue.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.colValue.HeaderText = "Значение";
            this.colValue.MaxInputLength = 255;
            this.colValue.Name = "colValue";
            // 
            // UCCustomFields
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.SystemColors.Control;
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.btnDel);
            this.Controls.Add(this.btnAdd);
            this.Controls.Add(this.dgvCustomFields);
            this.Name = "UCCustomFields";
            this.Size = new System.Drawing.Size(283, 576);
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvCustomFields)).EndInit();
            this.ResumeLayout(false);
        }
    }
    //----------------------------------------------------
    class Internal_DGV : DataGridView
    {
        /// <summary>
        /// Takes column 0 as the name and column 1 as the value, which matches the order the
        /// columns were added in, and trims both. If this row holds the cell being edited, that
        /// cell's value comes from the editing TextBox, so validation sees text that has not been
        /// committed yet.
        /// </summary>
        private void TakeTwoCellValuesOfRow(DataGridViewRow row, out string name, out string value)
        {
            name = row.Cells[0].Value != null ? (row.Cells[0].Value as string).Trim() : String.Empty;
            value = row.Cells[1].Value != null ? (row.Cells[1].Value as string).Trim() : String.Empty;

            if (this.EditingControl != null)
            {
                TextBox ctrl = this.EditingControl as TextBox;

                if (ctrl != null)
                {
                    DataGridViewCell activeCell = this.CurrentCell;

                    if (activeCell.RowIndex == row.Index)
                    { 
                      switch (activeCell.ColumnIndex)
                      { 
                         case 0:
                            name = ctrl.Text.Trim();
                            break;
                         case 1:
                            value = ctrl.Text.Trim();
                            break;
                      }
                    }
                }
            }
        }

        /// <summary>
        /// While a cell is being edited, the edit box and its panel cover the cell, so the colour
        /// goes on them; in every other case it goes on the cell's own style.
        /// </summary>
        private void ChangeBackColor(DataGridViewCell cell, System.Drawing.Color color)
        {
           if (this.CurrentCell == cell && this.CurrentCell.IsInEditMode && this.EditingControl != null && this.EditingPanel != null)
           {
              this.EditingPanel.BackColor = color;
              this.EditingControl.BackColor = color;
           }
           else
           {
              cell.Style.BackColor = color;
           }
        }

        /// <summary>
        /// First pass: a row's name cell turns salmon when the name is empty, fails the pattern, or
        /// repeats a name accepted earlier; otherwise the name is recorded and the cell turns
        /// white. Of two equal names only the first counts as valid. Rows empty in both columns are
        /// collected and removed after the loop, because removing them during the loop would change
        /// the collection being iterated. Errors from removal are ignored.
        /// </summary>
        internal void Validate(OBVEVO.Common.CS.ValidationContext validator)
        {
            IList<string>                 names = new List<string>();
            IList<DataGridViewRow>   forDelete = new List<DataGridViewRow>();

            foreach (DataGridViewRow row in this.Rows)
            {
                if (row.IsNewRow)
                {
                    continue;
                }

                string name  = String.Empty;
                string value = String.Empty;

                this.TakeTwoCellValuesOfRow(row, out name, out value);

                if (String.IsNullOrEmpty(name) && String.IsNullOrEmpty(value))
                { 
                    forDelete.Add(row);
                }

                if (!(  !String.IsNullOrEmpty(name) && !names.Contains(name) 
                     && Regex.IsMatch(name, UCCustomFields.CustomFieldNamePattern)))
                {
                    ChangeBackColor(row.Cells[0], System.Drawing.Color.Salmon); 
                }
                else
                {
                    names.Add(name);
                    ChangeBackColor(row.Cells[0], System.Drawing.Color.White);
                }
            }

            foreach (DataGridViewRow row in forDelete)
            {
                try
                {
                    this.Rows.Remove(row);
                }
                catch 
                { }
            }

            // The +1 accounts for the new-row placeholder. With three valid rows plus the
            // placeholder, 3 + 1 = 4 equals the row count and the condition is false. With one
            // duplicate, 2 + 1 differs from 4 and the condition is true. Removed empty rows were
            // never added to names, so they do not affect the result.
            validator.ValidateIf(this, names.Count + 1 != this.Rows.Count, String.Empty);
        }
    }
}
