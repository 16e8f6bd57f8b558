/*
 * Gathers the import settings: a file path, a file type and three option checkboxes, which are
 * exposed through read-only properties. The list of file types comes from PossibleFileTypes;
 * setting it refills the combo box and selects the first entry. Browsing opens a file dialog whose
 * filters are built from that list, with the filter matching the current path's extension
 * preselected. The dialog opens when the control is entered or the link is clicked. Any change to
 * the path text reselects the file type by extension.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Text;
using System.IO;

namespace GALRIRIX.Merger{
public class ImportSource : System.Windows.Forms.UserControl, IImportSource	{
		private System.Windows.Forms.LinkLabel linkFileChoiser;
		private System.Windows.Forms.Label lFilePath;
		private System.Windows.Forms.TextBox txtFilePath;
		private System.Windows.Forms.CheckBox cboxVerboseOutput;
		private System.Windows.Forms.CheckBox cboxDoNotCheckDuplicates;
		private System.Windows.Forms.CheckBox cboxDoNotNoteImportSource;
		private System.Windows.Forms.Label lFileType;
		private System.Windows.Forms.ComboBox cboxFileType;
		/// <summary>
		/// Backs the combo box and all extension matching. The constructor fills it before any
		/// browse or text change can happen.
		/// </summary>
		private ImportFileTypeSpecification[] mp_PossibleFileTypes;
	public string FileName { get { 	return txtFilePath.Text; } }
	public bool VerboseOutput { get { 	return cboxVerboseOutput.Checked; } }
	public bool DoNotCheckDuplicates { get { 	return cboxDoNotCheckDuplicates.Checked; } }
	public bool DoNotNoteImportSource { get { 	return cboxDoNotNoteImportSource.Checked; } }
	public int FileType {
			get{
				// This needs a selected item; with an empty list none exists and item would be
				// null.
				ImportFileTypeSpecification	item = (ImportFileTypeSpecification)cboxFileType.SelectedItem;
				return item.Tag;
			}
		}
	public ImportFileTypeSpecification[] PossibleFileTypes {
		set { 
			mp_PossibleFileTypes = value;
			// The combo box is refilled at once, so a new list replaces the old choices and the
			// old selection.
			ResetPossibleFileTypes();
		}
	}
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

	public ImportSource()
	{
		// Required for Windows Form Designer support
		InitializeComponent();

		// Default types are CSV with Tag 1 and XML with Tag 2. ResetPossibleFileTypes selects CSV
		// because it comes first.
		PossibleFileTypes = new ImportFileTypeSpecification[] {
																	new ImportFileTypeSpecification( 
																		1,
																		"Файл со значениями, разделёнными в строке запятыми (CSV)",
																		"CSV",
																		"CSV (*.csv)" ),
																	new ImportFileTypeSpecification( 
																		2,
																		"XML-файл (XML)",
																		"XML",
																		"XML (*.xml)" )
																	};
	}

	private void ResetPossibleFileTypes()		
	{
		// Clearing also drops the selection, so the null check below becomes true for the first
		// added item only.
		cboxFileType.Items.Clear();

		foreach( ImportFileTypeSpecification ft in mp_PossibleFileTypes )
		{
			cboxFileType.Items.Add( ft );
			if( cboxFileType.SelectedItem == null )
					cboxFileType.SelectedItem = ft;
		}
	}

	protected override void Dispose( bool disposing )
	{
		if( disposing )
		{
			if(components != null)
			{
				components.Dispose();
			}
		}
		base.Dispose( disposing );
	}

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.linkFileChoiser = new System.Windows.Forms.LinkLabel();
			this.lFilePath = new System.Windows.Forms.Label();
			this.txtFilePath = new System.Windows.Forms.TextBox();
			this.cboxVerboseOutput = new System.Windows.Forms.CheckBox();
			this.cboxDoNotCheckDuplicates = new System.Windows.Forms.CheckBox();
			this.cboxDoNotNoteImportSource = new System.Windows.Forms.CheckBox();
			this.lFileType = new System.Windows.Forms.Label();
			this.cboxFileType = new System.Windows.Forms.ComboBox();
			this.SuspendLayout();
			// 
			// linkFileChoiser
			// 
			this.linkFileChoiser.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.linkFileChoiser.AutoSize = true;
			this.linkFileChoiser.Location = new System.Drawing.Point(384, 80);
			this.linkFileChoiser.Name = "linkFileChoiser";
			this.linkFileChoiser.Size = new System.Drawing.Size(56, 16);
			this.linkFileChoiser.TabIndex = 20;
			this.linkFileChoiser.TabStop = true;
			this.linkFileChoiser.Text = "Выбрать…";
			this.linkFileChoiser.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linkFileChoiser_click);
			// 
			// lFilePath
			// 
			this.lFilePath.AutoSize = true;
			this.lFilePath.Location = new System.Drawing.Point(24, 64);
			this.lFilePath.Name = "lFilePath";
			this.lFilePath.Size = new System.Drawing.Size(161, 16);
			this.lFilePath.TabIndex = 19;
			this.lFilePath.Text = "Выберите файл для импорта:";
			// 
			// txtFilePath
			// 
			this.txtFilePath.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.txtFilePath.Location = new System.Drawing.Point(40, 80);
			this.txtFilePath.Name = "txtFilePath";
			this.txtFilePath.Size = new System.Drawing.Size(336, 20);
			this.txtFilePath.TabIndex = 18;
			this.txtFilePath.Text = "";
			this.txtFilePath.TextChanged += new System.EventHandler(this.txtFilePath_change);
			// 
			// cboxVerboseOutput
			// 
			this.cboxVerboseOutput.Location = new System.Drawing.Point(40, 216);
			this.cboxVerboseOutput.Name = "cboxVerboseOutput";
			this.cboxVerboseOutput.Size = new System.Drawing.Size(432, 24);
			this.cboxVerboseOutput.TabIndex = 21;
			this.cboxVerboseOutput.Text = "Показывать в журнале импорта подробную информацю на каждый элемент";
			// 
			// cboxDoNotCheckDuplicates
			// 
			this.cboxDoNotCheckDuplicates.Location = new System.Drawing.Point(40, 192);
			this.cboxDoNotCheckDuplicates.Name = "cboxDoNotCheckDuplicates";
			this.cboxDoNotCheckDuplicates.Size = new System.Drawing.Size(312, 24);
			this.cboxDoNotCheckDuplicates.TabIndex = 22;
			this.cboxDoNotCheckDuplicates.Text = "Не контроллировать конфликты — импортировать всё";
			// 
			// cboxDoNotNoteImportSource
			// 
			this.cboxDoNotNoteImportSource.Location = new System.Drawing.Point(40, 240);
			this.cboxDoNotNoteImportSource.Name = "cboxDoNotNoteImportSource";
			this.cboxDoNotNoteImportSource.Size = new System.Drawing.Size(376, 24);
			this.cboxDoNotNoteImportSource.TabIndex = 23;
			this.cboxDoNotNoteImportSource.Text = "Не записывать в примечания информацию об источнике импорта";
			// 
			// lFileType
			// 
			this.lFileType.Location = new System.Drawing.Point(24, 112);
			this.lFileType.Name = "lFileType";
			this.lFileType.Size = new System.Drawing.Size(161, 16);
			this.lFileType.TabIndex = 24;
			this.lFileType.Text = "Тип файла:";
			// 
			// cboxFileType
			// 
			this.cboxFileType.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.cboxFileType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboxFileType.Location = new System.Drawing.Point(40, 136);
			this.cboxFileType.Name = "cboxFileType";
			this.cboxFileType.Size = new System.Drawing.Size(400, 21);
			this.cboxFileType.TabIndex = 25;
			// 
			// ImportSource
			// 
			this.Controls.Add(this.cboxFileType);
			this.Controls.Add(this.lFileType);
			this.Controls.Add(this.cboxDoNotNoteImportSource);
			this.Controls.Add(this.cboxDoNotCheckDuplicates);
			this.Controls.Add(this.cboxVerboseOutput);
			this.Controls.Add(this.linkFileChoiser);
			this.Controls.Add(this.lFilePath);
			this.Controls.Add(this.txtFilePath);
			this.Name = "ImportSource";
			this.Size = new System.Drawing.Size(488, 336);
			this.Enter += new System.EventHandler(this.ImportSource_Enter);
			this.ResumeLayout(false);

		}
		#endregion

	public void BrowseFileName(){
		OpenFileDialog openFileDialog = new OpenFileDialog();

		// формируем строку с фильтрами
		StringBuilder filterString = new StringBuilder();
		// The types are appended as "label|*.ext|" pairs. The returned value is the 1-based index
		// of the type matching the current extension, or 0 if none matches.
		int	defaultFilterIndex = AppendFilterString(filterString);

		// "All files" goes last with no trailing bar, which closes the pipe-separated filter
		// string. Its index is one past the type count and is never the default.
		filterString.Append( "Все файлы|*.*" );

		openFileDialog.Filter = filterString.ToString();
		openFileDialog.FilterIndex = defaultFilterIndex;

		// An empty path, or one with invalid path characters, falls back to the Personal folder;
		// otherwise the dialog opens in the directory of the typed path.
		openFileDialog.InitialDirectory = 
			(txtFilePath.Text == "" || txtFilePath.Text.IndexOfAny( Path.GetInvalidPathChars() ) >= 0) ?
			Environment.GetFolderPath( Environment.SpecialFolder.Personal ) :
			Path.GetDirectoryName( txtFilePath.Text );
		openFileDialog.Title = "Открыть файл";
		openFileDialog.RestoreDirectory = true;
		openFileDialog.Multiselect = false;

		
		// The text changes only on OK, and that change fires txtFilePath_change, which syncs the
		// file type.
		if( openFileDialog.ShowDialog( this ) == DialogResult.OK )
			txtFilePath.Text = openFileDialog.FileName;
	}

	/// <summary>
	/// Собирает строку с масками и возвращает индекс маски по умолчванию
	/// </summary>
	private int AppendFilterString( StringBuilder FilterString )
	{
		int	defaultFilterIndex = 0;
		// Filter indexes are 1-based. Example: path "data.xml" gives "XML"; CSV is index 1 and XML
		// index 2, so 2 is returned.
		int	currentFilterIndex = 1;

		// Extensions are stored uppercase, so uppercasing here makes the match case-insensitive.
		// The guard keeps invalid characters away from Path.GetExtension.
		string fileExt = ( txtFilePath.Text == "" || txtFilePath.Text.IndexOfAny( Path.GetInvalidPathChars() ) >= 0 ) ? "" : Path.GetExtension( txtFilePath.Text ).TrimStart('.').ToUpper();

		foreach( ImportFileTypeSpecification ft in mp_PossibleFileTypes ){
			FilterString.AppendFormat(
				"{0}|*.{1}|",
				ft.DialogString,
				ft.Extension.ToLower()
				);

			// With duplicate extensions a later match overwrites an earlier one, so the last one
			// wins.
			if( fileExt == ft.Extension )
				defaultFilterIndex = currentFilterIndex;

			currentFilterIndex ++;
		}

		return defaultFilterIndex;
	}

	/// <summary>
	/// The file dialog opens every time the control receives focus.
	/// </summary>
	private void ImportSource_Enter(object sender, System.EventArgs e)
	{
		BrowseFileName();
	}

	// Клик на ссылку
	private void linkFileChoiser_click(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
	{
		BrowseFileName();
	}

	// Смена текста в поле имени файла
	private void txtFilePath_change(object sender, System.EventArgs e)
	{
		// Derived the same way as in AppendFilterString. If no type matches, the current selection
		// stays unchanged.
		string fileExt = ( txtFilePath.Text == "" || txtFilePath.Text.IndexOfAny( Path.GetInvalidPathChars() ) >= 0 ) ? "" : Path.GetExtension( txtFilePath.Text ).TrimStart('.').ToUpper();

		foreach( ImportFileTypeSpecification ft in mp_PossibleFileTypes ){
			if( fileExt == ft.Extension ){
				cboxFileType.SelectedItem = ft;
				// Stops at the first match, so with duplicate extensions the first one wins here.
				break;
			}
		}
	}
}

/// <summary>
/// Describes one selectable file type: Tag is what FileType returns, Description is the combo box
/// text (through ToString), and DialogString is the file dialog's filter label.
/// </summary>
public class ImportFileTypeSpecification
{
	public int Tag;
	public string Description;
	public string Extension;
	public string DialogString;

	public ImportFileTypeSpecification( int Tag, string Description, string Extension, string DialogString )
	{
		this.Tag = Tag;
		this.Description = Description;
		// Stored uppercase once so every comparison against the uppercased file extensions
		// matches.
		this.Extension = Extension.ToUpper();
		this.DialogString = DialogString;
	}

	public override string ToString()
	{
		return Description;
	}
}
}
