/*
 * Code-behind for the insurer edit control. It binds to a fresh ContractEntry that is either blank
 * or a field-by-field copy of ContractStore's current contract, so the stored entry is not altered
 * during editing.
 */
namespace GARTARO.Data.CS.Managers.Insurance.Controls;

using System.Windows;
using System.Windows.Controls;
using App.Dialogs2;
using App.Mail.Tracking;

/// <summary>
/// Логика взаимодействия для UCInsuranceEdit.xaml
/// </summary>
public partial class UCInsuranceEdit : UserControl {
    public ContractEntry Instance;

    public UCInsuranceEdit() {
        this.InitializeComponent();

        // Callers clear the current contract for an add and set it to the selected entry for an
        // edit; this choice picks a blank or a copied instance.
        if (ContractStore.GetCurrentContract() != null) {
            var instance = new ContractEntry();
            instance.SetTitle(ContractStore.GetCurrentContract().GetTitle());
            instance.SetNumber(ContractStore.GetCurrentContract().GetNumber());
            instance.SetEnd(ContractStore.GetCurrentContract().GetEnd());
            instance.SetStart(ContractStore.GetCurrentContract().GetStart());
            this.Instance = instance;
        } else
            this.Instance = new ContractEntry();
        this.DataContext = this.Instance;
    }
}
