using System;
using System.Windows.Forms;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects.Massa
{
    /// <summary>
    /// Editor panel of a receivable of the estate (MassaDeptorsDebt): number, name, the debtor
    /// and its address (chosen through GetDebitor, which the program overrides with its contacts,
    /// or typed), INN, amount, date, assessed value, exclusion and note.
    /// </summary>
    public class UCMassaDeptorsDebt : PanelItem
    {
        private readonly TextBox txtNumber;
        private readonly TextBox txtName;
        private readonly TextBox txtDebitor;
        private readonly TextBox txtDebitorAddress;
        private readonly TextBox txtINN;
        private readonly TextBox txtAmount;
        private readonly TextBox txtDate;
        private readonly TextBox txtAssessedValue;
        private readonly CheckBox chkExclude;
        private readonly TextBox txtNote;

        public override Type CurrentType => typeof(MassaDeptorsDebt);

        public UCMassaDeptorsDebt()
        {
            txtNumber = PanelRows.AddText(this, "Номер:", 80);
            txtName = PanelRows.AddText(this, "Наименование:");
            txtDebitor = PanelRows.AddText(this, "Дебитор:", 220);
            LinkLabel link = new LinkLabel { Text = "Выбрать...", AutoSize = true, Location = new System.Drawing.Point(txtDebitor.Right + 6, txtDebitor.Top + 3) };
            link.Click += (sender, e) => ShowDebitor(GetDebitor());
            Controls.Add(link);
            txtDebitorAddress = PanelRows.AddText(this, "Адрес дебитора:");
            txtINN = PanelRows.AddText(this, "ИНН:", 150);
            txtAmount = PanelRows.AddText(this, "Сумма:", 150);
            txtDate = PanelRows.AddText(this, "Дата:", 100);
            txtAssessedValue = PanelRows.AddText(this, "Оценочная стоимость:", 150);
            chkExclude = PanelRows.Add(this, "Исключить:", new CheckBox(), 20);
            txtNote = PanelRows.AddText(this, "Примечание:");
        }

        /// <summary>The debtor chosen by the user (name and address), or null: no choice here.</summary>
        protected virtual UIParameterDebitor GetDebitor()
        {
            return null;
        }

        public override void DataLoad(IEconomicItem item)
        {
            IMassaDeptorsDebt massa = item as IMassaDeptorsDebt;
            if (massa == null) return;
            txtNumber.Text = GetText(massa.Number);
            txtName.Text = GetText(massa.Name);
            txtDebitor.Text = GetText(massa.Debitor);
            txtDebitorAddress.Text = GetText(massa.DebitorAddress);
            txtINN.Text = GetText(massa.INN);
            txtAmount.Text = GetText(massa.Amount);
            txtDate.Text = GetText(massa.Date);
            txtAssessedValue.Text = GetText(massa.AssessedValue);
            chkExclude.Checked = massa.IsExclude;
            txtNote.Text = GetText(massa.Note);
        }

        public override void DataSave(IEconomicItem item)
        {
            IMassaDeptorsDebt massa = item as IMassaDeptorsDebt;
            if (massa == null) return;
            massa.Number = ParseInt(txtNumber.Text);
            massa.Name = txtName.Text;
            massa.Debitor = txtDebitor.Text;
            massa.DebitorAddress = txtDebitorAddress.Text;
            massa.INN = txtINN.Text;
            massa.Amount = ParseDouble(txtAmount.Text);
            massa.Date = ParseDateOrNull(txtDate.Text);
            massa.AssessedValue = ParseDouble(txtAssessedValue.Text);
            massa.IsExclude = chkExclude.Checked;
            massa.Note = txtNote.Text;
        }

        private void ShowDebitor(UIParameterDebitor debitor)
        {
            if (debitor == null) return;
            txtDebitor.Text = debitor.Name;
            txtDebitorAddress.Text = debitor.Address;
        }
    }
}
