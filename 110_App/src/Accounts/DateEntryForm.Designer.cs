namespace Accounts {
    partial class DateEntryForm {

        public System.DateTime SelectedDate;
        private System.DateTime minDate;
        private System.Guid recordId;
        private System.ComponentModel.IContainer components = null;

        private System.Windows.Forms.TableLayoutPanel mainLayout;
        private System.Windows.Forms.TableLayoutPanel inputLayout;
        private System.Windows.Forms.MaskedTextBox dateTextBox;
        private System.Windows.Forms.TableLayoutPanel buttonLayout;
        private System.Windows.Forms.Label titleLabel;
        private System.Windows.Forms.Label dateLabel;
        private AmaCore.DatePickerControl datePicker;
        private System.Windows.Forms.MaskedTextBox timeTextBox;
        private System.Windows.Forms.Label separatorLabel;
        private System.Windows.Forms.Button okButton;
        private System.Windows.Forms.Button cancelButton;
        private App.Audit.D dataSet;
        private System.Windows.Forms.ToolTip toolTip;

        void InitializeComponent() {
            this.components = new System.ComponentModel.Container();
            this.mainLayout = new System.Windows.Forms.TableLayoutPanel();
            this.inputLayout = new System.Windows.Forms.TableLayoutPanel();
            this.buttonLayout = new System.Windows.Forms.TableLayoutPanel();
            this.dateTextBox = new System.Windows.Forms.MaskedTextBox();
            this.titleLabel = new System.Windows.Forms.Label();
            this.dateLabel = new System.Windows.Forms.Label();
            this.datePicker = new AmaCore.DatePickerControl();
            this.timeTextBox = new System.Windows.Forms.MaskedTextBox();
            this.okButton = new System.Windows.Forms.Button();
            this.separatorLabel = new System.Windows.Forms.Label();
            this.dataSet = new App.Audit.D();
            this.cancelButton = new System.Windows.Forms.Button();
            this.toolTip = new System.Windows.Forms.ToolTip(this.components);
            this.mainLayout.SuspendLayout();
            this.inputLayout.SuspendLayout();
            this.buttonLayout.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dataSet)).BeginInit();
            this.SuspendLayout();
            // 
            // mainLayout
            // 
            this.mainLayout.ColumnCount = 1;
            this.mainLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.mainLayout.Controls.Add(this.inputLayout, 0, 0);
            this.mainLayout.Controls.Add(this.buttonLayout, 0, 1);
            this.mainLayout.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mainLayout.Location = new System.Drawing.Point(0, 0);
            this.mainLayout.Name = App.Resources.StringTable.bX();
            this.mainLayout.RowCount = 2;
            this.mainLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.mainLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35F));
            this.mainLayout.Size = new System.Drawing.Size(317, 173);
            this.mainLayout.TabIndex = 0;
            // 
            // inputLayout
            // 
            this.inputLayout.ColumnCount = 7;
            this.inputLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.inputLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.inputLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.inputLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.inputLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.inputLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.inputLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.inputLayout.Controls.Add(this.titleLabel, 1, 1);
            this.inputLayout.Controls.Add(this.dateLabel, 1, 3);
            this.inputLayout.Controls.Add(this.dateTextBox, 1, 4);
            this.inputLayout.Controls.Add(this.datePicker, 2, 4);
            this.inputLayout.Controls.Add(this.timeTextBox, 4, 4);
            this.inputLayout.Controls.Add(this.separatorLabel, 3, 4);
            this.inputLayout.Dock = System.Windows.Forms.DockStyle.Fill;
            this.inputLayout.Location = new System.Drawing.Point(3, 3);
            this.inputLayout.Name = App.Resources.StringTable.cEC();
            this.inputLayout.RowCount = 7;
            this.inputLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10F));
            this.inputLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.inputLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.inputLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.inputLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.inputLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.inputLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.inputLayout.Size = new System.Drawing.Size(311, 132);
            this.inputLayout.TabIndex = 0;
            // 
            // buttonLayout
            // 
            this.buttonLayout.ColumnCount = 4;
            this.buttonLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.buttonLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.buttonLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.buttonLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 8F));
            this.buttonLayout.Controls.Add(this.okButton, 1, 0);
            this.buttonLayout.Controls.Add(this.cancelButton, 2, 0);
            this.buttonLayout.Dock = System.Windows.Forms.DockStyle.Fill;
            this.buttonLayout.Location = new System.Drawing.Point(3, 141);
            this.buttonLayout.Name = App.Resources.StringTable.cEc();
            this.buttonLayout.RowCount = 2;
            this.buttonLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.buttonLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.buttonLayout.Size = new System.Drawing.Size(311, 29);
            this.buttonLayout.TabIndex = 1;
            // 
            // dateTextBox
            // 
            this.dateTextBox.Location = new System.Drawing.Point(23, 71);
            this.dateTextBox.Mask = App.Resources.StringTable.Mh();
            this.dateTextBox.Name = App.Resources.StringTable.cED();
            this.dateTextBox.Size = new System.Drawing.Size(89, 20);
            this.dateTextBox.TabIndex = 0;
            this.dateTextBox.ValidatingType = typeof(System.DateTime);
            this.dateTextBox.TextChanged += new System.EventHandler(this.OnInputChanged);
            // 
            // titleLabel
            // 
            this.titleLabel.AutoSize = true;
            this.inputLayout.SetColumnSpan(this.titleLabel, 6);
            this.titleLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.titleLabel.Location = new System.Drawing.Point(23, 13);
            this.titleLabel.Margin = new System.Windows.Forms.Padding(3);
            this.titleLabel.Name = App.Resources.StringTable.CachedString840();
            this.titleLabel.Size = new System.Drawing.Size(285, 13);
            this.titleLabel.TabIndex = 1;
            this.titleLabel.Text = App.Resources.StringTable.cEd();
            // 
            // dateLabel
            // 
            this.dateLabel.AutoSize = true;
            this.inputLayout.SetColumnSpan(this.dateLabel, 6);
            this.dateLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dateLabel.Location = new System.Drawing.Point(23, 52);
            this.dateLabel.Margin = new System.Windows.Forms.Padding(3);
            this.dateLabel.Name = App.Resources.StringTable.cEE();
            this.dateLabel.Size = new System.Drawing.Size(285, 13);
            this.dateLabel.TabIndex = 2;
            this.dateLabel.Text = App.Resources.StringTable.cEe();
            // 
            // datePicker
            // 
            this.datePicker.DateFormat = AmaCore.CommonHelpers.DateMode.Short;
            this.datePicker.Location = new System.Drawing.Point(120, 73);
            this.datePicker.Margin = new System.Windows.Forms.Padding(5);
            this.datePicker.Name = App.Resources.StringTable.cEF();
            this.datePicker.Size = new System.Drawing.Size(16, 16);
            this.datePicker.TabIndex = 3;
            // 
            // timeTextBox
            // 
            this.timeTextBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.timeTextBox.Location = new System.Drawing.Point(163, 71);
            this.timeTextBox.Mask = App.Resources.StringTable.ccE();
            this.timeTextBox.Name = App.Resources.StringTable.cEf();
            this.timeTextBox.Size = new System.Drawing.Size(45, 20);
            this.timeTextBox.TabIndex = 4;
            this.timeTextBox.ValidatingType = typeof(System.DateTime);
            this.timeTextBox.TextChanged += new System.EventHandler(this.OnInputChanged);
            // 
            // okButton
            // 
            this.okButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.okButton.Dock = System.Windows.Forms.DockStyle.Fill;
            this.okButton.Location = new System.Drawing.Point(144, 3);
            this.okButton.Name = App.Resources.StringTable.CachedString898();
            this.okButton.Size = new System.Drawing.Size(75, 23);
            this.okButton.TabIndex = 0;
            this.okButton.Text = App.Resources.StringTable.BHy();
            this.okButton.UseMnemonic = false;
            this.okButton.UseVisualStyleBackColor = true;
            this.okButton.Click += new System.EventHandler(this.OnOkClicked);
            // 
            // separatorLabel
            // 
            this.separatorLabel.AutoSize = true;
            this.separatorLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.separatorLabel.Location = new System.Drawing.Point(144, 71);
            this.separatorLabel.Margin = new System.Windows.Forms.Padding(3);
            this.separatorLabel.Name = App.Resources.StringTable.CachedString935();
            this.separatorLabel.Size = new System.Drawing.Size(13, 20);
            this.separatorLabel.TabIndex = 5;
            this.separatorLabel.Text = App.Resources.StringTable.bBo();
            // 
            // dataSet
            // 
            this.dataSet.DataSetName = App.Resources.StringTable.aSK();
            this.dataSet.SchemaSerializationMode = System.Data.SchemaSerializationMode.IncludeSchema;
            // 
            // cancelButton
            // 
            this.cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.cancelButton.Dock = System.Windows.Forms.DockStyle.Fill;
            this.cancelButton.Location = new System.Drawing.Point(225, 3);
            this.cancelButton.Name = App.Resources.StringTable.bV();
            this.cancelButton.Size = new System.Drawing.Size(75, 23);
            this.cancelButton.TabIndex = 1;
            this.cancelButton.Text = App.Resources.StringTable.ne();
            this.cancelButton.UseVisualStyleBackColor = true;
            this.cancelButton.Click += new System.EventHandler(this.OnCancelClicked);
            // 
            // DateEntryForm
            // 
            this.AcceptButton = this.okButton;
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.CancelButton = this.cancelButton;
            this.ClientSize = new System.Drawing.Size(317, 173);
            this.Controls.Add(this.mainLayout);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = App.Resources.StringTable.cEG();
            this.ShowIcon = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = App.Resources.StringTable.cEg();
            this.mainLayout.ResumeLayout(false);
            this.inputLayout.ResumeLayout(false);
            this.inputLayout.PerformLayout();
            this.buttonLayout.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dataSet)).EndInit();
            this.ResumeLayout(false);

        }
    }
}
