/*
 * A user control that gathers import settings: the file path, a file type chosen from a combo box,
 * and three option check boxes read through properties. The list of types comes from
 * PossibleFileTypes, whose setter refills the combo box and preselects its first entry. The file
 * dialog opens when the control is entered or the link is clicked. Its filter lists each type and
 * preselects the one matching the current extension. Every change to the path text reselects the
 * type whose extension matches.
 */
#region Using directives

using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using Xceed.Grid;
using System.IO;

#endregion

namespace GALRIRIX.Merger

{
    public class ImportSource : System.Windows.Forms.UserControl, IImportSource

    {
        private System.ComponentModel.Container components = null;
		
		#region Интерфейс элемента управления

        private System.Windows.Forms.LinkLabel linkFileChoiser;
        private System.Windows.Forms.Label lFilePath;
        private System.Windows.Forms.TextBox txtFilePath;
        private System.Windows.Forms.CheckBox cboxVerboseOutput;
        private System.Windows.Forms.CheckBox cboxDoNotCheckDuplicates;
        private System.Windows.Forms.CheckBox cboxDoNotNoteImportSource;
		
		/// <summary>
		/// Имя файла, из которого выполняется импорт
		/// </summary>
		public string FileName
		{
			get
			{
				// Returned as typed; nothing here checks that the file exists.
				return this.txtFilePath.Text;
			}
		}
		/// <summary>
		/// Максимально подробный лог
		/// </summary>
		public bool VerboseOutput
		{
			get
			{
				return this.cboxVerboseOutput.Checked;
			}
		}
		/// <summary>
		/// Важно не проверять импортируемое на конфликты
		/// </summary>
		public bool DoNotCheckDuplicates
		{
			get
			{
				return this.cboxDoNotCheckDuplicates.Checked;
			}
		}
		/// <summary>
		/// Не нужно заносить в замечания информацию о том откуда они пришли
		/// </summary>
		public bool DoNotNoteImportSource
		{
			get
			{
				return this.cboxDoNotNoteImportSource.Checked;
			}
		}

		

        private System.Windows.Forms.Label lFileType;
        private System.Windows.Forms.ComboBox cboxFileType;
        /// <summary>
        /// Какой парсер использовать
        /// </summary>
        public int FileType
        {
            get
            {
                // With no types listed SelectedItem is null, so reading Tag throws
                // NullReferenceException.
                return ((ImportFileTypeSpecification)this.cboxFileType.SelectedItem).Tag;
            }
        }

        private ImportFileTypeSpecification[] possibleFileTypes;

        /// <summary>
        /// Сюда записать которые можно выбирать
        /// </summary>
        public ImportFileTypeSpecification[] PossibleFileTypes
        {
            // There is no getter; every assignment replaces the array and rebuilds the combo box
            // at once.
            set
            {
                this.possibleFileTypes = value;
                FillFileTypes();
            }
        }

        public ImportSource()
        {
            InitializeComponent();


            // Going through the property fills the combo box, so CSV, tag 1, starts selected.
            PossibleFileTypes = new ImportFileTypeSpecification[] 
				      {
						  new ImportFileTypeSpecification(
                          1, 
						  "Файл со значениями, разделёнными в строке запятыми (CSV)", 
						  "CSV", 
						  "CSV (*.csv)"),
						  new ImportFileTypeSpecification(
                          2,
						  "XML-файл (XML)",
						  "XML",
						  "XML (*.xml)")
						  };

        }
        /// <summary>
        /// Заполнить список типов файлов в соответствии со PossibleFileTypes
        /// </summary>
        private void FillFileTypes()
        {
            // After Clear the selection is null, so the check below picks only the first type
            // added, and repeated assignments add no duplicates.
            cboxFileType.Items.Clear();
            foreach (ImportFileTypeSpecification ft in this.possibleFileTypes)
            {
                cboxFileType.Items.Add(ft); // Рисовать как ImportFileTypeSpecification сам умеет
                if (cboxFileType.SelectedItem == null)
                {
                    cboxFileType.SelectedItem = ft;
                }
            }
        }

		#endregion


		#region	Кураторство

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

		#endregion

		#region Windows Form Designer generated code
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
            this.linkFileChoiser.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linkFileChoiser_LinkClicked);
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
            this.txtFilePath.TextChanged += new System.EventHandler(this.OnChanged);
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
            // ImportSourceControl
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
            this.Enter += new System.EventHandler(this.ImportSourceControl_Enter);
            this.ResumeLayout(false);
        }
		#endregion
		
		#region	Самообслуживание

        /// <summary>
        /// Запуск диалога выбора файла
        /// </summary>
        public void BrowseFileName()
        {
            OpenFileDialog openFileDialog = new OpenFileDialog();
            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            // n is the 1-based position of the type matching the current extension, or 0 if none
            // matches.
            int n = AppendDialogFilter(sb);
            sb.Append("Все файлы|*.*");
            openFileDialog.Filter = sb.ToString();
            // Example: path "list.xml" with the default types builds "CSV (*.csv)|*.csv|XML
            // (*.xml)|*.xml|Все файлы|*.*", and n is 2, preselecting XML.
            openFileDialog.FilterIndex = n;
            // An empty path, or one containing characters from Path.GetInvalidPathChars, is not
            // split; the Personal folder is used instead.
            openFileDialog.InitialDirectory = this.txtFilePath.Text == "" || this.txtFilePath.Text.IndexOfAny(Path.GetInvalidPathChars()) >= 0 ? Environment.GetFolderPath(Environment.SpecialFolder.Personal) : Path.GetDirectoryName(this.txtFilePath.Text);
            openFileDialog.Title = "Открыть файл";
            openFileDialog.RestoreDirectory = true;
            openFileDialog.Multiselect = false;
            // Cancelling leaves the path, and so the selected type, unchanged.
            if (openFileDialog.ShowDialog(this) == DialogResult.OK)
            {
                // Тип файла определяется по имени файла при каждом его изменении
                this.txtFilePath.Text = openFileDialog.FileName;
            }
        }
        /// <summary>
        /// Подготовка строки фильтра по расширениям для диалога открытия файла. 
        /// </summary>
        /// <param name="b">Строка фильтра, к которой добавляются типы файлов</param>
        /// <returns>Номер элемента строки, выбранного по умолчанию</returns>
        int AppendDialogFilter(System.Text.StringBuilder b)
        {
            int n = 0;
            int i = 1;
            // The extension is upper-cased and stripped of its dot because each type's Extension
            // was upper-cased by its constructor.
            string currentExtension = this.txtFilePath.Text == "" || this.txtFilePath.Text.IndexOfAny(Path.GetInvalidPathChars()) >= 0 ? "" : Path.GetExtension(this.txtFilePath.Text).TrimStart('.').ToUpper();
            foreach (ImportFileTypeSpecification x in this.possibleFileTypes)
            {
                // Each type adds two filter parts, description and pattern, each followed by a
                // separator, so the all-files entry can be appended after the loop.
                b.AppendFormat("{0}|*.{1}|", x.DialogString, x.Extension.ToLower());
                // If several types share the extension, the last one wins here, whereas OnChanged
                // stops at the first.
                if (currentExtension == x.Extension)
                {
                    n = i;
                }
                i++;
            }
            return n;
        }

        /// <summary>
        /// При входе в элемент запустить выбор файла
        /// </summary>
        private void ImportSourceControl_Enter(object sender, System.EventArgs e)
        {
            // This runs each time focus enters the control, not only on first display.
            this.BrowseFileName();
        }

        /// <summary>
        /// Запуск диалога выбора файла
        /// </summary>
        private void linkFileChoiser_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            this.BrowseFileName();
        }
        /// <summary>
        /// Установить тип файла
        /// </summary>
        private void OnChanged(object sender, System.EventArgs e)
        {
            // Example: "report.Csv" gives ".Csv", then "Csv", then "CSV", which selects the CSV
            // type.
            string currentExtension = this.txtFilePath.Text == "" || this.txtFilePath.Text.IndexOfAny(Path.GetInvalidPathChars()) >= 0 ? "" : Path.GetExtension(this.txtFilePath.Text).TrimStart('.').ToUpper();
            foreach (ImportFileTypeSpecification x in this.possibleFileTypes)
            {
                // An unmatched extension leaves the previous selection in place.
                if (currentExtension == x.Extension)
                {
                    this.cboxFileType.SelectedItem = x;
                    break;
                }
            }
        }
		#endregion
    }

    #region Типы файлов
    /// <summary>
    /// Способ конечной обработки файла
    /// </summary>
    public class ImportFileTypeSpecification
    {
        /// <summary>
        /// The value FileType returns for the selected entry.
        /// </summary>
        public int Tag;		// Идентификатор способа обработки
        public string Description; // Название
        public string Extension;
        public string DialogString;
        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="Extension">Приводится к верхнему регистру</param>
        public ImportFileTypeSpecification(int Tag, string Description, string Extension, string DialogString)
        {
            this.Tag = Tag;
            this.Description = Description;
            this.Extension = Extension.ToUpper();
            this.DialogString = DialogString;
        }

        public override string ToString()
        {
            // The combo box shows each entry through this text.
            return this.Description;
        }
    }
    #endregion Типы файлов
}
