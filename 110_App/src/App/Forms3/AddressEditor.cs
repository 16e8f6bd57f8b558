/*
 * Edits a record through text boxes: OnUnbind copies an ITextRecord's values into the boxes via
 * FillFields, and OnBind writes the boxes back into the record via CollectFields, converting text
 * with helpers inherited from InputControl. After each fill and each change of Enabled,
 * checkFormDataChanged builds a new FormValidator, hooks six boxes' TextChanged to
 * RefreshValidation and runs it once, so every rule is rechecked on any edit. The lookup link,
 * wired on Load, fills the email and city boxes from an AddressRecord made by the overridable
 * CreateRecord.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using App.Adapters2;
using App.Commit;
using App.Core2;
using App.Grid;
using App.Import2;
using App.Items;
using App.Resources;

namespace App.Forms3
{
	public class AddressEditor : InputControl
	{
		/// <summary>
		/// Replaced on every checkFormDataChanged call; RefreshValidation reads it, so
		/// checkFormDataChanged must run before any validation.
		/// </summary>
		protected FormValidator validator;
		private System.ComponentModel.IContainer components;
		internal System.Windows.Forms.Label zipLabel;
		internal System.Windows.Forms.Label notesLabel;
		internal System.Windows.Forms.Label nameLabel;
		internal System.Windows.Forms.TextBox zipBox;
		internal System.Windows.Forms.TextBox notesBox;
		internal System.Windows.Forms.TextBox nameBox;
		internal System.Windows.Forms.Label emailLabel;
		internal System.Windows.Forms.TextBox emailBox;
		private CalendarButton openForm;
		internal System.Windows.Forms.TextBox codeBox;
		internal System.Windows.Forms.LinkLabel lookupLink;
		internal System.Windows.Forms.Label countryLabel;
		internal System.Windows.Forms.TextBox countryBox;
		internal System.Windows.Forms.Label phoneLabel;
		internal System.Windows.Forms.TextBox phoneBox;
		internal System.Windows.Forms.Label codeLabel;
		internal System.Windows.Forms.TextBox cityBox;
		internal System.Windows.Forms.Label cityLabel;
		private CheckBox checkBoxIsPerson;
		[System.Runtime.CompilerServices.SpecialName]
		public override System.Type GetExposureRecipients()
		{
			return typeof(ItemRecord);
		}
		public AddressEditor()
		{
			InitializeComponent();

			// The link's Click handler is attached here on Load rather than in the constructor.
			this.Load+= new EventHandler(AddressEditorLoad);
			this.EnabledChanged += new EventHandler(AddressEditor_EnabledChanged);
		}

		void AddressEditor_EnabledChanged(object sender, EventArgs e)
		{
			this.checkFormDataChanged();
		}

		private void AddressEditorLoad(object sender, EventArgs e)
		{
			this.lookupLink.Click += new EventHandler(lookupLink_Click);
		}

		private void lookupLink_Click(object sender, EventArgs e)
		{
			// The base CreateRecord never returns null, so the branch below only runs when an
			// override returns null; both boxes are then emptied and nothing is read.
			AddressRecord db_data = this.CreateRecord();

			// если не подходит для заполнения
			if (db_data == null)
			{
				this.emailBox.Clear();
				this.cityBox.Clear();

				return;
			}

			this.emailBox.Text= this.ToText(db_data.ReadPrimaryText());
			// ReadPrimary reads the key that CreateRecord wrote through WritePrimaryText, so the
			// city box gets that value unless the store already held one.
			this.cityBox.Text= this.ToText(db_data.ReadPrimary());
		}

		/// <summary>
		/// Moves data from the record into the form; a record that is not an ITextRecord is ignored
		/// and the boxes keep their text.
		/// </summary>
		public override void OnUnbind(ITypeProvider record)
		{
			if (record is ITextRecord)
				this.FillFields(record as ITextRecord);
        }

		/// <summary>
		/// Moves data from the form into the record, the reverse of OnUnbind; other record types
		/// are ignored.
		/// </summary>
		public override void OnBind(ITypeProvider record)
		{
			if (record is ITextRecord)
				this.CollectFields(record as ITextRecord);
        }

		protected void FillFields(ITextRecord data)
		{
			// начальное заполнение текстовых полей
			nameBox.Text= this.ToText(data.GetCount());
			emailBox.Text= this.ToText(data.GetComment());
			this.cityBox.Text= this.ToText(data.GetSource());
			this.zipBox.Text= this.ToText(data.GetReference());
			this.countryBox.Text= this.ToText(data.GetAmount());
			// The nullable expiry date is shown as text here and parsed back with TryParseDate in
			// CollectFields.
			this.codeBox.Text= this.FormatNullableDate(data.GetExpiry());
			phoneBox.Text= this.ToText(data.GetLimit());
            checkBoxIsPerson.Checked= data.GetIsRequired();
			notesBox.Text= this.ToText(data.Name3());
            // Rebuilds the validator and checks the freshly filled values at once.
            this.checkFormDataChanged();
        }

		protected void CollectFields(ITextRecord data)
		{
			((IAddressWriter) data).SetCount(this.GetIgnoredNames(nameBox.Text));
			data.SetComment(emailBox.Text);
			data.SetSource(this.cityBox.Text);
			data.SetReference(this.zipBox.Text);
			// The amount and limit boxes go through MigrateSection on the way back, while the
			// plain text fields are stored as typed.
			data.SetAmount(this.MigrateSection(this.countryBox.Text));
			data.SetExpiry(this.TryParseDate(this.codeBox.Text));
			data.SetLimit(this.MigrateSection(phoneBox.Text));
            data.SetIsRequired(checkBoxIsPerson.Checked);
			((INameHolder) data).Name4(notesBox.Text);
        }

		protected virtual AddressRecord CreateRecord()
		{
			// WritePrimaryText stores only if the key is absent, so a value already in the named
			// store wins over the one written here.
			AddressRecord my_data= new AddressRecord(StringTable.BRB());

			my_data.WritePrimaryText(StringTable.beF());

			return my_data;
		}
	
		private void checkFormDataChanged()
		{
			validator= new FormValidator();
			validator.Activate();

			// Only six boxes are hooked; phoneBox, notesBox and the check box are neither hooked
			// nor checked.
			nameBox.TextChanged+= new EventHandler(RefreshValidation);
			emailBox.TextChanged+= new EventHandler(RefreshValidation);
			cityBox.TextChanged+= new EventHandler(RefreshValidation);
			codeBox.TextChanged+= new EventHandler(RefreshValidation);
			zipBox.TextChanged+= new EventHandler(RefreshValidation);
			countryBox.TextChanged+= new EventHandler(RefreshValidation);

			// начальная проверка
			this.RefreshValidation(null,null);
		}

		public void RefreshValidation(object sender, EventArgs e)
		{
			// Every box is passed to MarkValid before its own rules, in the same order for each
			// box.
			validator.MarkValid(nameBox);
			validator.CheckInteger(nameBox);
			validator.RequireValue(nameBox);

			validator.MarkValid(emailBox);
			validator.RequireValue(emailBox);

			validator.MarkValid(cityBox);
			validator.RequireValue(cityBox);

			validator.MarkValid(codeBox);
			validator.CheckDateNotOutOfRange(codeBox);

			validator.MarkValid(zipBox);
			validator.CheckNationalId(zipBox);

			validator.MarkValid(countryBox);
			validator.RequireValue(countryBox);
			// The amount must be present and at least zero; the upper bound is double.MaxValue.
			validator.CheckMoneyRange(countryBox, 0d, double.MaxValue);
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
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
		/// Требуемый метод для поддержки конструктора - не изменяйте 
		/// содержимое этого метода с помощью редактора кода.
		/// </summary>
		private void InitializeComponent()
		{
            this.openForm = new CalendarButton();
            this.lookupLink = new System.Windows.Forms.LinkLabel();
            this.countryLabel = new System.Windows.Forms.Label();
            this.emailLabel = new System.Windows.Forms.Label();
            this.nameLabel = new System.Windows.Forms.Label();
            this.countryBox = new System.Windows.Forms.TextBox();
            this.nameBox = new System.Windows.Forms.TextBox();
            this.emailBox = new System.Windows.Forms.TextBox();
            this.phoneLabel = new System.Windows.Forms.Label();
            this.phoneBox = new System.Windows.Forms.TextBox();
            this.codeLabel = new System.Windows.Forms.Label();
            this.codeBox = new System.Windows.Forms.TextBox();
            this.cityBox = new System.Windows.Forms.TextBox();
            this.zipLabel = new System.Windows.Forms.Label();
            this.notesBox = new System.Windows.Forms.TextBox();
            this.notesLabel = new System.Windows.Forms.Label();
            this.zipBox = new System.Windows.Forms.TextBox();
            this.cityLabel = new System.Windows.Forms.Label();
            this.checkBoxIsPerson = new System.Windows.Forms.CheckBox();
            this.SuspendLayout();
            // 
            // openForm
            // 
            this.openForm.Location = new System.Drawing.Point(274, 155);
            this.openForm.Name = StringTable.dnX();
            this.openForm.Size = new System.Drawing.Size(16, 16);
            this.openForm.TabIndex = 13;
            // 
            // lookupLink
            // 
            this.lookupLink.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.lookupLink.AutoSize = true;
            this.lookupLink.Location = new System.Drawing.Point(702, 37);
            this.lookupLink.Name = StringTable.dnZ();
            this.lookupLink.Size = new System.Drawing.Size(76, 17);
            this.lookupLink.TabIndex = 4;
            this.lookupLink.TabStop = true;
            this.lookupLink.Text = StringTable.BSx();
            // 
            // countryLabel
            // 
            this.countryLabel.AutoSize = true;
            this.countryLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.countryLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25F);
            this.countryLabel.Location = new System.Drawing.Point(14, 122);
            this.countryLabel.Name = StringTable.bT();
            this.countryLabel.Size = new System.Drawing.Size(160, 17);
            this.countryLabel.TabIndex = 9;
            this.countryLabel.Text = StringTable.dnz();
            // 
            // emailLabel
            // 
            this.emailLabel.AutoSize = true;
            this.emailLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.emailLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25F);
            this.emailLabel.Location = new System.Drawing.Point(14, 34);
            this.emailLabel.Name = StringTable.dnq();
            this.emailLabel.Size = new System.Drawing.Size(70, 17);
            this.emailLabel.TabIndex = 2;
            this.emailLabel.Text = StringTable.dnY();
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
            // countryBox
            // 
            this.countryBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.countryBox.Location = new System.Drawing.Point(172, 122);
            this.countryBox.MaxLength = 12;
            this.countryBox.Name = StringTable.dnQ();
            this.countryBox.Size = new System.Drawing.Size(267, 24);
            this.countryBox.TabIndex = 10;
            this.countryBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.countryBox.WordWrap = false;
            // 
            // nameBox
            // 
            this.nameBox.Location = new System.Drawing.Point(172, 8);
            this.nameBox.MaxLength = 50;
            this.nameBox.Name = StringTable.dnR();
            this.nameBox.Size = new System.Drawing.Size(96, 24);
            this.nameBox.TabIndex = 1;
            this.nameBox.WordWrap = false;
            // 
            // emailBox
            // 
            this.emailBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.emailBox.Location = new System.Drawing.Point(172, 34);
            this.emailBox.MaxLength = 50;
            this.emailBox.Name = StringTable.dnx();
            this.emailBox.Size = new System.Drawing.Size(524, 24);
            this.emailBox.TabIndex = 3;
            this.emailBox.WordWrap = false;
            // 
            // phoneLabel
            // 
            this.phoneLabel.AutoSize = true;
            this.phoneLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.phoneLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25F);
            this.phoneLabel.Location = new System.Drawing.Point(14, 184);
            this.phoneLabel.Name = StringTable.CachedString938();
            this.phoneLabel.Size = new System.Drawing.Size(158, 17);
            this.phoneLabel.TabIndex = 14;
            this.phoneLabel.Text = StringTable.dOA();
            // 
            // phoneBox
            // 
            this.phoneBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.phoneBox.Location = new System.Drawing.Point(172, 182);
            this.phoneBox.MaxLength = 12;
            this.phoneBox.Name = StringTable.dOa();
            this.phoneBox.Size = new System.Drawing.Size(267, 24);
            this.phoneBox.TabIndex = 15;
            this.phoneBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.phoneBox.WordWrap = false;
            // 
            // codeLabel
            // 
            this.codeLabel.AutoSize = true;
            this.codeLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.codeLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25F);
            this.codeLabel.Location = new System.Drawing.Point(14, 155);
            this.codeLabel.Name = StringTable.CachedString935();
            this.codeLabel.Size = new System.Drawing.Size(146, 17);
            this.codeLabel.TabIndex = 11;
            this.codeLabel.Text = StringTable.CTS();
            // 
            // codeBox
            // 
            this.codeBox.Location = new System.Drawing.Point(172, 152);
            this.codeBox.MaxLength = 50;
            this.codeBox.Name = StringTable.BId();
            this.codeBox.Size = new System.Drawing.Size(96, 24);
            this.codeBox.TabIndex = 12;
            this.codeBox.WordWrap = false;
            // 
            // cityBox
            // 
            this.cityBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.cityBox.Location = new System.Drawing.Point(172, 62);
            this.cityBox.MaxLength = 50;
            this.cityBox.Name = StringTable.dOB();
            this.cityBox.Size = new System.Drawing.Size(606, 24);
            this.cityBox.TabIndex = 6;
            this.cityBox.WordWrap = false;
            // 
            // zipLabel
            // 
            this.zipLabel.AutoSize = true;
            this.zipLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.zipLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25F);
            this.zipLabel.Location = new System.Drawing.Point(14, 92);
            this.zipLabel.Name = StringTable.Bgu();
            this.zipLabel.Size = new System.Drawing.Size(40, 17);
            this.zipLabel.TabIndex = 7;
            this.zipLabel.Text = StringTable.CCr();
            // 
            // notesBox
            // 
            this.notesBox.AcceptsReturn = true;
            this.notesBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.notesBox.Location = new System.Drawing.Point(172, 216);
            this.notesBox.Multiline = true;
            this.notesBox.Name = StringTable.ccd();
            this.notesBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.notesBox.Size = new System.Drawing.Size(606, 39);
            this.notesBox.TabIndex = 18;
            // 
            // notesLabel
            // 
            this.notesLabel.AutoSize = true;
            this.notesLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.notesLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25F);
            this.notesLabel.Location = new System.Drawing.Point(14, 219);
            this.notesLabel.Name = StringTable.CKE();
            this.notesLabel.Size = new System.Drawing.Size(92, 17);
            this.notesLabel.TabIndex = 17;
            this.notesLabel.Text = StringTable.ccV();
            // 
            // zipBox
            // 
            this.zipBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.zipBox.Location = new System.Drawing.Point(172, 92);
            this.zipBox.MaxLength = 12;
            this.zipBox.Name = StringTable.dny();
            this.zipBox.Size = new System.Drawing.Size(267, 24);
            this.zipBox.TabIndex = 8;
            this.zipBox.WordWrap = false;
            // 
            // cityLabel
            // 
            this.cityLabel.AutoSize = true;
            this.cityLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.cityLabel.Font = new System.Drawing.Font(StringTable.bs(), 8.25F);
            this.cityLabel.Location = new System.Drawing.Point(14, 62);
            this.cityLabel.Name = StringTable.dOb();
            this.cityLabel.Size = new System.Drawing.Size(117, 17);
            this.cityLabel.TabIndex = 5;
            this.cityLabel.Text = StringTable.dOC();
            // 
            // checkBoxIsPerson
            // 
            this.checkBoxIsPerson.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.checkBoxIsPerson.AutoSize = true;
            this.checkBoxIsPerson.Location = new System.Drawing.Point(452, 184);
            this.checkBoxIsPerson.Name = StringTable.dOc();
            this.checkBoxIsPerson.Size = new System.Drawing.Size(315, 21);
            this.checkBoxIsPerson.TabIndex = 16;
            this.checkBoxIsPerson.Text = StringTable.dOD();
            this.checkBoxIsPerson.UseVisualStyleBackColor = true;
            // 
            // AddressEditor
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 17F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.checkBoxIsPerson);
            this.Controls.Add(this.phoneBox);
            this.Controls.Add(this.countryBox);
            this.Controls.Add(this.cityBox);
            this.Controls.Add(this.cityLabel);
            this.Controls.Add(this.codeLabel);
            this.Controls.Add(this.phoneLabel);
            this.Controls.Add(this.countryLabel);
            this.Controls.Add(this.lookupLink);
            this.Controls.Add(this.codeBox);
            this.Controls.Add(this.emailBox);
            this.Controls.Add(this.emailLabel);
            this.Controls.Add(this.nameBox);
            this.Controls.Add(this.nameLabel);
            this.Controls.Add(this.notesBox);
            this.Controls.Add(this.notesLabel);
            this.Controls.Add(this.zipLabel);
            this.Controls.Add(this.zipBox);
            this.Controls.Add(this.openForm);
            this.Font = new System.Drawing.Font(StringTable.bs(), 8.25F);
            this.Name = StringTable.dOd();
            this.Padding = new System.Windows.Forms.Padding(4);
            this.Size = new System.Drawing.Size(797, 276);
            this.ResumeLayout(false);
            this.PerformLayout();

		}
		#endregion
    }

}
