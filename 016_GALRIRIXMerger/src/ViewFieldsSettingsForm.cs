/*
 * ViewFieldsSettingsForm is a dialog whose six boolean properties read and write its check boxes
 * directly, so the values live only in the controls. ViewFieldsSettings holds the same six values
 * in fields that default to true. Load copies all six from any IViewFieldsSettings to another,
 * which moves values between the holder and the form in either direction.
 */
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace GALRIRIX.Merger
{
	/// <summary>
	/// Summary description for ViewFieldsSettingsForm.
	/// </summary>
	public class ViewFieldsSettingsForm : System.Windows.Forms.Form, IViewFieldsSettings
	{
		#region Контрол на форме
		
		protected System.Windows.Forms.CheckBox checkShowImportColumn;
		protected System.Windows.Forms.CheckBox checkEditKeyFields;
		protected System.Windows.Forms.LinkLabel	linkSelectAll;
		protected System.Windows.Forms.CheckBox	checkShowEqualFields;
		protected System.Windows.Forms.CheckBox		checkShowEmptyFields;
		protected System.Windows.Forms.CheckBox		checkShowAbsentFields;
		protected System.Windows.Forms.CheckBox		checkShowInfillFields;
		/// <summary>
		/// The designer gives these buttons DialogResult OK and Cancel and makes them the accept
		/// and cancel buttons, so ShowDialog returns that result without any click handler.
		/// </summary>
		protected System.Windows.Forms.Button		btnOk;
		protected System.Windows.Forms.Button		btnCancel;
		protected System.Windows.Forms.GroupBox gboxCheckBoxes;
		private System.Windows.Forms.GroupBox gboxSplitter;


		/// <summary>
		/// Checked is read at the moment of the call, so values taken after the dialog closes
		/// reflect the boxes as left, even on Cancel.
		/// </summary>
		public bool ShowInfill
		{
			get
			{
				return this.checkShowInfillFields.Checked;
			}
			set
			{
				this.checkShowInfillFields.Checked = value;
			}
		}

		public bool ShowAbsent
		{
			get
			{
				return this.checkShowAbsentFields.Checked;
			}
			set
			{
				this.checkShowAbsentFields.Checked = value;
			}
		}

		public bool ShowEmpty
		{
			get
			{
				return this.checkShowEmptyFields.Checked;
			}
			set
			{
				this.checkShowEmptyFields.Checked = value;
			}
		}

		public bool ShowEqual
		{
			get
			{
				return this.checkShowEqualFields.Checked;
			}
			set
			{
				this.checkShowEqualFields.Checked = value;
			}
		}

		public bool EditKeyFields
		{
			get
			{
				return this.checkEditKeyFields.Checked;
			}
			set
			{
				this.checkEditKeyFields.Checked = value;
			}
		}

		/// <summary>
		/// Backed by checkShowImportColumn.
		/// </summary>
		public bool ShowNewColumn
		{
			get
			{
				return this.checkShowImportColumn.Checked;
			}
			set
			{
				this.checkShowImportColumn.Checked = value;
			}
		}

		#endregion

		/// <summary>
		/// Must not be changed
		/// </summary>
		protected System.ComponentModel.Container components = null;

		/// <summary>
		/// A new form starts with only checkShowInfillFields checked, as the designer sets, and the
		/// others unchecked, unlike the all-true defaults of ViewFieldsSettings.
		/// </summary>
		public ViewFieldsSettingsForm()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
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


		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		protected void InitializeComponent()
		{
			this.checkShowImportColumn = new System.Windows.Forms.CheckBox();
			this.checkEditKeyFields = new System.Windows.Forms.CheckBox();
			this.linkSelectAll = new System.Windows.Forms.LinkLabel();
			this.checkShowEqualFields = new System.Windows.Forms.CheckBox();
			this.checkShowEmptyFields = new System.Windows.Forms.CheckBox();
			this.checkShowAbsentFields = new System.Windows.Forms.CheckBox();
			this.checkShowInfillFields = new System.Windows.Forms.CheckBox();
			this.btnOk = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.gboxCheckBoxes = new System.Windows.Forms.GroupBox();
			this.gboxSplitter = new System.Windows.Forms.GroupBox();
			this.gboxCheckBoxes.SuspendLayout();
			this.SuspendLayout();
			// 
			// checkShowImportColumn
			// 
			this.checkShowImportColumn.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.checkShowImportColumn.Location = new System.Drawing.Point(24, 176);
			this.checkShowImportColumn.Name = "checkShowImportColumn";
			this.checkShowImportColumn.Size = new System.Drawing.Size(272, 16);
			this.checkShowImportColumn.TabIndex = 52;
			this.checkShowImportColumn.Text = "Показывать Импортуемую колонку";
			// 
			// checkEditKeyFields
			// 
			this.checkEditKeyFields.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.checkEditKeyFields.Location = new System.Drawing.Point(24, 152);
			this.checkEditKeyFields.Name = "checkEditKeyFields";
			this.checkEditKeyFields.Size = new System.Drawing.Size(272, 16);
			this.checkEditKeyFields.TabIndex = 51;
			this.checkEditKeyFields.Text = "Разрешить редактировать ключевые поля";
			// 
			// linkSelectAll
			// 
			this.linkSelectAll.AutoSize = true;
			this.linkSelectAll.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.linkSelectAll.Location = new System.Drawing.Point(358, 112);
			this.linkSelectAll.Name = "linkSelectAll";
			this.linkSelectAll.Size = new System.Drawing.Size(74, 16);
			this.linkSelectAll.TabIndex = 46;
			this.linkSelectAll.TabStop = true;
			this.linkSelectAll.Text = "отметить все";
			this.linkSelectAll.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.linkSelectAll.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linkSelectAll_LinkClicked);
			// 
			// checkShowEqualFields
			// 
			this.checkShowEqualFields.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.checkShowEqualFields.Location = new System.Drawing.Point(16, 96);
			this.checkShowEqualFields.Name = "checkShowEqualFields";
			this.checkShowEqualFields.Size = new System.Drawing.Size(416, 16);
			this.checkShowEqualFields.TabIndex = 42;
			this.checkShowEqualFields.Text = "импортируемое и существующее значения — СОВПАДАЮТ";
			// 
			// checkShowEmptyFields
			// 
			this.checkShowEmptyFields.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.checkShowEmptyFields.Location = new System.Drawing.Point(16, 72);
			this.checkShowEmptyFields.Name = "checkShowEmptyFields";
			this.checkShowEmptyFields.Size = new System.Drawing.Size(416, 16);
			this.checkShowEmptyFields.TabIndex = 43;
			this.checkShowEmptyFields.Text = "импортируемое и существующее значения — НЕ ЗАПОЛНЕНЫ";
			// 
			// checkShowAbsentFields
			// 
			this.checkShowAbsentFields.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.checkShowAbsentFields.Location = new System.Drawing.Point(16, 48);
			this.checkShowAbsentFields.Name = "checkShowAbsentFields";
			this.checkShowAbsentFields.Size = new System.Drawing.Size(416, 16);
			this.checkShowAbsentFields.TabIndex = 44;
			this.checkShowAbsentFields.Tag = "";
			this.checkShowAbsentFields.Text = "импортируемое значение — не заполнено, существующее — ЗАПОЛНЕНО";
			// 
			// checkShowInfillFields
			// 
			this.checkShowInfillFields.Checked = true;
			this.checkShowInfillFields.CheckState = System.Windows.Forms.CheckState.Checked;
			this.checkShowInfillFields.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.checkShowInfillFields.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
			this.checkShowInfillFields.Location = new System.Drawing.Point(16, 24);
			this.checkShowInfillFields.Name = "checkShowInfillFields";
			this.checkShowInfillFields.Size = new System.Drawing.Size(416, 16);
			this.checkShowInfillFields.TabIndex = 45;
			this.checkShowInfillFields.Text = "импортируемое значение — ЗАПОЛНЕНО, существующее — не заполнено";
			// 
			// btnOk
			// 
			this.btnOk.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnOk.Location = new System.Drawing.Point(264, 212);
			this.btnOk.Name = "btnOk";
			this.btnOk.Size = new System.Drawing.Size(88, 24);
			this.btnOk.TabIndex = 53;
			this.btnOk.Text = "ОК";
			// 
			// btnCancel
			// 
			this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnCancel.Location = new System.Drawing.Point(360, 212);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(88, 24);
			this.btnCancel.TabIndex = 54;
			this.btnCancel.Text = "Отмена";
			// 
			// gboxCheckBoxes
			// 
			this.gboxCheckBoxes.Controls.Add(this.checkShowInfillFields);
			this.gboxCheckBoxes.Controls.Add(this.checkShowAbsentFields);
			this.gboxCheckBoxes.Controls.Add(this.checkShowEmptyFields);
			this.gboxCheckBoxes.Controls.Add(this.checkShowEqualFields);
			this.gboxCheckBoxes.Controls.Add(this.linkSelectAll);
			this.gboxCheckBoxes.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.gboxCheckBoxes.Location = new System.Drawing.Point(8, 8);
			this.gboxCheckBoxes.Name = "gboxCheckBoxes";
			this.gboxCheckBoxes.Size = new System.Drawing.Size(440, 136);
			this.gboxCheckBoxes.TabIndex = 55;
			this.gboxCheckBoxes.TabStop = false;
			this.gboxCheckBoxes.Text = "Показать поля, где";
			// 
			// gboxSplitter
			// 
			this.gboxSplitter.Location = new System.Drawing.Point(0, 200);
			this.gboxSplitter.Name = "gboxSplitter";
			this.gboxSplitter.Size = new System.Drawing.Size(480, 4);
			this.gboxSplitter.TabIndex = 56;
			this.gboxSplitter.TabStop = false;
			this.gboxSplitter.Text = "gboxSplitter";
			// 
			// ViewFieldsSettingsForm
			// 
			this.AcceptButton = this.btnOk;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(458, 244);
			this.Controls.Add(this.gboxSplitter);
			this.Controls.Add(this.gboxCheckBoxes);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOk);
			this.Controls.Add(this.checkShowImportColumn);
			this.Controls.Add(this.checkEditKeyFields);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "ViewFieldsSettingsForm";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Настройки редактора конфликта";
			this.gboxCheckBoxes.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		#region	Сам и Диспетчер
		
		/// <summary>
		/// Checks only the four field filters in the group box; EditKeyFields and ShowNewColumn
		/// keep their state.
		/// </summary>
		protected void linkSelectAll_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			this.checkShowAbsentFields.Checked = true;
			this.checkShowEmptyFields.Checked = true;
			this.checkShowEqualFields.Checked = true;
			this.checkShowInfillFields.Checked = true;
		}

		#endregion
	}
	/// <summary>
	/// Структура для передачи в форму
	/// </summary>
	public class ViewFieldsSettings : IViewFieldsSettings
	{
		public bool ShowInfill
		{
			get { return this.showInfill; }
			set { this.showInfill = value; }
		}

		public bool ShowAbsent
		{
			get { return this.showAbsent; }
			set { this.showAbsent = value; }
		}

		public bool ShowEmpty
		{
			get { return this.showEmpty; }
			set { this.showEmpty = value; }
		}

		public bool ShowEqual
		{
			get { return this.showEqual; }
			set { this.showEqual = value; }
		}

		public bool EditKeyFields
		{
			get { return this.editKeyFields; }
			set { this.editKeyFields = value; }
		}

		public bool ShowNewColumn
		{
			get { return this.showNewColumn; }
			set { this.showNewColumn = value; }
		}

		/// <summary>
		/// All six default to true, so loading a new holder into the form checks every box.
		/// </summary>
		private bool showInfill	= true;
		private bool showAbsent	= true;
		private bool showEmpty	= true;
		private bool showEqual	= true;
		private bool editKeyFields = true;
		private bool showNewColumn = true;

		/// <summary>
		/// Копирование настроек из src в dst
		/// </summary>
		public static void Load(IViewFieldsSettings dst, IViewFieldsSettings src)
		{
			// Both dst and src must be non-null; each property is read from src and written to dst
			// with no check for changes.
			dst.ShowInfill		= src.ShowInfill;
			dst.ShowAbsent		= src.ShowAbsent;
			dst.ShowEmpty		= src.ShowEmpty;
			dst.ShowEqual		= src.ShowEqual;
			dst.EditKeyFields	= src.EditKeyFields;
			dst.ShowNewColumn	= src.ShowNewColumn;
		}
	}


}
