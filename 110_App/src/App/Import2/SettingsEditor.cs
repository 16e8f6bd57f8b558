/*
 * A WinForms control for setting up an import. The user picks an import format from the profile's
 * child formats, chooses a source file, sets option checkboxes and can pick an earlier settings
 * document from a store directory. The constructor fills the format combo, reads the store into
 * _settings_records and builds one checkbox per toggle of the profile's option set. Choosing a
 * stored entry, by list click, by a matching path and format key, or by loading a file through the
 * file-manager link, pushes that document into the controls via LoadProfile and remembers it in
 * currentImportSettings and _tempFilePath. FillProfile later writes the control state out and
 * hands over the remembered document, clearing both fields.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using log4net;
using AmaCore;
using App.Core2;
using App.Formats2;
using App.Resources;

namespace App.Import2
{
    public class SettingsEditor : UserControl
    {
        /// <summary>
        /// Template document: its Children supply the combo's formats, its Options supply the
        /// checkboxes, and its runtime type is passed to Document2.Load for every stored settings
        /// file.
        /// </summary>
        public Document2 Profile;

        #region Attributes
        private System.ComponentModel.Container components = null;
        public System.Windows.Forms.Panel ContentPanel;
        private System.Windows.Forms.Label lblImportTypeName;
        private System.Windows.Forms.TextBox txtFilePath;
        private System.Windows.Forms.Label lblImportType;
        private System.Windows.Forms.ComboBox cmbImportType;
        private System.Windows.Forms.Panel pnlBrowse;
        private System.Windows.Forms.Button btnOpenFile;
        private System.Windows.Forms.GroupBox grbFields;
        private System.Windows.Forms.ListBox lbxImports;
        private System.Windows.Forms.Label lbl_fileInfo;
        /// <summary>
        /// Settings document chosen from the list or loaded through the file-manager link;
        /// FillProfile hands it out once and then resets it to null.
        /// </summary>
        private Document2 currentImportSettings;
        private System.Windows.Forms.LinkLabel lnk_fileManager;
        private System.Windows.Forms.CheckBox chk_modifiedDataOnly;
        private System.Windows.Forms.LinkLabel lnk_existingSettings;
        /// <summary>
        /// Store file path backing the chosen entry; a format change or a fresh choice in the list
        /// resets it.
        /// </summary>
        private string _tempFilePath = StringTable.EmptyText();
        /// <summary>
        /// Starts as the executable's folder; SetFolder replaces it and reloads the list.
        /// </summary>
        private string _settingsStoreDirectory = Path.GetDirectoryName(Application.ExecutablePath);
        /// <summary>
        /// LoadProfile records the loaded document's OutputPath here and resets _backupState.
        /// </summary>
        private string _backupSettings = StringTable.EmptyText();
        private string _backupState = StringTable.EmptyText();
        /// <summary>
        /// ListEntry objects for the store's settings files, kept sorted newest first by
        /// ModifiedComparer and mirrored into lbxImports.
        /// </summary>
        private ArrayList _settings_records = new ArrayList();
        private static readonly ILog _logger = LogManager.GetLogger(typeof(SettingsEditor));
        /// <summary>
        /// Static, so shared by every instance: DisplayImports selects an entry whose FilePath
        /// equals it, or puts it into the path box when nothing ends up selected.
        /// </summary>
        public static string lastTitle = string.Empty;
        #endregion

        #region Constructors
        public SettingsEditor(Document2 profile)
        {
            InitializeComponent();

            // Order matters: the combo must hold a selection before LoadEntries, because
            // DisplayImports can set the path text, and txtFilePath_TextChanged reads
            // Profile.Children and the combo's selection.
            Profile = profile;
            if (Profile != null)
            {
                LoadImportTypeItems();
                LoadEntries();
                BuildFieldCheckBoxes(grbFields, Profile.Options);
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion

        #region UI Events
        /// <summary>
        /// Shows an open dialog whose filter lists the profile's file formats, then an all-files
        /// entry. The entry matching the current path's extension is preselected, and the dialog
        /// starts in the current path's folder. The path box is written only on OK, which runs
        /// txtFilePath_TextChanged.
        /// </summary>
        public void BrowseFile()
        {
            using (OpenFileDialog ofd = new OpenFileDialog())
            {
                StringBuilder builder = new StringBuilder();

                // Must run before the all-files entry is appended, because the index it returns
                // counts only the entries it appends itself; it returns 0 when no format code
                // matches.
                int filterIndex = ReturnDocumentFilter(builder);

                builder.Append(StringTable.AllFilesFilter());

                ofd.Filter = builder.ToString();
                ofd.FilterIndex = filterIndex;
                ofd.InitialDirectory = string.IsNullOrEmpty(txtFilePath.Text) ? string.Empty : Path.GetDirectoryName(txtFilePath.Text);

                ofd.Title = StringTable.SelectImportFileTitle();
                ofd.RestoreDirectory = true;
                ofd.Multiselect = false;

                if (ofd.ShowDialog() == DialogResult.OK)
                {
                    txtFilePath.Text = ofd.FileName;
                }
            }
        }
        /// <summary>
        /// Entering the control opens the file dialog straight away when a file format is selected.
        /// </summary>
        private void SettingsEditor_Enter(object sender, EventArgs e)
        {
            if (typeof(FileFormat).IsAssignableFrom(SelectedFormat.GetType()))
            {
                BrowseFile();
            }
        }
        private void btnOpenFile_Click(object sender, EventArgs e)
        {
            if (typeof(FileFormat).IsAssignableFrom(SelectedFormat.GetType()))
            {
                BrowseFile();
            }
        }
        /// <summary>
        /// Only shows the panel; it never hides it, so a non-file format leaves the panel as it
        /// was.
        /// </summary>
        private void ShowBrowsePanel()
        {
            if (typeof(FileFormat).IsAssignableFrom(SelectedFormat.GetType()))
            {
                pnlBrowse.Visible = true;
            }
        }
        /// <summary>
        /// A format change drops the chosen path and backing file. File formats show the panel and
        /// open the dialog at once; TextFormat leaves the panel as it is; any other format hides
        /// it.
        /// </summary>
        private void cmbImportType_SelectionChangeCommitted(object sender, EventArgs e)
        {
            txtFilePath.Clear();
            _tempFilePath = StringTable.EmptyText();

            if (typeof(FileFormat).IsAssignableFrom(SelectedFormat.GetType()))
            {
                pnlBrowse.Visible = true;
                BrowseFile();
            }
            else if (!typeof(TextFormat).IsAssignableFrom(SelectedFormat.GetType()))
            {
                pnlBrowse.Visible = false;
            }

            // Reselects a stored entry matching the new key and whatever path the dialog left in
            // the box.
            SelectListViewElement(txtFilePath.Text, GetSelectedKey());
        }
        /// <summary>
        /// Strips characters not allowed in paths from the typed text. Colon and backslash are
        /// kept, so "C:\a?b.csv" becomes "C:\ab.csv". Assigning the filtered text back re-enters
        /// this handler when the text changed; that pass has nothing left to strip.
        /// </summary>
        private void txtFilePath_TextChanged(object sender, EventArgs e)
        {
            StringBuilder builder = new StringBuilder();

            IList<char> invalidChars = new List<char>();
            invalidChars.Add('/');
            invalidChars.Add('?');
            invalidChars.Add('*');
            invalidChars.Add('\"');
            invalidChars.Add('>');
            invalidChars.Add('<');
            invalidChars.Add('|');

            string filePath = txtFilePath.Text;
            for (int i = 0; i < filePath.Length; i++)
            {
                char theChar = filePath[i];

                if (!invalidChars.Contains(theChar))
                {
                    builder.Append(theChar);
                }
            }

            txtFilePath.Text = builder.ToString();

            string extension;
            // The extension is upper-cased without its dot to compare with FileFormat.Code, so
            // "report.csv" gives "CSV"; a path with no extension matches no code.
            if (Path.HasExtension(txtFilePath.Text))
                extension = Path.GetExtension(txtFilePath.Text).Substring(1).ToUpper();
            else
                extension = StringTable.EmptyText();

            // Switches the combo to the first file format whose Code equals that extension, unless
            // the current selection already has that code; setting SelectedItem in code does not
            // raise SelectionChangeCommitted, so no dialog opens.
            foreach (ReportFormat importType in Profile.Children)
            {
                FileFormat settings = importType as FileFormat;

                if (settings != null && extension == settings.Code &&
                    !(cmbImportType.SelectedItem is FileFormat && ((FileFormat)cmbImportType.SelectedItem).Code == settings.Code))
                {
                    cmbImportType.SelectedItem = settings;
                    break;
                }
            }

            SelectListViewElement(txtFilePath.Text, GetSelectedKey());
        }
        /// <summary>
        /// Keeps the two named options exclusive: checking one disables the other, and each
        /// disables itself while the other is checked. The loop casts every control of grbFields to
        /// CheckBox, which holds because BuildFieldCheckBoxes adds only checkboxes there. The names
        /// come from Toggle.GetName(), so this applies only to toggles carrying those names.
        /// </summary>
        private void FieldCheckBox_CheckedChanged(object sender, EventArgs e)
        {
            CheckBox selected_checkBox = (CheckBox)sender;

            if (selected_checkBox.Name == StringTable.ModifiedDataOnlyOptionName())
            {
                foreach (CheckBox iterated_checkBox in grbFields.Controls)
                {
                    if (iterated_checkBox.Name == StringTable.FullDataOptionName())
                    {
                        iterated_checkBox.Enabled = !selected_checkBox.Checked;
                        selected_checkBox.Enabled = !iterated_checkBox.Checked;
                    }
                }
            }
            else if (selected_checkBox.Name == StringTable.FullDataOptionName())
            {
                foreach (CheckBox iterated_checkBox in grbFields.Controls)
                {
                    if (iterated_checkBox.Name == StringTable.ModifiedDataOnlyOptionName())
                    {
                        iterated_checkBox.Enabled = !selected_checkBox.Checked;
                        selected_checkBox.Enabled = !iterated_checkBox.Checked;
                    }
                }
            }
        }
        #endregion

        #region Contents Management
        /// <summary>
        /// Writes the control state into the caller's document. If an entry was chosen, _settings
        /// is replaced by it and _file_name gets its store file, and both fields are cleared so a
        /// second call hands nothing over. Otherwise the caller's _settings, which must not be
        /// null, and _file_name are kept. Format key and path are always overwritten.
        /// </summary>
        public void FillProfile(ref Document2 _settings, ref string _file_name, ref bool is_modified_data_only)
        {
            is_modified_data_only = chk_modifiedDataOnly.Checked;

            if (currentImportSettings != null)
            {
                _settings = currentImportSettings;
                _file_name = _tempFilePath;
                currentImportSettings = null;
                _tempFilePath = StringTable.EmptyText();
            }

            _settings.FormatKey = GetSelectedKey();
            _settings.FilePath = txtFilePath.Text;

            // Each toggle is found by Equals against the checkbox's Tag: Checked becomes enabled
            // and the checkbox's Enabled becomes visible. Toggles with no matching checkbox stay
            // untouched.
            foreach (CheckBox checkBox in grbFields.Controls)
            {
                Toggle option = (Toggle)checkBox.Tag;

                Toggle field = _settings.Options.Toggles.FirstOrDefault(t => t.Equals(option));

                if (field != null)
                {
                    field.SetEnabled(checkBox.Checked);
                    field.SetVisible(checkBox.Enabled);
                }
            }
        }

        /// <summary>
        /// Mirror of FillProfile: copies a document's path, toggle states and format key into the
        /// controls.
        /// </summary>
        public void LoadProfile(Document2 importSettings)
        {
            _backupSettings = importSettings.OutputPath;
            _backupState = StringTable.EmptyText();

            ShowBrowsePanel();
            // Setting the path runs txtFilePath_TextChanged, which may switch the combo by
            // extension; SetSelectedKey runs last so the document's stored key wins.
            txtFilePath.Text = importSettings.FilePath;

            foreach (CheckBox checkBox in grbFields.Controls)
            {
                Toggle option = (Toggle)checkBox.Tag;

                Toggle field = importSettings.Options.Toggles.FirstOrDefault(t => t.Equals(option));

                if (field != null)
                {
                    checkBox.Checked = field.GetEnabled();
                    checkBox.Enabled = field.GetVisible();
                }
            }

            SetSelectedKey(importSettings.FormatKey);
        }

        /// <summary>
        /// Rebuilds the group from scratch; the toggle's index fixes both its vertical slot and its
        /// tab order.
        /// </summary>
        private void BuildFieldCheckBoxes(GroupBox groupBox, OptionSet options)
        {
            groupBox.Controls.Clear();
            for (int i = 0; i < options.Toggles.Length; i++)
            {
                Toggle field = options.Toggles[i];
                CheckBox checkBox = CreateFieldCheckBox(field, i);
                groupBox.Controls.Add(checkBox);
            }
        }

        private CheckBox CreateFieldCheckBox(Toggle field, int index)
        {
            // Rows are 20 pixels apart starting at 20: index 0 sits at y 20, index 2 at y 60.
            CheckBox checkBox = new CheckBox
            {
                FlatStyle = FlatStyle.System,
                Location = new Point(16, (index + 1) * 20),
                Name = field.GetName(),
                Checked = field.GetEnabled(),
                AutoSize = true,
                TabIndex = index,
                Text = field.GetName(),
                Tag = field,
                Enabled = field.GetVisible()
            };
            checkBox.CheckedChanged += new EventHandler(FieldCheckBox_CheckedChanged);
            return checkBox;
        }

        /// <summary>
        /// Only file formats need an existing file; other formats always pass. On failure the user
        /// sees a message and false is returned.
        /// </summary>
        public bool ValidatePath()
        {
            if (typeof(FileFormat).IsAssignableFrom(SelectedFormat.GetType()) &&
                !File.Exists(txtFilePath.Text))
            {
                MessageBox.Show(StringTable.FileNotExistsMessage(), StringTable.ErrorCaption(), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return false;
            }

            return true;
        }

        /// <summary>
        /// Reloads the list from the new directory and shows the browse panel whatever the selected
        /// format.
        /// </summary>
        public void SetFolder(string currentDirectory)
        {
            _settingsStoreDirectory = currentDirectory;
            LoadEntries();
            pnlBrowse.Visible = true;
        }

        /// <summary>
        /// Requires a selected combo item; the cast gives null and .Key throws otherwise.
        /// </summary>
        public IDocumentLabel GetSelectedKey()
        {
            return ((ReportFormat)cmbImportType.SelectedItem).Key;
        }

        /// <summary>
        /// == on an interface type compares references, so only the very same key object matches;
        /// with no match the selection is left as it was. Setting SelectedIndex does not raise
        /// SelectionChangeCommitted.
        /// </summary>
        public void SetSelectedKey(IDocumentLabel key)
        {
            for (int i = 0; i < cmbImportType.Items.Count; i++)
            {
                if (((ReportFormat)cmbImportType.Items[i]).Key == key)
                {
                    cmbImportType.SelectedIndex = i;
                    return;
                }
            }
        }

        public ReportFormat SelectedFormat
        {
            get { return (ReportFormat)cmbImportType.SelectedItem; }
        }
        #endregion

        #region Import Document Processing
        /// <summary>
        /// The session is whatever ContentPanel is parented to; null when that parent is not an
        /// IEditorSession.
        /// </summary>
        protected IEditorSession Host
        {
            get { return ContentPanel.Parent as IEditorSession; }
        }
        /// <summary>
        /// Shows the link with the editor's Category text; it never hides it again.
        /// </summary>
        internal void UpdateRevealLink()
        {
            if (Host != null && Host.Editor != null && !string.IsNullOrEmpty(Host.Editor.Category))
            {
                lnk_existingSettings.Visible = true;
                lnk_existingSettings.Text = Host.Editor.Category;
            }
        }
        /// <summary>
        /// The first format added becomes the selection, so a profile with children always leaves
        /// the combo selected.
        /// </summary>
        private void LoadImportTypeItems()
        {
            cmbImportType.Items.Clear();
            foreach (ReportFormat format in Profile.Children)
            {
                cmbImportType.Items.Add(format);
                if (cmbImportType.SelectedItem == null)
                {
                    cmbImportType.SelectedItem = format;
                }
            }
        }
        /// <summary>
        /// Builds the layout: pnlBrowse holds the path box, its label, the open button and the
        /// existing-settings link, and ContentPanel holds everything else and is this control's
        /// only direct child. Names, texts and fonts come from StringTable, and the handlers used
        /// above are wired here.
        /// </summary>
        private void InitializeComponent()
        {
            this.lblImportTypeName = new System.Windows.Forms.Label();
            this.txtFilePath = new System.Windows.Forms.TextBox();
            this.lblImportType = new System.Windows.Forms.Label();
            this.cmbImportType = new System.Windows.Forms.ComboBox();
            this.ContentPanel = new System.Windows.Forms.Panel();
            this.grbFields = new System.Windows.Forms.GroupBox();
            this.chk_modifiedDataOnly = new System.Windows.Forms.CheckBox();
            this.lnk_fileManager = new System.Windows.Forms.LinkLabel();
            this.lbxImports = new System.Windows.Forms.ListBox();
            this.lbl_fileInfo = new System.Windows.Forms.Label();
            this.pnlBrowse = new System.Windows.Forms.Panel();
            this.btnOpenFile = new System.Windows.Forms.Button();
            this.lnk_existingSettings = new System.Windows.Forms.LinkLabel();
            this.ContentPanel.SuspendLayout();
            this.grbFields.SuspendLayout();
            this.pnlBrowse.SuspendLayout();
            this.SuspendLayout();
            // 
            // lblImportTypeName
            // 
            this.lblImportTypeName.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lblImportTypeName.Font = new System.Drawing.Font(StringTable.TahomaFont(), 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lblImportTypeName.Location = new System.Drawing.Point(16, 4);
            this.lblImportTypeName.Name = StringTable.ImportTypeNameLabelName();
            this.lblImportTypeName.Size = new System.Drawing.Size(195, 18);
            this.lblImportTypeName.TabIndex = 19;
            this.lblImportTypeName.Text = StringTable.FileLabelText();
            // 
            // txtFilePath
            // 
            this.txtFilePath.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.txtFilePath.Location = new System.Drawing.Point(32, 24);
            this.txtFilePath.Name = StringTable.FilePathTextBoxName();
            this.txtFilePath.Size = new System.Drawing.Size(466, 20);
            this.txtFilePath.TabIndex = 18;
            this.txtFilePath.Text = StringTable.EmptyText();
            this.txtFilePath.TextChanged += new System.EventHandler(this.txtFilePath_TextChanged);
            // 
            // lblImportType
            // 
            this.lblImportType.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.lblImportType.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lblImportType.Font = new System.Drawing.Font(StringTable.TahomaFont(), 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lblImportType.Location = new System.Drawing.Point(16, 8);
            this.lblImportType.Name = StringTable.ImportModeLabelName();
            this.lblImportType.Size = new System.Drawing.Size(161, 16);
            this.lblImportType.TabIndex = 24;
            this.lblImportType.Text = StringTable.ImportModeLabelText();
            // 
            // cmbImportType
            // 
            this.cmbImportType.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.cmbImportType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbImportType.Location = new System.Drawing.Point(32, 24);
            this.cmbImportType.Name = StringTable.ImportTypeComboName();
            this.cmbImportType.Size = new System.Drawing.Size(466, 21);
            this.cmbImportType.TabIndex = 25;
            this.cmbImportType.SelectionChangeCommitted += new System.EventHandler(this.cmbImportType_SelectionChangeCommitted);
            // 
            // ContentPanel
            // 
            this.ContentPanel.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.ContentPanel.Controls.Add(this.grbFields);
            this.ContentPanel.Controls.Add(this.chk_modifiedDataOnly);
            this.ContentPanel.Controls.Add(this.lnk_fileManager);
            this.ContentPanel.Controls.Add(this.lbxImports);
            this.ContentPanel.Controls.Add(this.lbl_fileInfo);
            this.ContentPanel.Controls.Add(this.pnlBrowse);
            this.ContentPanel.Controls.Add(this.cmbImportType);
            this.ContentPanel.Controls.Add(this.lblImportType);
            this.ContentPanel.Location = new System.Drawing.Point(0, 0);
            this.ContentPanel.Name = StringTable.ControlsHolderName();
            this.ContentPanel.Size = new System.Drawing.Size(600, 420);
            this.ContentPanel.TabIndex = 26;
            this.ContentPanel.Resize += new System.EventHandler(this.ContentPanel_Resize);
            // 
            // grbFields
            // 
            this.grbFields.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.grbFields.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.grbFields.Location = new System.Drawing.Point(16, 116);
            this.grbFields.Name = StringTable.FieldsGroupName();
            this.grbFields.Size = new System.Drawing.Size(568, 161);
            this.grbFields.TabIndex = 27;
            this.grbFields.TabStop = false;
            this.grbFields.Text = StringTable.FieldSelectorText();
            // 
            // chk_modifiedDataOnly
            // 
            this.chk_modifiedDataOnly.Checked = true;
            this.chk_modifiedDataOnly.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chk_modifiedDataOnly.Location = new System.Drawing.Point(16, 281);
            this.chk_modifiedDataOnly.Name = StringTable.ModifiedDataOnlyName();
            this.chk_modifiedDataOnly.Size = new System.Drawing.Size(192, 20);
            this.chk_modifiedDataOnly.TabIndex = 33;
            this.chk_modifiedDataOnly.Text = StringTable.ModifiedDataOnlyText();
            // 
            // lnk_fileManager
            // 
            this.lnk_fileManager.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.lnk_fileManager.Location = new System.Drawing.Point(32, 401);
            this.lnk_fileManager.Name = StringTable.FileManagerLinkName();
            this.lnk_fileManager.Size = new System.Drawing.Size(242, 16);
            this.lnk_fileManager.TabIndex = 32;
            this.lnk_fileManager.TabStop = true;
            this.lnk_fileManager.Text = StringTable.FileManagerLinkText();
            this.lnk_fileManager.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnk_fileManager_LinkClicked);
            // 
            // lbxImports
            // 
            this.lbxImports.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.lbxImports.Font = new System.Drawing.Font(StringTable.TahomaFont(), 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lbxImports.HorizontalScrollbar = true;
            this.lbxImports.IntegralHeight = false;
            this.lbxImports.Location = new System.Drawing.Point(32, 328);
            this.lbxImports.Name = StringTable.ImportsListName();
            this.lbxImports.Size = new System.Drawing.Size(552, 66);
            this.lbxImports.TabIndex = 30;
            this.lbxImports.DoubleClick += new System.EventHandler(this.lbxExistingImports_DoubleClick);
            this.lbxImports.SelectedIndexChanged += new System.EventHandler(this.lbxExistingImports_SelectedIndexChanged);
            // 
            // lbl_fileInfo
            // 
            this.lbl_fileInfo.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lbl_fileInfo.Font = new System.Drawing.Font(StringTable.TahomaFont(), 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lbl_fileInfo.Location = new System.Drawing.Point(16, 308);
            this.lbl_fileInfo.Name = StringTable.FileInfoLabelName();
            this.lbl_fileInfo.Size = new System.Drawing.Size(432, 23);
            this.lbl_fileInfo.TabIndex = 29;
            this.lbl_fileInfo.Text = StringTable.FileInfoLabelText();
            this.lbl_fileInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // pnlBrowse
            // 
            this.pnlBrowse.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.pnlBrowse.Controls.Add(this.txtFilePath);
            this.pnlBrowse.Controls.Add(this.lblImportTypeName);
            this.pnlBrowse.Controls.Add(this.btnOpenFile);
            this.pnlBrowse.Controls.Add(this.lnk_existingSettings);
            this.pnlBrowse.Location = new System.Drawing.Point(0, 56);
            this.pnlBrowse.Name = StringTable.BrowsePanelName();
            this.pnlBrowse.Size = new System.Drawing.Size(592, 61);
            this.pnlBrowse.TabIndex = 26;
            // 
            // btnOpenFile
            // 
            this.btnOpenFile.Anchor = (System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right));
            this.btnOpenFile.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnOpenFile.Location = new System.Drawing.Point(509, 23);
            this.btnOpenFile.Name = StringTable.OpenFileButtonName();
            this.btnOpenFile.TabIndex = 27;
            this.btnOpenFile.Text = StringTable.OpenFileButtonText();
            this.btnOpenFile.Click += new System.EventHandler(this.btnOpenFile_Click);
            // 
            // lnk_existingSettings
            // 
            this.lnk_existingSettings.AutoSize = true;
            this.lnk_existingSettings.Location = new System.Drawing.Point(32, 44);
            this.lnk_existingSettings.Name = StringTable.ExistingSettingsLinkName();
            this.lnk_existingSettings.Size = new System.Drawing.Size(72, 17);
            this.lnk_existingSettings.TabIndex = 28;
            this.lnk_existingSettings.TabStop = true;
            this.lnk_existingSettings.Text = StringTable.ExistingSettingsLinkText();
            this.lnk_existingSettings.Visible = false;
            this.lnk_existingSettings.Click += new System.EventHandler(this.lnk_existingSettings_Click);
            // 
            // SettingsEditor
            // 
            this.Controls.Add(this.ContentPanel);
            this.Name = StringTable.ImportControlName();
            this.Size = new System.Drawing.Size(600, 420);
            this.Enter += new System.EventHandler(this.SettingsEditor_Enter);
            this.ContentPanel.ResumeLayout(false);
            this.grbFields.ResumeLayout(false);
            this.pnlBrowse.ResumeLayout(false);
            this.ResumeLayout(false);
        }
        /// <summary>
        /// Appends one filter entry per distinct FileFormat and returns the 1-based position of the
        /// entry whose Code matches the wanted extension, or 0. For formats CSV, XML and a repeated
        /// CSV, two entries are added; a path ending ".xml" gives "XML" and returns 2.
        /// </summary>
        private int ReturnDocumentFilter(StringBuilder fileFilter)
        {
            int fileType = 0;
            int count = 1;
            string extension;

            // With an empty path the selected format's own code is used, which requires the
            // selection to be a FileFormat.
            if (txtFilePath.Text == StringTable.EmptyText())
            {
                extension = ((FileFormat)SelectedFormat).Code;
            }
            else
            {
                string tempExtension = Path.GetExtension(txtFilePath.Text);

                if (tempExtension == null || tempExtension == string.Empty)
                {
                    extension = string.Empty;
                }
                else
                {
                    extension = tempExtension.Substring(1).ToUpper();
                }
            }

            foreach (ReportFormat importType in Profile.Children)
            {
                FileFormat documentSettings = importType as FileFormat;

                // Duplicates are found by searching the filter built so far for the formatted
                // entry, so only the first format with an identical entry counts.
                if (documentSettings != null &&
                    fileFilter.ToString().IndexOf(string.Format(StringTable.FilterFormat(), documentSettings.Extension, documentSettings.Code.ToLower())) == -1)
                {
                    fileFilter.AppendFormat(StringTable.FilterFormat(), documentSettings.Extension, documentSettings.Code.ToLower());

                    if (extension == documentSettings.Code)
                    {
                        fileType = count;
                    }

                    count++;
                }
            }

            return fileType;
        }
        #endregion

        #region Import Settings Management
        /// <summary>
        /// If a stored entry has the same FilePath and FormatKey as the loaded document, its
        /// document is replaced, selected and loaded, and nothing is copied. Otherwise the source
        /// file is copied into the store under a fresh name, overwriting any file there. The new
        /// entry is dated by the copy's last access time, then the list is resorted and redisplayed
        /// with the new entry selected.
        /// </summary>
        private void SaveSettingsStore(string file_path)
        {
            foreach (ListEntry _element in _settings_records)
            {
                if (_element.Profile.FilePath == currentImportSettings.FilePath && _element.Profile.FormatKey == currentImportSettings.FormatKey)
                {
                    _element.Profile = currentImportSettings;
                    SelectListViewElement(_element.Profile.FilePath, _element.Profile.FormatKey);
                    LoadProfile(currentImportSettings);
                    return;
                }
            }

            _tempFilePath = GetNewEntryPath();

            File.Copy(file_path, _tempFilePath, true);

            ListEntry _setting = new ListEntry(currentImportSettings, _tempFilePath, new FileInfo(_tempFilePath).LastAccessTimeUtc);
            _settings_records.Add(_setting);

            _settings_records.Sort(new ModifiedComparer());
            DisplayImports();
            SelectListViewElement(_setting.Profile.FilePath, _setting.Profile.FormatKey);
        }
        /// <summary>
        /// Only entries currently shown in the list box are considered, and the first match wins.
        /// Setting SelectedItem raises SelectedIndexChanged, which runs
        /// GetCurrentConfiguredSettings and so also sets currentImportSettings. With no match
        /// nothing changes.
        /// </summary>
        private void SelectListViewElement(string path, IDocumentLabel importType)
        {
            foreach (ListEntry _element in _settings_records)
            {
                if (_element.Profile.FormatKey == importType && _element.Profile.FilePath == path && lbxImports.Items.Contains(_element))
                {
                    lbxImports.SelectedItem = _element;
                    _tempFilePath = _element.FilePath;
                    LoadProfile(_element.Profile);
                    return;
                }
            }
        }
        /// <summary>
        /// Every file matching the mask in the store directory is loaded as the profile's runtime
        /// type. A file that fails to load is logged and skipped, so one bad file does not empty
        /// the list. Entries are dated by last write time.
        /// </summary>
        public void LoadEntries()
        {
            string[] filesInSettingsStore = Directory.GetFiles(_settingsStoreDirectory, StringTable.SettingsFileMask());
            _settings_records.Clear();

            foreach (string filePath in filesInSettingsStore)
            {
                Document2 importSetting = null;
                try
                {
                    importSetting = Document2.Load(filePath, Profile.GetType());
                }
                catch (Exception e)
                {
                    string message = string.Format(StringTable.CannotLoadSettingsFormat(), filePath);
                    _logger.Error(message, e);
                }
                if (importSetting != null)
                {
                    _settings_records.Add(new ListEntry(importSetting, filePath, new FileInfo(filePath).LastWriteTimeUtc));
                }
            }
            _settings_records.Sort(new ModifiedComparer());
            DisplayImports();
        }
        /// <summary>
        /// Builds a timestamp-based name in the store; if it exists, indexed names 0 to 9 are tried
        /// in turn. If all ten exist the last candidate, index 9, is returned, and
        /// SaveSettingsStore's overwriting copy then replaces it.
        /// </summary>
        public string GetNewEntryPath()
        {
            DateTime now = DateTime.Now;
            string dt = now.ToString(StringTable.TimestampFormat());

            string check_file_name = string.Format(StringTable.SettingsFileNameFormat(), dt, StringTable.SettingsFileExtension());
            string temp_dir = Path.Combine(_settingsStoreDirectory, check_file_name);

            if (!File.Exists(temp_dir))
                return temp_dir;
            else
            {
                for (int i = 0; i < 10; i++)
                {
                    check_file_name = string.Format(StringTable.IndexedSettingsFileNameFormat(), dt, i, StringTable.SettingsFileExtension());
                    temp_dir = Path.Combine(_settingsStoreDirectory, check_file_name);
                    if (!File.Exists(temp_dir))
                        return temp_dir;
                }
            }
            return temp_dir;
        }
        /// <summary>
        /// Rebuilds the list box while keeping the previous selection. An entry whose FilePath
        /// equals lastTitle is also selected, and a later match overrides an earlier one. Each
        /// selection raises SelectedIndexChanged.
        /// </summary>
        private void DisplayImports()
        {
            ListEntry _selected_item = lbxImports.SelectedItem as ListEntry;
            lbxImports.Items.Clear();
            // Padding must be computed before the entries are added, because the list box shows
            // ListEntry.ToString, which reads the pads.
            LayoutMeasurer.Layout(lbxImports.CreateGraphics(), lbxImports.Font, _settings_records);
            foreach (ListEntry _element in _settings_records)
            {
                lbxImports.Items.Add(_element);

                if (_element == _selected_item || _element.Profile.FilePath == lastTitle)
                {
                    lbxImports.SelectedItem = _element;
                }
            }
            // With nothing selected, lastTitle goes into the path box, which runs
            // txtFilePath_TextChanged.
            if (lbxImports.SelectedItem == null && lastTitle != string.Empty)
            {
                txtFilePath.Text = lastTitle;
            }
        }
        /// <summary>
        /// Clears the chosen document first, so deselecting the list leaves nothing for FillProfile
        /// to hand over.
        /// </summary>
        private void GetCurrentConfiguredSettings()
        {
            ListEntry _chosen_item = lbxImports.SelectedItem as ListEntry;
            currentImportSettings = null;
            _tempFilePath = StringTable.EmptyText();

            if (_chosen_item != null && _chosen_item.Profile != null)
            {
                currentImportSettings = _chosen_item.Profile;
                _tempFilePath = _chosen_item.FilePath;
                LoadProfile(currentImportSettings);
            }
        }
        #endregion

        #region Event Handlers
        private void lbxExistingImports_SelectedIndexChanged(object sender, EventArgs e)
        {
            GetCurrentConfiguredSettings();
        }
        /// <summary>
        /// After taking the entry, this presses Next of the list box's grandparent, the parent of
        /// ContentPanel, which the cast expects to be a WizardPage.
        /// </summary>
        private void lbxExistingImports_DoubleClick(object sender, EventArgs e)
        {
            GetCurrentConfiguredSettings();
            ((WizardPage)((ListBox)sender).Parent.Parent).NextButton.PerformClick();
        }
        /// <summary>
        /// Stretches the list down to the file-manager link: with the link's Top at 401 and the
        /// list's Top at 328, the height becomes 73.
        /// </summary>
        private void ContentPanel_Resize(object sender, EventArgs e)
        {
            lbxImports.Size = new Size(lbxImports.Width, lnk_fileManager.Top - lbxImports.Top);
        }
        /// <summary>
        /// Loads a settings file the user picks. On failure the error is logged and shown and
        /// nothing else changes. On success the document takes the current path when the box is not
        /// empty and its Groups are reset to an empty list. It is then loaded into the controls and
        /// stored through SaveSettingsStore.
        /// </summary>
        private void lnk_fileManager_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            using (OpenFileDialog ofd = new OpenFileDialog())
            {
                ofd.Filter = string.Format(StringTable.SettingsFilesFilterFormat(), StringTable.SettingsFileExtension());
                ofd.InitialDirectory = _settingsStoreDirectory;
                ofd.Title = StringTable.SelectSettingsFileTitle();
                ofd.RestoreDirectory = true;
                ofd.Multiselect = false;

                if (ofd.ShowDialog() == DialogResult.OK)
                {
                    string filePath = ofd.FileName;
                    try
                    {
                        currentImportSettings = Document2.Load(filePath, Profile.GetType());
                    }
                    catch (Exception ex)
                    {
                        string message = string.Format(StringTable.CannotImportSettingsFormat(), filePath);
                        _logger.Error(message, ex);
                        MessageDisplay.LogAndShowError(this, message, ex);
                        return;
                    }

                    if (txtFilePath.Text.Length != 0)
                    {
                        currentImportSettings.FilePath = txtFilePath.Text;
                    }

                    currentImportSettings.Groups = new ArrayList();
                    LoadProfile(currentImportSettings);
                    SaveSettingsStore(filePath);
                }
            }
        }
        /// <summary>
        /// Process.Start hands the editor's Label to the shell, which opens it with its associated
        /// program.
        /// </summary>
        private void lnk_existingSettings_Click(object sender, EventArgs e)
        {
            if (Host != null && Host.Editor != null && !string.IsNullOrEmpty(Host.Editor.Label))
            {
                Process.Start(Host.Editor.Label);
            }
        }
        #endregion

        #region List Entries
        /// <summary>
        /// Pads the first two tab-separated columns of each entry's text with repeats of a pad
        /// string so columns line up in the list box's font. Layout stores graphics and font in
        /// static fields that Measure then reads.
        /// </summary>
        private class LayoutMeasurer
        {
            private static Graphics _graphics;
            private static Font _font;

            /// <summary>
            /// The pads are reset to 1 first, so every entry is measured with the same minimum
            /// padding. The first pass finds the widest column counts; an empty list keeps both
            /// maxima at 1.
            /// </summary>
            public static void Layout(Graphics graphics, Font font, IList entries)
            {
                _graphics = graphics;
                _font = font;
                int maxLeft = 1;
                int maxRight = 1;
                int leftCount = 1;
                int rightCount = 1;

                foreach (ListEntry entry in entries)
                {
                    entry.LeftPad = 1;
                    entry.RightPad = 1;
                }

                foreach (object item in entries)
                {
                    Measure((ListEntry)item, ref leftCount, ref rightCount);
                    if (leftCount > maxLeft)
                    {
                        maxLeft = leftCount;
                    }
                    if (rightCount > maxRight)
                    {
                        maxRight = rightCount;
                    }
                }

                // The counts were overwritten by the last entry, so each entry is measured again:
                // with maxLeft 5 and its own leftCount 3, LeftPad becomes 3.
                foreach (ListEntry entry in entries)
                {
                    Measure(entry, ref leftCount, ref rightCount);
                    entry.LeftPad = maxLeft - leftCount + 1;
                    entry.RightPad = maxRight - rightCount + 1;
                }
            }

            /// <summary>
            /// Measures the pixel widths of the text before the first tab and between the first and
            /// second tab. Each width is divided by the pad string's width, rounded up to a whole
            /// pixel, and the quotient is rounded up to whole pad units: 95 pixels over a 10-pixel
            /// pad gives 10.
            /// </summary>
            private static void Measure(ListEntry entry, ref int leftCount, ref int rightCount)
            {
                string text = entry.ToString();
                int firstTab = text.IndexOf('\t');
                int secondTab = text.IndexOf('\t', firstTab + 1);
                string leftPart = text.Substring(0, firstTab);
                string middlePart = text.Substring(firstTab + 1, secondTab - firstTab - 1);

                StringFormat format = new StringFormat();
                CharacterRange[] ranges = new CharacterRange[] { new CharacterRange(0, leftPart.Length) };
                format.SetMeasurableCharacterRanges(ranges);
                RectangleF layoutRect = new RectangleF(new PointF(0f, 0f), _graphics.MeasureString(leftPart, _font));
                RectangleF bounds = _graphics.MeasureCharacterRanges(leftPart, _font, layoutRect, format)[0].GetBounds(_graphics);
                float leftWidth = bounds.Width;

                ranges[0] = new CharacterRange(0, middlePart.Length);
                format.SetMeasurableCharacterRanges(ranges);
                layoutRect = new RectangleF(new PointF(0f, 0f), _graphics.MeasureString(middlePart, _font));
                bounds = _graphics.MeasureCharacterRanges(middlePart, _font, layoutRect, format)[0].GetBounds(_graphics);
                float middleWidth = bounds.Width;

                SizeF padSize = _graphics.MeasureString(StringTable.CachedString785(), _font);
                float padWidth = (int)Math.Ceiling((double)padSize.Width);
                leftCount = (int)Math.Ceiling((double)(leftWidth / padWidth));
                rightCount = (int)Math.Ceiling((double)(middleWidth / padWidth));
            }
        }

        /// <summary>
        /// Pairs a stored settings document with its store file, a timestamp for sorting and the
        /// pads set by LayoutMeasurer.
        /// </summary>
        public class ListEntry
        {
            internal string FilePath;
            internal Document2 Profile;
            public const string SettingsFileSuffix = ".import.settings.xml";
            /// <summary>
            /// Kept at construction time when the two-argument constructor is used.
            /// </summary>
            internal DateTime LastModified = DateTime.Now;
            internal int LeftPad = 1;
            internal int RightPad = 1;

            public ListEntry(Document2 profile, string filePath)
            {
                Profile = profile;
                FilePath = filePath;
            }

            public ListEntry(Document2 profile, string filePath, DateTime lastModified)
            {
                Profile = profile;
                FilePath = filePath;
                LastModified = lastModified;
            }

            /// <summary>
            /// With at least two tabs, the first tab becomes LeftPad copies and the second RightPad
            /// copies of the pad string; later tabs stay. With pads 2 and 1, "A\tB\tC" becomes A,
            /// pad, pad, B, pad, C. With fewer than two tabs the text is returned as it is.
            /// </summary>
            public override string ToString()
            {
                string text = Profile.FormattedText;
                int firstTab = text.IndexOf('\t');
                int secondTab = text.IndexOf('\t', firstTab + 1);
                if (secondTab != -1)
                {
                    StringBuilder builder = new StringBuilder(text.Substring(0, firstTab));
                    for (int i = 0; i < LeftPad; i++)
                    {
                        builder.Append(StringTable.CachedString785());
                    }
                    builder.Append(text.Substring(firstTab + 1, secondTab - firstTab - 1));
                    for (int i = 0; i < RightPad; i++)
                    {
                        builder.Append(StringTable.CachedString785());
                    }
                    builder.Append(text.Substring(secondTab + 1));
                    return builder.ToString();
                }
                return text;
            }
        }

        /// <summary>
        /// Returns the sign of y's ticks minus x's, which sorts descending: x at 10:00 and y at
        /// 11:00 give +1, placing x after y. Equal times give 0.
        /// </summary>
        private class ModifiedComparer : IComparer
        {
            public int Compare(object x, object y)
            {
                ListEntry first = (ListEntry)x;
                return Math.Sign(((ListEntry)y).LastModified.Ticks - first.LastModified.Ticks);
            }
        }
        #endregion
    }
}
