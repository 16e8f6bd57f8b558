/*
 * Runs a dialog that edits the named grid layouts stored for one grid and user: which columns show
 * and in what order, up to three grouping columns and up to three further sort columns. The list
 * on the left holds detached copies of the stored layouts. Choosing an entry copies the on-screen
 * choices back into the previous entry's column objects through DataSave, then rewrites the whole
 * stored set through SaveFile before loading the new entry into the controls. The first grouping
 * and sort combo boxes are filled directly; the later ones are refilled by change handlers,
 * through SetToCombobox, with the columns still free. Load calls DataFill and then DataLoad, and
 * Closing saves once more and reports each column's visibility through GridColumnSaved.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using OBVEVO.Common.CS.USettings;
using OBVEVO.Common.CS.UI.Grids;

using Xceed.Grid;
using Xceed.SmartUI.Controls.CheckedListBox;

namespace OBVEVO.Common.CS.Grid
{
    /// <summary>
    /// Dialog for editing the named user settings of a grid: visible columns, grouping and sorting.
    /// </summary>
    public class FormEditGridInfo : System.Windows.Forms.Form
    {
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Panel panelNames;
        private System.Windows.Forms.Panel panelProperties;
        private System.Windows.Forms.Panel panelBottom;
        private System.Windows.Forms.TabControl tabControl1;
        private System.Windows.Forms.TabPage tabPage1;
        private System.Windows.Forms.Button buttonDown;
        private System.Windows.Forms.Button buttonUp;
        private Xceed.SmartUI.Controls.CheckedListBox.SmartCheckedListBox list;
        private System.Windows.Forms.TabPage tabPage2;
        private System.Windows.Forms.Button buttonClear;
        private System.Windows.Forms.Label label8;
        private System.Windows.Forms.Panel panelG3;
        private System.Windows.Forms.RadioButton radioButtonGD3;
        private System.Windows.Forms.RadioButton radioButtonGA3;
        private System.Windows.Forms.ComboBox comboBoxG3;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Panel panelG2;
        private System.Windows.Forms.RadioButton radioButtonGD2;
        private System.Windows.Forms.RadioButton radioButtonGA2;
        private System.Windows.Forms.ComboBox comboBoxG2;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Panel panelG1;
        private System.Windows.Forms.RadioButton radioButtonGD1;
        private System.Windows.Forms.RadioButton radioButtonGA1;
        private System.Windows.Forms.ComboBox comboBoxG1;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label label7;
        private System.Windows.Forms.TabPage tabPage3;
        private System.Windows.Forms.Label label9;
        private System.Windows.Forms.Panel panelS3;
        private System.Windows.Forms.RadioButton radioButtonD3;
        private System.Windows.Forms.RadioButton radioButtonA3;
        private System.Windows.Forms.ComboBox comboBoxS3;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.Panel panelS2;
        private System.Windows.Forms.RadioButton radioButtonD2;
        private System.Windows.Forms.RadioButton radioButtonA2;
        private System.Windows.Forms.ComboBox comboBoxS2;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.Panel panelS1;
        private System.Windows.Forms.RadioButton radioButtonD1;
        private System.Windows.Forms.RadioButton radioButtonA1;
        private System.Windows.Forms.ComboBox comboBoxS1;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.ListBox lbSettings;
        private System.Windows.Forms.Button btnAdd;
        private System.Windows.Forms.Panel panel2;
        private System.Windows.Forms.Panel panel3;
        private Button btnDefault;
        private Button btnOK;
        private Button btnChange;
        private Button btnDelete;
        /// <summary>
        /// Choices for the first grouping and sort combo boxes: an empty string first, meaning "no
        /// column", followed by every column of the current layout.
        /// </summary>
        private ArrayList listSettings = new ArrayList();
        private string sMessage = string.Empty;
        private GridSettings setting;
        private GridSettings settingsDefault;
        private string sGridPath;
        private string sUserFilter;
        /// <summary>
        /// While true, list_SelectedItemChanged skips its refresh of the move buttons; DataLoad and
        /// RefreshList set it around their bulk updates.
        /// </summary>
        private bool bEventEnabled = false;
        /// <summary>
        /// While true, lbSettings_SelectedIndexChanged skips its save and reload; RefreshList sets
        /// it while swapping the renamed entry in place.
        /// </summary>
        private bool blockComboBox = false;
        /// <summary>
        /// buttonAdd_Click refuses to add a layout once the list holds exactly this many entries.
        /// </summary>
        const int iMaxFileCount = 15;
        /// <summary>
        /// The layout being edited, or null when there is none; SortColumnsPopulate and DataSave
        /// read it through this property.
        /// </summary>
        public GridSettings CurrentSetting { get => setting; }
        /// <summary>
        /// Raised once per column, with its name and visibility, each time the checked list is
        /// rebuilt from a layout.
        /// </summary>
        public event Action<string, bool> GridColumnLoaded;
        /// <summary>
        /// Raised once per column on closing, with the column's name and its final checked state.
        /// </summary>
        public event Action<string, bool> GridColumnSaved;

        private FormEditGridInfo()
        {
            //
            // Required for Windows Form Designer support
            //
            Xceed.Grid.Licenser.LicenseKey = "<XCEED-GRID-LICENSE-KEY>";
            Xceed.SmartUI.Licenser.LicenseKey = "<XCEED-SMARTUI-LICENSE-KEY>";
            // The license keys are set first so the Xceed controls created here are already
            // licensed.
            InitializeComponent();
        }

        protected override void Dispose(bool disposing)
        {
            // Disposes the designer-owned components, such as the checked list, only on an
            // explicit dispose.
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.panelNames = new System.Windows.Forms.Panel();
            this.btnChange = new System.Windows.Forms.Button();
            this.btnDelete = new System.Windows.Forms.Button();
            this.btnAdd = new System.Windows.Forms.Button();
            this.lbSettings = new System.Windows.Forms.ListBox();
            this.panelProperties = new System.Windows.Forms.Panel();
            this.panel2 = new System.Windows.Forms.Panel();
            this.tabControl1 = new System.Windows.Forms.TabControl();
            this.tabPage1 = new System.Windows.Forms.TabPage();
            this.buttonDown = new System.Windows.Forms.Button();
            this.buttonUp = new System.Windows.Forms.Button();
            this.list = new Xceed.SmartUI.Controls.CheckedListBox.SmartCheckedListBox(this.components);
            this.tabPage2 = new System.Windows.Forms.TabPage();
            this.buttonClear = new System.Windows.Forms.Button();
            this.label8 = new System.Windows.Forms.Label();
            this.panelG3 = new System.Windows.Forms.Panel();
            this.radioButtonGD3 = new System.Windows.Forms.RadioButton();
            this.radioButtonGA3 = new System.Windows.Forms.RadioButton();
            this.comboBoxG3 = new System.Windows.Forms.ComboBox();
            this.label1 = new System.Windows.Forms.Label();
            this.panelG2 = new System.Windows.Forms.Panel();
            this.radioButtonGD2 = new System.Windows.Forms.RadioButton();
            this.radioButtonGA2 = new System.Windows.Forms.RadioButton();
            this.comboBoxG2 = new System.Windows.Forms.ComboBox();
            this.label2 = new System.Windows.Forms.Label();
            this.panelG1 = new System.Windows.Forms.Panel();
            this.radioButtonGD1 = new System.Windows.Forms.RadioButton();
            this.radioButtonGA1 = new System.Windows.Forms.RadioButton();
            this.comboBoxG1 = new System.Windows.Forms.ComboBox();
            this.label3 = new System.Windows.Forms.Label();
            this.label7 = new System.Windows.Forms.Label();
            this.tabPage3 = new System.Windows.Forms.TabPage();
            this.label9 = new System.Windows.Forms.Label();
            this.panelS3 = new System.Windows.Forms.Panel();
            this.radioButtonD3 = new System.Windows.Forms.RadioButton();
            this.radioButtonA3 = new System.Windows.Forms.RadioButton();
            this.comboBoxS3 = new System.Windows.Forms.ComboBox();
            this.label6 = new System.Windows.Forms.Label();
            this.panelS2 = new System.Windows.Forms.Panel();
            this.radioButtonD2 = new System.Windows.Forms.RadioButton();
            this.radioButtonA2 = new System.Windows.Forms.RadioButton();
            this.comboBoxS2 = new System.Windows.Forms.ComboBox();
            this.label5 = new System.Windows.Forms.Label();
            this.panelS1 = new System.Windows.Forms.Panel();
            this.radioButtonD1 = new System.Windows.Forms.RadioButton();
            this.radioButtonA1 = new System.Windows.Forms.RadioButton();
            this.comboBoxS1 = new System.Windows.Forms.ComboBox();
            this.label4 = new System.Windows.Forms.Label();
            this.panelBottom = new System.Windows.Forms.Panel();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnDefault = new System.Windows.Forms.Button();
            this.panel3 = new System.Windows.Forms.Panel();
            this.panelNames.SuspendLayout();
            this.panelProperties.SuspendLayout();
            this.panel2.SuspendLayout();
            this.tabControl1.SuspendLayout();
            this.tabPage1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.list)).BeginInit();
            this.tabPage2.SuspendLayout();
            this.panelG3.SuspendLayout();
            this.panelG2.SuspendLayout();
            this.panelG1.SuspendLayout();
            this.tabPage3.SuspendLayout();
            this.panelS3.SuspendLayout();
            this.panelS2.SuspendLayout();
            this.panelS1.SuspendLayout();
            this.panelBottom.SuspendLayout();
            this.SuspendLayout();
            // 
            // panelNames
            // 
            this.panelNames.Controls.Add(this.btnChange);
            this.panelNames.Controls.Add(this.btnDelete);
            this.panelNames.Controls.Add(this.btnAdd);
            this.panelNames.Controls.Add(this.lbSettings);
            this.panelNames.Dock = System.Windows.Forms.DockStyle.Left;
            this.panelNames.Location = new System.Drawing.Point(0, 0);
            this.panelNames.Name = "panelNames";
            this.panelNames.Size = new System.Drawing.Size(160, 323);
            this.panelNames.TabIndex = 0;
            // 
            // btnChange
            // 
            this.btnChange.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnChange.Location = new System.Drawing.Point(10, 257);
            this.btnChange.Name = "btnChange";
            this.btnChange.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.btnChange.Size = new System.Drawing.Size(142, 24);
            this.btnChange.TabIndex = 5;
            this.btnChange.Text = "Переименовать";
            this.btnChange.Click += new System.EventHandler(this.btnChange_Click);
            // 
            // btnDelete
            // 
            this.btnDelete.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnDelete.Location = new System.Drawing.Point(10, 287);
            this.btnDelete.Name = "btnDelete";
            this.btnDelete.Size = new System.Drawing.Size(142, 24);
            this.btnDelete.TabIndex = 4;
            this.btnDelete.Text = "Удалить";
            this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
            // 
            // btnAdd
            // 
            this.btnAdd.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnAdd.Location = new System.Drawing.Point(10, 227);
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.Size = new System.Drawing.Size(142, 24);
            this.btnAdd.TabIndex = 1;
            this.btnAdd.Text = "Добавить";
            this.btnAdd.Click += new System.EventHandler(this.buttonAdd_Click);
            // 
            // lbSettings
            // 
            this.lbSettings.Location = new System.Drawing.Point(10, 10);
            this.lbSettings.Name = "lbSettings";
            this.lbSettings.Size = new System.Drawing.Size(140, 212);
            this.lbSettings.TabIndex = 0;
            this.lbSettings.DoubleClick += new System.EventHandler(this.lbSettings_DoubleClick);
            this.lbSettings.SelectedIndexChanged += new System.EventHandler(this.lbSettings_SelectedIndexChanged);
            // 
            // panelProperties
            // 
            this.panelProperties.Controls.Add(this.panel2);
            this.panelProperties.Controls.Add(this.panelBottom);
            this.panelProperties.Controls.Add(this.panel3);
            this.panelProperties.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelProperties.Location = new System.Drawing.Point(160, 0);
            this.panelProperties.Name = "panelProperties";
            this.panelProperties.Size = new System.Drawing.Size(522, 323);
            this.panelProperties.TabIndex = 1;
            // 
            // panel2
            // 
            this.panel2.Controls.Add(this.tabControl1);
            this.panel2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel2.Location = new System.Drawing.Point(0, 0);
            this.panel2.Name = "panel2";
            this.panel2.Size = new System.Drawing.Size(410, 313);
            this.panel2.TabIndex = 7;
            // 
            // tabControl1
            // 
            this.tabControl1.Controls.Add(this.tabPage1);
            this.tabControl1.Controls.Add(this.tabPage2);
            this.tabControl1.Controls.Add(this.tabPage3);
            this.tabControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabControl1.ItemSize = new System.Drawing.Size(102, 20);
            this.tabControl1.Location = new System.Drawing.Point(0, 0);
            this.tabControl1.Name = "tabControl1";
            this.tabControl1.SelectedIndex = 0;
            this.tabControl1.Size = new System.Drawing.Size(410, 313);
            this.tabControl1.TabIndex = 3;
            // 
            // tabPage1
            // 
            this.tabPage1.Controls.Add(this.buttonDown);
            this.tabPage1.Controls.Add(this.buttonUp);
            this.tabPage1.Controls.Add(this.list);
            this.tabPage1.Location = new System.Drawing.Point(4, 24);
            this.tabPage1.Name = "tabPage1";
            this.tabPage1.Size = new System.Drawing.Size(402, 285);
            this.tabPage1.TabIndex = 0;
            this.tabPage1.Text = "Видимые колонки";
            // 
            // buttonDown
            // 
            this.buttonDown.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonDown.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.buttonDown.Location = new System.Drawing.Point(320, 40);
            this.buttonDown.Name = "buttonDown";
            this.buttonDown.TabIndex = 5;
            this.buttonDown.Text = "Ниже";
            this.buttonDown.Click += new System.EventHandler(this.buttonDown_Click);
            // 
            // buttonUp
            // 
            this.buttonUp.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonUp.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.buttonUp.Location = new System.Drawing.Point(320, 12);
            this.buttonUp.Name = "buttonUp";
            this.buttonUp.TabIndex = 4;
            this.buttonUp.Text = "Выше";
            this.buttonUp.Click += new System.EventHandler(this.buttonUp_Click);
            // 
            // list
            // 
            this.list.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
                | System.Windows.Forms.AnchorStyles.Left) 
                | System.Windows.Forms.AnchorStyles.Right)));
            this.list.Location = new System.Drawing.Point(5, 9);
            this.list.Name = "list";
            this.list.Size = new System.Drawing.Size(309, 270);
            this.list.TabIndex = 3;
            this.list.UIStyle = ((Xceed.SmartUI.UIStyle.UIStyle)(3));
            this.list.SelectedItemChanged += new System.EventHandler(this.list_SelectedItemChanged);
            // 
            // tabPage2
            // 
            this.tabPage2.Controls.Add(this.buttonClear);
            this.tabPage2.Controls.Add(this.label8);
            this.tabPage2.Controls.Add(this.panelG3);
            this.tabPage2.Controls.Add(this.panelG2);
            this.tabPage2.Controls.Add(this.panelG1);
            this.tabPage2.Location = new System.Drawing.Point(4, 24);
            this.tabPage2.Name = "tabPage2";
            this.tabPage2.Size = new System.Drawing.Size(402, 285);
            this.tabPage2.TabIndex = 1;
            this.tabPage2.Text = "Группировка";
            this.tabPage2.Visible = false;
            // 
            // buttonClear
            // 
            this.buttonClear.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.buttonClear.Location = new System.Drawing.Point(15, 233);
            this.buttonClear.Name = "buttonClear";
            this.buttonClear.Size = new System.Drawing.Size(132, 23);
            this.buttonClear.TabIndex = 27;
            this.buttonClear.Text = "Снять группировку";
            this.buttonClear.Click += new System.EventHandler(this.buttonClear_Click);
            // 
            // label8
            // 
            this.label8.AutoSize = true;
            this.label8.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.label8.Location = new System.Drawing.Point(8, 4);
            this.label8.Name = "label8";
            this.label8.Size = new System.Drawing.Size(223, 17);
            this.label8.TabIndex = 26;
            this.label8.Text = "Порядок группировки записей в таблице:";
            // 
            // panelG3
            // 
            this.panelG3.Controls.Add(this.radioButtonGD3);
            this.panelG3.Controls.Add(this.radioButtonGA3);
            this.panelG3.Controls.Add(this.comboBoxG3);
            this.panelG3.Controls.Add(this.label1);
            this.panelG3.Location = new System.Drawing.Point(8, 160);
            this.panelG3.Name = "panelG3";
            this.panelG3.Size = new System.Drawing.Size(388, 64);
            this.panelG3.TabIndex = 5;
            // 
            // radioButtonGD3
            // 
            this.radioButtonGD3.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.radioButtonGD3.Location = new System.Drawing.Point(284, 40);
            this.radioButtonGD3.Name = "radioButtonGD3";
            this.radioButtonGD3.Size = new System.Drawing.Size(108, 16);
            this.radioButtonGD3.TabIndex = 31;
            this.radioButtonGD3.Text = "По убыванию";
            // 
            // radioButtonGA3
            // 
            this.radioButtonGA3.Checked = true;
            this.radioButtonGA3.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.radioButtonGA3.Location = new System.Drawing.Point(284, 20);
            this.radioButtonGA3.Name = "radioButtonGA3";
            this.radioButtonGA3.Size = new System.Drawing.Size(108, 16);
            this.radioButtonGA3.TabIndex = 30;
            this.radioButtonGA3.TabStop = true;
            this.radioButtonGA3.Text = "По возрастанию";
            // 
            // comboBoxG3
            // 
            this.comboBoxG3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxG3.Location = new System.Drawing.Point(6, 20);
            this.comboBoxG3.Name = "comboBoxG3";
            this.comboBoxG3.Size = new System.Drawing.Size(270, 21);
            this.comboBoxG3.TabIndex = 27;
            this.comboBoxG3.SelectedIndexChanged += new System.EventHandler(this.comboBoxG3_SelectedIndexChanged);
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.label1.Location = new System.Drawing.Point(6, 4);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(111, 17);
            this.label1.TabIndex = 25;
            this.label1.Text = "И затем по колонке:";
            // 
            // panelG2
            // 
            this.panelG2.Controls.Add(this.radioButtonGD2);
            this.panelG2.Controls.Add(this.radioButtonGA2);
            this.panelG2.Controls.Add(this.comboBoxG2);
            this.panelG2.Controls.Add(this.label2);
            this.panelG2.Location = new System.Drawing.Point(8, 92);
            this.panelG2.Name = "panelG2";
            this.panelG2.Size = new System.Drawing.Size(388, 64);
            this.panelG2.TabIndex = 4;
            // 
            // radioButtonGD2
            // 
            this.radioButtonGD2.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.radioButtonGD2.Location = new System.Drawing.Point(284, 40);
            this.radioButtonGD2.Name = "radioButtonGD2";
            this.radioButtonGD2.Size = new System.Drawing.Size(108, 16);
            this.radioButtonGD2.TabIndex = 31;
            this.radioButtonGD2.Text = "По убыванию";
            // 
            // radioButtonGA2
            // 
            this.radioButtonGA2.Checked = true;
            this.radioButtonGA2.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.radioButtonGA2.Location = new System.Drawing.Point(284, 20);
            this.radioButtonGA2.Name = "radioButtonGA2";
            this.radioButtonGA2.Size = new System.Drawing.Size(108, 16);
            this.radioButtonGA2.TabIndex = 30;
            this.radioButtonGA2.TabStop = true;
            this.radioButtonGA2.Text = "По возрастанию";
            // 
            // comboBoxG2
            // 
            this.comboBoxG2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxG2.Location = new System.Drawing.Point(6, 20);
            this.comboBoxG2.Name = "comboBoxG2";
            this.comboBoxG2.Size = new System.Drawing.Size(270, 21);
            this.comboBoxG2.TabIndex = 27;
            this.comboBoxG2.SelectedIndexChanged += new System.EventHandler(this.radioButtonGA2_CheckedChanged);
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.label2.Location = new System.Drawing.Point(6, 4);
            this.label2.Name = "label2";
            this.label2.TabIndex = 25;
            this.label2.Text = "Затем по колонке:";
            // 
            // panelG1
            // 
            this.panelG1.Controls.Add(this.radioButtonGD1);
            this.panelG1.Controls.Add(this.radioButtonGA1);
            this.panelG1.Controls.Add(this.comboBoxG1);
            this.panelG1.Controls.Add(this.label3);
            this.panelG1.Controls.Add(this.label7);
            this.panelG1.Location = new System.Drawing.Point(8, 24);
            this.panelG1.Name = "panelG1";
            this.panelG1.Size = new System.Drawing.Size(388, 64);
            this.panelG1.TabIndex = 3;
            // 
            // radioButtonGD1
            // 
            this.radioButtonGD1.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.radioButtonGD1.Location = new System.Drawing.Point(284, 40);
            this.radioButtonGD1.Name = "radioButtonGD1";
            this.radioButtonGD1.Size = new System.Drawing.Size(108, 16);
            this.radioButtonGD1.TabIndex = 31;
            this.radioButtonGD1.Text = "По убыванию";
            // 
            // radioButtonGA1
            // 
            this.radioButtonGA1.Checked = true;
            this.radioButtonGA1.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.radioButtonGA1.Location = new System.Drawing.Point(284, 20);
            this.radioButtonGA1.Name = "radioButtonGA1";
            this.radioButtonGA1.Size = new System.Drawing.Size(108, 16);
            this.radioButtonGA1.TabIndex = 30;
            this.radioButtonGA1.TabStop = true;
            this.radioButtonGA1.Text = "По возрастанию";
            // 
            // comboBoxG1
            // 
            this.comboBoxG1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxG1.Location = new System.Drawing.Point(6, 20);
            this.comboBoxG1.Name = "comboBoxG1";
            this.comboBoxG1.Size = new System.Drawing.Size(270, 21);
            this.comboBoxG1.TabIndex = 27;
            this.comboBoxG1.SelectedIndexChanged += new System.EventHandler(this.radioButtonGA1_CheckedChanged);
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.label3.Location = new System.Drawing.Point(6, 4);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(113, 17);
            this.label3.TabIndex = 25;
            this.label3.Text = "Сначала по колонке:";
            // 
            // label7
            // 
            this.label7.AutoSize = true;
            this.label7.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.label7.Location = new System.Drawing.Point(284, 4);
            this.label7.Name = "label7";
            this.label7.Size = new System.Drawing.Size(84, 17);
            this.label7.TabIndex = 25;
            this.label7.Text = "С сортировкой:";
            // 
            // tabPage3
            // 
            this.tabPage3.Controls.Add(this.label9);
            this.tabPage3.Controls.Add(this.panelS3);
            this.tabPage3.Controls.Add(this.panelS2);
            this.tabPage3.Controls.Add(this.panelS1);
            this.tabPage3.Location = new System.Drawing.Point(4, 24);
            this.tabPage3.Name = "tabPage3";
            this.tabPage3.Size = new System.Drawing.Size(402, 285);
            this.tabPage3.TabIndex = 2;
            this.tabPage3.Text = "Сортировка";
            this.tabPage3.Visible = false;
            // 
            // label9
            // 
            this.label9.AutoSize = true;
            this.label9.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.label9.Location = new System.Drawing.Point(8, 4);
            this.label9.Name = "label9";
            this.label9.Size = new System.Drawing.Size(216, 17);
            this.label9.TabIndex = 27;
            this.label9.Text = "Порядок сортировки записей в таблице:";
            // 
            // panelS3
            // 
            this.panelS3.Controls.Add(this.radioButtonD3);
            this.panelS3.Controls.Add(this.radioButtonA3);
            this.panelS3.Controls.Add(this.comboBoxS3);
            this.panelS3.Controls.Add(this.label6);
            this.panelS3.Location = new System.Drawing.Point(8, 160);
            this.panelS3.Name = "panelS3";
            this.panelS3.Size = new System.Drawing.Size(388, 64);
            this.panelS3.TabIndex = 2;
            // 
            // radioButtonD3
            // 
            this.radioButtonD3.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.radioButtonD3.Location = new System.Drawing.Point(284, 40);
            this.radioButtonD3.Name = "radioButtonD3";
            this.radioButtonD3.Size = new System.Drawing.Size(108, 16);
            this.radioButtonD3.TabIndex = 29;
            this.radioButtonD3.Text = "По убыванию";
            // 
            // radioButtonA3
            // 
            this.radioButtonA3.Checked = true;
            this.radioButtonA3.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.radioButtonA3.Location = new System.Drawing.Point(284, 20);
            this.radioButtonA3.Name = "radioButtonA3";
            this.radioButtonA3.Size = new System.Drawing.Size(108, 16);
            this.radioButtonA3.TabIndex = 28;
            this.radioButtonA3.TabStop = true;
            this.radioButtonA3.Text = "По возрастанию";
            // 
            // comboBoxS3
            // 
            this.comboBoxS3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxS3.Location = new System.Drawing.Point(6, 20);
            this.comboBoxS3.Name = "comboBoxS3";
            this.comboBoxS3.Size = new System.Drawing.Size(270, 21);
            this.comboBoxS3.TabIndex = 27;
            // 
            // label6
            // 
            this.label6.AutoSize = true;
            this.label6.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.label6.Location = new System.Drawing.Point(6, 6);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(51, 17);
            this.label6.TabIndex = 25;
            this.label6.Text = "Затем по";
            // 
            // panelS2
            // 
            this.panelS2.Controls.Add(this.radioButtonD2);
            this.panelS2.Controls.Add(this.radioButtonA2);
            this.panelS2.Controls.Add(this.comboBoxS2);
            this.panelS2.Controls.Add(this.label5);
            this.panelS2.Location = new System.Drawing.Point(8, 92);
            this.panelS2.Name = "panelS2";
            this.panelS2.Size = new System.Drawing.Size(388, 64);
            this.panelS2.TabIndex = 1;
            // 
            // radioButtonD2
            // 
            this.radioButtonD2.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.radioButtonD2.Location = new System.Drawing.Point(284, 40);
            this.radioButtonD2.Name = "radioButtonD2";
            this.radioButtonD2.Size = new System.Drawing.Size(108, 16);
            this.radioButtonD2.TabIndex = 29;
            this.radioButtonD2.Text = "По убыванию";
            // 
            // radioButtonA2
            // 
            this.radioButtonA2.Checked = true;
            this.radioButtonA2.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.radioButtonA2.Location = new System.Drawing.Point(284, 20);
            this.radioButtonA2.Name = "radioButtonA2";
            this.radioButtonA2.Size = new System.Drawing.Size(108, 16);
            this.radioButtonA2.TabIndex = 28;
            this.radioButtonA2.TabStop = true;
            this.radioButtonA2.Text = "По возрастанию";
            // 
            // comboBoxS2
            // 
            this.comboBoxS2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxS2.Location = new System.Drawing.Point(6, 20);
            this.comboBoxS2.Name = "comboBoxS2";
            this.comboBoxS2.Size = new System.Drawing.Size(270, 21);
            this.comboBoxS2.TabIndex = 27;
            this.comboBoxS2.SelectedIndexChanged += new System.EventHandler(this.radioButtonA3_CheckedChanged);
            // 
            // label5
            // 
            this.label5.AutoSize = true;
            this.label5.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.label5.Location = new System.Drawing.Point(6, 6);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(51, 17);
            this.label5.TabIndex = 25;
            this.label5.Text = "Затем по";
            // 
            // panelS1
            // 
            this.panelS1.Controls.Add(this.radioButtonD1);
            this.panelS1.Controls.Add(this.radioButtonA1);
            this.panelS1.Controls.Add(this.comboBoxS1);
            this.panelS1.Controls.Add(this.label4);
            this.panelS1.Location = new System.Drawing.Point(8, 24);
            this.panelS1.Name = "panelS1";
            this.panelS1.Size = new System.Drawing.Size(388, 64);
            this.panelS1.TabIndex = 0;
            // 
            // radioButtonD1
            // 
            this.radioButtonD1.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.radioButtonD1.Location = new System.Drawing.Point(284, 40);
            this.radioButtonD1.Name = "radioButtonD1";
            this.radioButtonD1.Size = new System.Drawing.Size(108, 16);
            this.radioButtonD1.TabIndex = 29;
            this.radioButtonD1.Text = "По убыванию";
            // 
            // radioButtonA1
            // 
            this.radioButtonA1.Checked = true;
            this.radioButtonA1.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.radioButtonA1.Location = new System.Drawing.Point(284, 20);
            this.radioButtonA1.Name = "radioButtonA1";
            this.radioButtonA1.Size = new System.Drawing.Size(108, 16);
            this.radioButtonA1.TabIndex = 28;
            this.radioButtonA1.TabStop = true;
            this.radioButtonA1.Text = "По возрастанию";
            // 
            // comboBoxS1
            // 
            this.comboBoxS1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxS1.Location = new System.Drawing.Point(6, 20);
            this.comboBoxS1.Name = "comboBoxS1";
            this.comboBoxS1.Size = new System.Drawing.Size(270, 21);
            this.comboBoxS1.TabIndex = 27;
            this.comboBoxS1.SelectedIndexChanged += new System.EventHandler(this.radioButtonA2_CheckedChanged);
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.label4.Location = new System.Drawing.Point(6, 4);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(64, 17);
            this.label4.TabIndex = 25;
            this.label4.Text = "Сначала по";
            // 
            // panelBottom
            // 
            this.panelBottom.Controls.Add(this.btnOK);
            this.panelBottom.Controls.Add(this.btnDefault);
            this.panelBottom.Dock = System.Windows.Forms.DockStyle.Right;
            this.panelBottom.DockPadding.All = 4;
            this.panelBottom.Location = new System.Drawing.Point(410, 0);
            this.panelBottom.Name = "panelBottom";
            this.panelBottom.Size = new System.Drawing.Size(112, 313);
            this.panelBottom.TabIndex = 5;
            // 
            // btnOK
            // 
            this.btnOK.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
                | System.Windows.Forms.AnchorStyles.Right)));
            this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnOK.Location = new System.Drawing.Point(10, 282);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(92, 30);
            this.btnOK.TabIndex = 1;
            this.btnOK.Text = "Закрыть";
            // 
            // btnDefault
            // 
            this.btnDefault.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
                | System.Windows.Forms.AnchorStyles.Right)));
            this.btnDefault.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnDefault.Location = new System.Drawing.Point(10, 24);
            this.btnDefault.Name = "btnDefault";
            this.btnDefault.Size = new System.Drawing.Size(92, 72);
            this.btnDefault.TabIndex = 0;
            this.btnDefault.Text = "Вернуться к настройкам по умолчанию";
            this.btnDefault.Click += new System.EventHandler(this.btnDefault_Click);
            // 
            // panel3
            // 
            this.panel3.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.panel3.Location = new System.Drawing.Point(0, 313);
            this.panel3.Name = "panel3";
            this.panel3.Size = new System.Drawing.Size(522, 10);
            this.panel3.TabIndex = 8;
            // 
            // FormEditGridInfo
            // 
            this.AcceptButton = this.btnOK;
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 14);
            this.ClientSize = new System.Drawing.Size(682, 323);
            this.Controls.Add(this.panelProperties);
            this.Controls.Add(this.panelNames);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            this.Name = "FormEditGridInfo";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Closing += new System.ComponentModel.CancelEventHandler(this.FormEditGridInfo_Closing);
            this.Load += new System.EventHandler(this.FormEditGridInfo_Load);
            this.panelNames.ResumeLayout(false);
            this.panelProperties.ResumeLayout(false);
            this.panel2.ResumeLayout(false);
            this.tabControl1.ResumeLayout(false);
            this.tabPage1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.list)).EndInit();
            this.tabPage2.ResumeLayout(false);
            this.panelG3.ResumeLayout(false);
            this.panelG2.ResumeLayout(false);
            this.panelG1.ResumeLayout(false);
            this.tabPage3.ResumeLayout(false);
            this.panelS3.ResumeLayout(false);
            this.panelS2.ResumeLayout(false);
            this.panelS1.ResumeLayout(false);
            this.panelBottom.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        /// <summary>
        /// Takes the grid path, user and default layout from the given settings. A layout marked as
        /// default is not kept as the current one, so DataFill selects the first saved layout
        /// instead.
        /// </summary>
        public FormEditGridInfo(GridSettings settings) 
            : this()
        {
            setting = settings;
            settingsDefault = settings.DefaultSettings;
            this.sGridPath= settings.Grid;
            sUserFilter = settings.User;           
            if (setting.IsDefault)
            {
                setting = null;
            }
            RefreshCaption();
        }

        private void DataFill()
        {
            lbSettings.Items.Clear();
            // Each stored layout gets the dialog's defaults attached and is updated against them.
            // Layouts that still count as default are left out, and the rest are added as clones,
            // so edits stay off the stored objects until SaveFile writes them back.
            foreach (GridSettings setSetting in UserSettings.Instance.GetUserGridSettings(this.sGridPath, this.sUserFilter, false))
            {
                setSetting.DefaultSettings = this.settingsDefault;
                setSetting.Update();
                if (setSetting.IsDefault == false)
                {
                    lbSettings.Items.Add(setSetting.Clone());
                }
            }
            // With no current layout, the first entry is selected; otherwise the entry whose name
            // matches the current layout is selected.
            if (this.setting == null && lbSettings.Items.Count > 0)
            {
                lbSettings.SelectedIndex = 0;
            }
            else
            {
                foreach (GridSettings setSetting in lbSettings.Items)
                {
                    if ((this.setting != null) && (setSetting.Name == this.setting.Name))
                    {
                        lbSettings.SelectedItem = setSetting;
                        break;
                    }
                }
            }
        }

        public void DataLoad()
        {
            // Falls back to the first list entry when there is no current layout.
            if (this.setting == null && lbSettings.Items.Count > 0)
            {
                this.setting = (GridSettings)lbSettings.Items[0];
                lbSettings.SelectedItem = lbSettings.Items[0];
            }

            // Clearing the first grouping and sort boxes lets buttonUp_Enabled clear the later
            // boxes and disable their panels. ColumnsPopulate then restores the saved choices.
            bEventEnabled = true;
            comboBoxG1.Text = "";
            comboBoxS1.Text = "";

            buttonUp_Enabled();
            ColumnsPopulate();
            RefreshEnabled();
            bEventEnabled = false;
        }

        /// <summary>
        /// Returns the position of the column in the combo items, skipping the leading empty entry,
        /// by comparing each item's string form with the column title. For items "", A, B and a
        /// column titled B, A counts as 1 and B as 2, so it returns 2. It returns -1 when no title
        /// matches.
        /// </summary>
        int GetSelectedIndex(ColumnSettings column, ComboBox.ObjectCollection items)
        {
            IEnumerator ienum = items.GetEnumerator();
            ienum.MoveNext();
            int iIndex = 0;

            while (ienum.MoveNext())
            {
                iIndex++;
                if (ienum.Current.ToString() == column.Title)
                {
                    return iIndex;
                }
            }
            return -1;
        }

        void CheckedListPopulate()
        {
            list.Items.Clear();
            ArrayList items = new ArrayList();
            // The item's Tag keeps the ColumnSettings object itself, so DataSave writes checked
            // state and order straight into the layout.
            foreach (ColumnSettings column in setting.Columns)
            {
                CheckedListBoxItem item = new CheckedListBoxItem(column.Title);
                item.Checked = column.Visible;
                item.Tag = column;
                items.Add(item); 
                
                GridColumnLoaded?.Invoke(column.Name, column.Visible);
            }
            list.Items.AddRange(items.ToArray());
        }

        void GroupColumnsPopulate()
        {
            comboBoxG1.Items.Clear();
            comboBoxG1.Items.AddRange(listSettings.ToArray());
            // Setting comboBoxG1.SelectedIndex fires its handler, which enables panelG2 and fills
            // comboBoxG2 with the remaining columns. That is why comboBoxG2 has items by the time
            // its own index is set. The third box is reached the same way.
            if (setting.GetGroupedColumns().Count > 0)
            {
                ColumnSettings column = (ColumnSettings)setting.GetGroupedColumns()[0];
                comboBoxG1.SelectedIndex = GetSelectedIndex(column, comboBoxG1.Items);
                switch (column.SortDirection)
                {
                    case SortDirection.Ascending:
                        radioButtonGA1.Checked = true;
                        break;
                    case SortDirection.Descending:
                        radioButtonGD1.Checked = true;
                        break;
                }
            }

            if (setting.GetGroupedColumns().Count > 1)
            {
                ColumnSettings column = (ColumnSettings)setting.GetGroupedColumns()[1];
                comboBoxG2.SelectedIndex = GetSelectedIndex(column, comboBoxG2.Items);
                switch (column.SortDirection)
                {
                    case SortDirection.Ascending:
                        radioButtonGA2.Checked = true;
                        break;
                    case SortDirection.Descending:
                        radioButtonGD2.Checked = true;
                        break;
                }
            }
            if (setting.GetGroupedColumns().Count > 2)
            {
                ColumnSettings column = (ColumnSettings)setting.GetGroupedColumns()[2];
                comboBoxG3.SelectedIndex = GetSelectedIndex(column, comboBoxG3.Items);
                switch (column.SortDirection)
                {
                    case SortDirection.Ascending:
                        radioButtonGA3.Checked = true;
                        break;
                    case SortDirection.Descending:
                        radioButtonGD3.Checked = true;
                        break;
                }
            }
        }

        void SortColumnsPopulate()
        {
            comboBoxS1.Items.Clear();
            comboBoxS1.Items.AddRange(listSettings.ToArray());


            // Mirrors GroupColumnsPopulate for sort columns that are not grouped. Setting
            // comboBoxS1 fires the handler that fills comboBoxS2, and that box's handler then
            // fills comboBoxS3.
            if (CurrentSetting.GetSortedNoGroupedColumns().Count > 0)
            {
                ColumnSettings column = (ColumnSettings)CurrentSetting.GetSortedNoGroupedColumns()[0];
                comboBoxS1.SelectedIndex = GetSelectedIndex(column, comboBoxS1.Items);
                switch (column.SortDirection)
                {
                    case SortDirection.Ascending:
                        radioButtonA1.Checked = true;
                        break;
                    case SortDirection.Descending:
                        radioButtonD1.Checked = true;
                        break;
                }
            }

            if (CurrentSetting.GetSortedNoGroupedColumns().Count > 1)
            {
                ColumnSettings column = (ColumnSettings)CurrentSetting.GetSortedNoGroupedColumns()[1];
                comboBoxS2.SelectedIndex = GetSelectedIndex(column, comboBoxS2.Items);
                switch (column.SortDirection)
                {
                    case SortDirection.Ascending:
                        radioButtonA2.Checked = true;
                        break;
                    case SortDirection.Descending:
                        radioButtonD2.Checked = true;
                        break;
                }
            }
            if (CurrentSetting.GetSortedNoGroupedColumns().Count > 2)
            {
                ColumnSettings column = (ColumnSettings)CurrentSetting.GetSortedNoGroupedColumns()[2];
                comboBoxS3.SelectedIndex = GetSelectedIndex(column, comboBoxS3.Items);
                switch (column.SortDirection)
                {
                    case SortDirection.Ascending:
                        radioButtonA3.Checked = true;
                        break;
                    case SortDirection.Descending:
                        radioButtonD3.Checked = true;
                        break;
                }
            }
        }

        void ColumnsPopulate()
        {
            // Without a current layout the controls are left as they are.
            if (setting == null)
            {
                return;
            }
            listSettings.Clear();
            listSettings.Add("");
            listSettings.AddRange((ICollection)setting.Columns);
            CheckedListPopulate();
            GroupColumnsPopulate();
            SortColumnsPopulate();
        }

        void RefreshEnabled()
        {
            // The tabs and the rename, delete and default buttons are usable only when a layout is
            // current and an entry is selected.
            bool bEnabled = (CurrentSetting != null) && (lbSettings.SelectedItem != null);
            OnEnablingTabControl(bEnabled);
            OnEnablingControl(bEnabled);
        }

        private void OnEnablingTabControl(bool enabled)
        {
            tabControl1.Enabled = enabled;
        }
        
        private void OnEnablingControl(bool enabled)
        {
            btnDelete.Enabled = enabled;
            btnDefault.Enabled = enabled;
            btnChange.Enabled = enabled;
        }

        /// <summary>
        /// Besides the move buttons, this applies the combo cascade: clearing the first grouping or
        /// sort box clears the boxes after it. Each later panel is enabled only while the box
        /// before it has a column.
        /// </summary>
        void buttonUp_Enabled()
        {
            if (list.SelectedItem != null)
            {
                // Up is blocked on the first item and down on the last; for a list of 5, index 0
                // allows only down and index 4 allows only up.
                buttonUp.Enabled = list.SelectedItem.Index > 0;
                buttonDown.Enabled = list.SelectedItem.Index < (list.Items.Count - 1);
                list.SelectedItem.EnsureVisible();
            }
            else
            {
                buttonUp.Enabled = false;
                buttonDown.Enabled = false;
            }
            if (comboBoxG1.Text == "")
            {
                comboBoxG2.Text = "";
                comboBoxG3.Text = "";
            }
            if (comboBoxG2.Text == "")
            {
                comboBoxG3.Text = "";
            }
            if (comboBoxS1.Text == "")
            {
                comboBoxS2.Text = "";
                comboBoxS3.Text = "";
            }
            if (comboBoxS2.Text == "")
            {
                comboBoxS3.Text = "";
            }
            panelG2.Enabled = comboBoxG1.Text != "";
            panelG3.Enabled = comboBoxG2.Text != "";

            panelS2.Enabled = comboBoxS1.Text != "";
            panelS3.Enabled = comboBoxS2.Text != "";
        }

        public bool DataSave()
        {
            // Every column first loses its grouping and sorting and takes its visible position
            // from the checked list. That way only the choices now shown on screen survive.
            foreach (CheckedListBoxItem item in list.Items)
            {
                (item.Tag as ColumnSettings).Visible = item.Checked;
                (item.Tag as ColumnSettings).VisibleIndex = item.Index;
                (item.Tag as ColumnSettings).GroupIndex = -1;
                (item.Tag as ColumnSettings).SortIndex = -1;
                (item.Tag as ColumnSettings).SortDirection = SortDirection.None;
            }

            // A combo inside a disabled panel or tab reports Enabled as false, so choices on
            // disabled rows are skipped. Items that are the empty string fail the ColumnSettings
            // test and are skipped too.
            if ((comboBoxG1.Enabled) && (comboBoxG1.SelectedItem is ColumnSettings))
            {
                (comboBoxG1.SelectedItem as ColumnSettings).GroupIndex = 0;
                (comboBoxG1.SelectedItem as ColumnSettings).SortIndex = 0;
                if (radioButtonGA1.Checked)
                {
                    (comboBoxG1.SelectedItem as ColumnSettings).SortDirection = SortDirection.Ascending;
                }
                if (radioButtonGD1.Checked)
                {
                    (comboBoxG1.SelectedItem as ColumnSettings).SortDirection = SortDirection.Descending;
                }
            }
            if ((comboBoxG2.Enabled) && (comboBoxG2.SelectedItem is ColumnSettings))
            {
                (comboBoxG2.SelectedItem as ColumnSettings).GroupIndex = 1;
                (comboBoxG2.SelectedItem as ColumnSettings).SortIndex = 1;
                if (radioButtonGA2.Checked)
                {
                    (comboBoxG2.SelectedItem as ColumnSettings).SortDirection = SortDirection.Ascending;
                }
                if (radioButtonGD2.Checked)
                {
                    (comboBoxG2.SelectedItem as ColumnSettings).SortDirection = SortDirection.Descending;
                }
            }
            if ((comboBoxG3.Enabled) && (comboBoxG3.SelectedItem is ColumnSettings))
            {
                (comboBoxG3.SelectedItem as ColumnSettings).GroupIndex = 2;
                (comboBoxG3.SelectedItem as ColumnSettings).SortIndex = 2;
                if (radioButtonGA3.Checked)
                {
                    (comboBoxG3.SelectedItem as ColumnSettings).SortDirection = SortDirection.Ascending;
                }
                if (radioButtonGD3.Checked)
                {
                    (comboBoxG3.SelectedItem as ColumnSettings).SortDirection = SortDirection.Descending;
                }
            }

            // Plain sort columns are numbered after the grouped ones. If GetGroupedColumns returns
            // 2 columns, the three sort boxes get SortIndex 2, 3 and 4.
            if ((comboBoxS1.Enabled) && (comboBoxS1.SelectedItem is ColumnSettings))
            {
                (comboBoxS1.SelectedItem as ColumnSettings).SortIndex = CurrentSetting.GetGroupedColumns().Count;
                if (radioButtonA1.Checked)
                {
                    (comboBoxS1.SelectedItem as ColumnSettings).SortDirection = SortDirection.Ascending;
                }
                if (radioButtonD1.Checked)
                {
                    (comboBoxS1.SelectedItem as ColumnSettings).SortDirection = SortDirection.Descending;
                }
            }
            if ((comboBoxS2.Enabled) && (comboBoxS2.SelectedItem is ColumnSettings))
            {
                (comboBoxS2.SelectedItem as ColumnSettings).SortIndex = CurrentSetting.GetGroupedColumns().Count + 1;
                if (radioButtonA2.Checked)
                {
                    (comboBoxS2.SelectedItem as ColumnSettings).SortDirection = SortDirection.Ascending;
                }
                if (radioButtonD2.Checked)
                {
                    (comboBoxS2.SelectedItem as ColumnSettings).SortDirection = SortDirection.Descending;
                }
            }
            if ((comboBoxS3.Enabled) && (comboBoxS3.SelectedItem is ColumnSettings))
            {
                (comboBoxS3.SelectedItem as ColumnSettings).SortIndex = CurrentSetting.GetGroupedColumns().Count + 2;
                if (radioButtonA3.Checked)
                {
                    (comboBoxS3.SelectedItem as ColumnSettings).SortDirection = SortDirection.Ascending;
                }
                if (radioButtonD3.Checked)
                {
                    (comboBoxS3.SelectedItem as ColumnSettings).SortDirection = SortDirection.Descending;
                }
            }
            return true;
        }

        private void btnDefault_Click(object sender, System.EventArgs e)
        {
            // Resets the current layout to the defaults, then reloads every control from it. Like
            // the other editing buttons, this is enabled only while a layout is current.
            setting.DefaultSettings = settingsDefault;
            setting.SetDefault();
            buttonUp_Enabled();
            this.DataLoad();
        }

        private void list_SelectedItemChanged(object sender, System.EventArgs e)
        {
            if (!bEventEnabled)
            {
                buttonUp_Enabled();
            }
        }

        private void buttonUp_Click(object sender, System.EventArgs e)
        {
            if (list.SelectedItem != null)
            {
                // The Xceed item moves when its Index is changed; the up and down buttons are
                // enabled only where the new index stays within the list.
                list.SelectedItem.Index = list.SelectedItem.Index - 1;
                buttonUp_Enabled();
            }
        }

        private void buttonDown_Click(object sender, System.EventArgs e)
        {
            if (list.SelectedItem != null)
            {
                list.SelectedItem.Index = list.SelectedItem.Index + 1;
                buttonUp_Enabled();
            }
        }

        /// <summary>
        /// Wired to comboBoxG1's selection change. Once a first grouping column is chosen, the
        /// second grouping box and the first sort box are refilled without that column.
        /// </summary>
        private void radioButtonGA1_CheckedChanged(object sender, System.EventArgs e)
        {
            buttonUp_Enabled();

            if (panelG2.Enabled)
            {
                SetToCombobox(comboBoxG1, comboBoxG2);
                SetToCombobox(comboBoxG1, comboBoxS1);
            }
        }

        /// <summary>
        /// Wired to comboBoxG2's selection change; refills the third grouping box and the first
        /// sort box without the column chosen there.
        /// </summary>
        private void radioButtonGA2_CheckedChanged(object sender, System.EventArgs e)
        {
            buttonUp_Enabled();

            if (panelG3.Enabled)
            {
                SetToCombobox(comboBoxG2, comboBoxG3);
                SetToCombobox(comboBoxG2, comboBoxS1);
            }
        }

        private void comboBoxG3_SelectedIndexChanged(object sender, EventArgs e)
        {
            SetToCombobox(comboBoxG3, comboBoxS1);
        }

        /// <summary>
        /// Wired to comboBoxS1's selection change; refills the second sort box without the column
        /// chosen in the first.
        /// </summary>
        private void radioButtonA2_CheckedChanged(object sender, System.EventArgs e)
        {
            buttonUp_Enabled();

            if (panelS2.Enabled)
            {
                SetToCombobox(comboBoxS1, comboBoxS2);
            }
        }

        /// <summary>
        /// Wired to comboBoxS2's selection change; refills the third sort box without the column
        /// chosen in the second.
        /// </summary>
        private void radioButtonA3_CheckedChanged(object sender, EventArgs e)
        {
            buttonUp_Enabled();

            if (panelS3.Enabled)
            {
                SetToCombobox(comboBoxS2, comboBoxS3);
            }
        }

        /// <summary>
        /// Copies the source box's items into the target, minus the source's selected column, and
        /// keeps the target's selection if that column is still offered. Otherwise the empty entry
        /// is selected. Example: source items "", A, B, C with B selected give the target "", A, C.
        /// </summary>
        private void SetToCombobox(ComboBox comboFrom, ComboBox comboTo)
        {
             ArrayList arr = new ArrayList(comboFrom.Items);
            if (!(comboFrom.SelectedItem is string))
            {
                arr.Remove(comboFrom.SelectedItem);
            }
            object obj = "";
            obj = comboTo.SelectedItem;
            comboTo.Items.Clear();
            comboTo.Items.AddRange(arr.ToArray());
            if (arr.IndexOf(obj) != -1)
            {
                comboTo.SelectedItem = obj;
            }
            else
            {
                comboTo.SelectedItem = "";
            }
        }


        private void buttonClear_Click(object sender, EventArgs e)
        {
            // Clearing the first grouping box is enough, because its handler and buttonUp_Enabled
            // clear and disable the later grouping rows.
            comboBoxG1.Text = "";
        }

        private void buttonAdd_Click(object sender, EventArgs e)
        {
            if (lbSettings.Items.Count == iMaxFileCount)
            {
                AlertCS.Warning(this, "Количество пользовательских настроек не может быть больше " + iMaxFileCount.ToString());
                return;
            }

            // The name dialog receives the names already stored for this grid and user.
            UI.Grids.FormChangeName dlgChangeName = new UI.Grids.FormChangeName(string.Empty, UserSettings.Instance.GetUserGridSettingsNames(this.sGridPath, this.sUserFilter));
            if (dlgChangeName.ShowDialog(this) == DialogResult.OK)
            {
                // Saves the current layout before adding. The new layout is built from the
                // defaults, then written to storage at once so it survives the selection change
                // that follows.
                SaveUserSettings();
                RefreshEnabled();
                GridSettings newget = new GridSettings(this.sGridPath, this.sUserFilter, dlgChangeName.SettingsName, false);
                newget.DefaultSettings = this.settingsDefault;
                newget.Update();

                lbSettings.Items.Add(newget);
                SaveUserSettings(); 

                lbSettings.SelectedItem = newget;

                DataLoad();
                RefreshEnabled();
            }
        }

        private void btnChange_Click(object sender, System.EventArgs e)
        {
            // The layout's own name is removed from the taken names so it can keep its current
            // name.
            IList arr = UserSettings.Instance.GetUserGridSettingsNames(this.sGridPath, this.sUserFilter);
            arr.Remove(setting.Name);
            UI.Grids.FormChangeName dlgChangeName = new UI.Grids.FormChangeName(setting.Name, arr);
            if (dlgChangeName.ShowDialog(this) == DialogResult.OK)
            {
                setting.Rename(dlgChangeName.SettingsName);

                SaveUserSettings();
                // Puts the renamed layout back at its place in the list without running the
                // selection handler's save and reload.
                RefreshList();
            }
        }

        private void btnDelete_Click(object sender, System.EventArgs e)
        {
            if ((lbSettings.SelectedItem != null) && (AlertCS.YesNo(this, "Вы действительно хотите удалить эти настройки?")))
            {
                // Removing the entry and saving drops the layout from storage, because SaveFile
                // writes back only what the list holds. DataFill then reloads the list from
                // storage.
                lbSettings.Items.Remove(lbSettings.SelectedItem);
                SaveUserSettings();
                DataFill();
                if (lbSettings.Items.Count > 0)
                {
                    lbSettings.SelectedIndex = 0;
                }
                else
                {
                    // With no layouts left, the controls are emptied and no layout stays current.
                    ClearData();
                    setting = null;
                }
                RefreshCaption();
            }
        }

        private void lbSettings_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (!this.blockComboBox)
            {
                // Writes the on-screen choices into the layout that was current and saves every
                // layout before switching.
                SaveUserSettings();
                GridSettings currentItem = null;
                if (lbSettings.SelectedItem != null)
                {
                    currentItem = lbSettings.SelectedItem as GridSettings;
                    DataLoad();
                }
                if (setting != null)
                {
                    // If the previously current layout is no longer the selected entry, its list
                    // entry is replaced with a fresh clone from storage.
                    int iIndex = lbSettings.Items.IndexOf(setting);
                    if ((iIndex > -1) && (lbSettings.SelectedIndex != iIndex))
                    {
                        lbSettings.Items[iIndex] = UserSettings.Instance.GetGridSettings(this.sGridPath, this.sUserFilter, setting.Name).Clone();    
                    }
                }
                if (currentItem != null)
                {
                    setting = currentItem;
                    DataLoad();
                }
                RefreshEnabled();
            }
            // Clears the column selection so the move buttons start disabled for the newly loaded
            // layout.
            this.list.SelectedItem = null;
            RefreshCaption();
        }

        private void lbSettings_DoubleClick(object sender, System.EventArgs e)
        {
            if (lbSettings.SelectedItem != null)
            {
                setting = lbSettings.SelectedItem as GridSettings;
                // A double-click renames the entry under the cursor by making it the current
                // layout first.
                btnChange_Click(null, null);
            }
        }

        private void FormEditGridInfo_Load(object sender, EventArgs e)
        {
            this.DataFill();
            DataLoad();
        }

        private void FormEditGridInfo_Closing(object sender, CancelEventArgs e)
        {
            // Saves pending edits, then reports each column's final checked state to
            // GridColumnSaved subscribers.
            SaveUserSettings();
            ErrorUserSave();
        }

        private void ErrorUserSave()
        {
            foreach (CheckedListBoxItem item in list.Items)
            {
                if (item.Tag != null)
                {
                    ColumnSettings column = item.Tag as ColumnSettings;
                    if (column != null)
                    {
                        GridColumnSaved?.Invoke(column.Name, item.Checked);
                    }                    
                }
            }
        }

        private void ClearData()
        {
            list.Items.Clear();
            comboBoxG1.Text = "";
            comboBoxS1.Text = "";
        }

        private void RefreshCaption()
        {
            // The caption adds the current layout's name after a dash, or shows only the fixed
            // title when no layout is current.
            this.Text = "Редактирование настроек таблиц" + (setting == null ? string.Empty : " – " + setting.Name);
        }

        private void RefreshList()
        {
            lbSettings.BeginUpdate();
            // Both flags keep the list and checked-list handlers from saving or reloading while
            // the entry is swapped out.
            this.bEventEnabled = true;
            this.blockComboBox = true;
            int iCurrentFileIndex = this.lbSettings.SelectedIndex;
            this.lbSettings.Items.Remove(lbSettings.SelectedItem);
            this.lbSettings.Items.Insert(iCurrentFileIndex, setting);
            lbSettings.SelectedItem = setting;
            this.blockComboBox = false;
            this.bEventEnabled = false;
            lbSettings.EndUpdate();
        }

        private void SaveUserSettings()
        {
            // DataSave must run first so the list entries carry the on-screen choices before they
            // are written.
            SetSettings();
            SaveFile();
        }

        private void SetSettings()
        {
            DataSave();
        }
        private void SaveFile()
        {
            // Every stored layout for this grid and user is deleted and the store saved. Then each
            // list entry is added back and the store saved again, so storage ends up holding
            // exactly the list's layouts.
            foreach (GridSettings settingdelete in UserSettings.Instance.GetUserGridSettings(this.sGridPath, this.sUserFilter, true))
            { 
                UserSettings.Instance.DeleteGridSettings(settingdelete.Key);
            }
            UserSettings.Instance.Save();

            foreach (GridSettings setting in lbSettings.Items)
            {
                UserSettings.Instance.SafeAddGridSettings(setting);
            }
            UserSettings.Instance.Save();
        }
    }
}
