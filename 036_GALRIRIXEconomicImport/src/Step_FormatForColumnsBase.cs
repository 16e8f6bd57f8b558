/*
 * Holds the designer-side half of the step: the control fields, the source and settings shared
 * with the logic half, the preview and format tables that DataLoad replaces, and the placeholder
 * strings. InitializeComponent places the format grid above the preview grid inside pnl.
 */
using System;
using System.Windows.Forms;

namespace GALRIRIX.Economic.Import
{
	/// <summary>
	/// Summary description for Step_FormatForColumns.
	/// </summary>
    public partial class Step_FormatForColumnsBase : System.Windows.Forms.UserControl
    {
        #region Стандартный код Конструктора
        public System.Windows.Forms.Panel pnl;
        protected System.Windows.Forms.CheckBox check_NP_must_have_MiddleName;
        protected System.Windows.Forms.CheckBox check_NP_must_have_FirstName;
        protected System.Windows.Forms.CheckBox check_NP_must_have_LastName;
        protected System.Windows.Forms.CheckBox check_NP_ParseByTypeColumn;
        private System.Windows.Forms.GroupBox gboxNaturalPerson_Checker;
        private System.Windows.Forms.Label lTablePreview;
        private Xceed.Grid.GroupByRow gridFormat__fixed_header_0;
        private Xceed.Grid.ColumnManagerRow gridFormat__header_0;
        private Xceed.Grid.DataRow gridFormat__data_template;
        protected Xceed.Grid.GridControl gridFormat;
        private Xceed.Grid.GroupByRow gridPreview__fixed_header_0;
        private Xceed.Grid.ColumnManagerRow gridPreview__header_0;
        private Xceed.Grid.DataRow gridPreview__data_template;
        private Xceed.Grid.GridControl gridPreview;

        /// <summary>
        ///     Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;

        protected ISource m_Source = null;
        protected SettingsBase m_Settings = null;
        private System.Data.DataTable dtTableFormat = new System.Data.DataTable("TableFormat");
        private System.Windows.Forms.LinkLabel lnkSaveSettings;
        private System.Data.DataTable dtTablePreview = new System.Data.DataTable("TablePreview");

        /// <summary>
        /// Shown in a format cell whose column has no parsers; CellFormatForColumnNumerInit
        /// compares against it to style that cell.
        /// </summary>
        private string FORMAT_NOT_SET = "<установить формат>";
        /// <summary>
        /// Prefix put before each 'G' entry when UpdateColumnAfterChanging rebuilds the format
        /// text.
        /// </summary>
        private string P_USER_PARSER = "Польз.поле:";

        /// <summary>
        /// Null when pnl's parent does not implement IStepAssembly.
        /// </summary>
        protected IStepAssembly StepAssembly
        {
            get
            {
                return this.pnl.Parent as IStepAssembly;
            }
        }

        private void InitializeComponent()
        {
            this.pnl = new System.Windows.Forms.Panel();
            this.gridFormat = new Xceed.Grid.GridControl();
            this.gridFormat__data_template = new Xceed.Grid.DataRow();
            this.gridFormat__fixed_header_0 = new Xceed.Grid.GroupByRow();
            this.gridFormat__header_0 = new Xceed.Grid.ColumnManagerRow();
            this.gridPreview = new Xceed.Grid.GridControl();
            this.gridPreview__data_template = new Xceed.Grid.DataRow();
            this.gridPreview__fixed_header_0 = new Xceed.Grid.GroupByRow();
            this.gridPreview__header_0 = new Xceed.Grid.ColumnManagerRow();
            this.lTablePreview = new System.Windows.Forms.Label();
            this.gboxNaturalPerson_Checker = new System.Windows.Forms.GroupBox();
            this.check_NP_must_have_MiddleName = new System.Windows.Forms.CheckBox();
            this.check_NP_must_have_FirstName = new System.Windows.Forms.CheckBox();
            this.check_NP_must_have_LastName = new System.Windows.Forms.CheckBox();
            this.check_NP_ParseByTypeColumn = new System.Windows.Forms.CheckBox();
            this.lnkSaveSettings = new System.Windows.Forms.LinkLabel();
            this.pnl.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.gridFormat)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.gridFormat__data_template)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.gridFormat__header_0)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.gridPreview)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.gridPreview__data_template)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.gridPreview__header_0)).BeginInit();
            this.gboxNaturalPerson_Checker.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnl
            // 
            this.pnl.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.pnl.Controls.Add(this.lnkSaveSettings);
            this.pnl.Controls.Add(this.gridFormat);
            this.pnl.Controls.Add(this.gridPreview);
            this.pnl.Controls.Add(this.lTablePreview);
            this.pnl.Controls.Add(this.gboxNaturalPerson_Checker);
            this.pnl.Location = new System.Drawing.Point(0, 0);
            this.pnl.Name = "pnl";
            this.pnl.Size = new System.Drawing.Size(600, 420);
            this.pnl.TabIndex = 0;
            this.pnl.Resize += new System.EventHandler(this.panel1_Resize);
            // 
            // gridFormat
            // 
            this.gridFormat.AllowCellNavigation = true;
            this.gridFormat.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.gridFormat.DataRowTemplate = this.gridFormat__data_template;
            this.gridFormat.FixedHeaderRows.Add(this.gridFormat__fixed_header_0);
            this.gridFormat.FixedHeaderRows.Add(this.gridFormat__header_0);
            this.gridFormat.HideSelection = false;
            this.gridFormat.Location = new System.Drawing.Point(16, 16);
            this.gridFormat.Name = "gridFormat";
            this.gridFormat.Size = new System.Drawing.Size(568, 139);
            this.gridFormat.TabIndex = 1;
            this.gridFormat.WordWrap = true;
            this.gridFormat.CurrentRowChanged += new System.EventHandler(this.gridFormat_CurrentRowChanged);
            // 
            // gridFormat__data_template
            // 
            this.gridFormat__data_template.AutoHeightMode = Xceed.Grid.AutoHeightMode.AllContent;
            this.gridFormat__data_template.FitHeightToEditors = false;
 
            // 
            // gridFormat__fixed_header_0
            // 
            this.gridFormat__fixed_header_0.AllowGroupingModification = false;
            this.gridFormat__fixed_header_0.AllowSort = false;
            this.gridFormat__fixed_header_0.Visible = false;
            this.gridFormat__fixed_header_0.VisibleWhenCollapsed = false;
            // 
            // gridFormat__header_0

            this.gridFormat__header_0.AllowSort = false;
            // 
            // gridPreview
            // 
            this.gridPreview.AllowCellNavigation = true;
            this.gridPreview.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.gridPreview.DataRowTemplate = this.gridPreview__data_template;
            this.gridPreview.FixedHeaderRows.Add(this.gridPreview__fixed_header_0);
            this.gridPreview.FixedHeaderRows.Add(this.gridPreview__header_0);
            this.gridPreview.Location = new System.Drawing.Point(16, 188);
            this.gridPreview.Name = "gridPreview";
            this.gridPreview.Size = new System.Drawing.Size(568, 175);
            this.gridPreview.TabIndex = 3;
            this.gridPreview.WordWrap = true;
            this.gridPreview.CurrentColumnChanged += new System.EventHandler(this.gridPreview_CurrentColumnChanged);
            // 
            // gridPreview__data_template
            // 
            this.gridPreview__data_template.AllowCellNavigation = true;
 
            this.gridPreview__data_template.AutoHeightMode = Xceed.Grid.AutoHeightMode.AllContent;
            this.gridPreview__data_template.CanBeCurrent = true;
            this.gridPreview__data_template.CanBeSelected = false;
 
            // 
            // gridPreview__fixed_header_0
            // 
            this.gridPreview__fixed_header_0.AllowGroupingModification = false;
            this.gridPreview__fixed_header_0.AllowSort = false;
            this.gridPreview__fixed_header_0.Visible = false;

            // 
            // gridPreview__header_0
            // 
            this.gridPreview__header_0.AllowCellNavigation = true;

            this.gridPreview__header_0.AllowSort = false;
            // 
            // lTablePreview
            // 
            this.lTablePreview.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;

            this.lTablePreview.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lTablePreview.Location = new System.Drawing.Point(16, 172);
            this.lTablePreview.Name = "lTablePreview";
            this.lTablePreview.Size = new System.Drawing.Size(271, 16);
            this.lTablePreview.TabIndex = 2;
            this.lTablePreview.Text = "Предварительный просмотр (первые 50 из 200)";
            // 
            // gboxNaturalPerson_Checker
            // 
            this.gboxNaturalPerson_Checker.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.gboxNaturalPerson_Checker.Controls.Add(this.check_NP_must_have_MiddleName);
            this.gboxNaturalPerson_Checker.Controls.Add(this.check_NP_must_have_FirstName);
            this.gboxNaturalPerson_Checker.Controls.Add(this.check_NP_must_have_LastName);
            this.gboxNaturalPerson_Checker.Controls.Add(this.check_NP_ParseByTypeColumn);
            this.gboxNaturalPerson_Checker.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.gboxNaturalPerson_Checker.Location = new System.Drawing.Point(16, 370);
            this.gboxNaturalPerson_Checker.Name = "gboxNaturalPerson_Checker";
            this.gboxNaturalPerson_Checker.Size = new System.Drawing.Size(568, 40);
            this.gboxNaturalPerson_Checker.TabIndex = 4;
            this.gboxNaturalPerson_Checker.TabStop = false;
            this.gboxNaturalPerson_Checker.Text = "Считать физическим лицом, если";
            // 
            // check_NP_must_have_MiddleName
            // 
            this.check_NP_must_have_MiddleName.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            this.check_NP_must_have_MiddleName.Checked = true;
            this.check_NP_must_have_MiddleName.CheckState = System.Windows.Forms.CheckState.Checked;
            this.check_NP_must_have_MiddleName.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.check_NP_must_have_MiddleName.Location = new System.Drawing.Point(228, 12);
            this.check_NP_must_have_MiddleName.Name = "check_NP_must_have_MiddleName";
            this.check_NP_must_have_MiddleName.Size = new System.Drawing.Size(114, 24);
            this.check_NP_must_have_MiddleName.TabIndex = 2;
            this.check_NP_must_have_MiddleName.Text = "непустое отчество";
            // 
            // check_NP_must_have_FirstName
            // 
            this.check_NP_must_have_FirstName.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            this.check_NP_must_have_FirstName.Checked = true;
            this.check_NP_must_have_FirstName.CheckState = System.Windows.Forms.CheckState.Checked;
            this.check_NP_must_have_FirstName.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.check_NP_must_have_FirstName.Location = new System.Drawing.Point(131, 12);
            this.check_NP_must_have_FirstName.Name = "check_NP_must_have_FirstName";
            this.check_NP_must_have_FirstName.Size = new System.Drawing.Size(89, 24);
            this.check_NP_must_have_FirstName.TabIndex = 1;
            this.check_NP_must_have_FirstName.Text = "непустое имя";
            // 
            // check_NP_must_have_LastName
            // 
            this.check_NP_must_have_LastName.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            this.check_NP_must_have_LastName.Checked = true;
            this.check_NP_must_have_LastName.CheckState = System.Windows.Forms.CheckState.Checked;
            this.check_NP_must_have_LastName.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.check_NP_must_have_LastName.Location = new System.Drawing.Point(8, 12);
            this.check_NP_must_have_LastName.Name = "check_NP_must_have_LastName";
            this.check_NP_must_have_LastName.Size = new System.Drawing.Size(115, 24);
            this.check_NP_must_have_LastName.TabIndex = 0;
            this.check_NP_must_have_LastName.Text = "непустая фамилия";
            // 
            // check_NP_ParseByTypeColumn
            // 
            this.check_NP_ParseByTypeColumn.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            this.check_NP_ParseByTypeColumn.Checked = true;
            this.check_NP_ParseByTypeColumn.CheckState = System.Windows.Forms.CheckState.Checked;
            this.check_NP_ParseByTypeColumn.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.check_NP_ParseByTypeColumn.Location = new System.Drawing.Point(384, 12);
            this.check_NP_ParseByTypeColumn.Name = "check_NP_ParseByTypeColumn";
            this.check_NP_ParseByTypeColumn.Size = new System.Drawing.Size(168, 24);
            this.check_NP_ParseByTypeColumn.TabIndex = 3;
            this.check_NP_ParseByTypeColumn.Text = "по полю «Вид контрагента»";
            this.check_NP_ParseByTypeColumn.CheckedChanged += new System.EventHandler(this.check_NP_ParseByTypeColumn_CheckedChanged);
            // 
            // lnkSaveSettings
            // 
            this.lnkSaveSettings.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            this.lnkSaveSettings.Location = new System.Drawing.Point(411, 157);
            this.lnkSaveSettings.Name = "lnkSaveSettings";
            this.lnkSaveSettings.Size = new System.Drawing.Size(180, 23);
            this.lnkSaveSettings.TabIndex = 7;
            this.lnkSaveSettings.TabStop = true;
            this.lnkSaveSettings.Text = "Сохранить параметры импорта...";
            this.lnkSaveSettings.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkSaveSettings_LinkClicked);
            // 
            // Step_FormatForColumns
            // 
            this.AutoScroll = true;
            this.Controls.Add(this.pnl);
            this.Name = "Step_FormatForColumns";
            this.Size = new System.Drawing.Size(600, 420);
            this.pnl.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.gridFormat)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.gridFormat__data_template)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.gridFormat__header_0)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.gridPreview)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.gridPreview__data_template)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.gridPreview__header_0)).EndInit();
            this.gboxNaturalPerson_Checker.ResumeLayout(false);
            this.ResumeLayout(false);
        }
        #endregion
    }
}
