/*
 * Holds two types: AddressRecord, a named SettingsStore whose one key is read by ReadPrimary and
 * written by WritePrimaryText only when absent, and CompactAddressEditor, a shorter form that
 * binds a ChangeEventArgs record to four text boxes. The editor follows the same cycle as the full
 * address editor: OnUnbind fills the boxes from the record, OnBind collects them back, and each
 * fill or change of Enabled rebuilds the FormValidator, hooks three boxes' TextChanged to
 * RefreshValidation and validates once.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using App.Adapters2;
using App.Commit;
using App.Grid;
using App.Import2;
using App.Items;
using App.Resources;

namespace App.Forms3
{
	public class AddressRecord : SettingsStore
	{
		public const string AddressKey = "address";

		public AddressRecord(string name) : base(name)
		{
		}

		public string ReadPrimary ()
		{
			// The `as string` cast turns a stored value that is not a string into null rather than
			// throwing.
			return this.Lookup(StringTable.WD()) as string;
		}

		public void WritePrimaryText (string значение)
		{
			// StoreIfAbsent keeps any value already under the key, so a second call with a
			// different value changes nothing.
			this.StoreIfAbsent(StringTable.WD(), значение);
		}
	}

	public class CompactAddressEditor : InputControl
	{
		protected FormValidator validator;

		private System.ComponentModel.IContainer components;
		internal System.Windows.Forms.Label notesLabel;
		internal System.Windows.Forms.Label nameLabel;
		internal System.Windows.Forms.TextBox notesBox;
		internal System.Windows.Forms.TextBox nameBox;
		internal System.Windows.Forms.Label emailLabel;
		internal System.Windows.Forms.TextBox emailBox;
		internal System.Windows.Forms.TextBox regionBox;
		internal System.Windows.Forms.Label regionLabel;

        [System.Runtime.CompilerServices.SpecialName]
		public override System.Type GetExposureRecipients()
		{
			return typeof(MeasureEntity);
		}

		public CompactAddressEditor()
		{
			// Требуется для поддержки конструктора Windows Forms
			InitializeComponent();

			// The Load handler does nothing; only the Enabled change and a fill trigger
			// validation.
			this.Load+= new EventHandler(CompactAddressEditorLoad);
			// добавим событие изменения статуса активации
			this.EnabledChanged += new EventHandler(CompactAddressEditor_EnabledChanged);
		}

		/// <summary>
		/// событие изменения статуса активации
		/// </summary>
		private void CompactAddressEditor_EnabledChanged(object sender, EventArgs e)
		{
			// Each change of Enabled rebuilds the validator and rechecks the boxes.
			this.CheckCare();
		}
	
		private void CompactAddressEditorLoad(object sender, EventArgs e)
		{
		}
		
		/// <summary>
		/// данные объекта передаются в форму.
		/// </summary>
		public override void OnUnbind(ITypeProvider record)
		{
			// Only a ChangeEventArgs record is copied into the boxes; any other record leaves them
			// untouched.
			if (record is ChangeEventArgs)
				this.FillFields(record as ChangeEventArgs);
        }
		
		/// <summary>
		/// данные формы передаются в объект.
		/// </summary>
		public override void OnBind(ITypeProvider record)
		{
			if (record is ChangeEventArgs)
				this.CollectFields(record as ChangeEventArgs);
        }

		protected void FillFields(ChangeEventArgs data)
		{
			// начальное заполнение текстовых полей
			nameBox.Text= this.ToText(data.GetCount());
			// The email box shows the record's notes and the region box its score.
			emailBox.Text= this.ToText(data.GetNotes());
			this.regionBox.Text = this.ToText(data.GetScore());
			this.notesBox.Text = this.ToText(data.Name3());
			this.CheckCare();
        }

		protected void CollectFields(ChangeEventArgs data)
		{
			((IAddressWriter) data).SetCount(this.GetIgnoredNames(nameBox.Text));
			data.SetNotes(emailBox.Text);
			// The score text goes through MigrateSection before being stored, while the notes text
			// is stored as typed.
			data.SetScore(this.MigrateSection(this.regionBox.Text));
			((INameHolder) data).Name4(this.notesBox.Text);
		}
	
		/// <summary>
		/// проверка.
		/// </summary>
		private void CheckCare()
		{
			// начальная инициализация
			validator= new FormValidator();
			// включить проверку
			validator.Activate();

			// The notes box is not hooked, so its edits never trigger validation.
			nameBox.TextChanged += new EventHandler(this.RefreshValidation);
			emailBox.TextChanged += new EventHandler(this.RefreshValidation);
			regionBox.TextChanged += new EventHandler(this.RefreshValidation);

			// начальная проверка
			this.RefreshValidation(null,null);
		}
	
		/// <summary>
		/// проверка корректности данных.
		/// </summary>
		public void RefreshValidation(object sender, EventArgs e)
		{
			validator.MarkValid(nameBox);
			validator.CheckInteger(nameBox);
			validator.RequireValue(nameBox);

			validator.MarkValid(emailBox);
			validator.RequireValue(emailBox);

			validator.MarkValid(regionBox);
			// The region box must be at least zero but, unlike nameBox and emailBox, has no
			// RequireValue rule.
			validator.CheckMoneyRange(regionBox, 0d, double.MaxValue);
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			// Dispose frees the components container when disposing and then always calls the base
			// Dispose.
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

        #region Код, автоматически созданный конструктором форм Windows
		/// <summary>
		/// Требуемый метод для поддержки конструктора - не изменяйте 
		/// содержимое этого метода с помощью редактора кода.
		/// </summary>
		private void InitializeComponent()
		{
            this.regionLabel = new System.Windows.Forms.Label();
            this.regionBox = new System.Windows.Forms.TextBox();
            this.emailBox = new System.Windows.Forms.TextBox();
            this.emailLabel = new System.Windows.Forms.Label();
            this.nameBox = new System.Windows.Forms.TextBox();
            this.nameLabel = new System.Windows.Forms.Label();
            this.notesBox = new System.Windows.Forms.TextBox();
            this.notesLabel = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // regionLabel
            // 
            this.regionLabel.AutoSize = true;
            this.regionLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.regionLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25F);
            this.regionLabel.Location = new System.Drawing.Point(14, 61);
            this.regionLabel.Name = StringTable.dnP();
            this.regionLabel.Size = new System.Drawing.Size(55, 17);
            this.regionLabel.TabIndex = 4;
            this.regionLabel.Text = StringTable.dnp();
            // 
            // regionBox
            // 
            this.regionBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.regionBox.Location = new System.Drawing.Point(161, 61);
            this.regionBox.MaxLength = 255;
            this.regionBox.Name = StringTable.dnQ();
            this.regionBox.Size = new System.Drawing.Size(267, 24);
            this.regionBox.TabIndex = 5;
            this.regionBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.regionBox.WordWrap = false;
            // 
            // emailBox
            // 
            this.emailBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.emailBox.Location = new System.Drawing.Point(161, 34);
            this.emailBox.MaxLength = 50;
            this.emailBox.Name = StringTable.lg();
            this.emailBox.Size = new System.Drawing.Size(606, 24);
            this.emailBox.TabIndex = 3;
            this.emailBox.WordWrap = false;
            // 
            // emailLabel
            // 
            this.emailLabel.AutoSize = true;
            this.emailLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.emailLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25F);
            this.emailLabel.Location = new System.Drawing.Point(14, 34);
            this.emailLabel.Name = StringTable.dnq();
            this.emailLabel.Size = new System.Drawing.Size(106, 17);
            this.emailLabel.TabIndex = 2;
            this.emailLabel.Text = StringTable.dIC();
            // 
            // nameBox
            // 
            this.nameBox.Location = new System.Drawing.Point(161, 8);
            this.nameBox.MaxLength = 50;
            this.nameBox.Name = StringTable.dnR();
            this.nameBox.Size = new System.Drawing.Size(96, 24);
            this.nameBox.TabIndex = 1;
            this.nameBox.WordWrap = false;
            // 
            // nameLabel
            // 
            this.nameLabel.AutoSize = true;
            this.nameLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.nameLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25F);
            this.nameLabel.Location = new System.Drawing.Point(14, 8);
            this.nameLabel.Name = StringTable.Bgn();
            this.nameLabel.Size = new System.Drawing.Size(54, 17);
            this.nameLabel.TabIndex = 0;
            this.nameLabel.Text = StringTable.dnr();
            // 
            // notesBox
            // 
            this.notesBox.AcceptsReturn = true;
            this.notesBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.notesBox.Location = new System.Drawing.Point(161, 93);
            this.notesBox.Multiline = true;
            this.notesBox.Name = StringTable.ccd();
            this.notesBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.notesBox.Size = new System.Drawing.Size(606, 39);
            this.notesBox.TabIndex = 7;
            // 
            // notesLabel
            // 
            this.notesLabel.AutoSize = true;
            this.notesLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.notesLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25F);
            this.notesLabel.Location = new System.Drawing.Point(14, 96);
            this.notesLabel.Name = StringTable.CKE();
            this.notesLabel.Size = new System.Drawing.Size(92, 17);
            this.notesLabel.TabIndex = 6;
            this.notesLabel.Text = StringTable.ccV();
            // 
            // CompactAddressEditor
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 17F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.regionBox);
            this.Controls.Add(this.emailBox);
            this.Controls.Add(this.emailLabel);
            this.Controls.Add(this.nameBox);
            this.Controls.Add(this.nameLabel);
            this.Controls.Add(this.notesBox);
            this.Controls.Add(this.notesLabel);
            this.Controls.Add(this.regionLabel);
            this.Font = new System.Drawing.Font(StringTable.bs(), 8.25F);
            this.Name = StringTable.dOE();
            this.Padding = new System.Windows.Forms.Padding(4);
            this.Size = new System.Drawing.Size(797, 142);
            this.ResumeLayout(false);
            this.PerformLayout();

		}
		#endregion
    }
}
