/*
 * Modal form that edits one Результаты record through four drop-down lists and a free-text source
 * box. Callers push values in with ApplyResults before ShowDialog and read them back with
 * CollectResults after OK; each selection change in three of the lists reruns ValidateFields. The
 * petition list holds several items with the same Ходатайствовать value that differ only by target
 * procedure type, so the procedure type travels with the value when selecting and reading.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using OBVEVO.Domain.FA;
using static App.Resources.StringTable;

namespace Persistence
{
	public partial class ProcedureEditDialog : Form
	{
		/// <summary>
		/// Procedure that opened the dialog; the clear button uses it to compute the next procedure
		/// to propose.
		/// </summary>
		private Тип_процедуры z_отправившая_процедура;

		public ProcedureEditDialog(Тип_процедуры тип_процедуры = Тип_процедуры.РД, string дата_судебного_акта = null)
		{
			InitializeComponent();
			z_отправившая_процедура = тип_процедуры;
			// A null date appends nothing after the prefix, since string concatenation treats null
			// as empty.
			Text = Text + CourtActDatePrefix() + дата_судебного_акта;
			FillComboBox<Средств>(comboBoxСредства, meanItems, Средств.Неопределено);
			FillComboBox<Восстановить>(comboBoxВосстановить, recoveryItems, Восстановить.Неопределено);
			FillComboBox<Ходатайствовать>(comboBoxХодатайствовать, petitionItems, Ходатайствовать.Неопределено);
			FillComboBox<Источник>(comboBoxИсточник, sourceItems, Источник.Неопределено);
			ValidateFields();
		}

		public void CollectResults(Результаты результаты)
		{
			результаты.средств = GetSelectedValue<Средств>(comboBoxСредства, Средств.Неопределено);
			результаты.восстановить = GetSelectedValue<Восстановить>(comboBoxВосстановить, Восстановить.Неопределено);
			результаты.ходатайствовать = GetSelectedValue<Ходатайствовать>(comboBoxХодатайствовать, Ходатайствовать.Неопределено);
			результаты.источник = GetSelectedValue<Источник>(comboBoxИсточник, Источник.Неопределено);
			результаты.другой_источник = textBoxДругойИсточник.Text;
			// The target procedure comes from the selected petition item, not from the enum value;
			// with nothing selected it falls back to Неопределено.
			ProcedureComboItem item = (ProcedureComboItem) comboBoxХодатайствовать.SelectedItem;
			результаты.перейти_к = ((item == null) ? Тип_процедуры.Неопределено : item.ProcedureType);
		}

		public void ApplyResults(Результаты результаты)
		{
			SelectValue<Средств>(comboBoxСредства, результаты.средств, Тип_процедуры.Неопределено);
			SelectValue<Восстановить>(comboBoxВосстановить, результаты.восстановить, Тип_процедуры.Неопределено);
			// Only the petition list receives перейти_к, because only it has items that share a
			// value and differ by procedure type.
			SelectValue<Ходатайствовать>(comboBoxХодатайствовать, результаты.ходатайствовать, результаты.перейти_к);
			SelectValue<Источник>(comboBoxИсточник, результаты.источник, Тип_процедуры.Неопределено);
			textBoxДругойИсточник.Text = результаты.другой_источник;
		}

		private void ProcedureEditDialog_Load(object sender, EventArgs e)
		{
			ValidateFields();
		}

		private void comboBoxВосстановить_SelectedIndexChanged(object sender, EventArgs e)
		{
			ValidateFields();
		}

		private void comboBoxХодатайствовать_SelectedIndexChanged(object sender, EventArgs e)
		{
			ValidateFields();
		}

		private void comboBoxИсточник_SelectedIndexChanged(object sender, EventArgs e)
		{
			ValidateFields();
		}

		private void buttonОчистить_Click(object sender, EventArgs e)
		{
			SelectValue<Средств>(comboBoxСредства, Средств.Достаточно, Тип_процедуры.Неопределено);
			SelectValue<Восстановить>(comboBoxВосстановить, Восстановить.Невозможно, Тип_процедуры.Неопределено);
			// Proposes moving to the procedure that follows the sending one, as given by
			// Результаты.Следующая_процедура.
			SelectValue<Ходатайствовать>(comboBoxХодатайствовать, Ходатайствовать.О_переходе_к_процедуре, Результаты.Следующая_процедура(z_отправившая_процедура));
			SelectValue<Источник>(comboBoxИсточник, Источник.Средства_должника, Тип_процедуры.Неопределено);
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			components = new Container();
			labelКоличествоСредств = new Label();
			labelВосстановимоБанкротство = new Label();
			comboBoxСредства = new ComboBox();
			labelХодатайствоватьОСоответствующемОпределении = new Label();
			comboBoxВосстановить = new ComboBox();
			labelСведенияПолучены = new Label();
			comboBoxХодатайствовать = new ComboBox();
			labelИсточник = new Label();
			comboBoxИсточник = new ComboBox();
			textBoxДругойИсточник = new TextBox();
			buttonОчистить = new Button();
			buttonОК = new Button();
			buttonCancel = new Button();
			errorProvider = new ErrorProvider(components);
			((ISupportInitialize) errorProvider).BeginInit();
			SuspendLayout();
			labelКоличествоСредств.AutoSize = true;
			labelКоличествоСредств.Location = new Point(12, 12);
			labelКоличествоСредств.Name = FundsLabelName();
			labelКоличествоСредств.Size = new Size(288, 13);
			labelКоличествоСредств.TabIndex = 0;
			labelКоличествоСредств.Text = FundsLabelText();
			labelВосстановимоБанкротство.AutoSize = true;
			labelВосстановимоБанкротство.Location = new Point(71, 25);
			labelВосстановимоБанкротство.Name = FundsLabel2Name();
			labelВосстановимоБанкротство.Size = new Size(229, 13);
			labelВосстановимоБанкротство.TabIndex = 1;
			labelВосстановимоБанкротство.Text = FundsLabel2Text();
			comboBoxСредства.BackColor = SystemColors.Window;
			comboBoxСредства.DropDownStyle = ComboBoxStyle.DropDownList;
			comboBoxСредства.ForeColor = SystemColors.WindowText;
			comboBoxСредства.FormattingEnabled = true;
			comboBoxСредства.Items.AddRange(new object[] { FundsUnspecified(), FundsSufficient(), FundsInsufficient() });
			comboBoxСредства.Location = new Point(306, 22);
			comboBoxСредства.Name = FundsComboName();
			comboBoxСредства.Size = new Size(267, 21);
			comboBoxСредства.TabIndex = 3;
			comboBoxСредства.SelectedIndexChanged += comboBoxСредства_SelectedIndexChanged;
			labelХодатайствоватьОСоответствующемОпределении.AutoSize = true;
			labelХодатайствоватьОСоответствующемОпределении.Location = new Point(12, 56);
			labelХодатайствоватьОСоответствующемОпределении.Name = CachedString938();
			labelХодатайствоватьОСоответствующемОпределении.Size = new Size(254, 13);
			labelХодатайствоватьОСоответствующемОпределении.TabIndex = 3;
			labelХодатайствоватьОСоответствующемОпределении.Text = RecoveryLabelText();
			comboBoxВосстановить.DropDownStyle = ComboBoxStyle.DropDownList;
			comboBoxВосстановить.FormattingEnabled = true;
			comboBoxВосстановить.Items.AddRange(new object[] { RecoveryUnspecified(), RecoveryPossible(), RecoveryImpossible() });
			comboBoxВосстановить.Location = new Point(306, 53);
			comboBoxВосстановить.Name = RecoveryComboName();
			comboBoxВосстановить.Size = new Size(267, 21);
			comboBoxВосстановить.TabIndex = 4;
			comboBoxВосстановить.SelectedIndexChanged += comboBoxВосстановить_SelectedIndexChanged;
			labelСведенияПолучены.AutoSize = true;
			labelСведенияПолучены.Location = new Point(12, 100);
			labelСведенияПолучены.Name = CachedString935();
			labelСведенияПолучены.Size = new Size(329, 13);
			labelСведенияПолучены.TabIndex = 5;
			labelСведенияПолучены.Text = PetitionLabelText();
			comboBoxХодатайствовать.DropDownStyle = ComboBoxStyle.DropDownList;
			comboBoxХодатайствовать.FormattingEnabled = true;
			comboBoxХодатайствовать.Items.AddRange(new object[] { PetitionDesignerItem1(), PetitionDesignerItem2(), PetitionDesignerItem3() });
			comboBoxХодатайствовать.Location = new Point(44, 116);
			comboBoxХодатайствовать.Name = PetitionComboName();
			comboBoxХодатайствовать.Size = new Size(529, 21);
			comboBoxХодатайствовать.TabIndex = 5;
			comboBoxХодатайствовать.SelectedIndexChanged += comboBoxХодатайствовать_SelectedIndexChanged;
			labelИсточник.AutoSize = true;
			labelИсточник.Location = new Point(12, 156);
			labelИсточник.Name = SourceLabelName();
			labelИсточник.Size = new Size(220, 13);
			labelИсточник.TabIndex = 7;
			labelИсточник.Text = SourceLabelText();
			comboBoxИсточник.AutoCompleteCustomSource.AddRange(new string[] { SourceDebtorFunds(), SourceAutoCompleteItem() });
			comboBoxИсточник.DropDownStyle = ComboBoxStyle.DropDownList;
			comboBoxИсточник.FormattingEnabled = true;
			comboBoxИсточник.Items.AddRange(new object[] { SourceDebtorFunds(), SourceDesignerItem() });
			comboBoxИсточник.Location = new Point(306, 153);
			comboBoxИсточник.Name = SourceComboName();
			comboBoxИсточник.Size = new Size(267, 21);
			comboBoxИсточник.TabIndex = 6;
			comboBoxИсточник.SelectedIndexChanged += comboBoxИсточник_SelectedIndexChanged;
			textBoxДругойИсточник.Location = new Point(44, 180);
			textBoxДругойИсточник.Name = OtherSourceTextBoxName();
			textBoxДругойИсточник.Size = new Size(529, 20);
			textBoxДругойИсточник.TabIndex = 7;
			buttonОчистить.Location = new Point(12, 226);
			buttonОчистить.Name = ClearButtonName();
			buttonОчистить.Size = new Size(160, 23);
			buttonОчистить.TabIndex = 0;
			buttonОчистить.Text = ClearButtonText();
			buttonОчистить.UseVisualStyleBackColor = true;
			buttonОчистить.Click += buttonОчистить_Click;
			buttonОК.DialogResult = DialogResult.OK;
			buttonОК.Location = new Point(417, 226);
			buttonОК.Name = OkButtonName();
			buttonОК.Size = new Size(75, 23);
			buttonОК.TabIndex = 1;
			buttonОК.Text = OkText();
			buttonОК.UseVisualStyleBackColor = true;
			buttonCancel.DialogResult = DialogResult.Cancel;
			buttonCancel.Location = new Point(498, 226);
			buttonCancel.Name = CancelButtonName();
			buttonCancel.Size = new Size(75, 23);
			buttonCancel.TabIndex = 2;
			buttonCancel.Text = CachedString792();
			buttonCancel.UseVisualStyleBackColor = true;
			errorProvider.BlinkStyle = ErrorBlinkStyle.NeverBlink;
			errorProvider.ContainerControl = this;
			base.AcceptButton = buttonОК;
			base.AutoScaleDimensions = new SizeF(6f, 13f);
			base.AutoScaleMode = AutoScaleMode.Font;
			base.CancelButton = buttonCancel;
			base.ClientSize = new Size(606, 267);
			base.Controls.Add(buttonCancel);
			base.Controls.Add(buttonОК);
			base.Controls.Add(buttonОчистить);
			base.Controls.Add(textBoxДругойИсточник);
			base.Controls.Add(comboBoxИсточник);
			base.Controls.Add(labelИсточник);
			base.Controls.Add(comboBoxХодатайствовать);
			base.Controls.Add(labelСведенияПолучены);
			base.Controls.Add(comboBoxВосстановить);
			base.Controls.Add(labelХодатайствоватьОСоответствующемОпределении);
			base.Controls.Add(comboBoxСредства);
			base.Controls.Add(labelВосстановимоБанкротство);
			base.Controls.Add(labelКоличествоСредств);
			base.FormBorderStyle = FormBorderStyle.FixedSingle;
			base.MaximizeBox = false;
			base.MinimizeBox = false;
			base.Name = ProcedureEditDialogName();
			base.ShowIcon = false;
			base.ShowInTaskbar = false;
			base.StartPosition = FormStartPosition.CenterScreen;
			Text = ProcedureEditDialogTitle();
			base.Load += ProcedureEditDialog_Load;
			((ISupportInitialize) errorProvider).EndInit();
			ResumeLayout(false);
			PerformLayout();
		}
	}
}
