/*
 * A panel for choosing a file path, by typing or through an open-file dialog, together with a
 * FileType from a drop-down and three check boxes that the getters expose. The type list starts
 * with two built-in types and can be replaced through SetFileTypes, which refills the drop-down
 * and selects the first type. Typing or browsing a path selects the type whose Extension matches
 * the path's upper-cased extension. The dialog's filter is built from the same list, with the
 * matching type preselected. Entering the panel opens the file dialog.
 */
namespace App.Forms3 {
    using App.Access;
    using App.Resources;
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;
    using System.Text;
    using System.IO;

    /// <summary>
    /// Summary description for IO control.
    /// </summary>
    public class FileSelectionPanel : UserControl, IListState  {
        private System.ComponentModel.Container components = null;
        private System.Windows.Forms.LinkLabel browseLink;
        private System.Windows.Forms.Label pathLabel;
        private System.Windows.Forms.TextBox pathTextBox;
        private CheckBox firstOptionCheckBox;
        private CheckBox secondOptionCheckBox;
        private CheckBox thirdOptionCheckBox;
        private Label fileTypeLabel;
        private ComboBox fileTypeComboBox;
        private FileType[] fileTypes;

        #region Public properties

        #region FilePath

        [System.Runtime.CompilerServices.SpecialName]
        public string FilePath() {
            return pathTextBox.Text;
        }

        #endregion
        #region FirstOptionChecked

        [System.Runtime.CompilerServices.SpecialName]
        public bool FirstOptionChecked() {
            return firstOptionCheckBox.Checked;
        }

        #endregion
        #region SecondOptionChecked

        [System.Runtime.CompilerServices.SpecialName]
        public bool SecondOptionChecked() {
            return secondOptionCheckBox.Checked;
        }
        
        #endregion
        #region ThirdOptionChecked

        [System.Runtime.CompilerServices.SpecialName]
        public bool ThirdOptionChecked() {
            return thirdOptionCheckBox.Checked;
        }

        #endregion
        #region SelectedFileTypeId
        
        [System.Runtime.CompilerServices.SpecialName]
        public int SelectedFileTypeId() {
            // FillFileTypes selects the first type, so a selection exists once the list holds at
            // least one type.
            return ((FileType)fileTypeComboBox.SelectedItem).Id;
        }

        #endregion
        #region SetFileTypes

        [System.Runtime.CompilerServices.SpecialName]
        public void SetFileTypes(FileType[] types) {
            fileTypes = types;
            // Refills the drop-down, and the selection resets to the first of the new types.
            this.FillFileTypes();
        }

        #endregion
        #endregion
        #region Public Constructor,

        public FileSelectionPanel() {
			InitializeComponent();
            // Two default types with Ids 1 and 2 are installed right after the controls exist,
            // because FillFileTypes uses fileTypeComboBox.
            this.SetFileTypes(new FileType[] { 
                new FileType(1, StringTable.dNy(), StringTable.dNZ(), StringTable.dNz()), 
                new FileType(2, StringTable.dnA(), StringTable.dna(), StringTable.dnB()) 
                              });
		}

        #endregion

        #region Public Methods,

        private void FillFileTypes() {
            fileTypeComboBox.Items.Clear();
            foreach (FileType fileType in fileTypes) {
                fileTypeComboBox.Items.Add(fileType);
                // After Items.Clear nothing is selected, so the first type added becomes the
                // selection and later ones leave it unchanged.
                if (fileTypeComboBox.SelectedItem == null)
                    fileTypeComboBox.SelectedItem = fileType;
            }
        }

        protected override void Dispose( bool disposing ) {
            if (disposing && components != null)
                components.Dispose();
            base.Dispose( disposing );
        }

        #endregion
        #region Private

		private void InitializeComponent() {
			browseLink = new LinkLabel();
			pathLabel = new Label();
			pathTextBox = new TextBox();
			firstOptionCheckBox = new CheckBox();
			secondOptionCheckBox = new CheckBox();
			thirdOptionCheckBox = new CheckBox();
			fileTypeLabel = new Label();
			fileTypeComboBox = new ComboBox();

			this.SuspendLayout();

			browseLink.Anchor = ((AnchorStyles.Top | AnchorStyles.Right));
			browseLink.AutoSize = true;
			browseLink.Location = new Point(384, 80);
			browseLink.Name = StringTable.dnb();
			browseLink.Size = new Size(56, 16);
			browseLink.TabIndex = 20;
			browseLink.TabStop = true;
			browseLink.Text = StringTable.BOo();
			browseLink.LinkClicked += new LinkLabelLinkClickedEventHandler(this.OnBrowseLinkClicked);
			pathLabel.AutoSize = true;
			pathLabel.Location = new Point(24, 64);
			pathLabel.Name = StringTable.BSp();
			pathLabel.Size = new Size(161, 16);
			pathLabel.TabIndex = 19;
			pathLabel.Text = StringTable.BSQ();
			pathTextBox.Anchor = ((AnchorStyles.Top | AnchorStyles.Left) 
						| AnchorStyles.Right);
			pathTextBox.Location = new Point(40, 80);
			pathTextBox.Name = StringTable.BSq();
			pathTextBox.Size = new Size(336, 20);
			pathTextBox.TabIndex = 18;
			pathTextBox.Text = StringTable.ao();
			pathTextBox.TextChanged += new EventHandler(this.OnPathChanged);
			firstOptionCheckBox.Location = new Point(40, 216);
			firstOptionCheckBox.Name = StringTable.dnC();
			firstOptionCheckBox.Size = new Size(432, 24);
			firstOptionCheckBox.TabIndex = 21;
			firstOptionCheckBox.Text = StringTable.dnc();
			secondOptionCheckBox.Location = new Point(40, 192);
			secondOptionCheckBox.Name = StringTable.dnD();
			secondOptionCheckBox.Size = new Size(312, 24);
			secondOptionCheckBox.TabIndex = 22;
			secondOptionCheckBox.Text = StringTable.BSI();
			thirdOptionCheckBox.Location = new Point(40, 240);
			thirdOptionCheckBox.Name = StringTable.dnd();
			thirdOptionCheckBox.Size = new Size(376, 24);
			thirdOptionCheckBox.TabIndex = 23;
			thirdOptionCheckBox.Text = StringTable.BSJ();
			fileTypeLabel.Location = new Point(24, 112);
			fileTypeLabel.Name = StringTable.dnE();
			fileTypeLabel.Size = new Size(161, 16);
			fileTypeLabel.TabIndex = 24;
			fileTypeLabel.Text = StringTable.dne();
			fileTypeComboBox.Anchor = ((AnchorStyles.Top | AnchorStyles.Left)
						| AnchorStyles.Right);
			fileTypeComboBox.DropDownStyle = ComboBoxStyle.DropDownList;
			fileTypeComboBox.Location = new Point(40, 136);
			fileTypeComboBox.Name = StringTable.dnF();
			fileTypeComboBox.Size = new Size(400, 21);
			fileTypeComboBox.TabIndex = 25;
			this.Controls.Add(fileTypeComboBox);
			this.Controls.Add(fileTypeLabel);
			this.Controls.Add(thirdOptionCheckBox);
			this.Controls.Add(secondOptionCheckBox);
			this.Controls.Add(firstOptionCheckBox);
			this.Controls.Add(browseLink);
			this.Controls.Add(pathLabel);
			this.Controls.Add(pathTextBox);
			this.Name = StringTable.dnf();
			this.Size = new Size(488, 336);
			this.Enter += new EventHandler(this.OnEnter);

			this.ResumeLayout(false);
		}

        public void BrowseForFile() {
            OpenFileDialog oofd = new OpenFileDialog();
            StringBuilder sb = new StringBuilder();
            // BuildFilter writes one entry per type and returns the 1-based index of the type that
            // matches the current path, or 0; Bsa is then appended as the last entry.
            int filterIndex = this.BuildFilter(sb);
            sb.Append(StringTable.Bsa());

            oofd.Filter = sb.ToString();
            oofd.FilterIndex = filterIndex;
            // Starts in the folder of the current path, or in the Personal folder when the path
            // equals StringTable.ao() or holds a character not allowed in a path.
            oofd.InitialDirectory = pathTextBox.Text == StringTable.ao() || pathTextBox.Text.IndexOfAny(Path.GetInvalidPathChars()) >= 0 ? Environment.GetFolderPath(Environment.SpecialFolder.Personal) : Path.GetDirectoryName(pathTextBox.Text);
            oofd.Title = StringTable.BsB() ;
            oofd.RestoreDirectory = true;
            oofd.Multiselect = false;

            if (oofd.ShowDialog(this) == DialogResult.OK) {
                // Setting the text raises TextChanged, so OnPathChanged also updates the selected
                // type.
                pathTextBox.Text = oofd.FileName;
            }
        }

		/// <summary>
		/// Построить фильтр типов файлов и найти индекс текущего типа
		/// </summary>
        private int BuildFilter(StringBuilder filter) {
            int selectedIndex = 0;
            int index = 1;
            // The path's extension is upper-cased without its dot to match FileType.Extension; a
            // path equal to StringTable.ao() or one holding invalid path characters yields
            // StringTable.ao() without calling Path.GetExtension.
            string extension = pathTextBox.Text == StringTable.ao() || pathTextBox.Text.IndexOfAny(Path.GetInvalidPathChars()) >= 0 ? StringTable.ao() : Path.GetExtension(pathTextBox.Text).TrimStart('.').ToUpper();
            foreach (FileType fileType in fileTypes) {
                // The extension is lower-cased for the dialog pattern, while matching uses the
                // upper-cased form.
                filter.AppendFormat(StringTable.Bsb(), fileType.Description, fileType.Extension.ToLower());
                // For example, a path ending in .Xml gives XML, which matches a type created with
                // extension xml; if that is the second type, the dialog opens on filter 2.
                if (extension == fileType.Extension)
                    selectedIndex = index;
                index++;
            }
            return selectedIndex;
        }

        private void OnEnter(object sender, EventArgs e) {
            // The dialog opens every time the panel receives focus, as well as from the browse
            // link.
            this.BrowseForFile();
        }

		/// <summary>
		/// Ссылка кликнута
		/// </summary>
        private void OnBrowseLinkClicked(object sender, LinkLabelLinkClickedEventArgs e) {
            this.BrowseForFile();
        }

		/// <summary>
		/// Текст изменился
		/// </summary>
        private void OnPathChanged(object sender, EventArgs e) {
            // Uses the same extension rule as BuildFilter; when no type matches, the current
            // selection is left unchanged.
            string extension = pathTextBox.Text == StringTable.ao() || pathTextBox.Text.IndexOfAny(Path.GetInvalidPathChars()) >= 0 ? StringTable.ao() : Path.GetExtension(pathTextBox.Text).TrimStart('.').ToUpper();
            foreach (FileType fileType in fileTypes) {
                if (extension == fileType.Extension) {
                    fileTypeComboBox.SelectedItem = fileType;
                    return;
                }
            }
            return;
        }

        #endregion
    }
}
