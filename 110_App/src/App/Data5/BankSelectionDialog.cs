/*
 * Modal dialog in which the user picks one of two options, each with its own drop-down list. A
 * SelectionState built by Create supplies both lists and holds the choice. Bind ties each radio
 * button and combo box to it, so only the combo beside the chosen radio is enabled and OK is
 * enabled only while the model's active flag allows it. OK closes with DialogResult.OK, after
 * which the caller reads the choice from ViewModel.
 */
namespace App.Data5
{
    using System;
    using System.Windows.Forms;
    using App.DocumentScanning;
    using App.Resources;

    public class BankSelectionDialog : Form
    {
        public readonly SelectionState ViewModel;

        private System.ComponentModel.IContainer components;
        private RadioButton rb_Bankrupts;
        private RadioButton rb_BankruptsAndCourt;
        private Button button_OK;
        private Label label1;
        private ComboBox cb_Bankrupts;
        private ComboBox cb_BankruptsAndCourt;
        private Button button_Cancel;

        /// <summary>
        /// The lists are assigned before Bind so that the SelectedItem bindings attach to combos
        /// that already hold their items.
        /// </summary>
        private BankSelectionDialog(SelectionState viewModel)
        {
            InitializeComponent();
            ViewModel = viewModel;
            this.cb_Bankrupts.DataSource = ViewModel.PrimaryFields;
            this.cb_BankruptsAndCourt.DataSource = ViewModel.SecondaryFields;
            this.Bind();
        }

        /// <summary>
        /// The constructor is private, so this is the only way to build the dialog with a view
        /// model.
        /// </summary>
        public static BankSelectionDialog Create(DatabaseHelpers.DocumentKind type, bool isExtend)
        {
            var viewModel = new SelectionState(type, isExtend);
            return new BankSelectionDialog(viewModel);
        }

        private void Bind()
        {
            // Checked flows only from the radio to the model. ControlUpdateMode.Never keeps the
            // model from overwriting the designer's initial check on the second radio, and
            // OnPropertyChanged writes on every toggle.
            var b1 = new Binding(StringTable.CheckedProperty(), ViewModel,
                    StringTable.PrimaryFlagProperty(), false, DataSourceUpdateMode.OnPropertyChanged);
            b1.ControlUpdateMode = ControlUpdateMode.Never;
            this.rb_Bankrupts.DataBindings.Add(b1);

            var b2 = new Binding(StringTable.CheckedProperty(), ViewModel,
                StringTable.SecondaryFlagProperty(), false, DataSourceUpdateMode.OnPropertyChanged);
            b2.ControlUpdateMode = ControlUpdateMode.Never;
            this.rb_BankruptsAndCourt.DataBindings.Add(b2);
            // One-way from the model: the button's Enabled follows the flag but never writes back.
            this.button_OK.DataBindings.Add(StringTable.EnabledProperty(), ViewModel, StringTable.ActiveFlagProperty(), false, DataSourceUpdateMode.Never);

            this.cb_Bankrupts.DataBindings.Add(StringTable.SelectedItemProperty(), ViewModel, StringTable.PrimarySelectionProperty(), false, DataSourceUpdateMode.OnPropertyChanged);
            this.cb_Bankrupts.DataBindings.Add(StringTable.EnabledProperty(), ViewModel, StringTable.PrimaryFlagProperty(), false, DataSourceUpdateMode.Never);
            this.cb_BankruptsAndCourt.DataBindings.Add(StringTable.SelectedItemProperty(), ViewModel, StringTable.SecondarySelectionProperty(), false, DataSourceUpdateMode.OnPropertyChanged);
            this.cb_BankruptsAndCourt.DataBindings.Add(StringTable.EnabledProperty(), ViewModel, StringTable.SecondaryFlagProperty(), false, DataSourceUpdateMode.Never);
        }

        private void Cancel_Click(object sender, EventArgs e)
        {
            // Closing a modal form this way makes ShowDialog report Cancel.
            this.Close();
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
        /// Designer layout; AcceptButton and CancelButton make Enter press OK and Escape press
        /// Cancel.
        /// </summary>
        private void InitializeComponent()
        {
            this.rb_Bankrupts = new System.Windows.Forms.RadioButton();
            this.rb_BankruptsAndCourt = new System.Windows.Forms.RadioButton();
            this.button_OK = new System.Windows.Forms.Button();
            this.label1 = new System.Windows.Forms.Label();
            this.cb_Bankrupts = new System.Windows.Forms.ComboBox();
            this.cb_BankruptsAndCourt = new System.Windows.Forms.ComboBox();
            this.button_Cancel = new System.Windows.Forms.Button();
            this.SuspendLayout();
            this.rb_Bankrupts.AutoSize = true;
            this.rb_Bankrupts.Location = new System.Drawing.Point(30, 38);
            this.rb_Bankrupts.Name = StringTable.PrimaryRadioName();
            this.rb_Bankrupts.Size = new System.Drawing.Size(132, 17);
            this.rb_Bankrupts.TabIndex = 0;
            this.rb_Bankrupts.Text = StringTable.PrimaryRadioText();
            this.rb_Bankrupts.UseVisualStyleBackColor = true;
            this.rb_BankruptsAndCourt.AutoSize = true;
            this.rb_BankruptsAndCourt.Checked = true;
            this.rb_BankruptsAndCourt.Location = new System.Drawing.Point(30, 61);
            this.rb_BankruptsAndCourt.Name = StringTable.SecondaryRadioName();
            this.rb_BankruptsAndCourt.Size = new System.Drawing.Size(192, 17);
            this.rb_BankruptsAndCourt.TabIndex = 1;
            this.rb_BankruptsAndCourt.TabStop = true;
            this.rb_BankruptsAndCourt.Text = StringTable.SecondaryRadioText();
            this.rb_BankruptsAndCourt.UseVisualStyleBackColor = true;
            this.button_OK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.button_OK.Location = new System.Drawing.Point(228, 106);
            this.button_OK.Name = StringTable.CachedString795();
            this.button_OK.Size = new System.Drawing.Size(116, 23);
            this.button_OK.TabIndex = 2;
            this.button_OK.Text = StringTable.OkButtonText();
            this.button_OK.UseVisualStyleBackColor = true;
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(12, 13);
            this.label1.Name = StringTable.CaptionLabelName();
            this.label1.Size = new System.Drawing.Size(104, 13);
            this.label1.TabIndex = 3;
            this.label1.Text = StringTable.CaptionLabelText();
            this.cb_Bankrupts.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cb_Bankrupts.FormattingEnabled = true;
            this.cb_Bankrupts.Location = new System.Drawing.Point(168, 37);
            this.cb_Bankrupts.Name = StringTable.PrimaryComboName();
            this.cb_Bankrupts.Size = new System.Drawing.Size(297, 21);
            this.cb_Bankrupts.TabIndex = 4;
            this.cb_BankruptsAndCourt.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cb_BankruptsAndCourt.FormattingEnabled = true;
            this.cb_BankruptsAndCourt.Location = new System.Drawing.Point(228, 61);
            this.cb_BankruptsAndCourt.Name = StringTable.SecondaryComboName();
            this.cb_BankruptsAndCourt.Size = new System.Drawing.Size(237, 21);
            this.cb_BankruptsAndCourt.TabIndex = 5;
            this.button_Cancel.Location = new System.Drawing.Point(349, 106);
            this.button_Cancel.Name = StringTable.CancelButtonName();
            this.button_Cancel.Size = new System.Drawing.Size(116, 23);
            this.button_Cancel.TabIndex = 6;
            this.button_Cancel.Text = StringTable.CachedString792();
            this.button_Cancel.UseVisualStyleBackColor = true;
            this.button_Cancel.Click += new System.EventHandler(this.Cancel_Click);
            AcceptButton = this.button_OK;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            CancelButton = this.button_Cancel;
            this.ClientSize = new System.Drawing.Size(477, 141);
            this.Controls.Add(this.button_Cancel);
            this.Controls.Add(this.cb_BankruptsAndCourt);
            this.Controls.Add(this.cb_Bankrupts);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.button_OK);
            this.Controls.Add(this.rb_BankruptsAndCourt);
            this.Controls.Add(this.rb_Bankrupts);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = StringTable.SelectionDialogName();
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = StringTable.SelectionDialogTitle();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
