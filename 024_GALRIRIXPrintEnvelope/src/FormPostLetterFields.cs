using System;
using System.Windows.Forms;

namespace GALRIRIX.PrintEnvelope
{
	/// <summary>
	/// Dialog for the letter's extra postal fields (weight, declared value, postage, cash on
	/// delivery, special note, postal item number), opened from the envelope data form.
	/// </summary>
	public class FormPostLetterFields : Form
	{
		private NumericUpDown numWeight;
		private NumericUpDown numPrice;
		private NumericUpDown numFeeForShipping;
		private NumericUpDown numAmountOfCOD;
		private TextBox txtSpecialNote;
		private TextBox txtPostalNumber;
		private Button btnOk;
		private Button btnCancel;

		public FormPostLetterFields()
		{
			InitializeComponent();
		}

		private NumericUpDown AddNumber(string title, int row)
		{
			NumericUpDown num = new NumericUpDown();
			num.DecimalPlaces = 2;
			num.Maximum = 100000000;
			num.Location = new System.Drawing.Point(200, 12 + row * 28);
			num.Size = new System.Drawing.Size(120, 20);
			AddLabel(title, row);
			this.Controls.Add(num);
			return num;
		}

		private TextBox AddText(string title, int row)
		{
			TextBox txt = new TextBox();
			txt.Location = new System.Drawing.Point(200, 12 + row * 28);
			txt.Size = new System.Drawing.Size(180, 20);
			AddLabel(title, row);
			this.Controls.Add(txt);
			return txt;
		}

		private void AddLabel(string title, int row)
		{
			Label lbl = new Label();
			lbl.Text = title;
			lbl.Location = new System.Drawing.Point(12, 15 + row * 28);
			lbl.Size = new System.Drawing.Size(185, 16);
			this.Controls.Add(lbl);
		}

		private void InitializeComponent()
		{
			this.SuspendLayout();
			this.numWeight = AddNumber("Вес, кг:", 0);
			this.numPrice = AddNumber("Объявленная ценность, руб.:", 1);
			this.numFeeForShipping = AddNumber("Плата за пересылку, руб.:", 2);
			this.numAmountOfCOD = AddNumber("Наложенный платёж, руб.:", 3);
			this.txtSpecialNote = AddText("Особые отметки:", 4);
			this.txtPostalNumber = AddText("Номер почтового отправления:", 5);
			this.btnOk = new Button();
			this.btnOk.Text = "OK";
			this.btnOk.DialogResult = DialogResult.OK;
			this.btnOk.Location = new System.Drawing.Point(224, 186);
			this.btnCancel = new Button();
			this.btnCancel.Text = "Отмена";
			this.btnCancel.DialogResult = DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(305, 186);
			this.Controls.Add(this.btnOk);
			this.Controls.Add(this.btnCancel);
			this.AcceptButton = this.btnOk;
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(392, 220);
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "Дополнительные поля";
			this.ResumeLayout(false);
		}

		public void DataLoad(IPostLetterFields fields)
		{
			numWeight.Value = ToDecimal(fields.Weight, numWeight);
			numPrice.Value = ToDecimal(fields.Price, numPrice);
			numFeeForShipping.Value = ToDecimal(fields.FeeForShipping, numFeeForShipping);
			numAmountOfCOD.Value = ToDecimal(fields.AmountOfCOD, numAmountOfCOD);
			txtSpecialNote.Text = fields.SpecialNote;
			txtPostalNumber.Text = fields.PostalNumber;
		}

		public void DataSave(IPostLetterFields fields)
		{
			fields.Weight = (double)numWeight.Value;
			fields.Price = (double)numPrice.Value;
			fields.FeeForShipping = (double)numFeeForShipping.Value;
			fields.AmountOfCOD = (double)numAmountOfCOD.Value;
			fields.SpecialNote = txtSpecialNote.Text;
			fields.PostalNumber = txtPostalNumber.Text;
		}

		private static decimal ToDecimal(double value, NumericUpDown num)
		{
			return Math.Max(num.Minimum, Math.Min(num.Maximum, (decimal)value));
		}
	}
}
