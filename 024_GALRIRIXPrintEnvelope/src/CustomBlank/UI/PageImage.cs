/*
 * Lets the user pick a background image for the page shown by an IView. The text box holds a file
 * name resolved against the folder passed to Attach. Attach binds the view and reloads whenever
 * the page changes. DataLoad copies the page's path into the box, and edits write back into the
 * page. Both paths load the image into the view, or clear it if the file does not exist. Choosing
 * a file through the dialog copies it into the folder first.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.IO;
using log4net;

namespace GALRIRIX.PrintEnvelope.CustomBlank.UI
{
	/// <summary>
	/// Указание рисунка фона.
	/// </summary>
  public class PageImage : System.Windows.Forms.UserControl
  {
    #region Controls
    /// <summary>
    /// Обязательная переменная конструктора.
    /// </summary>
    private System.ComponentModel.Container components = null;
    private System.Windows.Forms.TextBox txtPath;
    private System.Windows.Forms.Label lImage;
    private System.Windows.Forms.LinkLabel linkChooseFile;
    #endregion

    /// <summary>
    /// Отображающий контрол бланка.
    /// </summary>
    private IView _Blank; 
    /// <summary>
    /// Признак остановки обработки событий.
    /// </summary>
    private bool _StopEvent;
    /// <summary>
    /// Folder that file names are resolved against; empty until Attach, in which case the name is
    /// used as typed.
    /// </summary>
    private string imgPath = string.Empty;
    /// <summary>
    /// Path.Combine joins folder and name; for example, "Images" and "a.bmp" give "Images\a.bmp". A
    /// rooted name is returned unchanged. Invalid path characters make Combine throw, and the
    /// result is then empty, so File.Exists fails and the image is cleared.
    /// </summary>
    private string _FullImageFileName
    {
      get
      {
        try { return Path.Combine(imgPath, txtPath.Text); }
        catch (ArgumentException) { return string.Empty; }
      }
    }

    public PageImage()
    {
      // Этот вызов является обязательным для конструктора Windows Form
      InitializeComponent();
    }

    /// <summary>
    /// Освободить все используемые ресурсы.
    /// </summary>
    protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

    #region Component Designer generated code
    /// <summary>
    /// Требуемый метод для поддержки конструктора — не изменяйте 
    /// содержимое этого метода с помощью редактора кода.
    /// </summary>
    private void InitializeComponent()
    {
      this.lImage = new System.Windows.Forms.Label();
      this.txtPath = new System.Windows.Forms.TextBox();
      this.linkChooseFile = new System.Windows.Forms.LinkLabel();
      this.SuspendLayout();
      // 
      // lImage
      // 
      this.lImage.AutoSize = true;
      this.lImage.FlatStyle = System.Windows.Forms.FlatStyle.System;
      this.lImage.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
      this.lImage.Location = new System.Drawing.Point(4, 6);
      this.lImage.Name = "lImage";
      this.lImage.Size = new System.Drawing.Size(102, 16);
      this.lImage.TabIndex = 0;
      this.lImage.Text = "Фоновый рисунок:";
      this.lImage.Click += new System.EventHandler(this.lImage_Click);
      // 
      // txtPath
      // 
      this.txtPath.Anchor = (((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
        | System.Windows.Forms.AnchorStyles.Right));
      this.txtPath.Location = new System.Drawing.Point(108, 4);
      this.txtPath.Name = "txtPath";
      this.txtPath.Size = new System.Drawing.Size(128, 20);
      this.txtPath.TabIndex = 1;
      this.txtPath.Text = "";
      this.txtPath.TextChanged += new System.EventHandler(this.txtPath_TextChanged);
      // 
      // linkChooseFile
      // 
      this.linkChooseFile.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
      this.linkChooseFile.AutoSize = true;
      this.linkChooseFile.FlatStyle = System.Windows.Forms.FlatStyle.System;
      this.linkChooseFile.Location = new System.Drawing.Point(240, 8);
      this.linkChooseFile.Name = "linkChooseFile";
      this.linkChooseFile.Size = new System.Drawing.Size(50, 16);
      this.linkChooseFile.TabIndex = 2;
      this.linkChooseFile.TabStop = true;
      this.linkChooseFile.Text = "Выбрать";
      this.linkChooseFile.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linkChooseFile_LinkClicked);
      // 
      // PageImage
      // 
      this.Controls.Add(this.linkChooseFile);
      this.Controls.Add(this.txtPath);
      this.Controls.Add(this.lImage);
      this.Name = "PageImage";
      this.Size = new System.Drawing.Size(292, 28);
      this.Load += new System.EventHandler(this.PageImage_Load);
      this.ResumeLayout(false);

    }
    #endregion
    /// <summary>
    /// Указать бланк для оторбражения и редактирования его фона.
    /// </summary>
    /// <param name="blank">
    /// Интерфейс отобржающего контрола.
    /// </param>
		/// <param name="imagesPath">
		/// Путь к папке с файлами, которые могут быть абсолютными или 
		/// относительно основной папки приложения.
		/// </param>
    public void Attach(IView blank, string imagesPath)
    {
			// Requires the view to have a CurrentPage. Each call subscribes to that page's
			// OnChange, so later changes to the page reload the box and image.
			imgPath = imagesPath;
      _Blank = blank;
      _Blank.CurrentPage.OnChange += new EventHandler(CurrentPage_OnChange);
      DataLoad();
      this.Enabled = true;
    }
    private void CurrentPage_OnChange(object sender, EventArgs e)
    {
      DataLoad();
    }
    /// <summary>
    /// _StopEvent is raised before Text is assigned because the assignment fires TextChanged at
    /// once, which would otherwise write the same path back into the page.
    /// </summary>
    private void DataLoad()
    {
      // Останов обработки событий
      _StopEvent = true;
      
      // Информационный текст в текстовом поле 
      txtPath.Text = _Blank.CurrentPage.BackgroundImagePath;

      // Включить обработку событий
      _StopEvent = false;
      
      // Загрузка изображения
      if (File.Exists(_FullImageFileName))
      {
        _Blank.CurrentImage = FileUtils.LoadImageFromFile(_FullImageFileName);
      }
      else
      {
        _Blank.CurrentImage = null;
      }
    }
    private void PageImage_Load(object sender, System.EventArgs e)
    {
      // In the designer the control stays enabled; at run time it is disabled until Attach has
      // supplied a view.
      if(!DesignMode)
        Enabled = _Blank != null;
    }
    private void txtPath_TextChanged(object sender, System.EventArgs e)
    {
      // Skips changes made by DataLoad itself.
      if (_StopEvent) return;
      
      _Blank.CurrentPage.BackgroundImagePath = txtPath.Text;
      // Загрузка изображения
      if (File.Exists(_FullImageFileName))
      {
        _Blank.CurrentImage = FileUtils.LoadImageFromFile(_FullImageFileName);
      }
      else
      {
        _Blank.CurrentImage = null;
      }
    }
    private void linkChooseFile_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
    {
      using (OpenFileDialog dialog = new OpenFileDialog())
      {
        dialog.Filter	= "Точечные рисунки (*.bmp)|*.bmp|JPEG (*.jpg)|*.jpg|" +
          "GIF (*.GIF)|*.gif|PNG (*.PNG)|*.png|Все файлы рисунков|*.bmp;*.jpg;*.gif;*png" +
          "|Все файлы|*.*";
        // FilterIndex is 1-based, so 5 selects the combined image filter.
        dialog.FilterIndex		= 5;
        dialog.Title			= "Выбрать рисунок";
        dialog.RestoreDirectory	= true;
        dialog.Multiselect		= false;
        dialog.InitialDirectory	= Environment.GetFolderPath(Environment.SpecialFolder.MyPictures);
        if (dialog.ShowDialog() == DialogResult.OK)
        {
					// Only the file name is kept, and the picked file is copied into the folder.
					// Full paths are compared case-insensitively, so picking a file already in
					// that folder does not prompt. Answering Yes replaces the existing file, No
					// keeps it and uses its name, and Cancel leaves everything unchanged.
					string fileName = Path.GetFileName(dialog.FileName);
					string newFileName = Path.Combine(imgPath, fileName);
					if(File.Exists(newFileName) && (Path.GetFullPath(newFileName).ToLower().Trim() != Path.GetFullPath(dialog.FileName).ToLower().Trim()))
					{
						string message = string.Format("Файл c именем \"{0}\"\r\n уже существует в папке \"{1}\",\r\n хотите заменить его новым?", fileName, imgPath);
						DialogResult result = MessageBox.Show(this, message, "Предупреждение",
							MessageBoxButtons.YesNoCancel, MessageBoxIcon.Warning);
						if(result == DialogResult.Cancel) return;
						else if(result == DialogResult.Yes)
						{
							File.Delete(newFileName);
						}
					}
					if(!File.Exists(newFileName))
						File.Copy(dialog.FileName, newFileName);
          // This assignment is not guarded, so TextChanged stores the name in the page and loads
          // the image.
          txtPath.Text = fileName;
        }
      }
    }
    #region Вспомогательные методы
    ///<summary>This method allows the parent form to bind contained user controls
    ///to its validation routines. This method must be called for every user control
    ///with controls that requires validation.
    ///</summary>
    public void InitializeValidation(EventHandler handler)
    {
      // Hooks the parent's validation handler to every edit of the path.
      txtPath.TextChanged += handler;
    }
		/// <summary>
		/// Метод, выполняющий проверку данных в диалоге.
		/// </summary>
		/// <param name="validator">Объект, производящий проверку данных в диалоге.</param>
		public void ValidateControls(OBVEVO.Common.CS.ValidationContext validator)
		{
			// An empty path means no background and is not checked; a non-empty one must name an
			// existing file after being combined with the folder.
			if( txtPath.TextLength > 0 )
				validator.ValidateIf( txtPath, !File.Exists(_FullImageFileName), "Файл с таким именем не существует в " + imgPath );
		}
    #endregion

    private void lImage_Click(object sender, EventArgs e)
    {
    }
	}
}
