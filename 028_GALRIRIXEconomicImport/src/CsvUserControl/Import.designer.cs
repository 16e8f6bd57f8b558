namespace GALRIRIX.Economic.Import.CsvUserControl {
    using System;
    using System.Diagnostics;
    using System.Drawing;
    using System.Windows.Forms;
    
    
    public partial class Import : System.Windows.Forms.UserControl {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string _pathToCsv;
        
        private NumericUpDown BeginningBox;

        private Label label4;

        private Label label5;

        private ComboBox EncodingBox;

        private Label label6;

        private RichTextBox PreviewBox;

        private GroupBox GroupDelimiterBox;

        private TextBox OtherDelimiter;

        private CheckedListBox DelimiterBox;

        private CheckBox FloodDelimiterBox;

        private Label label1;

        private ComboBox EndStringBox;
        
        public string PathToCsv {
            get { return _pathToCsv; }
            set { _pathToCsv = value; }
        }

        public string Preview {
            get {
                return this.PreviewBox.Text;
            }
            set {
                PreviewBox.Text = value;
            }
        }

        public int BegginingMax {
            get {
                return (int)this.BeginningBox.Maximum;
            }
            set {
                BeginningBox.Maximum = value;
            }
        }

        public int Beginning {
            get {
                return (int)this.BeginningBox.Value;
            }
            set {
                if(value < BeginningBox.Minimum) BeginningBox.Value = BeginningBox.Minimum;
                else BeginningBox.Value = value;
            }
        }

        public string Encoding {
            get {
                return this.EncodingBox.SelectedItem.ToString();
            }
            set {
                if (value != null) {
                    for(int i = 0;i<EncodingBox.Items.Count;i++) {
                        if((EncodingBox.Items[i].ToString().ToLower().IndexOf(value.ToLower()) >= 0)) EncodingBox.SelectedIndex  = i;
                    }
                }
            }
        }

        public char Delimiter {
            get {
                int i = 0;
                for (; i < DelimiterBox.Items.Count; i++) {
                    if (DelimiterBox.GetItemChecked(i)) break;
                }
                switch (i) {
                    case 0:
                        return '\x0009'; //Символ табуляции
                    case 1:
                        return ';';
                    case 2:
                        return ',';
                    case 3:
                        return ' ';
                    case 4:
                        if (this.OtherDelimiter.Text.Length != 0) return this.OtherDelimiter.Text[0];
                        break;
                }
                return ',';
            }
            set {
                switch (value) {
                    case '\x0009': //Символ табуляции
                        DelimiterBox.SetItemChecked(0,true);
                        RepealChecked(0);
                        break;
                    case ';':
                        DelimiterBox.SetItemChecked(1,true);
                        RepealChecked(1);
                        break;
                    case ',':
                        DelimiterBox.SetItemChecked(2,true);
                        RepealChecked(2);
                        break;
                    case ' ':
                        DelimiterBox.SetItemChecked(3, true);
                        RepealChecked(3);
                        break;
                    default:
                        OtherDelimiter.Text = value.ToString();
                        DelimiterBox.SetItemChecked(4, true);
                        RepealChecked(4);
                        break;
                }
            }
        }

        public char LimiterString {
            get {
                return EndStringBox.SelectedItem.ToString()[0];
            }
            set {
                for (int i = 0; i < EndStringBox.Items.Count; i++) {
                    if ((EndStringBox.Items[i].ToString().IndexOf(value) >= 0)) EndStringBox.SelectedIndex = i;
                }
            }
        }

        public bool FloodDelimiter {
            get {
                return this.FloodDelimiterBox.Checked;
            }
            set {
                FloodDelimiterBox.Checked = value;
            }
        }
        
        //Метод возвращает Preview файла (количество строк ограничивается maxRowsInFile)
        //В качестве аргумента принимает строку вида: "1251: Кириллица (Windows)" из выбранного стандарта кодировки
        private string CreatePreview(string chosedEncode) {
            try {
                System.Security.Permissions.FileIOPermission fpworm = new System.Security.Permissions.FileIOPermission(System.Security.Permissions.FileIOPermissionAccess.Read, this.PathToCsv);
                fpworm.Demand();

                System.Text.StringBuilder Preview = new System.Text.StringBuilder();

                //Берем только maxRowsInFile строк из файла
                int maxRowsInFile = 20;

                int encodingToSave = int.Parse(chosedEncode.Split(':')[0]);

                System.Text.Encoding CurEncoding = System.Text.Encoding.GetEncoding(encodingToSave);

                using (System.IO.StreamReader sr = new System.IO.StreamReader(this.PathToCsv, CurEncoding)) {
                    for (int i = 0; i < maxRowsInFile && !sr.EndOfStream; i++)
                        Preview.Append(sr.ReadLine() + '\n');
                }
                return Preview.ToString();
            } catch {
                return string.Empty;
            }
        }
        
        //Метод отменяет неактуальные галочки в Delimeter
        //Принимаетиндекс той строки который изменяется
        private void RepealChecked(int pos) {
            for (int i = 0; i < DelimiterBox.Items.Count; i++) {
                if (pos == i) continue;
                DelimiterBox.SetItemChecked(i, false);
            }
        }
        
        private System.ComponentModel.IContainer components = null;

        public Import() {
            InitializeComponent();
            EncodingBox.SelectedIndex = 0;
            EndStringBox.SelectedIndex = 0;
        }

        private void DelimiterCheckboxClick(object sender, EventArgs e) {
            RepealChecked(DelimiterBox.SelectedIndex);
            if (DelimiterBox.SelectedIndex == 4) OtherDelimiter.Focus();
            else OtherDelimiter.Text = "";
        }

        private void Delimiter_Leave(object sender, EventArgs e) {
            int i = 0;
            for (; i < DelimiterBox.Items.Count; i++) {
                if (DelimiterBox.GetItemChecked(i)) break;
            }
            if (DelimiterBox.CheckedItems.Count == 0) {
                MessageBox.Show("Вы не выбрали символ-разделитель", "Предупреждение", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                GroupDelimiterBox.Focus();
            }
            if (i == 4 && OtherDelimiter.Text.Length == 0) {
                MessageBox.Show("Пожалуйста, введите ваш символ-разделитель", "Предупреждение", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                OtherDelimiter.Focus();
            }
        }

        private void MyControlBase_Load(object sender, EventArgs e) {
            Preview = CreatePreview(Encoding);
        }
        
        protected override void Dispose(bool disposing) {
            if (disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        
        private void InitializeComponent() {
            this.BeginningBox = new System.Windows.Forms.NumericUpDown();
            this.label4 = new System.Windows.Forms.Label();
            this.label5 = new System.Windows.Forms.Label();
            this.EncodingBox = new System.Windows.Forms.ComboBox();
            this.label6 = new System.Windows.Forms.Label();
            this.PreviewBox = new System.Windows.Forms.RichTextBox();
            this.GroupDelimiterBox = new System.Windows.Forms.GroupBox();
            this.OtherDelimiter = new System.Windows.Forms.TextBox();
            this.DelimiterBox = new System.Windows.Forms.CheckedListBox();
            this.FloodDelimiterBox = new System.Windows.Forms.CheckBox();
            this.label1 = new System.Windows.Forms.Label();
            this.EndStringBox = new System.Windows.Forms.ComboBox();
            ((System.ComponentModel.ISupportInitialize)(this.BeginningBox)).BeginInit();
            this.GroupDelimiterBox.SuspendLayout();
            this.SuspendLayout();
            // 
            // BeginningBox
            // 
            this.BeginningBox.Location = new System.Drawing.Point(157, 135);
            this.BeginningBox.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.BeginningBox.Name = "BeginningBox";
            this.BeginningBox.Size = new System.Drawing.Size(62, 20);
            this.BeginningBox.TabIndex = 2;
            this.BeginningBox.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Location = new System.Drawing.Point(9, 139);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(139, 13);
            this.label4.TabIndex = 3;
            this.label4.Text = "Начать импорт со строки:";
            // 
            // label5
            // 
            this.label5.AutoSize = true;
            this.label5.Location = new System.Drawing.Point(232, 94);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(87, 13);
            this.label5.TabIndex = 4;
            this.label5.Text = "Формат файла:";
            // 
            // EncodingBox
            // 
            this.EncodingBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.EncodingBox.FormattingEnabled = true;
            this.EncodingBox.Items.AddRange(new object[] {
            "1251: Кириллица (Windows)",
            "65001: UTF-8",
            "28595: Кириллица (ISO)",
            "20866: Кириллица (KOI8-R)",
            "866: Кириллица (DOS)",
            "855: OEM - кириллица",
            "10007: Кириллица (Mac)"});
            this.EncodingBox.Location = new System.Drawing.Point(323, 90);
            this.EncodingBox.Name = "EncodingBox";
            this.EncodingBox.Size = new System.Drawing.Size(149, 21);
            this.EncodingBox.TabIndex = 5;
            this.EncodingBox.SelectedValueChanged += new System.EventHandler(this.MyControlBase_Load);
            // 
            // label6
            // 
            this.label6.AutoSize = true;
            this.label6.Location = new System.Drawing.Point(9, 167);
            this.label6.Margin = new System.Windows.Forms.Padding(0, 0, 3, 0);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(187, 13);
            this.label6.TabIndex = 6;
            this.label6.Text = "Предварительный просмотр файла";
            // 
            // PreviewBox
            // 
            this.PreviewBox.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.PreviewBox.Location = new System.Drawing.Point(13, 183);
            this.PreviewBox.Name = "PreviewBox";
            this.PreviewBox.ReadOnly = true;
            this.PreviewBox.Size = new System.Drawing.Size(492, 96);
            this.PreviewBox.TabIndex = 7;
            this.PreviewBox.Text = "";
            // 
            // GroupDelimiterBox
            // 
            this.GroupDelimiterBox.Controls.Add(this.OtherDelimiter);
            this.GroupDelimiterBox.Controls.Add(this.DelimiterBox);
            this.GroupDelimiterBox.Location = new System.Drawing.Point(12, 13);
            this.GroupDelimiterBox.Name = "GroupDelimiterBox";
            this.GroupDelimiterBox.Size = new System.Drawing.Size(207, 104);
            this.GroupDelimiterBox.TabIndex = 8;
            this.GroupDelimiterBox.TabStop = false;
            this.GroupDelimiterBox.Text = "Символом-разделителем является:";
            this.GroupDelimiterBox.Leave += new System.EventHandler(this.Delimiter_Leave);
            // 
            // OtherDelimiter
            // 
            this.OtherDelimiter.Location = new System.Drawing.Point(114, 77);
            this.OtherDelimiter.Name = "OtherDelimiter";
            this.OtherDelimiter.Size = new System.Drawing.Size(34, 20);
            this.OtherDelimiter.TabIndex = 3;
            // 
            // DelimiterBox
            // 
            this.DelimiterBox.BackColor = System.Drawing.SystemColors.Control;
            this.DelimiterBox.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.DelimiterBox.CheckOnClick = true;
            this.DelimiterBox.FormattingEnabled = true;
            this.DelimiterBox.Items.AddRange(new object[] {
            "знак табуляции",
            "точка с запятой",
            "запятая",
            "пробел",
            "другой:"});
            this.DelimiterBox.Location = new System.Drawing.Point(6, 19);
            this.DelimiterBox.Name = "DelimiterBox";
            this.DelimiterBox.Size = new System.Drawing.Size(99, 75);
            this.DelimiterBox.TabIndex = 2;
            this.DelimiterBox.SelectedIndexChanged += new System.EventHandler(this.DelimiterCheckboxClick);
            // 
            // FloodDelimiterBox
            // 
            this.FloodDelimiterBox.AutoSize = true;
            this.FloodDelimiterBox.Location = new System.Drawing.Point(235, 20);
            this.FloodDelimiterBox.Margin = new System.Windows.Forms.Padding(3, 10, 3, 3);
            this.FloodDelimiterBox.Name = "FloodDelimiterBox";
            this.FloodDelimiterBox.Size = new System.Drawing.Size(269, 17);
            this.FloodDelimiterBox.TabIndex = 11;
            this.FloodDelimiterBox.Text = "Считать последовательные разделители одним";
            this.FloodDelimiterBox.UseVisualStyleBackColor = true;
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(232, 56);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(113, 13);
            this.label1.TabIndex = 10;
            this.label1.Text = "Ограничитель строк:";
            // 
            // EndStringBox
            // 
            this.EndStringBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.EndStringBox.FormattingEnabled = true;
            this.EndStringBox.Items.AddRange(new object[] {
            "\"",
            "\'"});
            this.EndStringBox.Location = new System.Drawing.Point(351, 52);
            this.EndStringBox.Name = "EndStringBox";
            this.EndStringBox.Size = new System.Drawing.Size(121, 21);
            this.EndStringBox.TabIndex = 9;
            // 
            // Import
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.FloodDelimiterBox);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.EndStringBox);
            this.Controls.Add(this.GroupDelimiterBox);
            this.Controls.Add(this.PreviewBox);
            this.Controls.Add(this.label6);
            this.Controls.Add(this.EncodingBox);
            this.Controls.Add(this.label5);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.BeginningBox);
            this.Name = "Import";
            this.Padding = new System.Windows.Forms.Padding(10);
            this.Size = new System.Drawing.Size(517, 293);
            this.Load += new System.EventHandler(this.MyControlBase_Load);
            ((System.ComponentModel.ISupportInitialize)(this.BeginningBox)).EndInit();
            this.GroupDelimiterBox.ResumeLayout(false);
            this.GroupDelimiterBox.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
    }
}
