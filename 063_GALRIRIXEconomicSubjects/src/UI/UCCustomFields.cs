/*
 * Edits a subject's custom fields as name/value rows in a grid. DataLoad fills the autocomplete
 * list of names from the home object and fills the grid from the subject's fields; DataSave
 * rewrites the fields from every row except the new-row placeholder. Cell edits, ended edits and
 * deletions raise the handler registered through InitializeValidation, with the grid as sender.
 * ValidateControls lets the grid subclass colour bad names, remove fully blank rows and report
 * through the ValidationContext. A details box below the grid repeats the selected row's name and
 * value.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;
using GALRIRIX.Economic.Import;
using OBVEVO.Common.CS;
using System.Text.RegularExpressions;

namespace GALRIRIX.Economic.Subjects.UI
{
    public class UCCustomFields : UserControl, IClearable
    {
        /// <summary>
        /// Matches one or more Latin or Cyrillic letters, digits, commas or spaces. ё and Ё are
        /// listed separately because they lie outside the а-я range. "Код 1,2" matches, "a-b" fails
        /// on the hyphen, and an empty string fails because of the +.
        /// </summary>
        public static string CustomFieldNamePattern = @"^([a-z]|[A-Z]|[а-я]|[А-Я]|\d|,| |ё|Ё)+$";

        #region Fields
        AutoCompleteStringCollection m_AutoCompleteVariants = new AutoCompleteStringCollection();
        /// <summary>
        /// Raised with dgvCustomFields as sender by Changed, DeleteRow and
        /// dgvCustomFields_CellEndEdit. It stays null until InitializeValidation adds a handler.
        /// </summary>
        private EventHandler OnChanged;
        #endregion

        #region Methods

        public UCCustomFields()
        {
            InitializeComponent();
        }

        public AutoCompleteStringCollection AutoCompleteVariants
        {
            get { return m_AutoCompleteVariants; }
        }

        public void DataLoad(ICustomFields fields, IESHome home)
        {
            // Either argument may be null. The autocomplete list is filled only when home has a
            // custom-field list, and the grid is left unchanged when fields is null.
            if (home != null && home.CustomFields != null)
            {
                FillAutoCompleteVariants(home);
            }
            if (fields != null)
            {
                FillTable(fields);
            }
        }

        /// <summary>
        /// Names are appended to the shared collection without clearing it, so earlier variants
        /// stay.
        /// </summary>
        public void FillAutoCompleteVariants(ICustomFields variants)
        {
            foreach (ICustomField field in variants.CustomFields)
            {
                m_AutoCompleteVariants.Add(field.Name);
            }
        }

        /// <summary>
        /// Clears the grid, then builds one row per field by cloning each column's cell template,
        /// filling only the name and value cells.
        /// </summary>
        public void FillTable(ICustomFields fields)
        {
            dgvCustomFields.Rows.Clear();
            foreach (ICustomField field in fields.CustomFields)
            {
                DataGridViewRow row = new DataGridViewRow();
                foreach (DataGridViewColumn col in dgvCustomFields.Columns)
                {
                    DataGridViewCell cell = col.CellTemplate.Clone() as DataGridViewCell;
                    if (col == colName)
                    {
                        cell.Value = field.Name;
                    }
                    else if (col == colValue)
                    {
                        cell.Value = field.Value;
                    }
                    row.Cells.Add(cell);
                }
                dgvCustomFields.Rows.Add(row);
            }
        }

        public void DataSave(ICustomFields fields)
        {
            // The target list is emptied first, so rows deleted in the grid disappear from fields
            // as well. A null value becomes an empty string, but the name is taken as is and can
            // stay null.
            fields.CustomFields.Clear();
            DataGridViewColumnCollection columns = dgvCustomFields.Columns;
            foreach (DataGridViewRow row in dgvCustomFields.Rows)
            {
                if (!row.IsNewRow)
                {
                    ICustomField field = new CustomField();
                    // Cell indexes come from the column objects, so the right cells are found even
                    // if the columns are reordered.
                    field.Name = row.Cells[columns.IndexOf(colName)].Value as string;
                    field.Value = row.Cells[columns.IndexOf(colValue)].Value as string;
                    if (field.Value == null)
                    {
                        field.Value = string.Empty;
                    }
                    fields.CustomFields.Add(field);
                }
            }
        } 
        #endregion

        #region Events

        void DataGridView_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            DataGridView dgv = sender as DataGridView;
            // Every TextBox editing control gets the Changed handler, so each text change in a
            // cell raises OnChanged.
            TextBox tb = e.Control as TextBox;
            if (tb != null)
            {
                tb.TextChanged += new EventHandler(Changed);
            }
            // Only the name column suggests entries from the autocomplete variants; suggestions
            // are switched off for the value column.
            if (tb != null && dgv != null && dgv.CurrentCell.ColumnIndex == dgv.Columns.IndexOf(colName))
            {
                tb.AutoCompleteMode = AutoCompleteMode.Suggest;
                tb.AutoCompleteCustomSource = m_AutoCompleteVariants;
                tb.AutoCompleteSource = AutoCompleteSource.CustomSource;
            }
            else
            {
                tb.AutoCompleteMode = AutoCompleteMode.None;
            }
        }

        private void Changed(object sender, EventArgs e)
        {
            if (OnChanged != null)
            {
                OnChanged(dgvCustomFields, e);
            }
        }

        private void DeleteRow(object sender, EventArgs e)
        {
            if (dgvCustomFields.CurrentRow != null)
            {
                // The new-row placeholder and a first row with an empty name cell are left in
                // place; any other current row is removed.
                if (!dgvCustomFields.CurrentRow.IsNewRow && (dgvCustomFields.CurrentRow.Index != 0 || dgvCustomFields.CurrentRow.Cells[0].Value != null))
                {
                    dgvCustomFields.Rows.Remove(dgvCustomFields.CurrentRow);
                    if (OnChanged != null)
                    {
                        OnChanged(dgvCustomFields, e);
                    }
                }
            }
        }

        /// <summary>
        /// Takes the last grid row, which is the placeholder for new input, scrolls to it, makes
        /// its name cell current and opens that cell for editing. BeginEdit(false) leaves the text
        /// unselected.
        /// </summary>
        private void PrepareNewRec(object sender, EventArgs e)
        {
            DataGridViewRow newRow = dgvCustomFields.Rows[dgvCustomFields.Rows.Count - 1];
            newRow.Visible = true;
            dgvCustomFields.FirstDisplayedScrollingRowIndex = newRow.Index;
            newRow.Selected = true;
            DataGridViewCell cell = newRow.Cells[dgvCustomFields.Columns.IndexOf(colName)];
            cell.Selected = true;
            dgvCustomFields.CurrentCell = cell;
            dgvCustomFields.BeginEdit(false);
        }

        private void dgvCustomFields_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            if (OnChanged != null)
            {
                OnChanged(dgvCustomFields, e);
                // Refreshes the details labels after an edit, but only when a handler is
                // registered.
                dgvCustomFields_SelectionChanged(null, null);
            }
        }
        #endregion

        #region Methods

        public void InitializeValidation(EventHandler handler)
        {
            OnChanged += handler;
        }
        #endregion // Methods
        #region Interface implementations

        #region IValidateable
        /// <summary>
        /// Delegates to DataGridViewEx.ValidateControls, which may also remove blank rows from the
        /// grid.
        /// </summary>
        public void ValidateControls(ValidationContext validator)
        {
            dgvCustomFields.ValidateControls(validator);
        }
        #endregion

        #endregion Interface implementations

        private void dgvCustomFields_SelectionChanged(object sender, EventArgs e)
        {
            // With MultiSelect off and full-row selection, at most one row is selected. Cells 0
            // and 1 are the name and value columns, and a null cell shows as empty text after its
            // caption.
            if (dgvCustomFields.SelectedRows.Count > 0)
            {
                DataGridViewRow row = dgvCustomFields.SelectedRows[0];
                if (row != null)
                {
                    object name = row.Cells[0].Value;
                    object value = row.Cells[1].Value;
                    lblCustomFieldName.Text = string.Format("Название: {0}", name != null ? name.ToString() : string.Empty);
                    lblCustomFieldValue.Text = string.Format("Значение: {0}", value != null ? value.ToString() : string.Empty);
                }
            }
        }
        #region IClearable Members

        public void Clear()
        {
            dgvCustomFields.Rows.Clear();
            lblCustomFieldName.Text = lblCustomFieldValue.Text = string.Empty;
        }

        #endregion

        #region IDisposable members

        /// <summary>
        /// Освобождает используемые ресурсы.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion IDisposable members

        #region Component Designer generated code
        /// <summary>
        /// Обязательная переменная конструктора.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.Button btnAdd;
        private System.Windows.Forms.Button btnDel;
        private DataGridViewEx dgvCustomFields;
        private System.Windows.Forms.Label lblCustomFieldName;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.Label lblCustomFieldValue;
        private System.Windows.Forms.DataGridViewTextBoxColumn colName;
        private System.Windows.Forms.DataGridViewTextBoxColumn colValue;

        private void InitializeComponent()
        {
            this.btnAdd = new System.Windows.Forms.Button();
            this.btnDel = new System.Windows.Forms.Button();
            this.lblCustomFieldName = new System.Windows.Forms.Label();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.lblCustomFieldValue = new System.Windows.Forms.Label();
            this.dgvCustomFields = new DataGridViewEx();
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
            this.btnAdd.Click += new System.EventHandler(this.PrepareNewRec);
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
            this.btnDel.Click += new System.EventHandler(this.DeleteRow);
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
            this.dgvCustomFields.EditingControlShowing += new System.Windows.Forms.DataGridViewEditingControlShowingEventHandler(this.DataGridView_EditingControlShowing);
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
        #endregion Component Designer generated code
    }
}
namespace GALRIRIX.Economic.Subjects.UI
{
    internal class DataGridViewEx : DataGridView
    {
        /// <summary>
        /// Reads a row's name and value trimmed, turning null cells into empty strings. If the row
        /// holds the current cell and a TextBox is editing it, the box's text replaces the stored
        /// value of that column, so validation sees text that is not yet committed.
        /// </summary>
        private void GetCurrentPanelData(DataGridViewRow row, ref string name, ref string value)
        {
            name = row.Cells[0].Value != null ? (row.Cells[0].Value as string).Trim() : string.Empty;
            value = row.Cells[1].Value != null ? (row.Cells[1].Value as string).Trim() : string.Empty;

            if (EditingControl != null)
            {
                TextBox tb = EditingControl as TextBox;
                if (tb != null)
                {
                    DataGridViewCell cell = CurrentCell;
                    if (cell.RowIndex == row.Index)
                    {
                        switch (cell.ColumnIndex)
                        {
                            case 0:
                                name = tb.Text.Trim();
                                break;
                            case 1:
                                value = tb.Text.Trim();
                                break;
                            default:
                                break;
                        }
                    }
                }
            }
        }

        private void ChangeCellBackColor(DataGridViewCell cell, Color bkColor)
        {
            // While the cell is being edited, the editing panel and control are what is shown, so
            // the colour goes to them; otherwise it goes to the cell's style.
            if (CurrentCell == cell && CurrentCell.IsInEditMode && EditingControl != null && EditingPanel != null)
            {
                EditingPanel.BackColor = bkColor;
                EditingControl.BackColor = bkColor;
            }
            else
            {
                cell.Style.BackColor = bkColor;
            }
        }

        /// <summary>
        /// Walks every row except the placeholder. The name cell turns salmon when the trimmed name
        /// is empty, was already used by an earlier row, or fails CustomFieldNamePattern, and white
        /// otherwise; only the white names are collected. Rows whose name and value are both empty
        /// are removed afterwards.
        /// </summary>
        public void ValidateControls(ValidationContext context)
        {
            IList<string> names = new List<string>();
            IList<DataGridViewRow> emptyRows = new List<DataGridViewRow>();
            foreach (DataGridViewRow row in Rows)
            {
                if (!row.IsNewRow)
                {
                    string name = string.Empty;
                    string value = string.Empty;
                    GetCurrentPanelData(row, ref name, ref value);
                    if (string.IsNullOrEmpty(name) && string.IsNullOrEmpty(value))
                    {
                        emptyRows.Add(row);
                    }
                    // The first occurrence of a name stays white and later duplicates turn salmon.
                    // The comparison is case-sensitive, since List<string>.Contains uses default
                    // string equality.
                    if (string.IsNullOrEmpty(name) || names.Contains(name) || !Regex.IsMatch(name, UCCustomFields.CustomFieldNamePattern))
                    {
                        ChangeCellBackColor(row.Cells[0], Color.Salmon);
                    }
                    else
                    {
                        names.Add((string)name);
                        ChangeCellBackColor(row.Cells[0], Color.White);
                    }
                }
            }
            foreach (DataGridViewRow row in emptyRows)
            {
                // A row whose removal throws is kept and still counts against the name total
                // below.
                try
                {
                    Rows.Remove(row);
                }
                catch
                { }
            }
            // Passes true as the condition unless every remaining row except the placeholder has a
            // valid, unique name. Example: rows "A", blank, "B" and the placeholder give two
            // names. The blank row is removed, leaving 3 rows, and 2 + 1 == 3 passes false. With
            // rows "A", "A" and the placeholder there is one name, so 1 + 1 != 3 passes true.
            context.ValidateIf(this, (!(names.Count + 1 == Rows.Count)), string.Empty);
        }
    }
}
