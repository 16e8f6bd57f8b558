/*
 * Code-behind for the insurer list control. Add, change and delete work on the shared
 * ContractStore list, reopen InsuranceEditDialog, and pass edited entries through ContractStore's
 * current contract. After each confirmed action the list is sorted again, rebound, and reported
 * through ReportUploader. The current contract is cleared whenever the list is refilled, so the
 * next dialog starts in a known state.
 */
namespace GARTARO.Data.CS.Managers.Insurance.Controls;

using System.Linq;
using System.Windows;
using System.Windows.Input;
using System.Windows.Markup;
using System.Windows.Controls;
using System.Collections.Generic;
using System.Windows.Media.Animation;
using Api;
using App.Dialogs2;
using App.Mail.Tracking;
using App.Resources;

public partial class UCInsuranceMain : UserControl {

    public UCInsuranceMain() {
        this.InitializeComponent();
        this.PreFillListBoxWithCurrentInsurance();
        // When ContractStore.GetLoaded returns true, the add dialog opens at once during
        // construction.
        if (ContractStore.GetLoaded())
            this.IbAdd_Click(null, null);
    }

    /// <summary>
    /// Метод запрашивает информацию о страховщиках из окружения и заполняет ими листбокс
    /// </summary>
    private void PreFillListBoxWithCurrentInsurance() {
        var contracts = ContractStore.GetContracts();
        if(contracts != null) {
            // Example: an entry with a later start comes first; two entries with the same start
            // are ordered by the earlier end; entries with DateTime.MinValue start sort last.
            ContractStore.SetContracts(contracts.OrderByDescending(x => x.GetStart()).ThenBy(x => x.GetEnd()).ToList());
            // The sort builds a new list, so ItemsSource is set again to show the new order.
            this.LBInsurance.ItemsSource = ContractStore.GetContracts();
        }
        // Clearing the current contract here means a later edit dialog does not pick up a stale
        // entry.
        ContractStore.SetCurrentContract(null);
    }

    /// <summary>
    /// Обработчик нажатия кнопки Добавления информации о страховщике в листбокс
    /// </summary>
    private void IbAdd_Click(object sender, RoutedEventArgs e) {
        // The current contract is cleared so UCInsuranceEdit opens blank.
        ContractStore.SetCurrentContract(null);
        var frm = new InsuranceEditDialog() {
            Text = string.Format(StringTable.COf())
        };
        if (frm.ShowDialog() == System.Windows.Forms.DialogResult.OK) {
            // On OK, InsuranceEditDialog has placed the new entry in the current contract, and
            // that entry is added to the list.
            ContractStore.GetContracts().Add(ContractStore.GetCurrentContract());
            this.PreFillListBoxWithCurrentInsurance();
            ReportUploader.GetInstance().Track(StringTable.COG(), StringTable.COg(), StringTable.COH());
        }
    }

    /// <summary>
    /// Обработчик нажатия кнопки Изменения информации о страховщике в листбоксе
    /// </summary>
    private void IbChange_Click(object sender, RoutedEventArgs e) {
        if (this.LBInsurance.SelectedItem == null)
            System.Windows.Forms.MessageBox.Show(string.Format(StringTable.COh()));
        else {
            // The edit control copies this entry, so the list item stays unchanged if the dialog
            // is cancelled.
            ContractStore.SetCurrentContract((ContractEntry)this.LBInsurance.SelectedItem);
            var frm = new InsuranceEditDialog() {
                Text = string.Format(StringTable.COI())
            };
            if (frm.ShowDialog() == System.Windows.Forms.DialogResult.OK) {
                // SelectedItem is still the original object here because the list has not been
                // rebound yet, so FindIndex finds its slot by reference, and the edited copy
                // replaces it in that slot.
                var index = ContractStore.GetContracts().FindIndex(p => p == (ContractEntry)this.LBInsurance.SelectedItem);
                ContractStore.GetContracts()[index] = ContractStore.GetCurrentContract();
                this.PreFillListBoxWithCurrentInsurance();
                ReportUploader.GetInstance().Track(StringTable.COG(), StringTable.COg(), StringTable.COi());
            }
            // This clears the current contract on cancel too; on OK the refill above has already
            // cleared it.
            ContractStore.SetCurrentContract(null);
        }
    }

    /// <summary>
    /// Обработчик нажатия кнопки Удаления информации о страховщике из листбокса
    /// </summary>
    private void IbDelete_Click(object sender, RoutedEventArgs e) {
        if (this.LBInsurance.SelectedItem == null)
            System.Windows.Forms.MessageBox.Show(string.Format(StringTable.COh()));
        else {
            // The entry is removed only after a Yes answer in the confirmation box.
            if (System.Windows.Forms.MessageBox.Show(StringTable.COJ(), System.Windows.Forms.Application.ProductName, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question) == System.Windows.Forms.DialogResult.Yes) {
                ContractEntry instance = (ContractEntry)this.LBInsurance.SelectedItem;
                ContractStore.GetContracts().Remove(instance);
                this.PreFillListBoxWithCurrentInsurance();
                ReportUploader.GetInstance().Track(StringTable.COG(), StringTable.COg(), StringTable.COj());
            }
        }
    }

    private void LBInsurance_MouseDoubleClick(object sender, System.Windows.Input.MouseButtonEventArgs e) {
        // A double-click runs the same path as the change button, including the no-selection
        // message.
        this.IbChange_Click(this, new RoutedEventArgs());
    }
}
