using System;
using System.Windows.Forms;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects.Massa
{
    /// <summary>
    /// Editor panel of an estate object (MassaObject): number, name, group and subgroup (chosen
    /// from GetGroups/GetSubGroups, which the program overrides with the case's groups),
    /// inventory number, book value and note.
    /// </summary>
    public class UCMassaObject : PanelItem
    {
        private readonly TextBox txtNumber;
        private readonly TextBox txtName;
        private readonly ComboBox cmbGroup;
        private readonly ComboBox cmbSubGroup;
        private readonly TextBox txtInventoryNumber;
        private readonly TextBox txtPriceBalance;
        private readonly TextBox txtNote;

        public override Type CurrentType => typeof(MassaObject);

        public UCMassaObject()
        {
            txtNumber = PanelRows.AddText(this, "Номер:", 80);
            txtName = PanelRows.AddText(this, "Наименование:");
            cmbGroup = PanelRows.AddCombo(this, "Группа:");
            cmbSubGroup = PanelRows.AddCombo(this, "Подгруппа:");
            txtInventoryNumber = PanelRows.AddText(this, "Инвентарный номер:", 150);
            txtPriceBalance = PanelRows.AddText(this, "Балансовая стоимость:", 150);
            txtNote = PanelRows.AddText(this, "Примечание:");
            cmbGroup.SelectedIndexChanged += (sender, e) => FillSubGroups();
        }

        /// <summary>The groups offered (UIParameter items); none here, the program supplies the case's.</summary>
        protected virtual object[] GetGroups()
        {
            return new object[0];
        }

        /// <summary>The subgroups of the chosen group; none here.</summary>
        protected virtual object[] GetSubGroups(object selected_group)
        {
            return new object[0];
        }

        public override void DataLoad(IEconomicItem item)
        {
            IMassaObject massa = item as IMassaObject;
            if (massa == null) return;
            if (cmbGroup.Items.Count == 0) cmbGroup.Items.AddRange(GetGroups());
            txtNumber.Text = GetText(massa.Number);
            txtName.Text = GetText(massa.Name);
            cmbGroup.SelectedItem = PanelRows.Find(cmbGroup, massa.Group);
            cmbSubGroup.SelectedItem = PanelRows.Find(cmbSubGroup, massa.SubGroup);
            txtInventoryNumber.Text = GetText(massa.InventoryNumber);
            txtPriceBalance.Text = GetText(massa.PriceBalance);
            txtNote.Text = GetText(massa.Note);
        }

        public override void DataSave(IEconomicItem item)
        {
            IMassaObject massa = item as IMassaObject;
            if (massa == null) return;
            massa.Number = ParseInt(txtNumber.Text);
            massa.Name = txtName.Text;
            massa.Group = cmbGroup.SelectedItem;
            massa.SubGroup = cmbSubGroup.SelectedItem;
            massa.InventoryNumber = txtInventoryNumber.Text;
            massa.PriceBalance = ParseDouble(txtPriceBalance.Text);
            massa.Note = txtNote.Text;
        }

        private void FillSubGroups()
        {
            cmbSubGroup.Items.Clear();
            if (cmbGroup.SelectedItem != null) cmbSubGroup.Items.AddRange(GetSubGroups(cmbGroup.SelectedItem));
        }
    }
}
