/*
 * Provides a dialog that edits a set of named grid layouts kept in LayoutStore under one section
 * and layout name. A list on the left picks the layout, and three tabs edit its column visibility
 * and order, up to three sort levels and up to three group levels. The Load handler runs
 * LoadLayoutList and then ResetSortPanels, which fill the checked list and the combos from the
 * current layout's columns. Combo change handlers then cascade each choice down the levels through
 * CopyComboItems. SaveLayouts copies the UI back onto the column objects through ApplySortSettings
 * and rewrites the store from the list; it runs on every selection change, around add, rename and
 * delete, and when the form closes.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using App.Resources;
using Xceed.Grid;
using Xceed.SmartUI.Controls.CheckedListBox;

namespace App.Grid {
	public class SortEditorForm : Form {
		#region 컨테이너
		private IContainer components;
		#endregion
		#region 컨트롤 선언
		private Panel pnlLayouts;
		private Panel pnlMain;
		private Panel pnlTabs;
		private TabControl tabControl;
		private TabPage tabColumns;
		private Button btnMoveDown;
		private Button btnMoveUp;
		private SmartCheckedListBox lstColumns;
		private TabPage tabSort;
		private Button btnClearSort;
		private Label lblSortHint;
		private Panel pnlSort3;
		private RadioButton rbSort3Desc;
		private RadioButton rbSort3Asc;
		private ComboBox cmbSort3;
		private Label lblSort3;
		private Panel pnlSort2;
		private RadioButton rbSort2Desc;
		private RadioButton rbSort2Asc;
		private ComboBox cmbSort2;
		private Label lblSort2;
		private Panel pnlSort1;
		private RadioButton rbSort1Desc;
		private RadioButton rbSort1Asc;
		private ComboBox cmbSort1;
		private Label lblSort1;
		private Label lblSortOrder;
		private TabPage tabGroup;
		private Label lblGroupHint;
		private Panel pnlGroup3;
		private RadioButton rbGroup3Desc;
		private RadioButton rbGroup3Asc;
		private ComboBox cmbGroup3;
		private Label lblGroup3;
		private Panel pnlGroup2;
		private RadioButton rbGroup2Desc;
		private RadioButton rbGroup2Asc;
		private ComboBox cmbGroup2;
		private Label lblGroup2;
		private Panel pnlGroup1;
		private RadioButton rbGroup1Desc;
		private RadioButton rbGroup1Asc;
		private ComboBox cmbGroup1;
		private Label lblGroup1;
		private Panel pnlButtons;
		private ListBox lstLayouts;
		private Button btnAdd;
		private Panel pnlBottom;
		private Button btnReset;
		private Button btnOk;
		private Button btnRename;
		private Button btnDelete;
		#endregion
		#region 기타 선언
		/// <summary>
		/// Layout whose columns the tabs edit. It is null when the form was opened with a default
		/// layout or after the last entry is deleted, and ResetSortPanels then takes the first list
		/// entry.
		/// </summary>
		private GridLayout layout;
		/// <summary>
		/// Base layout given to every loaded and newly created layout, and restored onto the
		/// current one by Reset.
		/// </summary>
		private GridLayout baseLayout;
		/// <summary>
		/// Section and layout name are the keys for every LayoutStore lookup, listing and write in
		/// this form.
		/// </summary>
		private string section;
		private string layoutName;
		/// <summary>
		/// Set while ResetSortPanels or RefreshSelectedLayoutItem refill controls. Only
		/// lstColumns_SelectedItemChanged checks it, so the combo handlers still run during those
		/// refills.
		/// </summary>
		private bool updating;
		/// <summary>
		/// Upper limit on list entries. btnAdd_Click compares with ==, so once the list holds 15
		/// entries no more can be added.
		/// </summary>
		private const int MaxLayouts = 15;
		/// <summary>
		/// True only while RefreshSelectedLayoutItem swaps the renamed entry, so
		/// lstLayouts_SelectedIndexChanged skips its save and reload for that remove and insert.
		/// </summary>
		private bool replacingItem;
		/// <summary>
		/// The none string followed by the current layout's columns. It seeds cmbSort1 and
		/// cmbGroup1; the lower combos get their items from these through CopyComboItems.
		/// </summary>
		private ArrayList columnItems = new ArrayList();
		#endregion
        /// <summary>
        /// License keys are assigned before InitializeComponent, so they are in place when the grid
        /// and SmartUI controls are created.
        /// </summary>
        private SortEditorForm() {
            // 라이센스 입력
            Xceed.Grid.Licenser.LicenseKey = StringTable.GridLicenseKey();
            Xceed.SmartUI.Licenser.LicenseKey = StringTable.SmartUILicenseKey();
            InitializeComponent();
        }

        #region 해제
        protected override void Dispose(bool disposing) {
            if (disposing && components != null) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion
        #region 컨트롤 초기화
        /// <summary>
        /// Builds the fixed layout. The left panel holds the layout list with Add, Rename and
        /// Delete, and the main panel holds the Columns, Sort and Group tabs plus Reset and OK.
        /// Names and texts come from StringTable. OK carries DialogResult.OK and is the
        /// AcceptButton, so it closes the form and that triggers the Closing save. cmbGroup3 is the
        /// only combo without a SelectedIndexChanged handler.
        /// </summary>
        private void InitializeComponent() {
            components = new System.ComponentModel.Container();
            pnlLayouts = new Panel();
            btnRename = new Button();
            btnDelete = new Button();
            btnAdd = new Button();
            lstLayouts = new ListBox();
            pnlMain = new Panel();
            pnlTabs = new Panel();
            tabControl = new TabControl();
            tabColumns = new TabPage();
            btnMoveDown = new Button();
            btnMoveUp = new Button();
            lstColumns = new SmartCheckedListBox(components);
            tabSort = new TabPage();
            btnClearSort = new Button();
            lblSortHint = new Label();
            pnlSort3 = new Panel();
            rbSort3Desc = new RadioButton();
            rbSort3Asc = new RadioButton();
            cmbSort3 = new ComboBox();
            lblSort3 = new Label();
            pnlSort2 = new Panel();
            rbSort2Desc = new RadioButton();
            rbSort2Asc = new RadioButton();
            cmbSort2 = new ComboBox();
            lblSort2 = new Label();
            pnlSort1 = new Panel();
            rbSort1Desc = new RadioButton();
            rbSort1Asc = new RadioButton();
            cmbSort1 = new ComboBox();
            lblSort1 = new Label();
            lblSortOrder = new Label();
            tabGroup = new TabPage();
            lblGroupHint = new Label();
            pnlGroup3 = new Panel();
            rbGroup3Desc = new RadioButton();
            rbGroup3Asc = new RadioButton();
            cmbGroup3 = new ComboBox();
            lblGroup3 = new Label();
            pnlGroup2 = new Panel();
            rbGroup2Desc = new RadioButton();
            rbGroup2Asc = new RadioButton();
            cmbGroup2 = new ComboBox();
            lblGroup2 = new Label();
            pnlGroup1 = new Panel();
            rbGroup1Desc = new RadioButton();
            rbGroup1Asc = new RadioButton();
            cmbGroup1 = new ComboBox();
            lblGroup1 = new Label();
            pnlButtons = new Panel();
            btnOk = new Button();
            btnReset = new Button();
            pnlBottom = new Panel();
            pnlLayouts.SuspendLayout();
            pnlMain.SuspendLayout();
            pnlTabs.SuspendLayout();
            tabControl.SuspendLayout();
            tabColumns.SuspendLayout();
            ((ISupportInitialize)lstColumns).BeginInit();
            tabSort.SuspendLayout();
            pnlSort3.SuspendLayout();
            pnlSort2.SuspendLayout();
            pnlSort1.SuspendLayout();
            tabGroup.SuspendLayout();
            pnlGroup3.SuspendLayout();
            pnlGroup2.SuspendLayout();
            pnlGroup1.SuspendLayout();
            pnlButtons.SuspendLayout();
            SuspendLayout();
            // 장치 목록 패널
            pnlLayouts.Controls.Add(btnRename);
            pnlLayouts.Controls.Add(btnDelete);
            pnlLayouts.Controls.Add(btnAdd);
            pnlLayouts.Controls.Add(lstLayouts);
            pnlLayouts.Dock = DockStyle.Left;
            pnlLayouts.Location = new Point(0, 0);
            pnlLayouts.Name = StringTable.LayoutsPanelName();
            pnlLayouts.Size = new Size(160, 323);
            pnlLayouts.TabIndex = 0;
            btnRename.FlatStyle = FlatStyle.System;
            btnRename.Location = new Point(10, 257);
            btnRename.Name = StringTable.RenameButtonName();
            btnRename.RightToLeft = RightToLeft.No;
            btnRename.Size = new Size(142, 24);
            btnRename.TabIndex = 5;
            btnRename.Text = StringTable.RenameButtonText();
            btnRename.Click += btnRename_Click;
            btnDelete.FlatStyle = FlatStyle.System;
            btnDelete.Location = new Point(10, 287);
            btnDelete.Name = StringTable.DeleteButtonName();
            btnDelete.Size = new Size(142, 24);
            btnDelete.TabIndex = 4;
            btnDelete.Text = StringTable.DeleteButtonText();
            btnDelete.Click += btnDelete_Click;
            btnAdd.FlatStyle = FlatStyle.System;
            btnAdd.Location = new Point(10, 227);
            btnAdd.Name = StringTable.AddButtonName();
            btnAdd.Size = new Size(142, 24);
            btnAdd.TabIndex = 1;
            btnAdd.Text = StringTable.AddButtonText();
            btnAdd.Click += btnAdd_Click;
            lstLayouts.Location = new Point(10, 10);
            lstLayouts.Name = StringTable.LayoutListName();
            lstLayouts.Size = new Size(140, 212);
            lstLayouts.TabIndex = 0;
            lstLayouts.DoubleClick += lstLayouts_DoubleClick;
            lstLayouts.SelectedIndexChanged += lstLayouts_SelectedIndexChanged;
            // 메인 패널
            pnlMain.Controls.Add(pnlTabs);
            pnlMain.Controls.Add(pnlButtons);
            pnlMain.Controls.Add(pnlBottom);
            pnlMain.Dock = DockStyle.Fill;
            pnlMain.Location = new Point(160, 0);
            pnlMain.Name = StringTable.MainPanelName();
            pnlMain.Size = new Size(522, 323);
            pnlMain.TabIndex = 1;
            pnlTabs.Controls.Add(tabControl);
            pnlTabs.Dock = DockStyle.Fill;
            pnlTabs.Location = new Point(0, 0);
            pnlTabs.Name = StringTable.TabPanelName();
            pnlTabs.Size = new Size(410, 313);
            pnlTabs.TabIndex = 7;
            tabControl.Controls.Add(tabColumns);
            tabControl.Controls.Add(tabSort);
            tabControl.Controls.Add(tabGroup);
            tabControl.Dock = DockStyle.Fill;
            tabControl.ItemSize = new Size(102, 20);
            tabControl.Location = new Point(0, 0);
            tabControl.Name = StringTable.TabControlName();
            tabControl.SelectedIndex = 0;
            tabControl.Size = new Size(410, 313);
            tabControl.TabIndex = 3;
            // 컬럼 탭
            tabColumns.Controls.Add(btnMoveDown);
            tabColumns.Controls.Add(btnMoveUp);
            tabColumns.Controls.Add(lstColumns);
            tabColumns.Location = new Point(4, 24);
            tabColumns.Name = StringTable.ColumnsTabName();
            tabColumns.Size = new Size(402, 285);
            tabColumns.TabIndex = 0;
            tabColumns.Text = StringTable.ColumnsTabText();
            btnMoveDown.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            btnMoveDown.FlatStyle = FlatStyle.System;
            btnMoveDown.Location = new Point(320, 40);
            btnMoveDown.Name = StringTable.MoveDownButtonName();
            btnMoveDown.TabIndex = 5;
            btnMoveDown.Text = StringTable.MoveDownButtonText();
            btnMoveDown.Click += btnMoveDown_Click;
            btnMoveUp.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            btnMoveUp.FlatStyle = FlatStyle.System;
            btnMoveUp.Location = new Point(320, 12);
            btnMoveUp.Name = StringTable.MoveUpButtonName();
            btnMoveUp.TabIndex = 4;
            btnMoveUp.Text = StringTable.MoveUpButtonText();
            btnMoveUp.Click += btnMoveUp_Click;
            lstColumns.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            lstColumns.Location = new Point(5, 9);
            lstColumns.Name = StringTable.ColumnListName();
            lstColumns.Size = new Size(309, 270);
            lstColumns.TabIndex = 3;
            lstColumns.UIStyle = (Xceed.SmartUI.UIStyle.UIStyle)3;
            lstColumns.SelectedItemChanged += lstColumns_SelectedItemChanged;
            // 정렬 탭
            tabSort.Controls.Add(btnClearSort);
            tabSort.Controls.Add(lblSortHint);
            tabSort.Controls.Add(pnlSort3);
            tabSort.Controls.Add(pnlSort2);
            tabSort.Controls.Add(pnlSort1);
            tabSort.Location = new Point(4, 24);
            tabSort.Name = StringTable.SortTabName();
            tabSort.Size = new Size(402, 285);
            tabSort.TabIndex = 1;
            tabSort.Text = StringTable.SortTabText();
            tabSort.Visible = false;
            btnClearSort.FlatStyle = FlatStyle.System;
            btnClearSort.Location = new Point(15, 233);
            btnClearSort.Name = StringTable.ClearSortButtonName();
            btnClearSort.Size = new Size(132, 23);
            btnClearSort.TabIndex = 27;
            btnClearSort.Text = StringTable.ClearSortButtonText();
            btnClearSort.Click += btnClearSort_Click;
            lblSortHint.AutoSize = true;
            lblSortHint.FlatStyle = FlatStyle.System;
            lblSortHint.Location = new Point(8, 4);
            lblSortHint.Name = StringTable.SortHintLabelName();
            lblSortHint.Size = new Size(223, 17);
            lblSortHint.TabIndex = 26;
            lblSortHint.Text = StringTable.SortHintLabelText();
            pnlSort3.Controls.Add(rbSort3Desc);
            pnlSort3.Controls.Add(rbSort3Asc);
            pnlSort3.Controls.Add(cmbSort3);
            pnlSort3.Controls.Add(lblSort3);
            pnlSort3.Location = new Point(8, 160);
            pnlSort3.Name = StringTable.Sort3PanelName();
            pnlSort3.Size = new Size(388, 64);
            pnlSort3.TabIndex = 5;
            rbSort3Desc.FlatStyle = FlatStyle.System;
            rbSort3Desc.Location = new Point(284, 40);
            rbSort3Desc.Name = StringTable.Sort3DescendingName();
            rbSort3Desc.Size = new Size(108, 16);
            rbSort3Desc.TabIndex = 31;
            rbSort3Desc.Text = StringTable.DescendingText();
            rbSort3Asc.Checked = true;
            rbSort3Asc.FlatStyle = FlatStyle.System;
            rbSort3Asc.Location = new Point(284, 20);
            rbSort3Asc.Name = StringTable.Sort3AscendingName();
            rbSort3Asc.Size = new Size(108, 16);
            rbSort3Asc.TabIndex = 30;
            rbSort3Asc.TabStop = true;
            rbSort3Asc.Text = StringTable.AscendingText();
            cmbSort3.DropDownStyle = ComboBoxStyle.DropDownList;
            cmbSort3.Location = new Point(6, 20);
            cmbSort3.Name = StringTable.Sort3ComboName();
            cmbSort3.Size = new Size(270, 21);
            cmbSort3.TabIndex = 27;
            cmbSort3.SelectedIndexChanged += cmbSort3_SelectedIndexChanged;
            lblSort3.AutoSize = true;
            lblSort3.FlatStyle = FlatStyle.System;
            lblSort3.Location = new Point(6, 4);
            lblSort3.Name = StringTable.ThirdLabelName();
            lblSort3.Size = new Size(111, 17);
            lblSort3.TabIndex = 25;
            lblSort3.Text = StringTable.ThirdSortLabelText();
            pnlSort2.Controls.Add(rbSort2Desc);
            pnlSort2.Controls.Add(rbSort2Asc);
            pnlSort2.Controls.Add(cmbSort2);
            pnlSort2.Controls.Add(lblSort2);
            pnlSort2.Location = new Point(8, 92);
            pnlSort2.Name = StringTable.Sort2PanelName();
            pnlSort2.Size = new Size(388, 64);
            pnlSort2.TabIndex = 4;
            rbSort2Desc.FlatStyle = FlatStyle.System;
            rbSort2Desc.Location = new Point(284, 40);
            rbSort2Desc.Name = StringTable.Sort2DescendingName();
            rbSort2Desc.Size = new Size(108, 16);
            rbSort2Desc.TabIndex = 31;
            rbSort2Desc.Text = StringTable.DescendingText();
            rbSort2Asc.Checked = true;
            rbSort2Asc.FlatStyle = FlatStyle.System;
            rbSort2Asc.Location = new Point(284, 20);
            rbSort2Asc.Name = StringTable.Sort2AscendingName();
            rbSort2Asc.Size = new Size(108, 16);
            rbSort2Asc.TabIndex = 30;
            rbSort2Asc.TabStop = true;
            rbSort2Asc.Text = StringTable.AscendingText();
            cmbSort2.DropDownStyle = ComboBoxStyle.DropDownList;
            cmbSort2.Location = new Point(6, 20);
            cmbSort2.Name = StringTable.Sort2ComboName();
            cmbSort2.Size = new Size(270, 21);
            cmbSort2.TabIndex = 27;
            cmbSort2.SelectedIndexChanged += cmbSort2_SelectedIndexChanged;
            lblSort2.AutoSize = true;
            lblSort2.FlatStyle = FlatStyle.System;
            lblSort2.Location = new Point(6, 4);
            lblSort2.Name = StringTable.CachedString938();
            lblSort2.TabIndex = 25;
            lblSort2.Text = StringTable.SecondSortLabelText();
            pnlSort1.Controls.Add(rbSort1Desc);
            pnlSort1.Controls.Add(rbSort1Asc);
            pnlSort1.Controls.Add(cmbSort1);
            pnlSort1.Controls.Add(lblSort1);
            pnlSort1.Controls.Add(lblSortOrder);
            pnlSort1.Location = new Point(8, 24);
            pnlSort1.Name = StringTable.Sort1PanelName();
            pnlSort1.Size = new Size(388, 64);
            pnlSort1.TabIndex = 3;
            rbSort1Desc.FlatStyle = FlatStyle.System;
            rbSort1Desc.Location = new Point(284, 40);
            rbSort1Desc.Name = StringTable.Sort1DescendingName();
            rbSort1Desc.Size = new Size(108, 16);
            rbSort1Desc.TabIndex = 31;
            rbSort1Desc.Text = StringTable.DescendingText();
            rbSort1Asc.Checked = true;
            rbSort1Asc.FlatStyle = FlatStyle.System;
            rbSort1Asc.Location = new Point(284, 20);
            rbSort1Asc.Name = StringTable.Sort1AscendingName();
            rbSort1Asc.Size = new Size(108, 16);
            rbSort1Asc.TabIndex = 30;
            rbSort1Asc.TabStop = true;
            rbSort1Asc.Text = StringTable.AscendingText();
            cmbSort1.DropDownStyle = ComboBoxStyle.DropDownList;
            cmbSort1.Location = new Point(6, 20);
            cmbSort1.Name = StringTable.Sort1ComboName();
            cmbSort1.Size = new Size(270, 21);
            cmbSort1.TabIndex = 27;
            cmbSort1.SelectedIndexChanged += cmbSort1_SelectedIndexChanged;
            lblSort1.AutoSize = true;
            lblSort1.FlatStyle = FlatStyle.System;
            lblSort1.Location = new Point(6, 4);
            lblSort1.Name = StringTable.CachedString935();
            lblSort1.Size = new Size(113, 17);
            lblSort1.TabIndex = 25;
            lblSort1.Text = StringTable.FirstSortLabelText();
            lblSortOrder.AutoSize = true;
            lblSortOrder.FlatStyle = FlatStyle.System;
            lblSortOrder.Location = new Point(284, 4);
            lblSortOrder.Name = StringTable.SortOrderLabelName();
            lblSortOrder.Size = new Size(84, 17);
            lblSortOrder.TabIndex = 25;
            lblSortOrder.Text = StringTable.SortOrderLabelText();
            // 그룹 탭
            tabGroup.Controls.Add(lblGroupHint);
            tabGroup.Controls.Add(pnlGroup3);
            tabGroup.Controls.Add(pnlGroup2);
            tabGroup.Controls.Add(pnlGroup1);
            tabGroup.Location = new Point(4, 24);
            tabGroup.Name = StringTable.GroupTabName();
            tabGroup.Size = new Size(402, 285);
            tabGroup.TabIndex = 2;
            tabGroup.Text = StringTable.GroupTabText();
            tabGroup.Visible = false;
            lblGroupHint.AutoSize = true;
            lblGroupHint.FlatStyle = FlatStyle.System;
            lblGroupHint.Location = new Point(8, 4);
            lblGroupHint.Name = StringTable.GroupHintLabelName();
            lblGroupHint.Size = new Size(216, 17);
            lblGroupHint.TabIndex = 27;
            lblGroupHint.Text = StringTable.GroupHintLabelText();
            pnlGroup3.Controls.Add(rbGroup3Desc);
            pnlGroup3.Controls.Add(rbGroup3Asc);
            pnlGroup3.Controls.Add(cmbGroup3);
            pnlGroup3.Controls.Add(lblGroup3);
            pnlGroup3.Location = new Point(8, 160);
            pnlGroup3.Name = StringTable.Group3PanelName();
            pnlGroup3.Size = new Size(388, 64);
            pnlGroup3.TabIndex = 2;
            rbGroup3Desc.FlatStyle = FlatStyle.System;
            rbGroup3Desc.Location = new Point(284, 40);
            rbGroup3Desc.Name = StringTable.Group3DescendingName();
            rbGroup3Desc.Size = new Size(108, 16);
            rbGroup3Desc.TabIndex = 29;
            rbGroup3Desc.Text = StringTable.DescendingText();
            rbGroup3Asc.Checked = true;
            rbGroup3Asc.FlatStyle = FlatStyle.System;
            rbGroup3Asc.Location = new Point(284, 20);
            rbGroup3Asc.Name = StringTable.Group3AscendingName();
            rbGroup3Asc.Size = new Size(108, 16);
            rbGroup3Asc.TabIndex = 28;
            rbGroup3Asc.TabStop = true;
            rbGroup3Asc.Text = StringTable.AscendingText();
            cmbGroup3.DropDownStyle = ComboBoxStyle.DropDownList;
            cmbGroup3.Location = new Point(6, 20);
            cmbGroup3.Name = StringTable.Group3ComboName();
            cmbGroup3.Size = new Size(270, 21);
            cmbGroup3.TabIndex = 27;
            lblGroup3.AutoSize = true;
            lblGroup3.FlatStyle = FlatStyle.System;
            lblGroup3.Location = new Point(6, 6);
            lblGroup3.Name = StringTable.Group3LabelName();
            lblGroup3.Size = new Size(51, 17);
            lblGroup3.TabIndex = 25;
            lblGroup3.Text = StringTable.NextGroupLabelText();
            pnlGroup2.Controls.Add(rbGroup2Desc);
            pnlGroup2.Controls.Add(rbGroup2Asc);
            pnlGroup2.Controls.Add(cmbGroup2);
            pnlGroup2.Controls.Add(lblGroup2);
            pnlGroup2.Location = new Point(8, 92);
            pnlGroup2.Name = StringTable.Group2PanelName();
            pnlGroup2.Size = new Size(388, 64);
            pnlGroup2.TabIndex = 1;
            rbGroup2Desc.FlatStyle = FlatStyle.System;
            rbGroup2Desc.Location = new Point(284, 40);
            rbGroup2Desc.Name = StringTable.Group2DescendingName();
            rbGroup2Desc.Size = new Size(108, 16);
            rbGroup2Desc.TabIndex = 29;
            rbGroup2Desc.Text = StringTable.DescendingText();
            rbGroup2Asc.Checked = true;
            rbGroup2Asc.FlatStyle = FlatStyle.System;
            rbGroup2Asc.Location = new Point(284, 20);
            rbGroup2Asc.Name = StringTable.Group2AscendingName();
            rbGroup2Asc.Size = new Size(108, 16);
            rbGroup2Asc.TabIndex = 28;
            rbGroup2Asc.TabStop = true;
            rbGroup2Asc.Text = StringTable.AscendingText();
            cmbGroup2.DropDownStyle = ComboBoxStyle.DropDownList;
            cmbGroup2.Location = new Point(6, 20);
            cmbGroup2.Name = StringTable.Group2ComboName();
            cmbGroup2.Size = new Size(270, 21);
            cmbGroup2.TabIndex = 27;
            cmbGroup2.SelectedIndexChanged += cmbGroup2_SelectedIndexChanged;
            lblGroup2.AutoSize = true;
            lblGroup2.FlatStyle = FlatStyle.System;
            lblGroup2.Location = new Point(6, 6);
            lblGroup2.Name = StringTable.Group2LabelName();
            lblGroup2.Size = new Size(51, 17);
            lblGroup2.TabIndex = 25;
            lblGroup2.Text = StringTable.NextGroupLabelText();
            pnlGroup1.Controls.Add(rbGroup1Desc);
            pnlGroup1.Controls.Add(rbGroup1Asc);
            pnlGroup1.Controls.Add(cmbGroup1);
            pnlGroup1.Controls.Add(lblGroup1);
            pnlGroup1.Location = new Point(8, 24);
            pnlGroup1.Name = StringTable.Group1PanelName();
            pnlGroup1.Size = new Size(388, 64);
            pnlGroup1.TabIndex = 0;
            rbGroup1Desc.FlatStyle = FlatStyle.System;
            rbGroup1Desc.Location = new Point(284, 40);
            rbGroup1Desc.Name = StringTable.Group1DescendingName();
            rbGroup1Desc.Size = new Size(108, 16);
            rbGroup1Desc.TabIndex = 29;
            rbGroup1Desc.Text = StringTable.DescendingText();
            rbGroup1Asc.Checked = true;
            rbGroup1Asc.FlatStyle = FlatStyle.System;
            rbGroup1Asc.Location = new Point(284, 20);
            rbGroup1Asc.Name = StringTable.Group1AscendingName();
            rbGroup1Asc.Size = new Size(108, 16);
            rbGroup1Asc.TabIndex = 28;
            rbGroup1Asc.TabStop = true;
            rbGroup1Asc.Text = StringTable.AscendingText();
            cmbGroup1.DropDownStyle = ComboBoxStyle.DropDownList;
            cmbGroup1.Location = new Point(6, 20);
            cmbGroup1.Name = StringTable.Group1ComboName();
            cmbGroup1.Size = new Size(270, 21);
            cmbGroup1.TabIndex = 27;
            cmbGroup1.SelectedIndexChanged += cmbGroup1_SelectedIndexChanged;
            lblGroup1.AutoSize = true;
            lblGroup1.FlatStyle = FlatStyle.System;
            lblGroup1.Location = new Point(6, 4);
            lblGroup1.Name = StringTable.Group1LabelName();
            lblGroup1.Size = new Size(64, 17);
            lblGroup1.TabIndex = 25;
            lblGroup1.Text = StringTable.FirstGroupLabelText();
            // 버튼 패널
            pnlButtons.Controls.Add(btnOk);
            pnlButtons.Controls.Add(btnReset);
            pnlButtons.Dock = DockStyle.Right;
            pnlButtons.DockPadding.All = 4;
            pnlButtons.Location = new Point(410, 0);
            pnlButtons.Name = StringTable.ButtonsPanelName();
            pnlButtons.Size = new Size(112, 313);
            pnlButtons.TabIndex = 5;
            btnOk.Anchor = AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            btnOk.DialogResult = DialogResult.OK;
            btnOk.FlatStyle = FlatStyle.System;
            btnOk.Location = new Point(10, 282);
            btnOk.Name = StringTable.OkButtonName();
            btnOk.Size = new Size(92, 30);
            btnOk.TabIndex = 1;
            btnOk.Text = StringTable.OkText();
            btnReset.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            btnReset.FlatStyle = FlatStyle.System;
            btnReset.Location = new Point(10, 24);
            btnReset.Name = StringTable.ResetButtonName();
            btnReset.Size = new Size(92, 72);
            btnReset.TabIndex = 0;
            btnReset.Text = StringTable.ResetButtonText();
            btnReset.Click += btnReset_Click;
            pnlBottom.Dock = DockStyle.Bottom;
            pnlBottom.Location = new Point(0, 313);
            pnlBottom.Name = StringTable.BottomPanelName();
            pnlBottom.Size = new Size(522, 10);
            pnlBottom.TabIndex = 8;
            // 폼
            AcceptButton = btnOk;
            AutoScaleBaseSize = new Size(5, 14);
            ClientSize = new Size(682, 323);
            Controls.Add(pnlMain);
            Controls.Add(pnlLayouts);
            Font = new Font(StringTable.DefaultFontName(), 8.25f, FontStyle.Regular, GraphicsUnit.Point, (byte)204);
            FormBorderStyle = FormBorderStyle.FixedToolWindow;
            Name = StringTable.SortEditorFormName();
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterScreen;
            Closing += SortEditorForm_Closing;
            Load += SortEditorForm_Load;
            pnlLayouts.ResumeLayout(false);
            pnlMain.ResumeLayout(false);
            pnlTabs.ResumeLayout(false);
            tabControl.ResumeLayout(false);
            tabColumns.ResumeLayout(false);
            ((ISupportInitialize)lstColumns).EndInit();
            tabSort.ResumeLayout(false);
            pnlSort3.ResumeLayout(false);
            pnlSort2.ResumeLayout(false);
            pnlSort1.ResumeLayout(false);
            tabGroup.ResumeLayout(false);
            pnlGroup3.ResumeLayout(false);
            pnlGroup2.ResumeLayout(false);
            pnlGroup1.ResumeLayout(false);
            pnlButtons.ResumeLayout(false);
            ResumeLayout(false);
        }
        #endregion
        #region 이벤트 멤버
        /// <summary>
        /// Raised once per column in FillColumnList, with the column's Name and Visible flag, each
        /// time the column list is refilled.
        /// </summary>
        public event Action<string, bool> ColumnStateLoaded;
        /// <summary>
        /// Raised on close for each column list item, with its Name and checked state, after the
        /// layouts have been saved.
        /// </summary>
        public event Action<string, bool> ColumnStateSaved;
        #endregion
        #region 폼별 멤버
        /// <summary>
        /// Same object as the layout field, so it is null whenever no layout is being edited.
        /// </summary>
        public GridLayout CurrentProfile {
            get { return layout; }
        }
        #endregion
        #region 생성자
        /// <summary>
        /// Chains to the private constructor for licensing and controls. It keeps the base, section
        /// and name for store lookups, then drops a default layout so that loading selects the
        /// first stored one instead. The list itself is filled later, in the Load handler.
        /// </summary>
        public SortEditorForm(GridLayout gridLayout) : this() {
            layout = gridLayout;
            baseLayout = gridLayout.BaseLayout;
            section = gridLayout.Section;
            layoutName = gridLayout.Name;
            if (layout.IsDefault) {
                layout = null;
            }
            UpdateTitle();
        }
        #endregion
        #region private 메서드
        #region 장치 목록 정하기
        /// <summary>
        /// Rebuilds the list from the store. Each stored layout gets the base layout and is
        /// synchronized, then the non-default ones are added as clones, so list entries are
        /// separate objects from those the store returned.
        /// </summary>
        private void LoadLayoutList() {
            lstLayouts.Items.Clear();
            foreach (GridLayout item in LayoutStore.Instance.GetLayouts(section, layoutName, false)) {
                item.BaseLayout = baseLayout;
                item.Synchronize();
                if (!item.IsDefault) {
                    lstLayouts.Items.Add(item.Clone());
                }
            }
            // With no current layout the first entry is selected. Setting the selection raises
            // lstLayouts_SelectedIndexChanged, which saves and then switches to that entry.
            if (layout == null && lstLayouts.Items.Count > 0) {
                lstLayouts.SelectedIndex = 0;
                return;
            }
            // Otherwise the entry is matched by Owner rather than by reference, since the list
            // holds clones. If none matches, nothing is selected.
            foreach (GridLayout item in lstLayouts.Items) {
                if (layout != null && item.Owner == layout.Owner) {
                    lstLayouts.SelectedItem = item;
                    return;
                }
            }
        }
        #endregion
        #region UI업데이트
        /// <summary>
        /// Rebuilds all three tabs from the current layout. When no layout is set, it first falls
        /// back to the first list entry.
        /// </summary>
        public void ResetSortPanels() {
            // 장치가 없고 장치목록에 장치가 있으면 장치를 설정한다.
            if (layout == null && lstLayouts.Items.Count > 0) {
                layout = (GridLayout)lstLayouts.Items[0];
                lstLayouts.SelectedItem = lstLayouts.Items[0];
            }
            #region 콘트롤 요소 초기화
            // Setting cmbSort1 and cmbGroup1 to none before UpdateControls makes the cascade clear
            // levels two and three. This keeps choices from a previous layout from surviving the
            // refill.
            updating = true;
            cmbSort1.Text = StringTable.NoneItem();
            cmbGroup1.Text = StringTable.NoneItem();
            UpdateControls();
            FillColumnData();
            UpdateEnabledState();
            updating = false;
            #endregion
        }

        /// <summary>
        /// Returns the position of the combo item whose text equals the column's Description, or -1
        /// when none matches. The first MoveNext steps onto the leading none entry without testing
        /// it, so counting starts at 1. For example, items none, Name, Date with a Date column give
        /// 2. An empty collection or no match gives -1, and assigning -1 to SelectedIndex leaves
        /// nothing selected.
        /// </summary>
        private int FindColumnIndex(GridRowProxy column, ComboBox.ObjectCollection items) {
            var enumerator = items.GetEnumerator();
            enumerator.MoveNext();
            int index = 0;
            while (enumerator.MoveNext()) {
                index++;
                if (enumerator.Current.ToString() == column.Description) {
                    return index;
                }
            }
            return -1;
        }
        #endregion
        #region 필드업데이트
        // 컨텐츠리스트 갱신
        private void FillColumnList() {
            // Adds one checked item per column in layout order. The check mirrors Visible and the
            // Tag holds the column object, which ApplySortSettings later writes back into.
            lstColumns.Items.Clear();
            var items = new ArrayList();
            foreach (GridRowProxy column in layout.Columns) {
                // 콘텐츠의 체크 요소 생성
                var item = new CheckedListBoxItem(column.Description);
                item.Checked = column.Visible;
                item.Tag = column;
                items.Add(item);
                ColumnStateLoaded?.Invoke(column.Name, column.Visible);
            }
            lstColumns.Items.AddRange(items.ToArray());
        }

        // 정렬 초기화
        private void FillSortCombos() {
            // Only cmbSort1 is filled directly. Setting its SelectedIndex raises
            // cmbSort1_SelectedIndexChanged, which copies its items minus the chosen column into
            // cmbSort2. So the first level must be set before the second can be found, and the
            // same holds for level three.
            cmbSort1.Items.Clear();
            cmbSort1.Items.AddRange(columnItems.ToArray());

            // GetSortedColumns is read once per level, and a level beyond its count stays at none.
            // A direction other than Ascending or Descending leaves that level's radio buttons
            // unchanged.
            if (layout.GetSortedColumns().Count > 0) {
                var column = (GridRowProxy)layout.GetSortedColumns()[0];
                cmbSort1.SelectedIndex = FindColumnIndex(column, cmbSort1.Items);
                if (column.SortDirection == SortDirection.Ascending) {
                    rbSort1Asc.Checked = true;
                } else if (column.SortDirection == SortDirection.Descending) {
                    rbSort1Desc.Checked = true;
                }
            }

            if (layout.GetSortedColumns().Count > 1) {
                var column = (GridRowProxy)layout.GetSortedColumns()[1];
                cmbSort2.SelectedIndex = FindColumnIndex(column, cmbSort2.Items);
                if (column.SortDirection == SortDirection.Ascending) {
                    rbSort2Asc.Checked = true;
                } else if (column.SortDirection == SortDirection.Descending) {
                    rbSort2Desc.Checked = true;
                }
            }

            if (layout.GetSortedColumns().Count > 2) {
                var column = (GridRowProxy)layout.GetSortedColumns()[2];
                cmbSort3.SelectedIndex = FindColumnIndex(column, cmbSort3.Items);
                if (column.SortDirection == SortDirection.Ascending) {
                    rbSort3Asc.Checked = true;
                } else if (column.SortDirection == SortDirection.Descending) {
                    rbSort3Desc.Checked = true;
                }
            }
        }

        // 그룹 초기화
        private void FillGroupCombos() {
            // Follows the same pattern as the sort combos, using GetGroupedUnsorted. cmbGroup1 is
            // refilled from columnItems here, replacing any items the sort handlers copied into
            // it, and its change handler feeds cmbGroup2 and then cmbGroup3.
            cmbGroup1.Items.Clear();
            cmbGroup1.Items.AddRange(columnItems.ToArray());
            if (CurrentProfile.GetGroupedUnsorted().Count > 0) {
                var column = (GridRowProxy)CurrentProfile.GetGroupedUnsorted()[0];
                cmbGroup1.SelectedIndex = FindColumnIndex(column, cmbGroup1.Items);
                if (column.SortDirection == SortDirection.Ascending) {
                    rbGroup1Asc.Checked = true;
                } else if (column.SortDirection == SortDirection.Descending) {
                    rbGroup1Desc.Checked = true;
                }
            }

            if (CurrentProfile.GetGroupedUnsorted().Count > 1) {
                var column = (GridRowProxy)CurrentProfile.GetGroupedUnsorted()[1];
                cmbGroup2.SelectedIndex = FindColumnIndex(column, cmbGroup2.Items);
                if (column.SortDirection == SortDirection.Ascending) {
                    rbGroup2Asc.Checked = true;
                } else if (column.SortDirection == SortDirection.Descending) {
                    rbGroup2Desc.Checked = true;
                }
            }

            if (CurrentProfile.GetGroupedUnsorted().Count > 2) {
                var column = (GridRowProxy)CurrentProfile.GetGroupedUnsorted()[2];
                cmbGroup3.SelectedIndex = FindColumnIndex(column, cmbGroup3.Items);
                if (column.SortDirection == SortDirection.Ascending) {
                    rbGroup3Asc.Checked = true;
                } else if (column.SortDirection == SortDirection.Descending) {
                    rbGroup3Desc.Checked = true;
                }
            }
        }
        #endregion
        // 텍스트 속성
        private void FillColumnData() {
            // Without a layout nothing is filled, and the controls keep whatever they held.
            if (layout == null) {
                return;
            }

            // The leading none string is the entry FindColumnIndex skips and the text
            // UpdateControls compares against.
            columnItems.Clear();
            columnItems.Add(StringTable.NoneItem());
            columnItems.AddRange(layout.Columns);
            // 컬럼 목록 설정
            FillColumnList();
            // 정렬 설정
            FillSortCombos();
            // 그룹 설정
            FillGroupCombos();
        }
        /// <summary>
        /// The tabs and the Delete, Reset and Rename buttons are usable only when a layout is set
        /// and a list entry is selected. Add is not touched here.
        /// </summary>
        private void UpdateEnabledState() {
            bool enabled = CurrentProfile != null && lstLayouts.SelectedItem != null;
            SetTabsEnabled(enabled);
            SetButtonsEnabled(enabled);
        }
        private void SetTabsEnabled(bool enabled) {
            tabControl.Enabled = enabled;
        }
        private void SetButtonsEnabled(bool enabled) {
            btnDelete.Enabled = enabled;
            btnReset.Enabled = enabled;
            btnRename.Enabled = enabled;
        }

        /// <summary>
        /// Keeps the editors consistent. The move buttons follow the selected column's position,
        /// and none at one level forces none on every level below it. For example, cmbSort1 at none
        /// sets cmbSort2 and cmbSort3 to none and disables pnlSort2 and pnlSort3. A disabled panel
        /// also makes its combo report Enabled as false, which ApplySortSettings checks before
        /// using that level.
        /// </summary>
        private void UpdateControls() {
            // 콘텐츠갱신
            if (lstColumns.SelectedItem != null) {
                // Up is off for the first item and Down for the last, so the index set in the move
                // handlers stays in range.
                btnMoveUp.Enabled = lstColumns.SelectedItem.Index > 0;
                btnMoveDown.Enabled = lstColumns.SelectedItem.Index < (lstColumns.Items.Count - 1);
                lstColumns.SelectedItem.EnsureVisible();
            } else {
                btnMoveUp.Enabled = false;
                btnMoveDown.Enabled = false;
            }
            // 정렬UI갱신
            if (cmbSort1.Text == StringTable.NoneItem()) {
                cmbSort2.Text = StringTable.NoneItem();
                cmbSort3.Text = StringTable.NoneItem();
            }
            if (cmbSort2.Text == StringTable.NoneItem()) {
                cmbSort3.Text = StringTable.NoneItem();
            }
            if (cmbGroup1.Text == StringTable.NoneItem()) {
                cmbGroup2.Text = StringTable.NoneItem();
                cmbGroup3.Text = StringTable.NoneItem();
            }
            if (cmbGroup2.Text == StringTable.NoneItem()) {
                cmbGroup3.Text = StringTable.NoneItem();
            }
            pnlSort2.Enabled = cmbSort1.Text != StringTable.NoneItem();
            pnlSort3.Enabled = cmbSort2.Text != StringTable.NoneItem();
            pnlGroup2.Enabled = cmbGroup1.Text != StringTable.NoneItem();
            pnlGroup3.Enabled = cmbGroup2.Text != StringTable.NoneItem();
        }
        #endregion
        #region public 메서드
        // UI에 대한 정보를 데이터구조로
        public bool ApplySortSettings() {
            // Writes the UI into the column objects. Each column takes Visible from its check and
            // MinWidth from its list position, and is reset to Depth -1, MaxWidth -1 and no sort
            // direction. Only then are the chosen levels stamped. Combo entries and list tags are
            // both taken from layout.Columns, and the levels below set properties on the selected
            // combo entry directly. Always returns true.
            foreach (CheckedListBoxItem item in lstColumns.Items) {
                (item.Tag as GridRowProxy).Visible = item.Checked;
                (item.Tag as GridRowProxy).MinWidth = item.Index;
                (item.Tag as GridRowProxy).Depth = -1;
                (item.Tag as GridRowProxy).MaxWidth = -1;
                (item.Tag as GridRowProxy).SortDirection = SortDirection.None;
            }

            // 정렬 요소 설정
            if (cmbSort1.Enabled && cmbSort1.SelectedItem is GridRowProxy) {
                (cmbSort1.SelectedItem as GridRowProxy).Depth = 0;
                (cmbSort1.SelectedItem as GridRowProxy).MaxWidth = 0;
                // 오름차순일 때
                if (rbSort1Asc.Checked) {
                    (cmbSort1.SelectedItem as GridRowProxy).SortDirection = SortDirection.Ascending;
                }
                // 내림차순일 때
                if (rbSort1Desc.Checked) {
                    (cmbSort1.SelectedItem as GridRowProxy).SortDirection = SortDirection.Descending;
                }
            }

            // Sort levels set Depth and MaxWidth to 0, 1 and 2 for the first, second and third
            // level. A level counts only when its combo is enabled and holds a column rather than
            // the none string.
            if (cmbSort2.Enabled && cmbSort2.SelectedItem is GridRowProxy) {
                (cmbSort2.SelectedItem as GridRowProxy).Depth = 1;
                (cmbSort2.SelectedItem as GridRowProxy).MaxWidth = 1;
                if (rbSort2Asc.Checked) {
                    (cmbSort2.SelectedItem as GridRowProxy).SortDirection = SortDirection.Ascending;
                }
                if (rbSort2Desc.Checked) {
                    (cmbSort2.SelectedItem as GridRowProxy).SortDirection = SortDirection.Descending;
                }
            }

            if (cmbSort3.Enabled && cmbSort3.SelectedItem is GridRowProxy) {
                (cmbSort3.SelectedItem as GridRowProxy).Depth = 2;
                (cmbSort3.SelectedItem as GridRowProxy).MaxWidth = 2;
                if (rbSort3Asc.Checked) {
                    (cmbSort3.SelectedItem as GridRowProxy).SortDirection = SortDirection.Ascending;
                }
                if (rbSort3Desc.Checked) {
                    (cmbSort3.SelectedItem as GridRowProxy).SortDirection = SortDirection.Descending;
                }
            }

            // 그룹 요소 설정
            if (cmbGroup1.Enabled && cmbGroup1.SelectedItem is GridRowProxy) {
                (cmbGroup1.SelectedItem as GridRowProxy).MaxWidth = CurrentProfile.GetSortedColumns().Count;
                if (rbGroup1Asc.Checked) {
                    (cmbGroup1.SelectedItem as GridRowProxy).SortDirection = SortDirection.Ascending;
                }

                if (rbGroup1Desc.Checked) {
                    (cmbGroup1.SelectedItem as GridRowProxy).SortDirection = SortDirection.Descending;
                }
            }

            // Group levels set only MaxWidth, to the current GetSortedColumns count plus 0, 1 or
            // 2, so they come after the sort levels. For example, if two sort columns are counted,
            // the group levels get 2, 3 and 4, while Depth stays -1.
            if (cmbGroup2.Enabled && cmbGroup2.SelectedItem is GridRowProxy) {
                (cmbGroup2.SelectedItem as GridRowProxy).MaxWidth = CurrentProfile.GetSortedColumns().Count + 1;
                if (rbGroup2Asc.Checked) {
                    (cmbGroup2.SelectedItem as GridRowProxy).SortDirection = SortDirection.Ascending;
                }

                if (rbGroup2Desc.Checked) {
                    (cmbGroup2.SelectedItem as GridRowProxy).SortDirection = SortDirection.Descending;
                }
            }

            if (cmbGroup3.Enabled && cmbGroup3.SelectedItem is GridRowProxy) {
                (cmbGroup3.SelectedItem as GridRowProxy).MaxWidth = CurrentProfile.GetSortedColumns().Count + 2;
                if (rbGroup3Asc.Checked) {
                    (cmbGroup3.SelectedItem as GridRowProxy).SortDirection = SortDirection.Ascending;
                }

                if (rbGroup3Desc.Checked) {
                    (cmbGroup3.SelectedItem as GridRowProxy).SortDirection = SortDirection.Descending;
                }
            }

            return true;
        }
        #endregion
        #region 이벤트 처리
        /// <summary>
        /// Restores the current layout from the base layout, then rebuilds the panels. The button
        /// is disabled whenever layout is null.
        /// </summary>
        private void btnReset_Click(object sender, EventArgs e) {
            layout.BaseLayout = baseLayout;
            layout.RefreshFromParent();
            UpdateControls();
            ResetSortPanels();
        }
        /// <summary>
        /// Ignored while updating is set, so refilling the list does not run UpdateControls on each
        /// selection change.
        /// </summary>
        private void lstColumns_SelectedItemChanged(object sender, EventArgs e) {
            if (!updating) {
                UpdateControls();
            }
        }
        /// <summary>
        /// Relies on UpdateControls having disabled Up at index 0 and Down at the last index. The
        /// new order is saved later as MinWidth by ApplySortSettings.
        /// </summary>
        private void btnMoveUp_Click(object sender, EventArgs e) {
            if (lstColumns.SelectedItem != null) {
                lstColumns.SelectedItem.Index = lstColumns.SelectedItem.Index - 1;
                UpdateControls();
            }
        }
        private void btnMoveDown_Click(object sender, EventArgs e) {
            if (lstColumns.SelectedItem != null) {
                lstColumns.SelectedItem.Index = lstColumns.SelectedItem.Index + 1;
                UpdateControls();
            }
        }
        /// <summary>
        /// When a column is chosen, cmbSort2 receives the same items minus that column, and
        /// cmbGroup1 is rebuilt the same way. Assigning the target's selection raises the next
        /// handler, so the change ripples down to level three.
        /// </summary>
        private void cmbSort1_SelectedIndexChanged(object sender, EventArgs e) {
            UpdateControls();

            if (pnlSort2.Enabled) {
                CopyComboItems(cmbSort1, cmbSort2);
                CopyComboItems(cmbSort1, cmbGroup1);
            }
        }
        private void cmbSort2_SelectedIndexChanged(object sender, EventArgs e) {
            UpdateControls();

            if (pnlSort3.Enabled) {
                CopyComboItems(cmbSort2, cmbSort3);
                CopyComboItems(cmbSort2, cmbGroup1);
            }
        }
        /// <summary>
        /// The third sort level only reshapes cmbGroup1.
        /// </summary>
        private void cmbSort3_SelectedIndexChanged(object sender, EventArgs e) {
            CopyComboItems(cmbSort3, cmbGroup1);
        }
        /// <summary>
        /// Same cascade for grouping: a group choice removes that column from the next group
        /// level's items.
        /// </summary>
        private void cmbGroup1_SelectedIndexChanged(object sender, EventArgs e) {
            UpdateControls();

            if (pnlGroup2.Enabled) {
                CopyComboItems(cmbGroup1, cmbGroup2);
            }
        }
        private void cmbGroup2_SelectedIndexChanged(object sender, EventArgs e) {
            UpdateControls();

            if (pnlGroup3.Enabled) {
                CopyComboItems(cmbGroup2, cmbGroup3);
            }
        }
        /// <summary>
        /// Copies the source's items into the target without the column chosen in the source; the
        /// none string is never removed. The target then keeps its previous choice if that item is
        /// still present, and otherwise selects none. For example, source none, A, B, C with B
        /// chosen gives target none, A, C; a target that had B falls back to none, and one that had
        /// C keeps C. Assigning SelectedItem raises the target's own change handler.
        /// </summary>
        private void CopyComboItems(ComboBox source, ComboBox target) {
            // 신규 콤보 아이템 스택
            var items = new ArrayList(source.Items);
            if (!(source.SelectedItem is string)) {
                items.Remove(source.SelectedItem);
            }

            // 셀렉트 아이템 저장
            object selected = target.SelectedItem;

            // 콤보박스에 아이템 설정
            target.Items.Clear();
            target.Items.AddRange(items.ToArray());

            // 콤보박스 아이템 선택 설정
            if (items.IndexOf(selected) != -1) {
                target.SelectedItem = selected;
            } else {
                target.SelectedItem = StringTable.NoneItem();
            }
        }
        /// <summary>
        /// Sets only the first level. Its change handler runs UpdateControls, which clears the
        /// lower sort levels.
        /// </summary>
        private void btnClearSort_Click(object sender, EventArgs e) {
            cmbSort1.Text = StringTable.NoneItem();
        }
        /// <summary>
        /// Checks the 15-entry limit, then asks for a name, passing the names already stored for
        /// this section and layout name.
        /// </summary>
        private void btnAdd_Click(object sender, EventArgs e) {
            // 목록이 가득 찼으면 추가하지 못 합니다.
            if (lstLayouts.Items.Count == MaxLayouts) {
                MessageDialogs.ShowWarning(this, StringTable.TooManyLayoutsMessage() + MaxLayouts.ToString());
                return;
            }

            // 추가폼 열기
            var dialog = new LayoutNameDialog(string.Empty, LayoutStore.Instance.GetLayoutNames(section, layoutName));
            if (dialog.ShowDialog(this) == DialogResult.OK) {
                // This first save stores edits to the outgoing layout before the new one is
                // created.
                SaveLayouts();
                UpdateEnabledState();
                // 장치생성
                var newLayout = new GridLayout(section, layoutName, dialog.EnteredName, false);
                newLayout.BaseLayout = baseLayout;
                newLayout.Synchronize();
                // 장치 선택 목록에 생성된 장치 추가
                lstLayouts.Items.Add(newLayout);
                // 장치목록 갱신
                SaveLayouts();
                lstLayouts.SelectedItem = newLayout;
                ResetSortPanels();
                UpdateEnabledState();
            }
        }
        private void btnRename_Click(object sender, EventArgs e) {
            // Passes the stored names without this layout's own Owner, with that Owner as the
            // starting name.
            IList names = LayoutStore.Instance.GetLayoutNames(section, layoutName);
            names.Remove(layout.Owner);
            var dialog = new LayoutNameDialog(layout.Owner, names);

            // 추가폼 열기
            if (dialog.ShowDialog(this) == DialogResult.OK) {
                // 장치업데이트
                layout.Rename(dialog.EnteredName);

                // 장치명 갱신
                SaveLayouts();

                // UI갱신
                RefreshSelectedLayoutItem();
            }
        }
        private void btnDelete_Click(object sender, EventArgs e) {
            // After confirmation, the selected entry is removed and the store is rewritten without
            // it. The list is then reloaded from the store and the first entry selected. With no
            // entries left, the editors are cleared and layout is set to null.
            if (lstLayouts.SelectedItem != null && MessageDialogs.AskYesNo(this, StringTable.DeleteLayoutQuestion())) {
                // 장치목록취소
                lstLayouts.Items.Remove(lstLayouts.SelectedItem);
                // 장치목록갱신
                SaveLayouts();
                LoadLayoutList();
                // 장치 선택 갱신
                if (lstLayouts.Items.Count > 0) {
                    lstLayouts.SelectedIndex = 0;
                } else {
                    ClearEditors();
                    layout = null;
                }
                // 폼제목변경
                UpdateTitle();
            }
        }
        /// <summary>
        /// Runs for every selection change except those caused by RefreshSelectedLayoutItem.
        /// SaveLayouts runs while layout still holds the outgoing entry, so its edits are stored
        /// before switching. If the outgoing entry is still listed and no longer selected, it is
        /// replaced by a fresh clone of its stored copy. The selected entry then becomes layout and
        /// the panels are rebuilt from it.
        /// </summary>
        private void lstLayouts_SelectedIndexChanged(object sender, EventArgs e) {
            if (!replacingItem) {
                SaveLayouts();
                GridLayout selected = null;
                if (lstLayouts.SelectedItem != null) {
                    selected = lstLayouts.SelectedItem as GridLayout;
                    ResetSortPanels();
                }
                if (layout != null) {
                    int index = lstLayouts.Items.IndexOf(layout);
                    if (index > -1 && lstLayouts.SelectedIndex != index) {
                        lstLayouts.Items[index] = LayoutStore.Instance.FindLayout(section, layoutName, layout.Owner).Clone();
                    }
                }
                if (selected != null) {
                    layout = selected;
                    ResetSortPanels();
                }
                UpdateEnabledState();
            }
            // The column selection and the title are reset even when replacingItem skipped the
            // rest.
            lstColumns.SelectedItem = null;
            UpdateTitle();
        }
        /// <summary>
        /// Makes the double-clicked entry current and opens the rename dialog for it.
        /// </summary>
        private void lstLayouts_DoubleClick(object sender, EventArgs e) {
            if (lstLayouts.SelectedItem != null) {
                layout = lstLayouts.SelectedItem as GridLayout;
                btnRename_Click(null, null);
            }
        }
        /// <summary>
        /// Selecting an entry inside LoadLayoutList already raises the selection handler;
        /// ResetSortPanels then fills the tabs.
        /// </summary>
        private void SortEditorForm_Load(object sender, EventArgs e) {
            LoadLayoutList();
            ResetSortPanels();
        }
        #endregion

        /// <summary>
        /// Saves on every close, not only on OK, since nothing here checks DialogResult or sets
        /// Cancel.
        /// </summary>
        private void SortEditorForm_Closing(object sender, CancelEventArgs e) {
            SaveLayouts();
            RaiseColumnStateSaved();
        }
        /// <summary>
        /// Reports each column's checked state under the Name from the item's Tag. Items whose Tag
        /// is missing or not a GridRowProxy are skipped.
        /// </summary>
        private void RaiseColumnStateSaved() {
            foreach (CheckedListBoxItem item in lstColumns.Items) {
                if (item.Tag != null) {
                    var column = item.Tag as GridRowProxy;
                    if (column != null) {
                        ColumnStateSaved?.Invoke(column.Name, item.Checked);
                    }
                }
            }
        }
        /// <summary>
        /// Empties the column list and sets the first sort and group levels to none; their handlers
        /// cascade that to the lower levels.
        /// </summary>
        private void ClearEditors() {
            lstColumns.Items.Clear();
            cmbSort1.Text = StringTable.NoneItem();
            cmbGroup1.Text = StringTable.NoneItem();
        }
        #region 폼제목변경
        /// <summary>
        /// Shows the base title, plus the separator and Owner when a layout is current.
        /// </summary>
        private void UpdateTitle() {
            Text = StringTable.SortEditorTitle() + (layout == null ? string.Empty : StringTable.TitleSeparator() + layout.Owner);
        }
        #endregion
        #region 장치업데이트
        /// <summary>
        /// Removes and reinserts the selected entry at the same index so it is redrawn with the new
        /// name. Both flags are raised first, so the selection changes this causes skip the save in
        /// lstLayouts_SelectedIndexChanged and the work in lstColumns_SelectedItemChanged.
        /// BeginUpdate and EndUpdate hold off redrawing in between.
        /// </summary>
        private void RefreshSelectedLayoutItem() {
            lstLayouts.BeginUpdate();
            updating = true;
            replacingItem = true;
            var index = lstLayouts.SelectedIndex;
            lstLayouts.Items.Remove(lstLayouts.SelectedItem);
            lstLayouts.Items.Insert(index, layout);
            lstLayouts.SelectedItem = layout;
            replacingItem = false;
            updating = false;
            lstLayouts.EndUpdate();
        }
        #endregion
        #region DB관련
        #region 필드저장
        /// <summary>
        /// UI edits go into the column objects first, and only then is the list written to the
        /// store.
        /// </summary>
        private void SaveLayouts() {
            ApplyUIToLayout();
            WriteLayouts();
        }
        #region UI에 대한 정보를 데이터구조에
        private void ApplyUIToLayout() {
            ApplySortSettings();
        }
        #endregion
        /// <summary>
        /// Removes each layout the store returns for this section and layout name, commits, then
        /// merges each list entry back and commits again. The stored set is thereby rebuilt from
        /// what the list holds.
        /// </summary>
        private void WriteLayouts() {
            // 목록 DB에 적용
            foreach (GridLayout item in LayoutStore.Instance.GetLayouts(section, layoutName, true)) {
                LayoutStore.Instance.RemoveLayout(item.Key);
            }
            LayoutStore.Instance.Commit();
            // 목록 기준 DB 적용
            foreach (GridLayout item in lstLayouts.Items) {
                LayoutStore.Instance.MergeLayout(item);
            }
            LayoutStore.Instance.Commit();
        }
        #endregion
        #endregion
    }
}
