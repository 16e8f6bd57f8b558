/*
 * A user control that edits how a logo image is placed on an envelope: its file, offsets, size,
 * alignment, and the fill, original-size and keep-proportion modes. DataLoad copies the Settings
 * singleton into the child controls and DataSave writes them back. Between those calls, every
 * checkbox, text or child change runs UpdateControlEnables, which decides which fields the user
 * may edit. Fields the user cannot edit are recomputed from the image size, the envelope's logo
 * area (via Factory.Metrics) and the alignment. The shared float fields at the end cache the image
 * size, the area sizes and the user's last manual values. Each change is reported to the host
 * through ChangeEvent.
 */
using System;
using System.Text;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;
using System.Runtime.CompilerServices;

namespace GALRIRIX.PrintEnvelope {
	/// <summary>
	/// Summary description for UCLogoPlacement.
	/// </summary>
	public class UCLogoPlacement : UserControl {
		private UCAlign		ucAlign;
		private UCSize		ucSize;
		/// <summary>
		/// A second UCSize reused for the left/top offsets; the constructor relabels its titles.
		/// </summary>
		private UCSize		ucPosition;
		private CheckBox	checkOriginalSize;
		private CheckBox	checkKeepProportion;
		private TextBox		txtFileName;
		private Label		lFromFile;
		private LinkLabel	lBrowse;
		private CheckBox	checkFill;
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private Container   components = null;

		#region "public"
	
		// Событие-изменениe 
		public event ChangeHandler ChangeEvent;

		public UCLogoPlacement() {
			// By default the envelope type comes from saved settings; a host can assign another
			// delegate so the fill sizes follow an unsaved choice.
			GetSizeDelegate = GetSettingsEnvelopeSize;
			InitializeComponent();
			ucPosition.Title = "Отступы (мм):";
			ucPosition.TitleX = "Слева:";
			ucPosition.TitleY = "Сверху:";
			ucSize.Title = "Размеры (мм):";
		}

		// Какой в данный момент тип конверта?..
		public delegate EnvelopeSize GetEnvelopeSizeDelegate();
		public GetEnvelopeSizeDelegate GetSizeDelegate;

		/// <summary>
		/// Fill sizes are recomputed before the keep-proportion size, because the latter starts
		/// from FillSizeX/FillSizeY.
		/// </summary>
		public void OnChangeEnvelopeSize() {
			UpdateTextFillSize();
			UpdateTextFillSizeKeepProportions();
			UpdateControlEnables();
		}

		// делегат для события-изменения видимых данных
		public delegate void ChangeHandler();

		/// <summary>
		/// The checkbox handlers are wired in InitializeComponent, so setting the Checked values
		/// here already runs UpdateControlEnables and raises ChangeEvent.
		/// </summary>
		public void DataLoad() {
			ucAlign.UseNone();
			Settings aSettings = Settings.GetInstance();

			txtFileName.Text			= aSettings.ALogoFilename;
			ucPosition.X				= aSettings.ALogoX;
			ucPosition.Y				= aSettings.ALogoY;
			ucSize.X					= aSettings.AWidthLogo;
			ucSize.Y					= aSettings.AHeightLogo;
			checkFill.Checked			= aSettings.ALogoFill;
			checkOriginalSize.Checked	= aSettings.ALogoUseImageSize;
			checkKeepProportion.Checked = aSettings.ALogoKeepProportion;
			ucAlign.AlignX				= aSettings.ALogoAligmnentH;
			ucAlign.AlignY				= aSettings.ALogoAligmnentV;

			UpdateTextFillSize();

			// The align, position and size handlers are attached only after their values are set,
			// so loading does not raise ChangeEvent through them.
			ucAlign.ChangeEvent += new UCAlign.ChangeHandler(OnChangeAlign);
			ucPosition.ChangeEvent += new UCSize.ChangeHandler(OnChange);
			ucSize.ChangeEvent += new UCSize.ChangeHandler(OnChange);

			// The image must be measured first, because the keep-proportion size is derived from
			// OriginalImageSizeX/Y.
			UpdateCheckOriginalSize();
			UpdateTextFillSizeKeepProportions();

			UpdateControlEnables();
		}

		public void DataSave() {
			Settings aSettings = Settings.GetInstance();

			aSettings.ALogoFilename			= txtFileName.Text;
			// A disabled offset or size was computed from alignment or fill mode, so it is left
			// unsaved and the stored manual value is kept.
			if(ucPosition.EnableX)		aSettings.ALogoX				= ucPosition.X;
			if(ucPosition.EnableY)		aSettings.ALogoY				= ucPosition.Y;
			if(ucSize.EnableX)			aSettings.AWidthLogo			= ucSize.X;
			if(ucSize.EnableY)			aSettings.AHeightLogo			= ucSize.Y;
			aSettings.ALogoFill				= checkFill.Checked;
			aSettings.ALogoUseImageSize		= checkOriginalSize.Checked;
			aSettings.ALogoKeepProportion	= checkKeepProportion.Checked;
			aSettings.ALogoAligmnentH		= ucAlign.AlignX;
			aSettings.ALogoAligmnentV		= ucAlign.AlignY;
		}
		#endregion

		#region Component Designer generated code
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing) {
			if(disposing) {
				if(components != null) {
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent() {
			this.ucAlign = new UCAlign();
			this.ucSize = new UCSize();
			this.ucPosition = new UCSize();
			this.checkOriginalSize = new CheckBox();
			this.checkKeepProportion = new CheckBox();
			this.txtFileName = new TextBox();
			this.lFromFile = new Label();
			this.lBrowse = new LinkLabel();
			this.checkFill = new CheckBox();
			this.SuspendLayout();
			// 
			// ucAlign
			// 
			this.ucAlign.AlignX = AlignMode.None;
			this.ucAlign.AlignY = AlignMode.None;
			this.ucAlign.Location = new System.Drawing.Point(4, 31);
			this.ucAlign.Name = "ucAlign";
			this.ucAlign.Size = new System.Drawing.Size(236, 88);
			this.ucAlign.TabIndex = 3;
			// 
			// ucSize
			// 
			this.ucSize.Location = new System.Drawing.Point(372, 31);
			this.ucSize.Name = "ucSize";
			this.ucSize.Size = new System.Drawing.Size(124, 88);
			this.ucSize.TabIndex = 5;
			this.ucSize.X = 999F;
			this.ucSize.Y = 999F;
			// 
			// ucPosition
			// 
			this.ucPosition.Location = new System.Drawing.Point(244, 31);
			this.ucPosition.Name = "ucPosition";
			this.ucPosition.Size = new System.Drawing.Size(124, 88);
			this.ucPosition.TabIndex = 4;
			this.ucPosition.X = 999F;
			this.ucPosition.Y = 999F;
			// 
			// checkOriginalSize
			// 
			this.checkOriginalSize.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.checkOriginalSize.Location = new System.Drawing.Point(44, 188);
			this.checkOriginalSize.Name = "checkOriginalSize";
			this.checkOriginalSize.Size = new System.Drawing.Size(404, 20);
			this.checkOriginalSize.TabIndex = 8;
			this.checkOriginalSize.Text = "Сохранять оригинальный размер картинки (999 на 999 мм)";
			this.checkOriginalSize.CheckedChanged += new System.EventHandler(this.checkOriginalSize_CheckedChanged);
			// 
			// checkKeepProportion
			// 
			this.checkKeepProportion.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.checkKeepProportion.Location = new System.Drawing.Point(64, 164);
			this.checkKeepProportion.Name = "checkKeepProportion";
			this.checkKeepProportion.Size = new System.Drawing.Size(384, 20);
			this.checkKeepProportion.TabIndex = 7;
			this.checkKeepProportion.Text = "Сохранять пропорции картинки";
			this.checkKeepProportion.CheckedChanged += new System.EventHandler(this.checkKeepProportion_CheckedChanged);
			// 
			// txtFileName
			// 
			this.txtFileName.Location = new System.Drawing.Point(72, 4);
			this.txtFileName.Name = "txtFileName";
			this.txtFileName.Size = new System.Drawing.Size(359, 20);
			this.txtFileName.TabIndex = 1;
			this.txtFileName.Text = "";
			this.txtFileName.TextChanged += new System.EventHandler(this.txtFileName_TextChanged);
			// 
			// lFromFile
			// 
			this.lFromFile.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.lFromFile.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.lFromFile.Location = new System.Drawing.Point(8, 6);
			this.lFromFile.Name = "lFromFile";
			this.lFromFile.Size = new System.Drawing.Size(65, 20);
			this.lFromFile.TabIndex = 0;
			this.lFromFile.Text = "Из файла:";
			this.lFromFile.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lBrowse
			// 
			this.lBrowse.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.lBrowse.Location = new System.Drawing.Point(435, 4);
			this.lBrowse.Name = "lBrowse";
			this.lBrowse.Size = new System.Drawing.Size(56, 20);
			this.lBrowse.TabIndex = 2;
			this.lBrowse.TabStop = true;
			this.lBrowse.Text = "Выбрать..";
			this.lBrowse.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lBrowse_LinkClicked);
			// 
			// checkFill
			// 
			this.checkFill.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.checkFill.Location = new System.Drawing.Point(44, 140);
			this.checkFill.Name = "checkFill";
			this.checkFill.Size = new System.Drawing.Size(404, 20);
			this.checkFill.TabIndex = 6;
			this.checkFill.Text = "Заполнить всю разрешённую область (999 на 999 мм для конверта DL)";
			this.checkFill.CheckedChanged += new System.EventHandler(this.checkFill_CheckedChanged);
			// 
			// UCLogoPlacement
			// 
			this.Controls.Add(this.txtFileName);
			this.Controls.Add(this.checkFill);
			this.Controls.Add(this.lBrowse);
			this.Controls.Add(this.lFromFile);
			this.Controls.Add(this.checkKeepProportion);
			this.Controls.Add(this.checkOriginalSize);
			this.Controls.Add(this.ucPosition);
			this.Controls.Add(this.ucSize);
			this.Controls.Add(this.ucAlign);
			this.Name = "UCLogoPlacement";
			this.Size = new System.Drawing.Size(500, 224);
			this.ResumeLayout(false);
		}
		#endregion

		#region "Formatting Description"
		/// <summary>
		/// Appends nothing when no file name is stored.
		/// </summary>
		private static void BuildFilenameText(StringBuilder res) {
			Settings aSettings = Settings.GetInstance();
			if(aSettings.ALogoFilename != "")
				res.AppendFormat(" из файла \"{0}\"", aSettings.ALogoFilename);
		}

		/// <summary>
		/// Builds the position phrase, for example horizontal Left with vertical None and Y=15
		/// gives "выравненный влево и 15 мм сверху".
		/// </summary>
		private static void BuildPositionText(StringBuilder res) {
			Settings aSettings = Settings.GetInstance();
			if(aSettings.ALogoAligmnentH == AlignMode.None)
				res.AppendFormat("{0} мм слева", aSettings.ALogoX);
			else {
				res.Append("выравненный ");
				switch(aSettings.ALogoAligmnentH) {
					case AlignMode.Left		: res.Append("влево");		break;
					case AlignMode.Middle	:
						res.Append("по центру");
						// When both axes are Middle, a single "по центру" covers the whole
						// position and the " и " part is skipped.
						if(aSettings.ALogoAligmnentV == AlignMode.Middle) return;
						break;					 
					case AlignMode.Right	: res.Append("вправо");		break;
				}
			}
			res.Append(" и ");
			if(aSettings.ALogoAligmnentV == AlignMode.None) {
				res.AppendFormat("{0} мм сверху", aSettings.ALogoY);
				return;
			}
			// "выравненный " is written once: here only if the horizontal part did not already
			// write it.
			if(aSettings.ALogoAligmnentH == AlignMode.None) 
				res.Append("выравненный ");
			// On the vertical axis, Left means top and Right means bottom.
			switch(aSettings.ALogoAligmnentV) {
				case AlignMode.Right	: res.Append("по низу");	break;
				case AlignMode.Middle	: res.Append("по центру");	break;
				case AlignMode.Left		: res.Append("по верху");	break;
			}
		}

		/// <summary>
		/// Builds a one-line summary from saved settings, not from the controls, so it reflects
		/// only what DataSave last stored.
		/// </summary>
		public static string BuildDescriptionText() {
			Settings aSettings = Settings.GetInstance();
			StringBuilder res = new StringBuilder();
			if(aSettings.ALogoFill) {
				if(aSettings.ALogoKeepProportion)
					res.Append("заполнить всю область, сохраняя пропорции картинки");
				else
					res.Append("заполнить всю область");
			}
			else{
				BuildPositionText(res);
				// In original-size mode the stored width and height are left out of the text.
				if(!aSettings.ALogoUseImageSize)
					res.AppendFormat(", {0} мм шириной и {1} мм высотой", aSettings.AWidthLogo, aSettings.AHeightLogo);
			}
			BuildFilenameText(res);			
			return res.ToString();
		}
		#endregion

		#region Private Method
		private void lBrowse_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e) {
			OpenFileDialog aOpenDialog = new OpenFileDialog();
			// Opens the dialog in the current file's folder, or in the personal documents folder
			// when no file is set.
			aOpenDialog.InitialDirectory = (txtFileName.Text == "") ? 
				System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal) : 
				System.IO.Path.GetDirectoryName(txtFileName.Text);

			aOpenDialog.Filter = @"Точечные рисунки (*.bmp)|*.bmp|JPEG (*.jpg)|*.jpg|GIF (*.GIF)|*.gif|PNG (*.PNG)|*.png|Все файлы рисунков|*.bmp;*.jpg;*.gif;*png|Все файлы|*.*";
			// FilterIndex is 1-based, so 5 selects the combined picture-file entry.
			aOpenDialog.FilterIndex = 5;
			aOpenDialog.RestoreDirectory = true;
			aOpenDialog.Multiselect = false;
			aOpenDialog.ShowHelp = true;
			if (aOpenDialog.ShowDialog() == DialogResult.OK)
				txtFileName.Text = aOpenDialog.FileName;
		}
	
		private void OnChange() {
			if(ChangeEvent != null) ChangeEvent ();
		}

		private void OnChangeAlign() {
			UpdateControlEnables();	OnChange();
		}

		/// <summary>
		/// Measures the selected image in millimetres; with an empty name nothing changes and the
		/// previous sizes stay.
		/// </summary>
		private void UpdateCheckOriginalSize() {
			if(txtFileName.Text != "") {
				try {
					using(Image image = Image.FromFile(txtFileName.Text)) {
						// Pixels are divided by 3.8 and truncated to two decimals: 500 px becomes
						// 131.57 mm.
						OriginalImageSizeX = (int)((image.Size.Width  / 3.8) * 100) / (float)100;
						OriginalImageSizeY = (int)((image.Size.Height / 3.8) * 100) / (float)100;
						checkOriginalSize.Text = 
							string.Format("Сохранять оригинальный размер картинки ({0} на {1} мм)", 
							OriginalImageSizeX, 
							OriginalImageSizeY);
					}
					checkOriginalSize.ForeColor = SystemColors.WindowText;
				}
				catch (Exception) {
					checkOriginalSize.Text = "Сохранять оригинальный размер картинки (не получается загрузить)";
					checkOriginalSize.ForeColor = Color.Red;
				}
			}
		}

		#region EnvelopeSize's Methods
		private EnvelopeSize GetSettingsEnvelopeSize() {
			Settings aSettings = Settings.GetInstance();
			return aSettings.AEnvelopeSize;
		}

		private EnvelopeSize GetCurrentEnvelopeSize() {
			return GetSizeDelegate();
		}
		#endregion

		#region Some Update Methods
		/// <summary>
		/// Caches the envelope's logo area in FillSizeX/Y and shows it on the fill checkbox.
		/// </summary>
		private void UpdateTextFillSize() {
			Settings aSettings = Settings.GetInstance();
			EnvelopeSize anEnvelopeSize = GetCurrentEnvelopeSize();
			EnvelopeMetrics aMetrics = Factory.Metrics(anEnvelopeSize);

			FillSizeX = aMetrics.LogoAreaWidth;
			FillSizeY = aMetrics.LogoAreaHeight;
			checkFill.Text = 
				string.Format("Заполнить всю доступную область ({0} на {1} мм для конверта {2})", 
				FillSizeX, FillSizeY, aMetrics.EnvelopeName);
		}

		private void UpdateTextFillSizeKeepProportions() {
			FillSizeKeepProportionsX = FillSizeX;
			FillSizeKeepProportionsY = FillSizeY;

			// Starts from the full area and lets NormalizeProportion adjust both values by
			// reference, given the image's size.
			PrintEnvelopeManager.NormalizeProportion(OriginalImageSizeX, OriginalImageSizeY, 
				ref FillSizeKeepProportionsX, 
				ref FillSizeKeepProportionsY);

			checkKeepProportion.Text = 
				string.Format("Сохранять пропорции картинки ({0} на {1} мм)",
				FillSizeKeepProportionsX, 
				FillSizeKeepProportionsY);
		}

		/// <summary>
		/// Only a disabled size box is overwritten: with the image size in original-size mode, or
		/// with the logo area (or its proportioned size, truncated to two decimals) in fill mode.
		/// </summary>
		private void UpdateSizeEnable() {
		    if (!ucSize.Enabled) {
		        if (checkOriginalSize.Checked) {
		            ucSize.X = OriginalImageSizeX;
		            ucSize.Y = OriginalImageSizeY;
		        }
		        else if (checkFill.Checked) {
		            Settings aSettings = Settings.GetInstance();
		            EnvelopeMetrics aMetrics = Factory.Metrics(GetCurrentEnvelopeSize());
		            if (!checkKeepProportion.Checked) {
		                ucSize.X = aMetrics.LogoAreaWidth;
		                ucSize.Y = aMetrics.LogoAreaHeight;
		            }
		            else {
		                ucSize.X = (int) (FillSizeKeepProportionsX*100)/100f;
		                ucSize.Y = (int) (FillSizeKeepProportionsY*100)/100f;
		            }
		        }
		    }
		}

		/// <summary>
		/// A disabled horizontal offset is derived from alignment: with dif 5, area width 100 and
		/// logo width 40, Right gives 65 and Middle gives 35; with None the value is left as is.
		/// </summary>
		private void UpdatePositionXEnable() {
		    if (!ucPosition.EnableX) {
		        Settings aSettings = Settings.GetInstance();
		        EnvelopeMetrics aMetrics = Factory.Metrics(GetCurrentEnvelopeSize());
		        float sizeX = ucSize.X;
		        float dif = (10 - aMetrics.l2);
		        switch (ucAlign.AlignX) {
		            case AlignMode.Left:
		                ucPosition.X = dif;
		                break;
		            case AlignMode.Right:
		                ucPosition.X = dif + aMetrics.LogoAreaWidth - sizeX;
		                break;
		            case AlignMode.Middle:
		                ucPosition.X = dif + (aMetrics.LogoAreaWidth - sizeX)/2;
		                break;
		        }
		    }
		}

		/// <summary>
		/// Same rule vertically, with its own base offset; Left places the logo at the top of the
		/// area and Right at the bottom.
		/// </summary>
		private void UpdatePositionYEnable() {
		    if (!ucPosition.EnableY) {
		        Settings aSettings = Settings.GetInstance();
		        EnvelopeMetrics aMetrics = Factory.Metrics(GetCurrentEnvelopeSize());
		        float sizeY = ucSize.Y;
		        float dif = (aMetrics.H - 25 - aMetrics.h2 + aMetrics.h4);
		        switch (ucAlign.AlignY) {
		            case AlignMode.Left:
		                ucPosition.Y = dif;
		                break;
		            case AlignMode.Right:
		                ucPosition.Y = dif + aMetrics.LogoAreaHeight - sizeY;
		                break;
		            case AlignMode.Middle:
		                ucPosition.Y = dif + (aMetrics.LogoAreaHeight - sizeY)/2;
		                break;
		        }
		    }
		}

		/// <summary>
		/// The size is updated first, because the position calculations read ucSize.X/Y.
		/// </summary>
		private void UpdateControlEnables() {
			checkKeepProportion.Enabled	= checkFill.Checked;
			UpdateSizeEnable(!checkOriginalSize.Checked && !checkFill.Checked);
			// Alignment stays usable except in fill mode without kept proportions, where the logo
			// covers the whole area.
			bool copyEnable = !checkFill.Checked || checkKeepProportion.Checked;
			ucAlign.Enabled = copyEnable;
			UpdatePositionXEnable(copyEnable && (ucAlign.AlignX == AlignMode.None));
			UpdatePositionYEnable(copyEnable && (ucAlign.AlignY == AlignMode.None));
		}
		#endregion

		#region Event Handler
		/// <summary>
		/// Fill and original-size modes exclude each other; unchecking the other box runs its
		/// handler too, so updates and ChangeEvent run twice.
		/// </summary>
		private void checkFill_CheckedChanged(object sender, EventArgs e) {
			if(checkFill.Checked)
				checkOriginalSize.Checked = false;
			UpdateControlEnables();
			OnChange();
		}

		private void checkOriginalSize_CheckedChanged(object sender, EventArgs e) {
			if(checkOriginalSize.Checked)
				checkFill.Checked = false;
			UpdateControlEnables();
			OnChange();
		}

		private void checkKeepProportion_CheckedChanged(object sender, EventArgs e) {
			UpdateControlEnables();
			OnChange();
		}

		/// <summary>
		/// The image is measured before the proportioned size is recomputed, since that size
		/// depends on it.
		/// </summary>
		private void txtFileName_TextChanged(object sender, EventArgs e) {
			UpdateCheckOriginalSize();
			UpdateTextFillSizeKeepProportions();
			OnChange();
			UpdateControlEnables();
		}
		#endregion
		#endregion

		#region Update Operator
		/// <summary>
		/// When the box becomes disabled, the user's size is remembered; when it is re-enabled,
		/// that size is restored unless it is zero, meaning nothing was remembered.
		/// </summary>
		private void UpdateSizeEnable(bool enabled) {
			if(ucSize.Enabled != enabled) {
				if(!enabled) {
					oldSizeX = ucSize.X;
					oldSizeY = ucSize.Y;
				}
				else {
					if(oldSizeX != 0) ucSize.X = oldSizeX;
					if(oldSizeY != 0) ucSize.Y = oldSizeY;
				}
				ucSize.Enabled = enabled;
			}
			UpdateSizeEnable();
		}
		private void UpdatePositionXEnable(bool enable) {
			if(ucPosition.EnableX != enable) {
				// Unlike size, the offset is restored unconditionally, so it becomes 0 if nothing
				// was remembered yet.
				if(enable)
					ucPosition.X = oldPositionX;
				else
					oldPositionX = ucPosition.X;
				ucPosition.EnableX = enable;
			}
			UpdatePositionXEnable();
		}
		private void UpdatePositionYEnable(bool enable) {
			if(ucPosition.EnableY != enable) {
				if(enable)
					ucPosition.Y = oldPositionY;
				else
					oldPositionY = ucPosition.Y;
				ucPosition.EnableY = enable;
			}
			UpdatePositionYEnable();
		}
		#endregion

		#region Data Operator
		/// <summary>
		/// Image size in millimetres from the last successful load; zero until then.
		/// </summary>
		float OriginalImageSizeX;
		float OriginalImageSizeY;
		float FillSizeX;
		float FillSizeY;
		float FillSizeKeepProportionsX;
		float FillSizeKeepProportionsY;

		/// <summary>
		/// The user's manual values, kept while the matching field is disabled and driven by code.
		/// </summary>
		float oldSizeX;
		float oldSizeY;
		float oldPositionX;
		float oldPositionY;
		#endregion
	}
}
