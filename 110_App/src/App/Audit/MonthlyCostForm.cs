/*
 * Runs a dialog that spreads a total amount over the months between two dates and shows the
 * monthly share, and lets the caller read and write every field through get/set pairs. The
 * parameterless constructor builds the controls and binds both combo boxes to fixed index-to-text
 * dictionaries. The record constructor then fills the fields through the setters. Typing in the
 * amount box recomputes the read-only result box from the amount and the two picker values. The OK
 * button's dialog result lets a modal caller tell OK apart from Cancel before reading the values
 * back.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using App.Shared;
using App.Resources;
using System.Globalization;

namespace App.Audit
{
    public class MonthlyCostForm : Form
    {
        private System.ComponentModel.IContainer components;
        private Label searchLabel;
        private TextBox searchTextBox;
        private Label startLabel;
        private DateTimePicker startDatePicker;
        private Label toLabel;
        private DateTimePicker endDatePicker;
        private Label amountLabel;
        private Label amountUnitLabel;
        private TextBox amountTextBox;
        private Label resultLabel;
        private Label resultUnitLabel;
        private Label categoryLabel;
        private ComboBox categoryComboBox;
        private ComboBox subcategoryComboBox;
        private Label subcategoryLabel;
        private Button okButton;
        private Button cancelButton;
        private TextBox resultTextBox;

        /// <summary>
        /// Chaining to this() first creates and binds the controls, so the setters below have
        /// something to write into. The dates are set before the amount on purpose: SetAmount
        /// changes the amount text, which fires the recalculation using the picker values already
        /// in place. record.A is passed as the year, and record.a and record.B as the start and end
        /// month, each on day 1.
        /// </summary>
        public MonthlyCostForm(C record) : this()
        {
            SetStartDate(new DateTime(record.A, record.a, 1));
            SetEndDate(new DateTime(record.A, record.B, 1));
            SetAmount(record.b);
            SetSearchText(record.A());
            SetCategory(record.c);
            SetSubcategory(record.D);
        }
        /// <summary>
        /// Keys 0 to 3 are read as combo box positions by GetCategory and SetCategory, so they must
        /// stay contiguous from 0 and in display order.
        /// </summary>
        public readonly Dictionary<int, string> CategoryItems = new Dictionary<int, string>
        {
            {0, StringTable.cgw()},
            {1, StringTable.cgX()},
            {2, StringTable.cgx()},
            {3, StringTable.cgY()},
        };
        /// <summary>
        /// Indexed by combo box position in the same way as CategoryItems, so keys must run 0 to 9
        /// without gaps.
        /// </summary>
        public readonly Dictionary<int, string> SubcategoryItems = new Dictionary<int, string>
        {
            {0, StringTable.cgy()},
            {1, StringTable.cgZ()},
            {2, StringTable.cgz()},
            {3, StringTable.cHA()},
            {4, StringTable.cHa()},
            {5, StringTable.cHB()},
            {6, StringTable.cHb()},
            {7, StringTable.cHC()},
            {8, StringTable.cHc()},
            {9, StringTable.cgY()},
        };
        public MonthlyCostForm()
        {
            InitializeComponent();
            categoryComboBox.DataSource = new BindingSource(CategoryItems, null);
            categoryComboBox.DisplayMember = StringTable.ua();
            categoryComboBox.ValueMember = StringTable.BMj();
            subcategoryComboBox.DataSource = new BindingSource(SubcategoryItems, null);
            subcategoryComboBox.DisplayMember = StringTable.ua();
            subcategoryComboBox.ValueMember = StringTable.BMj();
            searchTextBox.Click += SearchTextBox_Click;
            // When the form is shown modally, OK returns DialogResult.OK, while Close() from the
            // cancel handler yields Cancel.
            okButton.DialogResult = DialogResult.OK;
        }

        #region геттеры-сеттеры
        public string GetResultText()
        {
            return resultTextBox.Text;
        }

        public void SetResultText(string text)
        {
            resultTextBox.Text = text;
        }
        public string GetSearchText()
        {
            return searchTextBox.Text;
        }

        public void SetSearchText(string text)
        {
            searchTextBox.Text = text;
        }

        /// <summary>
        /// Parses with the current culture and throws if the amount box holds text that is not a
        /// number.
        /// </summary>
        public double GetAmount()
        {
            return double.Parse(amountTextBox.Text);
        }

        public void SetAmount(double amount)
        {
            amountTextBox.Text = amount.ToString(StringTable.sq(), CultureInfo.CurrentCulture);
        }

        /// <summary>
        /// Looks up the dictionary by the selected position; a selection of -1 (nothing chosen)
        /// throws KeyNotFoundException.
        /// </summary>
        public string GetCategory()
        {
            return CategoryItems[categoryComboBox.SelectedIndex];
        }

        public void SetCategory(string category)
        {
            // Text that matches no entry selects position 0 instead of clearing the selection.
            categoryComboBox.SelectedIndex = CategoryItems.ContainsValue(category) ? CategoryItems.FirstOrDefault(kv => kv.Value == category).Key : 0;
        }

        public string GetSubcategory()
        {
            return SubcategoryItems[subcategoryComboBox.SelectedIndex];
        }

        public void SetSubcategory(string subcategory)
        {
            subcategoryComboBox.SelectedIndex = SubcategoryItems.ContainsValue(subcategory) ? SubcategoryItems.FirstOrDefault(kv => kv.Value == subcategory).Key : 0;
        }

        public DateTime GetStartDate()
        {
            return startDatePicker.Value;
        }

        public void SetStartDate(DateTime date)
        {
            startDatePicker.Value = date;
        }

        public DateTime GetEndDate()
        {
            return endDatePicker.Value;
        }

        public void SetEndDate(DateTime date)
        {
            endDatePicker.Value = date;
        }
        #endregion

        /// <summary>
        /// Empties the box on every click, including text the user has already typed.
        /// </summary>
        private void SearchTextBox_Click(object sender, EventArgs e)
        {searchTextBox.Clear();}

        /// <summary>
        /// Hides the title-bar buttons, so the dialog can only be left through OK or Cancel.
        /// </summary>
        private void MonthlyCostForm_Load(object sender, EventArgs e)
        {ControlBox = false;}

        private void OkButton_Click(object sender, EventArgs e)
        {Close();}

        private void CancelButton_Click(object sender, EventArgs e)
        {Close();}

        /// <summary>
        /// Runs only when the amount text changes; moving a date picker does not refresh the result
        /// until the amount is edited again.
        /// </summary>
        private void AmountTextBox_TextChanged(object sender, EventArgs e)
        {
            double d;
            if (double.TryParse(amountTextBox.Text, NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.CurrentCulture, out d))
            {
                // Counts whole calendar months from start to end, ignoring days, and adds one only
                // when both fall in the same month and the end day is later. For example, start in
                // month 1 and end in month 4 of the same year give 3, so 900 becomes 300. Start
                // day 1 and end day 20 of one month give 0 + 1 = 1.
                var mn = ((endDatePicker.Value.Month - startDatePicker.Value.Month) + 12 * (endDatePicker.Value.Year - startDatePicker.Value.Year)) +
                         (endDatePicker.Value.Month == startDatePicker.Value.Month && endDatePicker.Value.Day > startDatePicker.Value.Day ? 1 : 0);
                // A zero count, such as a same-month range whose end day is not after the start
                // day, shows a fixed message instead of dividing by zero.
                resultTextBox.Text = mn != 0 ? (d / mn).ToString(StringTable.sq(), CultureInfo.CurrentCulture) : StringTable.cHD();
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Creates, positions and adds all controls, and wires the amount TextChanged and button
        /// Click handlers. Layout stays suspended until everything is added.
        /// </summary>
        private void InitializeComponent()
        {
            searchLabel = new Label();
            searchTextBox = new TextBox();
            startLabel = new Label();
            startDatePicker = new DateTimePicker();
            toLabel = new Label();
            endDatePicker = new DateTimePicker();
            amountLabel = new Label();
            amountUnitLabel = new Label();
            amountTextBox = new TextBox();
            resultLabel = new Label();
            resultUnitLabel = new Label();
            categoryLabel = new Label();
            categoryComboBox = new ComboBox();
            subcategoryComboBox = new ComboBox();
            subcategoryLabel = new Label();
            okButton = new Button();
            cancelButton = new Button();
            resultTextBox = new TextBox();
            SuspendLayout();
            searchLabel.AutoSize = true;
            searchLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            searchLabel.Location = new System.Drawing.Point(13, 17);
            searchLabel.Margin = new Padding(4, 0, 4, 0);
            searchLabel.Name = StringTable.bT();
            searchLabel.Size = new System.Drawing.Size(80, 13);
            searchLabel.TabIndex = 0;
            searchLabel.Text = StringTable.cHd();
            searchTextBox.Font = new System.Drawing.Font(StringTable.bs(), 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            searchTextBox.ForeColor = System.Drawing.SystemColors.WindowText;
            searchTextBox.Location = new System.Drawing.Point(163, 9);
            searchTextBox.Margin = new Padding(4);
            searchTextBox.Name = StringTable.cHE();
            searchTextBox.Size = new System.Drawing.Size(313, 21);
            searchTextBox.TabIndex = 1;
            searchTextBox.Text = StringTable.cHe();
            startLabel.AutoSize = true;
            startLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            startLabel.Location = new System.Drawing.Point(13, 43);
            startLabel.Margin = new Padding(4, 0, 4, 0);
            startLabel.Name = StringTable.CachedString938();
            startLabel.Size = new System.Drawing.Size(53, 13);
            startLabel.TabIndex = 2;
            startLabel.Text = StringTable.cHF();
            startDatePicker.Font = new System.Drawing.Font(StringTable.bs(), 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            startDatePicker.Location = new System.Drawing.Point(163, 37);
            startDatePicker.Margin = new Padding(4);
            startDatePicker.Name = StringTable.cHf();
            startDatePicker.Size = new System.Drawing.Size(126, 21);
            startDatePicker.TabIndex = 3;
            toLabel.AutoSize = true;
            toLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            toLabel.Location = new System.Drawing.Point(307, 42);
            toLabel.Margin = new Padding(4, 0, 4, 0);
            toLabel.Name = StringTable.CachedString935();
            toLabel.Size = new System.Drawing.Size(19, 13);
            toLabel.TabIndex = 4;
            toLabel.Text = StringTable.cEM();
            endDatePicker.Font = new System.Drawing.Font(StringTable.bs(), 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            endDatePicker.Location = new System.Drawing.Point(349, 37);
            endDatePicker.Margin = new Padding(4);
            endDatePicker.Name = StringTable.cHG();
            endDatePicker.Size = new System.Drawing.Size(127, 21);
            endDatePicker.TabIndex = 5;
            amountLabel.AutoSize = true;
            amountLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            amountLabel.Location = new System.Drawing.Point(13, 67);
            amountLabel.Margin = new Padding(4, 0, 4, 0);
            amountLabel.Name = StringTable.Li();
            amountLabel.Size = new System.Drawing.Size(94, 13);
            amountLabel.TabIndex = 6;
            amountLabel.Text = StringTable.cHg();
            amountUnitLabel.AutoSize = true;
            amountUnitLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            amountUnitLabel.Location = new System.Drawing.Point(420, 67);
            amountUnitLabel.Margin = new Padding(4, 0, 4, 0);
            amountUnitLabel.Name = StringTable.LG();
            amountUnitLabel.Size = new System.Drawing.Size(43, 13);
            amountUnitLabel.TabIndex = 7;
            amountUnitLabel.Text = StringTable.CachedString995();
            amountTextBox.Font = new System.Drawing.Font(StringTable.bs(), 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            amountTextBox.Location = new System.Drawing.Point(163, 64);
            amountTextBox.Margin = new Padding(4);
            amountTextBox.Name = StringTable.cHH();
            amountTextBox.Size = new System.Drawing.Size(249, 21);
            amountTextBox.TabIndex = 8;
            amountTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            amountTextBox.TextChanged += AmountTextBox_TextChanged;
            resultLabel.AutoSize = true;
            resultLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            resultLabel.Location = new System.Drawing.Point(13, 92);
            resultLabel.Margin = new Padding(4, 0, 4, 0);
            resultLabel.Name = StringTable.LD();
            resultLabel.Size = new System.Drawing.Size(140, 13);
            resultLabel.TabIndex = 9;
            resultLabel.Text = StringTable.cHh();
            resultUnitLabel.AutoSize = true;
            resultUnitLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            resultUnitLabel.Location = new System.Drawing.Point(420, 92);
            resultUnitLabel.Margin = new Padding(4, 0, 4, 0);
            resultUnitLabel.Name = StringTable.kY();
            resultUnitLabel.Size = new System.Drawing.Size(43, 13);
            resultUnitLabel.TabIndex = 10;
            resultUnitLabel.Text = StringTable.CachedString995();
            categoryLabel.AutoSize = true;
            categoryLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            categoryLabel.Location = new System.Drawing.Point(13, 120);
            categoryLabel.Margin = new Padding(4, 0, 4, 0);
            categoryLabel.Name = StringTable.ko();
            categoryLabel.Size = new System.Drawing.Size(97, 13);
            categoryLabel.TabIndex = 11;
            categoryLabel.Text = StringTable.cHI();
            categoryComboBox.Font = new System.Drawing.Font(StringTable.bs(), 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            categoryComboBox.FormattingEnabled = true;
            categoryComboBox.Location = new System.Drawing.Point(163, 117);
            categoryComboBox.Margin = new Padding(4);
            categoryComboBox.Name = StringTable.cHi();
            categoryComboBox.Size = new System.Drawing.Size(313, 21);
            categoryComboBox.TabIndex = 12;
            subcategoryComboBox.Font = new System.Drawing.Font(StringTable.bs(), 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            subcategoryComboBox.FormattingEnabled = true;
            subcategoryComboBox.Location = new System.Drawing.Point(163, 145);
            subcategoryComboBox.Margin = new Padding(4);
            subcategoryComboBox.Name = StringTable.cHJ();
            subcategoryComboBox.Size = new System.Drawing.Size(313, 21);
            subcategoryComboBox.TabIndex = 13;
            subcategoryLabel.AutoSize = true;
            subcategoryLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            subcategoryLabel.Location = new System.Drawing.Point(13, 148);
            subcategoryLabel.Margin = new Padding(4, 0, 4, 0);
            subcategoryLabel.Name = StringTable.LA();
            subcategoryLabel.Size = new System.Drawing.Size(96, 13);
            subcategoryLabel.TabIndex = 14;
            subcategoryLabel.Text = StringTable.cHj();
            okButton.Font = new System.Drawing.Font(StringTable.lX(), 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            okButton.Location = new System.Drawing.Point(230, 194);
            okButton.Name = StringTable.cHK();
            okButton.Size = new System.Drawing.Size(120, 23);
            okButton.TabIndex = 15;
            okButton.Text = StringTable.cHk();
            okButton.UseVisualStyleBackColor = true;
            okButton.Click += OkButton_Click;
            cancelButton.Font = new System.Drawing.Font(StringTable.lX(), 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            cancelButton.Location = new System.Drawing.Point(356, 194);
            cancelButton.Name = StringTable.cHL();
            cancelButton.Size = new System.Drawing.Size(120, 23);
            cancelButton.TabIndex = 16;
            cancelButton.Text = StringTable.CachedString792();
            cancelButton.UseVisualStyleBackColor = true;
            cancelButton.Click += CancelButton_Click;
            resultTextBox.Font = new System.Drawing.Font(StringTable.bs(), 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            resultTextBox.Location = new System.Drawing.Point(163, 92);
            resultTextBox.Name = StringTable.cHl();
            resultTextBox.ReadOnly = true;
            resultTextBox.Size = new System.Drawing.Size(249, 21);
            resultTextBox.TabIndex = 17;
            resultTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            AutoScaleDimensions = new System.Drawing.SizeF(7F, 15F);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            ClientSize = new System.Drawing.Size(492, 227);
            Controls.Add(resultTextBox);
            Controls.Add(cancelButton);
            Controls.Add(okButton);
            Controls.Add(subcategoryLabel);
            Controls.Add(subcategoryComboBox);
            Controls.Add(categoryComboBox);
            Controls.Add(categoryLabel);
            Controls.Add(resultUnitLabel);
            Controls.Add(resultLabel);
            Controls.Add(amountTextBox);
            Controls.Add(amountUnitLabel);
            Controls.Add(amountLabel);
            Controls.Add(endDatePicker);
            Controls.Add(toLabel);
            Controls.Add(startDatePicker);
            Controls.Add(startLabel);
            Controls.Add(searchTextBox);
            Controls.Add(searchLabel);
            Font = new System.Drawing.Font(StringTable.lX(), 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            Margin = new Padding(4);
            Name = StringTable.cHM();
            Text = StringTable.cHm();
            Load += MonthlyCostForm_Load;
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
