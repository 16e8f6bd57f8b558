using System;
using System.Windows.Forms;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects.Massa
{
    /// <summary>
    /// Editor panel of the estate's money (MassaCash): number, name, amount, currency, kind, the
    /// bank (chosen through GetBank, which the program overrides with its contacts) and note.
    /// </summary>
    public class UCMassaCash : PanelItem
    {
        private readonly TextBox txtNumber;
        private readonly TextBox txtName;
        private readonly TextBox txtAmount;
        private readonly TextBox txtQuantityUnit;
        private readonly TextBox txtTypeCash;
        private readonly TextBox txtBank;
        private readonly TextBox txtNote;

        public override Type CurrentType => typeof(MassaCash);

        public UCMassaCash()
        {
            txtNumber = PanelRows.AddText(this, "Номер:", 80);
            txtName = PanelRows.AddText(this, "Наименование:");
            txtAmount = PanelRows.AddText(this, "Сумма:", 150);
            txtQuantityUnit = PanelRows.AddText(this, "Валюта:", 80);
            txtTypeCash = PanelRows.AddText(this, "Вид средств:", 80);
            txtBank = PanelRows.AddChoice(this, "Банк:", (sender, e) => ShowBank(GetBank()));
            txtNote = PanelRows.AddText(this, "Примечание:");
        }

        /// <summary>The bank chosen by the user (Id is the bank's contact), or null: no choice here.</summary>
        protected virtual UIParameter GetBank()
        {
            return null;
        }

        public override void DataLoad(IEconomicItem item)
        {
            IMassaCash massa = item as IMassaCash;
            if (massa == null) return;
            txtNumber.Text = GetText(massa.Number);
            txtName.Text = GetText(massa.Name);
            txtAmount.Text = GetText(massa.Amount);
            txtQuantityUnit.Text = GetText(massa.QuantityUnit);
            txtTypeCash.Text = GetText(massa.TypeCash);
            ShowBank(massa.Bank as UIParameter);
            txtNote.Text = GetText(massa.Note);
        }

        public override void DataSave(IEconomicItem item)
        {
            IMassaCash massa = item as IMassaCash;
            if (massa == null) return;
            massa.Number = ParseInt(txtNumber.Text);
            massa.Name = txtName.Text;
            massa.Amount = ParseDouble(txtAmount.Text);
            massa.QuantityUnit = txtQuantityUnit.Text;
            massa.TypeCash = ParseInt(txtTypeCash.Text);
            if (txtBank.Tag != null) massa.Bank = txtBank.Tag;
            massa.Note = txtNote.Text;
        }

        private void ShowBank(UIParameter bank)
        {
            txtBank.Tag = bank;
            txtBank.Text = bank == null ? string.Empty : bank.Name;
        }
    }
}
