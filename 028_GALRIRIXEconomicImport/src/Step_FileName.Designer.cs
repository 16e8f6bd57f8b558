using System.Windows.Forms;

namespace GALRIRIX.Economic.Import
{
  /// <summary>
  /// Summary description for Step_FileName.
  /// </summary>
  public partial class Step_FileName : System.Windows.Forms.UserControl
  {

    #region Component Designer generated code
    /// <summary> 
    /// Required method for Designer support - do not modify 
    /// the contents of this method with the code editor.
    /// </summary>
    private void InitializeComponent()
    {
            this.lFilePath = new System.Windows.Forms.Label();
            this.txtFilePath = new System.Windows.Forms.TextBox();
            this.lSourceType = new System.Windows.Forms.Label();
            this.cboxSourceType = new System.Windows.Forms.ComboBox();
            this.pnl = new System.Windows.Forms.Panel();
            this.gboxSettings = new System.Windows.Forms.GroupBox();
            this.cboxSaveSettings = new System.Windows.Forms.CheckBox();
            this.lnkLoadSettings = new System.Windows.Forms.LinkLabel();
            this.lboxStoredSettings = new System.Windows.Forms.ListBox();
            this.lStoredSettings = new System.Windows.Forms.Label();
            this.pnlFile = new System.Windows.Forms.Panel();
            this.btnChooseFile = new System.Windows.Forms.Button();
            this.linkHelp = new System.Windows.Forms.LinkLabel();
            this.pnl.SuspendLayout();
            this.gboxSettings.SuspendLayout();
            this.pnlFile.SuspendLayout();
            this.SuspendLayout();
            // 
            // lFilePath
            // 
            this.lFilePath.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lFilePath.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lFilePath.Location = new System.Drawing.Point(16, 4);
            this.lFilePath.Name = "lFilePath";
            this.lFilePath.Size = new System.Drawing.Size(195, 18);
            this.lFilePath.TabIndex = 19;
            this.lFilePath.Text = "Выберите файл для импорта:";
            // 
            // txtFilePath
            // 
            this.txtFilePath.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtFilePath.Location = new System.Drawing.Point(32, 24);
            this.txtFilePath.Name = "txtFilePath";
            this.txtFilePath.Size = new System.Drawing.Size(466, 20);
            this.txtFilePath.TabIndex = 18;
            this.txtFilePath.Text = "";
            this.txtFilePath.TextChanged += new System.EventHandler(this.txtFilePath_TextChanged);
            // 
            // lSourceType
            // 
            this.lSourceType.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lSourceType.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lSourceType.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lSourceType.Location = new System.Drawing.Point(16, 8);
            this.lSourceType.Name = "lSourceType";
            this.lSourceType.Size = new System.Drawing.Size(161, 16);
            this.lSourceType.TabIndex = 24;
            this.lSourceType.Text = "Тип источника:";
            // 
            // cboxSourceType
            // 
            this.cboxSourceType.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.cboxSourceType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboxSourceType.Location = new System.Drawing.Point(32, 24);
            this.cboxSourceType.Name = "cboxSourceType";
            this.cboxSourceType.Size = new System.Drawing.Size(466, 21);
            this.cboxSourceType.TabIndex = 25;
            this.cboxSourceType.SelectionChangeCommitted += new System.EventHandler(this.cboxSourceType_SelectionChangeCommitted);
            // 
            // pnl
            // 
            this.pnl.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.pnl.Controls.Add(this.gboxSettings);
            this.pnl.Controls.Add(this.cboxSaveSettings);
            this.pnl.Controls.Add(this.lnkLoadSettings);
            this.pnl.Controls.Add(this.lboxStoredSettings);
            this.pnl.Controls.Add(this.lStoredSettings);
            this.pnl.Controls.Add(this.pnlFile);
            this.pnl.Controls.Add(this.cboxSourceType);
            this.pnl.Controls.Add(this.lSourceType);
            this.pnl.Location = new System.Drawing.Point(0, 0);
            this.pnl.Name = "pnl";
            this.pnl.Size = new System.Drawing.Size(600, 420);
            this.pnl.TabIndex = 26;
            this.pnl.Resize += new System.EventHandler(this.pnl_Resize);
            // 
            // gboxSettings
            // 
            this.gboxSettings.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.gboxSettings.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.gboxSettings.Location = new System.Drawing.Point(16, 116);
            this.gboxSettings.Name = "gboxSettings";
            this.gboxSettings.Size = new System.Drawing.Size(568, 161);
            this.gboxSettings.TabIndex = 27;
            this.gboxSettings.TabStop = false;
            this.gboxSettings.Text = "Настройки импорта";
            // 
            // cboxSaveSettings
            // 
            this.cboxSaveSettings.Checked = true;
            this.cboxSaveSettings.CheckState = System.Windows.Forms.CheckState.Checked;
            this.cboxSaveSettings.Location = new System.Drawing.Point(16, 281);
            this.cboxSaveSettings.Name = "cboxSaveSettings";
            this.cboxSaveSettings.Size = new System.Drawing.Size(192, 20);
            this.cboxSaveSettings.TabIndex = 33;
            this.cboxSaveSettings.Text = "Сохранять параметры импорта";
            // 
            // lnkLoadSettings
            // 
            this.lnkLoadSettings.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.lnkLoadSettings.Location = new System.Drawing.Point(32, 401);
            this.lnkLoadSettings.Name = "lnkLoadSettings";
            this.lnkLoadSettings.Size = new System.Drawing.Size(242, 16);
            this.lnkLoadSettings.TabIndex = 32;
            this.lnkLoadSettings.TabStop = true;
            this.lnkLoadSettings.Text = "Загрузить параметры импорта из файла...";
            this.lnkLoadSettings.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkLoadSettings_LinkClicked);
            // 
            // lboxStoredSettings
            // 
            this.lboxStoredSettings.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lboxStoredSettings.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lboxStoredSettings.HorizontalScrollbar = true;
            this.lboxStoredSettings.IntegralHeight = false;
            this.lboxStoredSettings.Location = new System.Drawing.Point(32, 328);
            this.lboxStoredSettings.Name = "lboxStoredSettings";
            this.lboxStoredSettings.Size = new System.Drawing.Size(552, 66);
            this.lboxStoredSettings.TabIndex = 30;
            this.lboxStoredSettings.SelectedIndexChanged += new System.EventHandler(this.lboxStoredSettings_SelectedIndexChanged);
            this.lboxStoredSettings.DoubleClick += new System.EventHandler(this.lboxStoredSettings_DoubleClick);
            // 
            // lStoredSettings
            // 
            this.lStoredSettings.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lStoredSettings.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lStoredSettings.Location = new System.Drawing.Point(16, 308);
            this.lStoredSettings.Name = "lStoredSettings";
            this.lStoredSettings.Size = new System.Drawing.Size(432, 23);
            this.lStoredSettings.TabIndex = 29;
            this.lStoredSettings.Text = "Сохранённые параметры импорта:";
            this.lStoredSettings.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // pnlFile
            // 
            this.pnlFile.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.pnlFile.Controls.Add(this.txtFilePath);
            this.pnlFile.Controls.Add(this.lFilePath);
            this.pnlFile.Controls.Add(this.btnChooseFile);
            this.pnlFile.Controls.Add(this.linkHelp);
            this.pnlFile.Location = new System.Drawing.Point(0, 56);
            this.pnlFile.Name = "pnlFile";
            this.pnlFile.Size = new System.Drawing.Size(592, 61);
            this.pnlFile.TabIndex = 26;
            // 
            // btnChooseFile
            // 
            this.btnChooseFile.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnChooseFile.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnChooseFile.Location = new System.Drawing.Point(509, 23);
            this.btnChooseFile.Name = "btnChooseFile";
            this.btnChooseFile.TabIndex = 27;
            this.btnChooseFile.Text = "Выбрать...";
            this.btnChooseFile.Click += new System.EventHandler(this.btnChooseFile_Click);
            // 
            // linkHelp
            // 
            this.linkHelp.AutoSize = true;
            this.linkHelp.Location = new System.Drawing.Point(32, 44);
            this.linkHelp.Name = "linkHelp";
            this.linkHelp.Size = new System.Drawing.Size(72, 17);
            this.linkHelp.TabIndex = 28;
            this.linkHelp.TabStop = true;
            this.linkHelp.Text = "Импорт из 1С";
            this.linkHelp.Visible = false;
            this.linkHelp.Click += new System.EventHandler(this.linkHelp_Click);
            // 
            // Step_FileName
            // 
            this.Controls.Add(this.pnl);
            this.Name = "Step_FileName";
            this.Size = new System.Drawing.Size(600, 420);
            this.Enter += new System.EventHandler(this.Step_FileName_Enter);
            this.pnl.ResumeLayout(false);
            this.gboxSettings.ResumeLayout(false);
            this.pnlFile.ResumeLayout(false);
            this.ResumeLayout(false);

    }
    #endregion

    public Panel pnl;
    Label lFilePath;
    TextBox txtFilePath;
    Label lSourceType;
    ComboBox cboxSourceType;
    Panel pnlFile;
    Button btnChooseFile;
    GroupBox gboxSettings;
    ListBox lboxStoredSettings;
    Label lStoredSettings;
    LinkLabel linkHelp;
    LinkLabel lnkLoadSettings;
    CheckBox cboxSaveSettings;


  }
}
