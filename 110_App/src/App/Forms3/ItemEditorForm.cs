/*
 * Edits one IMetricsRecord through a panel of text boxes and combo boxes. OnUnbind copies a
 * record's values into the controls through DisplayItem, and OnBind writes the control values back
 * through FillItem. The status combo decides whether the kind box, the selected-item box and the
 * choose link are enabled. Those enabled flags then decide whether FillItem writes the level and
 * the context. Validation is rebuilt by ResetValidation whenever a record is displayed or the
 * panel's Enabled state changes, and it then reruns on each edit.
 */
using System;
using System.Windows.Forms;
using AMA.DB;
using App.Adapters2;
using App.Commit;
using App.Grid;
using App.Import2;
using App.Items;
using App.Resources;

namespace App.Forms3
{
    public class ItemEditorForm : InputControl
    {
        /// <summary>
        /// Replaced by a fresh, activated instance on each ResetValidation call; ValidateInputs
        /// uses whichever instance is current, so calling it before the first reset dereferences
        /// null.
        /// </summary>
        protected FormValidator Validator;

        private global::System.ComponentModel.IContainer components;

        internal System.Windows.Forms.Label NotesLabel;

        internal System.Windows.Forms.Label NameLabel;

        internal System.Windows.Forms.TextBox NotesBox;

        internal System.Windows.Forms.TextBox NameBox;

        internal System.Windows.Forms.Label CodeLabel;

        internal System.Windows.Forms.TextBox CodeBox;

        internal System.Windows.Forms.TextBox AmountBox;

        internal System.Windows.Forms.Label AmountLabel;

        internal System.Windows.Forms.Label StatusLabel;

        private System.Windows.Forms.ComboBox StatusBox;

        private System.Windows.Forms.ComboBox KindBox;

        internal System.Windows.Forms.Label KindLabel;

        internal System.Windows.Forms.Label SelectedItemLabel;

        internal System.Windows.Forms.LinkLabel ChooseLink;

        internal System.Windows.Forms.TextBox SelectedItemBox;

        public override Type GetExposureRecipients() { return typeof(global::App.Items.BasicEntity); }

        public ItemEditorForm()
            : base()
        {
            InitializeComponent();
            // The status change handler is attached in Standlone_Load rather than here, so the
            // first-status selection made on load already raises it.
            this.Load += new EventHandler(Standlone_Load);
            this.EnabledChanged += new EventHandler(ItemEditorForm_EnabledChanged);

            this.ChooseLink.Click += new EventHandler(ChooseLink_Click);
        }

        /// <summary>
        /// The item from CreateNewItem is shown by ShowSelectedItem, which also keeps the object in
        /// SelectedItemBox.Tag; FillItem reads it back from the Tag.
        /// </summary>
        void ChooseLink_Click(object sender, EventArgs e)
        {
            SettingsStore value = CreateNewItem();
            ShowSelectedItem(value);
        }

        private void ShowSelectedItem(SettingsStore value)
        {
            // A null value clears both the text and the Tag, so a later FillItem stores a null
            // context.
            if (value == null)
            {
                SelectedItemBox.Clear();
                SelectedItemBox.Tag = null;
            }
            else
            {
                SelectedItemBox.Text = ToText(value.ReadPrimaryText());
                SelectedItemBox.Tag = value;
            }           
        }

        void ItemEditorForm_EnabledChanged(object sender, EventArgs e)
        {
            ResetValidation();
        }

        private void Standlone_Load(object sender, EventArgs e)
        {
            this.StatusBox.SelectedValueChanged += new EventHandler(StatusBox_SelectedValueChanged);

            SelectFirstStatus();

            UpdateKindControls();
        }

        private void StatusBox_SelectedValueChanged(object sender, EventArgs e)
        {
            UpdateKindControls();
        }

        /// <summary>
        /// Enables the kind and item controls only when the selected status equals the second
        /// StatusBox entry; choosing the first entry, for example, disables all three, which also
        /// stops FillItem from writing the context. SelectedItem is dereferenced, so a status must
        /// already be selected.
        /// </summary>
        private void UpdateKindControls()
        {
            bool enable = StatusBox.SelectedItem.ToString() == StringTable.BPr();
            KindBox.Enabled = enable;
            SelectedItemBox.Enabled = enable;
            ChooseLink.Enabled = enable;
        }
        /// <summary>
        /// Virtual so a derived panel can supply a different item for ChooseLink; the base returns
        /// a new SettingsStore built from a table string.
        /// </summary>
        protected virtual SettingsStore CreateNewItem()
        {
            return new SettingsStore(StringTable.dno());
        }
        /// <summary>
        /// Writes the control values into the record; other settings types are ignored.
        /// </summary>
        public override void OnBind(ITypeProvider settings)
        {
            if (settings is IMetricsRecord)
                FillItem((IMetricsRecord)settings);
        }
        /// <summary>
        /// Loads the record's values into the controls; other settings types are ignored.
        /// </summary>
        public override void OnUnbind(ITypeProvider settings)
        {
            if (settings is IMetricsRecord)
                DisplayItem((IMetricsRecord)settings);
        }
        protected void DisplayItem(IMetricsRecord settings)
        {
            this.NameBox.Text = ToText(settings.GetCount());
            this.CodeBox.Text = ToText(settings.GetNotes());
            this.AmountBox.Text = ToText(settings.GetSpeed());
            this.KindBox.Text = ToText(settings.GetUnit());
            this.NotesBox.Text = ToText(settings.Name3());

            // An out-of-range level falls back to the first status: with three entries, a level of
            // 2 selects the third entry, while 3 selects index 0.
            if (this.StatusBox.Items.Count > settings.GetLevel())
            {
                this.StatusBox.SelectedIndex = settings.GetLevel();
            }
            else
            {
                SelectFirstStatus();
            }

            this.ShowSelectedItem(settings.GetContext() as SettingsStore);

            ResetValidation();
        }

        /// <summary>
        /// NameBox text passes through GetIgnoredNames and AmountBox text through MigrateSection
        /// before being stored; KindBox text is stored as typed, and its default DropDown style
        /// allows free text.
        /// </summary>
        protected void FillItem(IMetricsRecord settings)
        {
            ((IAddressWriter)settings).SetCount(GetIgnoredNames(this.NameBox.Text));
            settings.SetNotes(this.CodeBox.Text);
            settings.SetSpeed(MigrateSection(this.AmountBox.Text));
            settings.SetUnit(this.KindBox.Text);
            ((INameHolder)settings).Name4(this.NotesBox.Text);
            if (StatusBox.Enabled)
            {
                settings.SetLevel(StatusBox.SelectedIndex);
            }

            // SelectedItemBox is enabled only for the second status, so other statuses leave the
            // record's context unchanged.
            if (SelectedItemBox.Enabled)
            {
                settings.SetContext(SelectedItemBox.Tag as SettingsStore);
            }
        }

        private void SelectFirstStatus()
        {
            if (this.StatusBox.Items.Count > 0)
            {
                this.StatusBox.SelectedIndex = 0;
            }
        }
        /// <summary>
        /// Each call also attaches ValidateInputs to the change events again, then validates once
        /// so the new validator reflects the current values.
        /// </summary>
        private void ResetValidation()
        {
            Validator = new FormValidator();
            Validator.Activate();
            this.NameBox.TextChanged += new EventHandler(this.ValidateInputs);
            this.CodeBox.TextChanged += new EventHandler(this.ValidateInputs);
            this.AmountBox.TextChanged += new EventHandler(this.ValidateInputs);
            this.SelectedItemBox.TextChanged += new EventHandler(this.ValidateInputs);
            this.KindBox.TextChanged += new EventHandler(this.ValidateInputs);
            this.StatusBox.SelectedValueChanged += new EventHandler(this.ValidateInputs);
            this.ValidateInputs(null, null);
        }

        /// <summary>
        /// Each control goes through MarkValid before its checks, so every run starts from a valid
        /// state; NameBox must be a non-empty integer, and AmountBox a money value from 0 up to
        /// double.MaxValue.
        /// </summary>
        public void ValidateInputs(object sender, EventArgs e)
        {
            Validator.MarkValid(NameBox);
            Validator.CheckInteger(NameBox);
            Validator.RequireValue(NameBox);
            Validator.MarkValid(CodeBox);
            Validator.RequireValue(CodeBox);
            Validator.MarkValid(AmountBox);
            Validator.CheckMoneyRange(AmountBox, 0d, double.MaxValue);
            Validator.MarkValid(StatusBox);
            Validator.RequireValue(StatusBox);
            Validator.MarkValid(KindBox);
            Validator.RequireValue(KindBox);
            Validator.MarkValid(SelectedItemBox);
            Validator.RequireValue(SelectedItemBox);
        }
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        /// <summary>
        /// Builds the layout: StatusBox is a fixed drop-down list of three entries whose second one
        /// enables the kind controls, and SelectedItemBox is read-only, so it changes only through
        /// ChooseLink.
        /// </summary>
        private void InitializeComponent()
        {
            this.AmountLabel = new System.Windows.Forms.Label();
            this.AmountBox = new System.Windows.Forms.TextBox();
            this.CodeBox = new System.Windows.Forms.TextBox();
            this.CodeLabel = new System.Windows.Forms.Label();
            this.NameBox = new System.Windows.Forms.TextBox();
            this.NameLabel = new System.Windows.Forms.Label();
            this.NotesBox = new System.Windows.Forms.TextBox();
            this.NotesLabel = new System.Windows.Forms.Label();
            this.StatusLabel = new System.Windows.Forms.Label();
            this.StatusBox = new System.Windows.Forms.ComboBox();
            this.KindBox = new System.Windows.Forms.ComboBox();
            this.KindLabel = new System.Windows.Forms.Label();
            this.SelectedItemLabel = new System.Windows.Forms.Label();
            this.ChooseLink = new System.Windows.Forms.LinkLabel();
            this.SelectedItemBox = new System.Windows.Forms.TextBox();
            this.SuspendLayout();
            this.AmountLabel.AutoSize = true;
            this.AmountLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.AmountLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25F);
            this.AmountLabel.Location = new System.Drawing.Point(13, 71);
            this.AmountLabel.Name = StringTable.dnP();
            this.AmountLabel.Size = new System.Drawing.Size(55, 17);
            this.AmountLabel.TabIndex = 4;
            this.AmountLabel.Text = StringTable.dnp();
            this.AmountBox.Location = new System.Drawing.Point(161, 68);
            this.AmountBox.MaxLength = 255;
            this.AmountBox.Name = StringTable.dnQ();
            this.AmountBox.Size = new System.Drawing.Size(315, 24);
            this.AmountBox.TabIndex = 5;
            this.AmountBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.AmountBox.WordWrap = false;
            this.CodeBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.CodeBox.Location = new System.Drawing.Point(160, 38);
            this.CodeBox.MaxLength = 50;
            this.CodeBox.Name = StringTable.lg();
            this.CodeBox.Size = new System.Drawing.Size(606, 24);
            this.CodeBox.TabIndex = 3;
            this.CodeBox.WordWrap = false;
            this.CodeLabel.AutoSize = true;
            this.CodeLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.CodeLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25F);
            this.CodeLabel.Location = new System.Drawing.Point(13, 38);
            this.CodeLabel.Name = StringTable.dnq();
            this.CodeLabel.Size = new System.Drawing.Size(106, 17);
            this.CodeLabel.TabIndex = 2;
            this.CodeLabel.Text = StringTable.dIC();
            this.NameBox.Location = new System.Drawing.Point(161, 8);
            this.NameBox.MaxLength = 50;
            this.NameBox.Name = StringTable.dnR();
            this.NameBox.Size = new System.Drawing.Size(96, 24);
            this.NameBox.TabIndex = 1;
            this.NameBox.WordWrap = false;
            this.NameLabel.AutoSize = true;
            this.NameLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.NameLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25F);
            this.NameLabel.Location = new System.Drawing.Point(14, 8);
            this.NameLabel.Name = StringTable.Bgn();
            this.NameLabel.Size = new System.Drawing.Size(54, 17);
            this.NameLabel.TabIndex = 0;
            this.NameLabel.Text = StringTable.dnr();
            this.NotesBox.AcceptsReturn = true;
            this.NotesBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.NotesBox.Location = new System.Drawing.Point(161, 174);
            this.NotesBox.Multiline = true;
            this.NotesBox.Name = StringTable.ccd();
            this.NotesBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.NotesBox.Size = new System.Drawing.Size(606, 39);
            this.NotesBox.TabIndex = 14;
            this.NotesLabel.AutoSize = true;
            this.NotesLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.NotesLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25F);
            this.NotesLabel.Location = new System.Drawing.Point(14, 177);
            this.NotesLabel.Name = StringTable.CKE();
            this.NotesLabel.Size = new System.Drawing.Size(92, 17);
            this.NotesLabel.TabIndex = 13;
            this.NotesLabel.Text = StringTable.ccV();
            this.StatusLabel.AutoSize = true;
            this.StatusLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.StatusLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25F);
            this.StatusLabel.Location = new System.Drawing.Point(14, 109);
            this.StatusLabel.Name = StringTable.bT();
            this.StatusLabel.Size = new System.Drawing.Size(37, 17);
            this.StatusLabel.TabIndex = 8;
            this.StatusLabel.Text = StringTable.dnS();
            this.StatusBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.StatusBox.FormattingEnabled = true;
            this.StatusBox.Items.AddRange(new object[] {
            StringTable.ciF(),
            StringTable.BPr(),
            StringTable.cif()});
            this.StatusBox.Location = new System.Drawing.Point(161, 106);
            this.StatusBox.Name = StringTable.dns();
            this.StatusBox.Size = new System.Drawing.Size(315, 25);
            this.StatusBox.TabIndex = 9;
            this.KindBox.FormattingEnabled = true;
            this.KindBox.Items.AddRange(new object[] {
            StringTable.CachedString993(),
            StringTable.dnT(),
            StringTable.dnt()});
            this.KindBox.Location = new System.Drawing.Point(629, 68);
            this.KindBox.Name = StringTable.dnU();
            this.KindBox.Size = new System.Drawing.Size(138, 25);
            this.KindBox.TabIndex = 7;
            this.KindLabel.AutoSize = true;
            this.KindLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.KindLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25F);
            this.KindLabel.Location = new System.Drawing.Point(486, 73);
            this.KindLabel.Name = StringTable.CachedString938();
            this.KindLabel.Size = new System.Drawing.Size(140, 17);
            this.KindLabel.TabIndex = 6;
            this.KindLabel.Text = StringTable.dnu();
            this.SelectedItemLabel.AutoSize = true;
            this.SelectedItemLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.SelectedItemLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25F);
            this.SelectedItemLabel.Location = new System.Drawing.Point(14, 143);
            this.SelectedItemLabel.Name = StringTable.CachedString935();
            this.SelectedItemLabel.Size = new System.Drawing.Size(43, 17);
            this.SelectedItemLabel.TabIndex = 10;
            this.SelectedItemLabel.Text = StringTable.dnV();
            this.ChooseLink.AutoSize = true;
            this.ChooseLink.Location = new System.Drawing.Point(400, 143);
            this.ChooseLink.Name = StringTable.dnv();
            this.ChooseLink.Size = new System.Drawing.Size(76, 17);
            this.ChooseLink.TabIndex = 12;
            this.ChooseLink.TabStop = true;
            this.ChooseLink.Text = StringTable.BSx();
            this.SelectedItemBox.BackColor = System.Drawing.SystemColors.Window;
            this.SelectedItemBox.Location = new System.Drawing.Point(161, 140);
            this.SelectedItemBox.MaxLength = 50;
            this.SelectedItemBox.Name = StringTable.dnW();
            this.SelectedItemBox.ReadOnly = true;
            this.SelectedItemBox.Size = new System.Drawing.Size(233, 24);
            this.SelectedItemBox.TabIndex = 11;
            this.SelectedItemBox.WordWrap = false;
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 17F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.ChooseLink);
            this.Controls.Add(this.SelectedItemBox);
            this.Controls.Add(this.SelectedItemLabel);
            this.Controls.Add(this.KindBox);
            this.Controls.Add(this.StatusBox);
            this.Controls.Add(this.StatusLabel);
            this.Controls.Add(this.AmountBox);
            this.Controls.Add(this.CodeBox);
            this.Controls.Add(this.CodeLabel);
            this.Controls.Add(this.NameBox);
            this.Controls.Add(this.NameLabel);
            this.Controls.Add(this.NotesBox);
            this.Controls.Add(this.NotesLabel);
            this.Controls.Add(this.AmountLabel);
            this.Controls.Add(this.KindLabel);
            this.Font = new System.Drawing.Font(StringTable.bs(), 8.25F);
            this.Name = StringTable.dnw();
            this.Padding = new System.Windows.Forms.Padding(4);
            this.Size = new System.Drawing.Size(797, 225);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
    }
}
