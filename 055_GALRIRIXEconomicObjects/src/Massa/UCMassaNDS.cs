using System;
using System.Windows.Forms;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects.Massa
{
    /// <summary>Editor panel of a VAT entry of the estate (MassaNDS): number, name, amount and note.</summary>
    public class UCMassaNDS : PanelItem
    {
        private readonly TextBox txtNumber;
        private readonly TextBox txtName;
        private readonly TextBox txtAmount;
        private readonly TextBox txtNote;

        public override Type CurrentType => typeof(MassaNDS);

        public UCMassaNDS()
        {
            txtNumber = PanelRows.AddText(this, "Номер:", 80);
            txtName = PanelRows.AddText(this, "Наименование:");
            txtAmount = PanelRows.AddText(this, "Сумма:", 150);
            txtNote = PanelRows.AddText(this, "Примечание:");
        }

        public override void DataLoad(IEconomicItem item)
        {
            IMassaNDS massa = item as IMassaNDS;
            if (massa == null) return;
            txtNumber.Text = GetText(massa.Number);
            txtName.Text = GetText(massa.Name);
            txtAmount.Text = GetText(massa.Amount);
            txtNote.Text = GetText(massa.Note);
        }

        public override void DataSave(IEconomicItem item)
        {
            IMassaNDS massa = item as IMassaNDS;
            if (massa == null) return;
            massa.Number = ParseInt(txtNumber.Text);
            massa.Name = txtName.Text;
            massa.Amount = ParseDouble(txtAmount.Text);
            massa.Note = txtNote.Text;
        }
    }
}
