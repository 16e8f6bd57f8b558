/*
 * Asks the user for one amount, bounded above by a balance passed to the constructor, and hands it
 * back in the public Result field. Every edit of the text box re-runs IsValueValid, which gives a
 * FormValidation.ControlValidator the form's tooltip and checks the text against 0.1 to the
 * balance minus 0.01. The OK button stays enabled only while the validator's IsEmpty returns true.
 * OK parses the text into Result and closes with DialogResult.OK. Skip closes through its
 * DialogResult of Ignore and leaves Result at 0. The accessor pairs wrap the designer fields. The
 * OK button and text box setters move their handlers whenever the control is replaced.
 */
using App.Resources;
using Microsoft.VisualBasic;
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Microsoft.VisualBasic.CompilerServices;

namespace AmaCore
{
    [ComVisible(true)]
    [DesignerGenerated()]
    public class ValueInputForm : Form
    {

        // Форма переопределяет dispose для очистки списка компонентов.
        [DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            // The finally makes sure base.Dispose still runs if disposing the component container
            // throws.
            try
            {
                if (disposing && components != null)
                    components.Dispose();
            }
            finally
            {
                base.Dispose(disposing);
            }
        }
        // Является обязательной для конструктора форм Windows Forms
        private System.ComponentModel.IContainer components;
        // Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
        // Для ее изменения используйте конструктор форм Windows Form.  
        // Не изменяйте ее в редакторе исходного кода.
        [DebuggerStepThrough()]
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.SetValidationTips(new ToolTip(this.components));
            this.SetRootLayout(new TableLayoutPanel());
            this.SetButtonLayout(new TableLayoutPanel());
            this.SetOkButton(new Button());
            this.SetSkipButton(new Button());
            this.SetInputLayout(new TableLayoutPanel());
            this.SetValueBox(new TextBox());
            this.SetInfoLabel(new Label());
            this.SetCurrencyLabel(new Label());
            this.RootLayout().SuspendLayout();
            this.ButtonLayout().SuspendLayout();
            this.InputLayout().SuspendLayout();
            this.SuspendLayout();
            // 
            // tipValidation
            // 
            this.ValidationTips().AutoPopDelay = 5000;
            this.ValidationTips().InitialDelay = 500;
            this.ValidationTips().ReshowDelay = 500;
            // 
            // TableLayoutPanel1
            // 
            this.RootLayout().ColumnCount = 1;
            this.RootLayout().ColumnStyles.Add(new ColumnStyle());
            this.RootLayout().Controls.Add(this.ButtonLayout(), 0, 1);
            this.RootLayout().Controls.Add(this.InputLayout(), 0, 0);
            this.RootLayout().Dock = DockStyle.Fill;
            this.RootLayout().Location = new global::System.Drawing.Point(0, 0);
            this.RootLayout().Name = StringTable.nD();
            this.RootLayout().RowCount = 2;
            this.RootLayout().RowStyles.Add(new RowStyle(SizeType.Percent, 100f));
            this.RootLayout().RowStyles.Add(new RowStyle());
            this.RootLayout().Size = new global::System.Drawing.Size(337, 131);
            this.RootLayout().TabIndex = 0;
            // 
            // TableLayoutPanel2
            // 
            this.ButtonLayout().AutoSize = true;
            this.ButtonLayout().ColumnCount = 3;
            this.ButtonLayout().ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100f));
            this.ButtonLayout().ColumnStyles.Add(new ColumnStyle());
            this.ButtonLayout().ColumnStyles.Add(new ColumnStyle());
            this.ButtonLayout().Controls.Add(this.OkButton(), 1, 0);
            this.ButtonLayout().Controls.Add(this.SkipButton(), 2, 0);
            this.ButtonLayout().Dock = DockStyle.Fill;
            this.ButtonLayout().Location = new global::System.Drawing.Point(3, 99);
            this.ButtonLayout().Name = StringTable.nd();
            this.ButtonLayout().RowCount = 1;
            this.ButtonLayout().RowStyles.Add(new RowStyle());
            this.ButtonLayout().Size = new global::System.Drawing.Size(331, 29);
            this.ButtonLayout().TabIndex = 0;
            // 
            // btnOk
            // 
            this.OkButton().Dock = DockStyle.Fill;
            this.OkButton().Location = new global::System.Drawing.Point(172, 3);
            this.OkButton().Name = StringTable.CachedString864();
            this.OkButton().Size = new global::System.Drawing.Size(75, 23);
            this.OkButton().TabIndex = 2;
            this.OkButton().Text = StringTable.CachedString865();
            this.OkButton().UseVisualStyleBackColor = true;
            // 
            // btnSkip
            // 
            this.SkipButton().DialogResult = DialogResult.Ignore;
            this.SkipButton().Dock = DockStyle.Fill;
            this.SkipButton().Location = new global::System.Drawing.Point(253, 3);
            this.SkipButton().Name = StringTable.nE();
            this.SkipButton().Size = new global::System.Drawing.Size(75, 23);
            this.SkipButton().TabIndex = 3;
            this.SkipButton().Text = StringTable.ne();
            this.SkipButton().UseVisualStyleBackColor = true;
            // 
            // TableLayoutPanel3
            // 
            this.InputLayout().AutoSize = true;
            this.InputLayout().ColumnCount = 3;
            this.InputLayout().ColumnStyles.Add(new ColumnStyle());
            this.InputLayout().ColumnStyles.Add(new ColumnStyle());
            this.InputLayout().ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 83f));
            this.InputLayout().Controls.Add(this.ValueBox(), 1, 1);
            this.InputLayout().Controls.Add(this.InfoLabel(), 0, 1);
            this.InputLayout().Controls.Add(this.CurrencyLabel(), 2, 1);
            this.InputLayout().Dock = DockStyle.Fill;
            this.InputLayout().Location = new global::System.Drawing.Point(3, 3);
            this.InputLayout().Name = StringTable.nF();
            this.InputLayout().RowCount = 3;
            this.InputLayout().RowStyles.Add(new RowStyle(SizeType.Percent, 50f));
            this.InputLayout().RowStyles.Add(new RowStyle());
            this.InputLayout().RowStyles.Add(new RowStyle(SizeType.Percent, 50f));
            this.InputLayout().Size = new global::System.Drawing.Size(331, 90);
            this.InputLayout().TabIndex = 1;
            // 
            // tbSumm
            // 
            this.ValueBox().Location = new global::System.Drawing.Point(97, 35);
            this.ValueBox().Name = StringTable.nf();
            this.ValueBox().Size = new global::System.Drawing.Size(148, 20);
            this.ValueBox().TabIndex = 1;
            this.ValueBox().TextAlign = HorizontalAlignment.Right;
            // 
            // lblInfo
            // 
            this.InfoLabel().Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.InfoLabel().AutoSize = true;
            this.InfoLabel().Location = new global::System.Drawing.Point(3, 35);
            this.InfoLabel().Margin = new Padding(3);
            this.InfoLabel().Name = StringTable.CachedString840();
            this.InfoLabel().Size = new global::System.Drawing.Size(88, 13);
            this.InfoLabel().TabIndex = 0;
            this.InfoLabel().Text = StringTable.nG();
            this.InfoLabel().TextAlign = ContentAlignment.MiddleRight;
            // 
            // lblRub
            // 
            this.CurrencyLabel().AutoSize = true;
            this.CurrencyLabel().Location = new global::System.Drawing.Point(251, 35);
            this.CurrencyLabel().Margin = new Padding(3);
            this.CurrencyLabel().Name = StringTable.ng();
            this.CurrencyLabel().Size = new global::System.Drawing.Size(27, 13);
            this.CurrencyLabel().TabIndex = 0;
            this.CurrencyLabel().Text = StringTable.nH();
            this.CurrencyLabel().TextAlign = ContentAlignment.MiddleCenter;
            // 
            // dlgMaterialBalance
            // 
            this.AcceptButton = this.OkButton();
            this.AutoScaleDimensions = new global::System.Drawing.SizeF(96f, 96f);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.ClientSize = new global::System.Drawing.Size(337, 131);
            this.Controls.Add(this.RootLayout());
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = StringTable.nh();
            this.ShowIcon = false;
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = StringTable.nI();
            this.RootLayout().ResumeLayout(false);
            this.RootLayout().PerformLayout();
            this.ButtonLayout().ResumeLayout(false);
            this.InputLayout().ResumeLayout(false);
            this.InputLayout().PerformLayout();
            this.ResumeLayout(false);
        }

        [SpecialName()]
        internal virtual ToolTip ValidationTips()
        {
            return _validationTips;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        [SpecialName()]
        internal virtual void SetValidationTips(ToolTip value)
        {
            _validationTips = value;
        }
        [SpecialName()]
        internal virtual TableLayoutPanel RootLayout()
        {
            return _rootLayout;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        [SpecialName()]
        internal virtual void SetRootLayout(TableLayoutPanel value)
        {
            _rootLayout = value;
        }
        [SpecialName()]
        internal virtual TableLayoutPanel ButtonLayout()
        {
            return _buttonLayout;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        [SpecialName()]
        internal virtual void SetButtonLayout(TableLayoutPanel value)
        {
            _buttonLayout = value;
        }
        [SpecialName()]
        internal virtual Button OkButton()
        {
            return _okButton;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        [SpecialName()]
        internal virtual void SetOkButton(Button value)
        {
            // Moves OkButton_Click from the old button to the new one, so the call in
            // InitializeComponent is what wires OK. Passing null leaves no button subscribed.
            EventHandler handler = OkButton_Click;
            Button button = _okButton;
            if (button != null)
            {
                button.Click -= handler;
            }

            _okButton = value;
            button = _okButton;
            if (button != null)
            {
                button.Click += handler;
            }
        }
        [SpecialName()]
        internal virtual Button SkipButton()
        {
            return _skipButton;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        [SpecialName()]
        internal virtual void SetSkipButton(Button value)
        {
            // Skip needs no Click handler, because its DialogResult of Ignore, set in
            // InitializeComponent, closes the form by itself when it is shown with ShowDialog.
            _skipButton = value;
        }
        [SpecialName()]
        internal virtual TableLayoutPanel InputLayout()
        {
            return _inputLayout;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        [SpecialName()]
        internal virtual void SetInputLayout(TableLayoutPanel value)
        {
            _inputLayout = value;
        }
        [SpecialName()]
        internal virtual TextBox ValueBox()
        {
            return _valueBox;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        [SpecialName()]
        internal virtual void SetValueBox(TextBox value)
        {
            // Same swap for TextChanged. That event drives the live validation, so every keystroke
            // re-evaluates whether OK is enabled.
            EventHandler handler = ValueBox_TextChanged;
            TextBox textBox = _valueBox;
            if (textBox != null)
            {
                textBox.TextChanged -= handler;
            }

            _valueBox = value;
            textBox = _valueBox;
            if (textBox != null)
            {
                textBox.TextChanged += handler;
            }
        }
        [SpecialName()]
        internal virtual Label InfoLabel()
        {
            return _infoLabel;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        [SpecialName()]
        internal virtual void SetInfoLabel(Label value)
        {
            _infoLabel = value;
        }
        [SpecialName()]
        internal virtual Label CurrencyLabel()
        {
            return _currencyLabel;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        [SpecialName()]
        internal virtual void SetCurrencyLabel(Label value)
        {
            _currencyLabel = value;
        }

        [AccessedThroughProperty("tipValidation")]
        private ToolTip _validationTips;
        [AccessedThroughProperty("TableLayoutPanel1")]
        private TableLayoutPanel _rootLayout;
        [AccessedThroughProperty("TableLayoutPanel2")]
        private TableLayoutPanel _buttonLayout;
        [AccessedThroughProperty("btnOk")]
        private Button _okButton;
        [AccessedThroughProperty("btnSkip")]
        private Button _skipButton;
        [AccessedThroughProperty("TableLayoutPanel3")]
        private TableLayoutPanel _inputLayout;
        [AccessedThroughProperty("tbSumm")]
        private TextBox _valueBox;
        [AccessedThroughProperty("lblInfo")]
        private Label _infoLabel;
        [AccessedThroughProperty("lblRub")]
        private Label _currencyLabel;
        /// <summary>
        /// The confirmed amount. It stays 0 unless OK is pressed while the text box is not empty.
        /// </summary>
        public double Result = 0d;
        /// <summary>
        /// The accepted maximum is this value minus 0.01, for example at most 99.99 for a balance
        /// of 100.
        /// </summary>
        private double _maxBalance = 0d;
        public ValueInputForm(double maxBalance)
        {
            Load += ValueInputForm_Load;
            InitializeComponent();
            // Set after InitializeComponent but before Load, so the first validation in the Load
            // handler already sees the bound.
            _maxBalance = maxBalance;
        }
        private void ValueInputForm_Load(object sender, EventArgs e)
        {
            try
            {

                // Validates the starting text once, so OK's enabled state is right before the user
                // types, then moves focus to the text box.
                OkButton().Enabled = IsValueValid();
                this.ActiveControl = ValueBox();
            }
            catch (Exception ex)
            {
                MessageDisplay.ShowExceptionMessage(ex, null);
                // After a setup error is reported, the dialog closes without returning OK.
                Close();
            }
        }
        private void ValueBox_TextChanged(object sender, EventArgs e)
        {
            OkButton().Enabled = IsValueValid();
        }
        public bool IsValueValid()
        {
            FormValidation.ControlValidator validator = new FormValidation.ControlValidator(ValidationTips());
            // The bounds passed are 0.1 and _maxBalance - 0.01, so a balance of 50 gives bounds of
            // 0.1 and 49.99.
            validator.ValidateCurrencyRange(ValueBox(), 0.1, _maxBalance - 0.01);
            // The verdict rests only on IsEmpty, so it reflects whatever the validator collected
            // for this single text box.
            return validator.IsEmpty();
        }
        private void OkButton_Click(object sender, EventArgs e)
        {
            if (!string.IsNullOrEmpty(ValueBox().Text))
            {
                Result = Convert.ToDouble(ValueBox().Text);
            }
            // Setting DialogResult ends a modal dialog. Close also closes the form when it was
            // shown modelessly.
            DialogResult = DialogResult.OK;
            Close();
        }
    }
}
