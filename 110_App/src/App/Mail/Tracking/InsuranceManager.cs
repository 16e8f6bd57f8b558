/*
 * Holds a manager's list of insurer ContractInfo records, kept as JSON in the first row of a
 * ManagerDataSet. New entries come from InsuranceEditDialog, and each confirmed addition writes
 * the whole list back to the dataset straight away.
 */
namespace App.Mail.Tracking;

using System;
using System.Collections.Generic;
using Newtonsoft.Json;
using App.Resources;
using CreditorRegistry;
using DataAccess;

/// <summary>
/// Список сведений о страховщиках управляющего
/// </summary>
public class InsuranceManager {
    private IList<ContractInfo> entries;
    private ContractInfo selected;
    private ManagerDataSet dataSet;

    private IList<ContractInfo> Entries { get { return this.entries; } set { this.entries = value; } }

    private ContractInfo Selected { get { return this.selected; } set { this.selected = value; } }

    /// <summary>
    /// The id is passed to DebtorRepository2.B, and the dataset it returns goes to the other
    /// constructor.
    /// </summary>
    public InsuranceManager(Guid managerId) : this(DebtorRepository2.B(managerId)) {
    }

    public InsuranceManager(ManagerDataSet dataSet) {
        this.dataSet = dataSet;
        // When bS() on the first manager row returns true the list starts empty; otherwise it is
        // deserialized from that row's ad field.
        if (this.dataSet.Managers[0].bS())
            this.Entries = new List<ContractInfo>();
        else
            this.Entries = JsonConvert.DeserializeObject<List<ContractInfo>>(this.dataSet.Managers[0].ad);
        // Selected starts as an empty record rather than null, but a cancelled AddEntry sets it to
        // null.
        this.Selected = new ContractInfo();
    }

    /// <summary>
    /// Добавление сведений о страховщике через диалог редактирования
    /// </summary>
    public void AddEntry() {
        var dialog = new InsuranceEditDialog();
        dialog.Text = StringTable.COf();
        if (dialog.ShowDialog() == System.Windows.Forms.DialogResult.OK) {
            this.Entries.Add(dialog.Entry);
            this.Save();
            this.Selected = dialog.Entry;
            return;
        }
        // After a cancel GetSelected returns null, so callers must check it.
        this.Selected = null;
    }

    private void Save() {
        try {
            // The whole list is serialized again on each save, not only the new entry.
            this.dataSet.Managers[0].ad = JsonConvert.SerializeObject(this.Entries);
            DebtorRepository2.b(this.dataSet);
        }
        catch (Exception) {
            // Any exception from serializing or from DebtorRepository2.b is rethrown as a plain
            // Exception with a StringTable message.
            throw new Exception(StringTable.COO());
        }
    }

    /// <summary>
    /// This returns the same list instance, so changes made through it are stored only at the next
    /// save.
    /// </summary>
    public IList<ContractInfo> GetEntries() {
        return this.Entries;
    }

    public ContractInfo GetSelected() {
        return this.Selected;
    }
}
