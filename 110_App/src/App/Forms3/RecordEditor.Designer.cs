using App.Resources;

namespace App.Forms3
{
    partial class RecordEditor
    {
        public override System.Type GetExposureRecipients()
        {
            return typeof(global::App.Items.DetailedEntity);
        }

        protected global::App.Grid.FormValidator Validator;
        private string _currencySign = string.Empty;

        #region IComponent Members

        private System.ComponentModel.IContainer components;

        #endregion

        #region Component Designer generated code

        internal System.Windows.Forms.Label SummaryLabel;
        internal System.Windows.Forms.Label CountLabel;
        internal System.Windows.Forms.Label NotesLabel;
        internal System.Windows.Forms.Label CodeLabel;
        internal System.Windows.Forms.TextBox CountBox;
        internal System.Windows.Forms.TextBox NotesBox;
        internal System.Windows.Forms.TextBox CodeBox;
        internal System.Windows.Forms.Label TitleLabel;
        internal System.Windows.Forms.TextBox TitleBox;
        private global::App.Core2.CalendarButton checkValidDatesOfCreation;
        internal System.Windows.Forms.Label RemarkLabel;
        internal System.Windows.Forms.TextBox DetailBox;
        internal System.Windows.Forms.TextBox QuantityBox;
        internal System.Windows.Forms.Label DetailLabel;
        internal System.Windows.Forms.LinkLabel DetailsLink;
        internal System.Windows.Forms.TextBox RemarkBox;
        internal System.Windows.Forms.TextBox SummaryBox;
        private System.Windows.Forms.ComboBox cCurrency;
        internal System.Windows.Forms.Label PriceLabel;
        internal System.Windows.Forms.TextBox PriceBox;
        internal System.Windows.Forms.Label TotalLabel;
        internal System.Windows.Forms.TextBox TotalBox;
        internal System.Windows.Forms.Label QuantityLabel;
        internal System.Windows.Forms.Label ReferenceLabel;
        internal System.Windows.Forms.TextBox ReferenceBox;
        private System.Windows.Forms.CheckBox rUstupka;
        private System.Windows.Forms.CheckBox rDogovorSubject;
        private System.Windows.Forms.CheckBox rPledge;
        internal System.Windows.Forms.Label SelectedItemLabel;
        internal System.Windows.Forms.TextBox SelectedItemBox;
        internal System.Windows.Forms.Label RateLabel;
        internal System.Windows.Forms.TextBox RateBox;
        internal System.Windows.Forms.Label UnitLabel;
        internal System.Windows.Forms.TextBox UnitBox;
        internal System.Windows.Forms.Label LimitLabel;
        internal System.Windows.Forms.TextBox LimitBox;
        private global::App.Core2.CalendarButton checkValidDatesOfLimit;
        internal System.Windows.Forms.Label SubcategoryLabel;
        private System.Windows.Forms.ComboBox cProcedureIntTypes;

        #endregion

        #region Windows Form Designer generated code

        /// <summary>
        /// Очистка используемых ресурсов.
        /// </summary>
        /// <param name="disposing"><b>true</b>, если управляемый ресурс должен быть удален; иначе, <b>false</b>.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null)) components.Dispose();
            base.Dispose(disposing);
        }


        /// <summary>
        /// Обязательный метод для поддержки конструктора. Не изменяйте 
        /// содержимое данного метода при помощи редактора кода.
        /// </summary>
        private void InitializeComponent()
        {
            this.checkValidDatesOfCreation = new global::App.Core2.CalendarButton();
            this.DetailLabel = new System.Windows.Forms.Label();
            this.DetailBox = new System.Windows.Forms.TextBox();
            this.QuantityBox = new System.Windows.Forms.TextBox();
            this.RemarkLabel = new System.Windows.Forms.Label();
            this.TitleBox = new System.Windows.Forms.TextBox();
            this.TitleLabel = new System.Windows.Forms.Label();
            this.CodeBox = new System.Windows.Forms.TextBox();
            this.CodeLabel = new System.Windows.Forms.Label();
            this.NotesBox = new System.Windows.Forms.TextBox();
            this.NotesLabel = new System.Windows.Forms.Label();
            this.CountLabel = new System.Windows.Forms.Label();
            this.CountBox = new System.Windows.Forms.TextBox();
            this.SummaryLabel = new System.Windows.Forms.Label();
            this.DetailsLink = new System.Windows.Forms.LinkLabel();
            this.RemarkBox = new System.Windows.Forms.TextBox();
            this.SummaryBox = new System.Windows.Forms.TextBox();
            this.cCurrency = new System.Windows.Forms.ComboBox();
            this.PriceLabel = new System.Windows.Forms.Label();
            this.PriceBox = new System.Windows.Forms.TextBox();
            this.TotalLabel = new System.Windows.Forms.Label();
            this.TotalBox = new System.Windows.Forms.TextBox();
            this.QuantityLabel = new System.Windows.Forms.Label();
            this.ReferenceLabel = new System.Windows.Forms.Label();
            this.ReferenceBox = new System.Windows.Forms.TextBox();
            this.rUstupka = new System.Windows.Forms.CheckBox();
            this.rDogovorSubject = new System.Windows.Forms.CheckBox();
            this.rPledge = new System.Windows.Forms.CheckBox();
            this.SelectedItemLabel = new System.Windows.Forms.Label();
            this.SelectedItemBox = new System.Windows.Forms.TextBox();
            this.RateLabel = new System.Windows.Forms.Label();
            this.RateBox = new System.Windows.Forms.TextBox();
            this.UnitLabel = new System.Windows.Forms.Label();
            this.UnitBox = new System.Windows.Forms.TextBox();
            this.LimitLabel = new System.Windows.Forms.Label();
            this.LimitBox = new System.Windows.Forms.TextBox();
            this.checkValidDatesOfLimit = new global::App.Core2.CalendarButton();
            this.cProcedureType = new System.Windows.Forms.ComboBox();
            this.CategoryLabel = new System.Windows.Forms.Label();
            this.SubcategoryLabel = new System.Windows.Forms.Label();
            this.cProcedureIntTypes = new System.Windows.Forms.ComboBox();
            this.SuspendLayout();
            // 
            // checkValidDatesOfCreation
            // 
            this.checkValidDatesOfCreation.Location = new System.Drawing.Point(263, 252);
            this.checkValidDatesOfCreation.Name = StringTable.dnX();
            this.checkValidDatesOfCreation.Size = new System.Drawing.Size(16, 16);
            this.checkValidDatesOfCreation.TabIndex = 23;
            // 
            // DetailLabel
            // 
            this.DetailLabel.AutoSize = true;
            this.DetailLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.DetailLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25F);
            this.DetailLabel.Location = new System.Drawing.Point(14, 93);
            this.DetailLabel.Name = StringTable.dnP();
            this.DetailLabel.Size = new System.Drawing.Size(113, 13);
            this.DetailLabel.TabIndex = 8;
            this.DetailLabel.Text = StringTable.dOI();
            // 
            // DetailBox
            // 
            this.DetailBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.DetailBox.Location = new System.Drawing.Point(161, 90);
            this.DetailBox.MaxLength = 255;
            this.DetailBox.Name = StringTable.dOi();
            this.DetailBox.Size = new System.Drawing.Size(267, 21);
            this.DetailBox.TabIndex = 9;
            this.DetailBox.WordWrap = false;
            // 
            // QuantityBox
            // 
            this.QuantityBox.Location = new System.Drawing.Point(161, 249);
            this.QuantityBox.MaxLength = 50;
            this.QuantityBox.Name = StringTable.dOJ();
            this.QuantityBox.Size = new System.Drawing.Size(96, 21);
            this.QuantityBox.TabIndex = 22;
            this.QuantityBox.WordWrap = false;
            // 
            // RemarkLabel
            // 
            this.RemarkLabel.AutoSize = true;
            this.RemarkLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.RemarkLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25F);
            this.RemarkLabel.Location = new System.Drawing.Point(14, 120);
            this.RemarkLabel.Name = StringTable.dOj();
            this.RemarkLabel.Size = new System.Drawing.Size(76, 13);
            this.RemarkLabel.TabIndex = 10;
            this.RemarkLabel.Text = StringTable.dOK();
            // 
            // TitleBox
            // 
            this.TitleBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.TitleBox.Location = new System.Drawing.Point(161, 34);
            this.TitleBox.MaxLength = 50;
            this.TitleBox.Name = StringTable.lg();
            this.TitleBox.Size = new System.Drawing.Size(606, 21);
            this.TitleBox.TabIndex = 3;
            this.TitleBox.WordWrap = false;
            // 
            // TitleLabel
            // 
            this.TitleLabel.AutoSize = true;
            this.TitleLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.TitleLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25F);
            this.TitleLabel.Location = new System.Drawing.Point(13, 37);
            this.TitleLabel.Name = StringTable.dnq();
            this.TitleLabel.Size = new System.Drawing.Size(84, 13);
            this.TitleLabel.TabIndex = 2;
            this.TitleLabel.Text = StringTable.dIC();
            // 
            // CodeBox
            // 
            this.CodeBox.Location = new System.Drawing.Point(161, 8);
            this.CodeBox.MaxLength = 50;
            this.CodeBox.Name = StringTable.dnR();
            this.CodeBox.Size = new System.Drawing.Size(96, 21);
            this.CodeBox.TabIndex = 1;
            this.CodeBox.WordWrap = false;
            // 
            // CodeLabel
            // 
            this.CodeLabel.AutoSize = true;
            this.CodeLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.CodeLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25F);
            this.CodeLabel.Location = new System.Drawing.Point(13, 11);
            this.CodeLabel.Name = StringTable.Bgn();
            this.CodeLabel.Size = new System.Drawing.Size(42, 13);
            this.CodeLabel.TabIndex = 0;
            this.CodeLabel.Text = StringTable.dnr();
            // 
            // NotesBox
            // 
            this.NotesBox.AcceptsReturn = true;
            this.NotesBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.NotesBox.Location = new System.Drawing.Point(161, 313);
            this.NotesBox.Multiline = true;
            this.NotesBox.Name = StringTable.ccd();
            this.NotesBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.NotesBox.Size = new System.Drawing.Size(606, 39);
            this.NotesBox.TabIndex = 40;
            // 
            // NotesLabel
            // 
            this.NotesLabel.AutoSize = true;
            this.NotesLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.NotesLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25F);
            this.NotesLabel.Location = new System.Drawing.Point(14, 316);
            this.NotesLabel.Name = StringTable.CKE();
            this.NotesLabel.Size = new System.Drawing.Size(72, 13);
            this.NotesLabel.TabIndex = 39;
            this.NotesLabel.Text = StringTable.ccV();
            // 
            // CountLabel
            // 
            this.CountLabel.AutoSize = true;
            this.CountLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.CountLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25F);
            this.CountLabel.Location = new System.Drawing.Point(13, 172);
            this.CountLabel.Name = StringTable.Bgu();
            this.CountLabel.Size = new System.Drawing.Size(100, 13);
            this.CountLabel.TabIndex = 15;
            this.CountLabel.Text = StringTable.dOk();
            // 
            // CountBox
            // 
            this.CountBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.CountBox.Location = new System.Drawing.Point(161, 169);
            this.CountBox.MaxLength = 12;
            this.CountBox.Name = StringTable.dOL();
            this.CountBox.Size = new System.Drawing.Size(267, 21);
            this.CountBox.TabIndex = 16;
            this.CountBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.CountBox.WordWrap = false;
            // 
            // SummaryLabel
            // 
            this.SummaryLabel.AutoSize = true;
            this.SummaryLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.SummaryLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25F);
            this.SummaryLabel.Location = new System.Drawing.Point(13, 145);
            this.SummaryLabel.Name = StringTable.BgS();
            this.SummaryLabel.Size = new System.Drawing.Size(71, 13);
            this.SummaryLabel.TabIndex = 12;
            this.SummaryLabel.Text = StringTable.dOl();
            // 
            // DetailsLink
            // 
            this.DetailsLink.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.DetailsLink.AutoSize = true;
            this.DetailsLink.Location = new System.Drawing.Point(691, 192);
            this.DetailsLink.Name = StringTable.dOM();
            this.DetailsLink.Size = new System.Drawing.Size(63, 13);
            this.DetailsLink.TabIndex = 31;
            this.DetailsLink.TabStop = true;
            this.DetailsLink.Text = StringTable.BSx();
            this.DetailsLink.Visible = false;
            // 
            // RemarkBox
            // 
            this.RemarkBox.Location = new System.Drawing.Point(161, 116);
            this.RemarkBox.MaxLength = 255;
            this.RemarkBox.Name = StringTable.dOm();
            this.RemarkBox.Size = new System.Drawing.Size(96, 21);
            this.RemarkBox.TabIndex = 11;
            this.RemarkBox.WordWrap = false;
            // 
            // SummaryBox
            // 
            this.SummaryBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.SummaryBox.Location = new System.Drawing.Point(161, 142);
            this.SummaryBox.MaxLength = 255;
            this.SummaryBox.Name = StringTable.dON();
            this.SummaryBox.Size = new System.Drawing.Size(176, 21);
            this.SummaryBox.TabIndex = 13;
            this.SummaryBox.WordWrap = false;
            // 
            // cCurrency
            // 
            this.cCurrency.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.cCurrency.FormattingEnabled = true;
            this.cCurrency.Items.AddRange(new object[] {
            StringTable.CbZ(),
            StringTable.dOn(),
            StringTable.dOO(),
            StringTable.dOo(),
            StringTable.dOP(),
            StringTable.dOp(),
            StringTable.dOQ(),
            StringTable.nH()});
            this.cCurrency.Location = new System.Drawing.Point(343, 142);
            this.cCurrency.Name = StringTable.dnU();
            this.cCurrency.Size = new System.Drawing.Size(85, 21);
            this.cCurrency.TabIndex = 14;
            // 
            // PriceLabel
            // 
            this.PriceLabel.AutoSize = true;
            this.PriceLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.PriceLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25F);
            this.PriceLabel.Location = new System.Drawing.Point(14, 197);
            this.PriceLabel.Name = StringTable.bT();
            this.PriceLabel.Size = new System.Drawing.Size(82, 13);
            this.PriceLabel.TabIndex = 17;
            this.PriceLabel.Text = StringTable.dOq();
            // 
            // PriceBox
            // 
            this.PriceBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.PriceBox.Location = new System.Drawing.Point(161, 194);
            this.PriceBox.MaxLength = 12;
            this.PriceBox.Name = StringTable.dOR();
            this.PriceBox.Size = new System.Drawing.Size(267, 21);
            this.PriceBox.TabIndex = 18;
            this.PriceBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.PriceBox.WordWrap = false;
            // 
            // TotalLabel
            // 
            this.TotalLabel.AutoSize = true;
            this.TotalLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.TotalLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25F);
            this.TotalLabel.Location = new System.Drawing.Point(14, 226);
            this.TotalLabel.Name = StringTable.CachedString938();
            this.TotalLabel.Size = new System.Drawing.Size(89, 13);
            this.TotalLabel.TabIndex = 19;
            this.TotalLabel.Text = StringTable.dOr();
            // 
            // TotalBox
            // 
            this.TotalBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.TotalBox.Location = new System.Drawing.Point(161, 221);
            this.TotalBox.MaxLength = 12;
            this.TotalBox.Name = StringTable.dOS();
            this.TotalBox.Size = new System.Drawing.Size(267, 21);
            this.TotalBox.TabIndex = 20;
            this.TotalBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.TotalBox.WordWrap = false;
            // 
            // QuantityLabel
            // 
            this.QuantityLabel.AutoSize = true;
            this.QuantityLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.QuantityLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25F);
            this.QuantityLabel.Location = new System.Drawing.Point(14, 252);
            this.QuantityLabel.Name = StringTable.CachedString935();
            this.QuantityLabel.Size = new System.Drawing.Size(86, 13);
            this.QuantityLabel.TabIndex = 21;
            this.QuantityLabel.Text = StringTable.dOs();
            // 
            // ReferenceLabel
            // 
            this.ReferenceLabel.AutoSize = true;
            this.ReferenceLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ReferenceLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25F);
            this.ReferenceLabel.Location = new System.Drawing.Point(14, 282);
            this.ReferenceLabel.Name = StringTable.kY();
            this.ReferenceLabel.Size = new System.Drawing.Size(115, 13);
            this.ReferenceLabel.TabIndex = 24;
            this.ReferenceLabel.Text = StringTable.dOT();
            // 
            // ReferenceBox
            // 
            this.ReferenceBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.ReferenceBox.Location = new System.Drawing.Point(161, 279);
            this.ReferenceBox.MaxLength = 12;
            this.ReferenceBox.Name = StringTable.dOt();
            this.ReferenceBox.Size = new System.Drawing.Size(267, 21);
            this.ReferenceBox.TabIndex = 25;
            this.ReferenceBox.WordWrap = false;
            // 
            // rUstupka
            // 
            this.rUstupka.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.rUstupka.AutoSize = true;
            this.rUstupka.Location = new System.Drawing.Point(517, 95);
            this.rUstupka.Name = StringTable.dOc();
            this.rUstupka.Size = new System.Drawing.Size(250, 17);
            this.rUstupka.TabIndex = 26;
            this.rUstupka.Text = StringTable.dOD();
            this.rUstupka.UseVisualStyleBackColor = true;
            // 
            // rDogovorSubject
            // 
            this.rDogovorSubject.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.rDogovorSubject.AutoSize = true;
            this.rDogovorSubject.Location = new System.Drawing.Point(519, 118);
            this.rDogovorSubject.Name = StringTable.dOU();
            this.rDogovorSubject.Size = new System.Drawing.Size(122, 17);
            this.rDogovorSubject.TabIndex = 27;
            this.rDogovorSubject.Text = StringTable.cfu();
            this.rDogovorSubject.UseVisualStyleBackColor = true;
            // 
            // rPledge
            // 
            this.rPledge.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.rPledge.AutoSize = true;
            this.rPledge.Location = new System.Drawing.Point(517, 141);
            this.rPledge.Name = StringTable.dOu();
            this.rPledge.Size = new System.Drawing.Size(127, 17);
            this.rPledge.TabIndex = 28;
            this.rPledge.Text = StringTable.cfV();
            this.rPledge.UseVisualStyleBackColor = true;
            // 
            // SelectedItemLabel
            // 
            this.SelectedItemLabel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.SelectedItemLabel.AutoSize = true;
            this.SelectedItemLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.SelectedItemLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25F);
            this.SelectedItemLabel.Location = new System.Drawing.Point(453, 169);
            this.SelectedItemLabel.Name = StringTable.cxD();
            this.SelectedItemLabel.Size = new System.Drawing.Size(98, 13);
            this.SelectedItemLabel.TabIndex = 29;
            this.SelectedItemLabel.Text = StringTable.dOV();
            this.SelectedItemLabel.Visible = false;
            // 
            // SelectedItemBox
            // 
            this.SelectedItemBox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.SelectedItemBox.Location = new System.Drawing.Point(452, 188);
            this.SelectedItemBox.MaxLength = 12;
            this.SelectedItemBox.Name = StringTable.CTm();
            this.SelectedItemBox.Size = new System.Drawing.Size(233, 21);
            this.SelectedItemBox.TabIndex = 30;
            this.SelectedItemBox.Visible = false;
            this.SelectedItemBox.WordWrap = false;
            // 
            // RateLabel
            // 
            this.RateLabel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.RateLabel.AutoSize = true;
            this.RateLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.RateLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25F);
            this.RateLabel.Location = new System.Drawing.Point(454, 226);
            this.RateLabel.Name = StringTable.cxE();
            this.RateLabel.Size = new System.Drawing.Size(85, 13);
            this.RateLabel.TabIndex = 32;
            this.RateLabel.Text = StringTable.cDW();
            // 
            // RateBox
            // 
            this.RateBox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.RateBox.Location = new System.Drawing.Point(578, 223);
            this.RateBox.MaxLength = 12;
            this.RateBox.Name = StringTable.dOv();
            this.RateBox.Size = new System.Drawing.Size(189, 21);
            this.RateBox.TabIndex = 33;
            this.RateBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.RateBox.WordWrap = false;
            // 
            // UnitLabel
            // 
            this.UnitLabel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.UnitLabel.AutoSize = true;
            this.UnitLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.UnitLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25F);
            this.UnitLabel.Location = new System.Drawing.Point(454, 256);
            this.UnitLabel.Name = StringTable.dOW();
            this.UnitLabel.Size = new System.Drawing.Size(93, 13);
            this.UnitLabel.TabIndex = 34;
            this.UnitLabel.Text = StringTable.cDU();
            // 
            // UnitBox
            // 
            this.UnitBox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.UnitBox.Location = new System.Drawing.Point(578, 253);
            this.UnitBox.MaxLength = 12;
            this.UnitBox.Name = StringTable.dOw();
            this.UnitBox.Size = new System.Drawing.Size(189, 21);
            this.UnitBox.TabIndex = 35;
            this.UnitBox.WordWrap = false;
            // 
            // LimitLabel
            // 
            this.LimitLabel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.LimitLabel.AutoSize = true;
            this.LimitLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.LimitLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25F);
            this.LimitLabel.Location = new System.Drawing.Point(454, 282);
            this.LimitLabel.Name = StringTable.dOX();
            this.LimitLabel.Size = new System.Drawing.Size(88, 13);
            this.LimitLabel.TabIndex = 36;
            this.LimitLabel.Text = StringTable.cDV();
            // 
            // LimitBox
            // 
            this.LimitBox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.LimitBox.Location = new System.Drawing.Point(578, 279);
            this.LimitBox.MaxLength = 50;
            this.LimitBox.Name = StringTable.dOx();
            this.LimitBox.Size = new System.Drawing.Size(96, 21);
            this.LimitBox.TabIndex = 37;
            this.LimitBox.WordWrap = false;
            // 
            // checkValidDatesOfLimit
            // 
            this.checkValidDatesOfLimit.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.checkValidDatesOfLimit.Location = new System.Drawing.Point(680, 282);
            this.checkValidDatesOfLimit.Name = StringTable.dOY();
            this.checkValidDatesOfLimit.Size = new System.Drawing.Size(16, 16);
            this.checkValidDatesOfLimit.TabIndex = 38;
            // 
            // cProcedureType
            // 
            this.cProcedureType.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.cProcedureType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cProcedureType.FormattingEnabled = true;
            this.cProcedureType.Location = new System.Drawing.Point(161, 62);
            this.cProcedureType.Name = StringTable.dOy();
            this.cProcedureType.Size = new System.Drawing.Size(267, 21);
            this.cProcedureType.TabIndex = 5;
            // 
            // CategoryLabel
            // 
            this.CategoryLabel.AutoSize = true;
            this.CategoryLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.CategoryLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25F);
            this.CategoryLabel.Location = new System.Drawing.Point(14, 65);
            this.CategoryLabel.Name = StringTable.dOb();
            this.CategoryLabel.Size = new System.Drawing.Size(47, 13);
            this.CategoryLabel.TabIndex = 4;
            this.CategoryLabel.Text = StringTable.dOZ();
            // 
            // SubcategoryLabel
            // 
            this.SubcategoryLabel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.SubcategoryLabel.AutoSize = true;
            this.SubcategoryLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.SubcategoryLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25F);
            this.SubcategoryLabel.Location = new System.Drawing.Point(453, 65);
            this.SubcategoryLabel.Name = StringTable.dOz();
            this.SubcategoryLabel.Size = new System.Drawing.Size(66, 13);
            this.SubcategoryLabel.TabIndex = 6;
            this.SubcategoryLabel.Text = StringTable.doA();
            // 
            // cProcedureIntTypes
            // 
            this.cProcedureIntTypes.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.cProcedureIntTypes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cProcedureIntTypes.FormattingEnabled = true;
            this.cProcedureIntTypes.Location = new System.Drawing.Point(560, 62);
            this.cProcedureIntTypes.Name = StringTable.doa();
            this.cProcedureIntTypes.Size = new System.Drawing.Size(207, 21);
            this.cProcedureIntTypes.TabIndex = 7;
            // 
            // RecordEditor
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.SubcategoryLabel);
            this.Controls.Add(this.cProcedureIntTypes);
            this.Controls.Add(this.CategoryLabel);
            this.Controls.Add(this.cProcedureType);
            this.Controls.Add(this.LimitBox);
            this.Controls.Add(this.checkValidDatesOfLimit);
            this.Controls.Add(this.LimitLabel);
            this.Controls.Add(this.UnitBox);
            this.Controls.Add(this.RateLabel);
            this.Controls.Add(this.RateBox);
            this.Controls.Add(this.SelectedItemBox);
            this.Controls.Add(this.rPledge);
            this.Controls.Add(this.rDogovorSubject);
            this.Controls.Add(this.rUstupka);
            this.Controls.Add(this.ReferenceBox);
            this.Controls.Add(this.QuantityLabel);
            this.Controls.Add(this.TotalLabel);
            this.Controls.Add(this.TotalBox);
            this.Controls.Add(this.PriceLabel);
            this.Controls.Add(this.PriceBox);
            this.Controls.Add(this.cCurrency);
            this.Controls.Add(this.SummaryBox);
            this.Controls.Add(this.RemarkBox);
            this.Controls.Add(this.DetailsLink);
            this.Controls.Add(this.DetailBox);
            this.Controls.Add(this.QuantityBox);
            this.Controls.Add(this.RemarkLabel);
            this.Controls.Add(this.TitleBox);
            this.Controls.Add(this.TitleLabel);
            this.Controls.Add(this.CodeBox);
            this.Controls.Add(this.CodeLabel);
            this.Controls.Add(this.NotesBox);
            this.Controls.Add(this.NotesLabel);
            this.Controls.Add(this.CountLabel);
            this.Controls.Add(this.CountBox);
            this.Controls.Add(this.SummaryLabel);
            this.Controls.Add(this.checkValidDatesOfCreation);
            this.Controls.Add(this.DetailLabel);
            this.Controls.Add(this.ReferenceLabel);
            this.Controls.Add(this.UnitLabel);
            this.Controls.Add(this.SelectedItemLabel);
            this.Font = new System.Drawing.Font(StringTable.bs(), 8.25F);
            this.Name = StringTable.doB();
            this.Padding = new System.Windows.Forms.Padding(4);
            this.Size = new System.Drawing.Size(797, 362);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        private System.Windows.Forms.ComboBox cProcedureType;
        internal System.Windows.Forms.Label CategoryLabel;

        #endregion

    }
}
