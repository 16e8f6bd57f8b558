/*
 * Font picker dialog that edits a copy of the FontModel it is given. OnLoad fills both combo boxes
 * and then selects the starting values. Every selection change, from the user or from code, raises
 * a handler that writes FontInfo, redraws the sample and toggles the reset link.
 */
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using GARTARO.Data.CS.CustomForms.Controllers;
using OBVEVO.Domain.ManagerReportPreview;

namespace GARTARO.Data.CS.CustomForms.Forms
{
	public class FormFontCustom : System.Windows.Forms.Form
	{
		/// <summary>
		/// Обязательный контейнер для компонентов
		/// </summary>
		private System.ComponentModel.IContainer components = null;
		private System.Windows.Forms.TableLayoutPanel tlpMain;
		private System.Windows.Forms.TableLayoutPanel tlpButtons;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.Button btnOk;
		private System.Windows.Forms.TableLayoutPanel tlpFontInfo;
		private System.Windows.Forms.ComboBox cmbSize;
		private System.Windows.Forms.Label lblSize;
		private System.Windows.Forms.Label lblFont;
		private System.Windows.Forms.ComboBox cmbFont;
		private System.Windows.Forms.GroupBox gbSample;
		private System.Windows.Forms.Label lblSample;
		private System.Windows.Forms.LinkLabel linkDefault;
		/// <summary>
		/// Falls back to Arial while nothing is selected, for example before OnLoad fills the list.
		/// </summary>
		public CustomeFontType GetFontType
		{
			get { return (cmbFont.SelectedItem as FontTypeItem)?.FontType ?? CustomeFontType.Arial; }
		}

		public byte GetSize
		{
			// Items are boxed bytes, so the unboxing cast needs a byte, and an empty selection
			// yields 10.
			get { return (byte)(cmbSize.SelectedItem ?? (byte)10); }
		}

		/// <summary>
		/// This is the working copy that the change handlers write and the caller reads after the
		/// dialog closes.
		/// </summary>
		public FontModel FontInfo { get; set; } = new FontModel();
		
		private FormFontCustom()
		{
			InitializeComponent();
		}
		
		public FormFontCustom(FontModel fontModel) : this()
		{
			// A null model leaves the defaults from new FontModel().
			if (fontModel != null)
			{
				this.FontInfo.FontType = fontModel.FontType;
				this.FontInfo.Size = fontModel.Size;
			}
		}

		private void OnFontInfoChange()
		{
			// A new Font is built on each change, with the mapped family name and the size taken
			// as points.
			lblSample.Font = new Font(this.FontInfo.FontType.GetFontValue(), this.FontInfo.Size);
		}
		
		private void OnVisibiltyLinkClear()
		{
			// Example: Arial 12 or Times 10 shows the reset link, while Arial 10 hides it.
			linkDefault.Visible = this.GetFontType != CustomeFontType.Arial || GetSize != 10;
		}

		private void InitControls()
		{
			foreach (var item in FontController.GetDefaultFonts())
			{
				cmbFont.Items.Add(new FontTypeItem(item));
			}
			
			foreach (var item in FontController.DefaultSizes)
			{
				cmbSize.Items.Add(item);
			}
		}

		private void OnLoad(object sender, EventArgs e)
		{
			InitControls();
			// Must run after InitControls, because selecting a value that is not yet in the lists
			// finds no match.
			SetFontInfo(this.FontInfo);
		}
		
		private void SetFontInfo(FontModel font)
		{
			SetFontInfo(font.FontType, font.Size);
		}
		
		private void SetFontInfo(CustomeFontType fontType, byte size)
		{
			// Matches by FontType because each FontTypeItem is a distinct object, and a type not
			// in the list gives null, which clears the selection.
			cmbFont.SelectedItem = cmbFont.Items.Cast<FontTypeItem>()
				.FirstOrDefault(item => item.FontType == fontType);
			// The boxed size equals a listed item by value, so a size outside 8 to 12 leaves
			// nothing selected.
			cmbSize.SelectedItem = size;
		}

		private void OnFontTypeChange(object sender, EventArgs e)
		{
			// Runs for both user picks and SetFontInfo, so FontInfo follows the last selection no
			// matter which button closes the form.
			this.FontInfo.FontType = GetFontType;
			OnFontInfoChange();
			OnVisibiltyLinkClear();
		}

		private void OnSizeChange(object sender, EventArgs e)
		{
			this.FontInfo.Size = GetSize;
			OnFontInfoChange();
			OnVisibiltyLinkClear();
		}

		private void OnLinkClearClick(object sender, EventArgs e)
		{
			// Goes through the combo boxes so their handlers update FontInfo, the sample and the
			// link.
			SetFontInfo(CustomeFontType.Arial, 10);
		}

		/// <summary>
		/// Освободить все используемые ресурсы.
		/// </summary>
		/// <param name="disposing">истинно, если управляемый ресурс должен быть удален; иначе ложно.</param>
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Код, автоматически созданный конструктором форм Windows

		/// <summary>
		/// Обязательный метод для поддержки конструктора - не изменяйте
		/// содержимое данного метода при помощи редактора кода.
		/// </summary>
		private void InitializeComponent()
		{
			this.tlpMain = new System.Windows.Forms.TableLayoutPanel();
			this.tlpButtons = new System.Windows.Forms.TableLayoutPanel();
			this.btnCancel = new System.Windows.Forms.Button();
			this.btnOk = new System.Windows.Forms.Button();
			this.tlpFontInfo = new System.Windows.Forms.TableLayoutPanel();
			this.cmbSize = new System.Windows.Forms.ComboBox();
			this.lblSize = new System.Windows.Forms.Label();
			this.lblFont = new System.Windows.Forms.Label();
			this.cmbFont = new System.Windows.Forms.ComboBox();
			this.gbSample = new System.Windows.Forms.GroupBox();
			this.lblSample = new System.Windows.Forms.Label();
			this.linkDefault = new System.Windows.Forms.LinkLabel();
			this.tlpMain.SuspendLayout();
			this.tlpButtons.SuspendLayout();
			this.tlpFontInfo.SuspendLayout();
			this.gbSample.SuspendLayout();
			this.SuspendLayout();
			// 
			// tlpMain
			// 
			this.tlpMain.AutoSize = true;
			this.tlpMain.BackColor = System.Drawing.SystemColors.Control;
			this.tlpMain.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.Single;
			this.tlpMain.ColumnCount = 1;
			this.tlpMain.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.tlpMain.Controls.Add(this.tlpButtons, 0, 1);
			this.tlpMain.Controls.Add(this.tlpFontInfo, 0, 0);
			this.tlpMain.Dock = System.Windows.Forms.DockStyle.Fill;
			this.tlpMain.Location = new System.Drawing.Point(0, 0);
			this.tlpMain.Margin = new System.Windows.Forms.Padding(0);
			this.tlpMain.Name = "tlpMain";
			this.tlpMain.RowCount = 2;
			this.tlpMain.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.tlpMain.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tlpMain.Size = new System.Drawing.Size(248, 204);
			this.tlpMain.TabIndex = 0;
			// 
			// tlpButtons
			// 
			this.tlpButtons.AutoSize = true;
			this.tlpButtons.ColumnCount = 3;
			this.tlpButtons.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.tlpButtons.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.tlpButtons.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.tlpButtons.Controls.Add(this.btnCancel, 2, 0);
			this.tlpButtons.Controls.Add(this.btnOk, 1, 0);
			this.tlpButtons.Dock = System.Windows.Forms.DockStyle.Fill;
			this.tlpButtons.Location = new System.Drawing.Point(4, 171);
			this.tlpButtons.Name = "tlpButtons";
			this.tlpButtons.RowCount = 1;
			this.tlpButtons.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tlpButtons.Size = new System.Drawing.Size(240, 29);
			this.tlpButtons.TabIndex = 0;
			// 
			// btnCancel
			// 
			this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnCancel.AutoSize = true;
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(162, 3);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(75, 23);
			this.btnCancel.TabIndex = 3;
			this.btnCancel.Text = "Отмена";
			this.btnCancel.UseVisualStyleBackColor = true;
			// 
			// btnOk
			// 
			this.btnOk.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnOk.AutoSize = true;
			this.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnOk.Location = new System.Drawing.Point(81, 3);
			this.btnOk.Name = "btnOk";
			this.btnOk.Size = new System.Drawing.Size(75, 23);
			this.btnOk.TabIndex = 2;
			this.btnOk.Text = "ОК";
			this.btnOk.UseVisualStyleBackColor = true;
			// 
			// tlpFontInfo
			// 
			this.tlpFontInfo.BackColor = System.Drawing.SystemColors.Control;
			this.tlpFontInfo.ColumnCount = 3;
			this.tlpFontInfo.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.tlpFontInfo.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.tlpFontInfo.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.tlpFontInfo.Controls.Add(this.cmbSize, 1, 1);
			this.tlpFontInfo.Controls.Add(this.lblSize, 1, 0);
			this.tlpFontInfo.Controls.Add(this.lblFont, 0, 0);
			this.tlpFontInfo.Controls.Add(this.cmbFont, 0, 1);
			this.tlpFontInfo.Controls.Add(this.gbSample, 0, 2);
			this.tlpFontInfo.Controls.Add(this.linkDefault, 0, 3);
			this.tlpFontInfo.Dock = System.Windows.Forms.DockStyle.Fill;
			this.tlpFontInfo.Location = new System.Drawing.Point(1, 1);
			this.tlpFontInfo.Margin = new System.Windows.Forms.Padding(0);
			this.tlpFontInfo.Name = "tlpFontInfo";
			this.tlpFontInfo.Padding = new System.Windows.Forms.Padding(10);
			this.tlpFontInfo.RowCount = 4;
			this.tlpFontInfo.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tlpFontInfo.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tlpFontInfo.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tlpFontInfo.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.tlpFontInfo.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
			this.tlpFontInfo.Size = new System.Drawing.Size(246, 166);
			this.tlpFontInfo.TabIndex = 1;
			// 
			// cmbSize
			// 
			this.cmbSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbSize.FormattingEnabled = true;
			this.cmbSize.Location = new System.Drawing.Point(163, 26);
			this.cmbSize.Name = "cmbSize";
			this.cmbSize.Size = new System.Drawing.Size(64, 21);
			this.cmbSize.TabIndex = 1;
			this.cmbSize.SelectedIndexChanged += new System.EventHandler(this.OnSizeChange);
			// 
			// lblSize
			// 
			this.lblSize.AutoSize = true;
			this.lblSize.Location = new System.Drawing.Point(163, 10);
			this.lblSize.Name = "lblSize";
			this.lblSize.Size = new System.Drawing.Size(49, 13);
			this.lblSize.TabIndex = 1;
			this.lblSize.Text = "Размер:";
			// 
			// lblFont
			// 
			this.lblFont.AutoSize = true;
			this.lblFont.Location = new System.Drawing.Point(13, 10);
			this.lblFont.Name = "lblFont";
			this.lblFont.Size = new System.Drawing.Size(44, 13);
			this.lblFont.TabIndex = 0;
			this.lblFont.Text = "Шрифт:";
			// 
			// cmbFont
			// 
			this.cmbFont.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbFont.FormattingEnabled = true;
			this.cmbFont.Location = new System.Drawing.Point(13, 26);
			this.cmbFont.Name = "cmbFont";
			this.cmbFont.Size = new System.Drawing.Size(144, 21);
			this.cmbFont.TabIndex = 0;
			this.cmbFont.SelectedIndexChanged += new System.EventHandler(this.OnFontTypeChange);
			// 
			// gbSample
			// 
			this.gbSample.Anchor = System.Windows.Forms.AnchorStyles.None;
			this.tlpFontInfo.SetColumnSpan(this.gbSample, 2);
			this.gbSample.Controls.Add(this.lblSample);
			this.gbSample.Location = new System.Drawing.Point(45, 53);
			this.gbSample.Name = "gbSample";
			this.gbSample.Size = new System.Drawing.Size(150, 80);
			this.gbSample.TabIndex = 4;
			this.gbSample.TabStop = false;
			this.gbSample.Text = "Образец";
			// 
			// lblSample
			// 
			this.lblSample.Dock = System.Windows.Forms.DockStyle.Fill;
			this.lblSample.Location = new System.Drawing.Point(3, 16);
			this.lblSample.Name = "lblSample";
			this.lblSample.Size = new System.Drawing.Size(144, 61);
			this.lblSample.TabIndex = 0;
			this.lblSample.Text = "АаBbБбФф";
			this.lblSample.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// linkDefault
			// 
			this.linkDefault.Anchor = System.Windows.Forms.AnchorStyles.Right;
			this.linkDefault.AutoSize = true;
			this.tlpFontInfo.SetColumnSpan(this.linkDefault, 2);
			this.linkDefault.Location = new System.Drawing.Point(150, 141);
			this.linkDefault.Margin = new System.Windows.Forms.Padding(0, 3, 0, 0);
			this.linkDefault.Name = "linkDefault";
			this.linkDefault.Size = new System.Drawing.Size(80, 13);
			this.linkDefault.TabIndex = 5;
			this.linkDefault.TabStop = true;
			this.linkDefault.Text = "По умолчанию";
			this.linkDefault.Click += new System.EventHandler(this.OnLinkClearClick);
			// 
			// FormFontCustom
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.ClientSize = new System.Drawing.Size(248, 204);
			this.Controls.Add(this.tlpMain);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "FormFontCustom";
			this.ShowIcon = false;
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Шрифт";
			this.Load += new System.EventHandler(this.OnLoad);
			this.tlpMain.ResumeLayout(false);
			this.tlpMain.PerformLayout();
			this.tlpButtons.ResumeLayout(false);
			this.tlpButtons.PerformLayout();
			this.tlpFontInfo.ResumeLayout(false);
			this.tlpFontInfo.PerformLayout();
			this.gbSample.ResumeLayout(false);
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		
		/// <summary>
		/// Wraps an enum value so the combo box shows its display name through ToString.
		/// </summary>
		internal class FontTypeItem
		{
			public CustomeFontType FontType;

			public FontTypeItem(CustomeFontType fontType)
			{
				FontType = fontType;
			}
			
			public override string ToString()
			{
				return FontType.GetDisplayName();
			}
		}
		#endregion
	}
}
