/*
 * A dialog where the user picks a current or registry claim and its queue. All state lives in
 * ViewModel, which the caller reads after the form closes, and the controls talk to it only
 * through data bindings set up once in the constructor.
 */
using System;
using System.Windows.Forms;
using ManagerProcedureType = OBVEVO.Data.DBCommon.ManagerProcedureType;

namespace GARTARO.Data.CS.DebtorWorkers.RegisterWorkerClaim
{
    public partial class RegisterWorkerClaimForm : Form
    {
        public readonly RegisterWorkerClaimVM ViewModel;

        /// <summary>
        /// The item lists are bound before InitBindings so the SelectedItem bindings find the
        /// ViewModel's preselected objects among the combo items; a ComboBox ignores a SelectedItem
        /// it does not contain.
        /// </summary>
        private RegisterWorkerClaimForm(RegisterWorkerClaimVM vm)
        {
            InitializeComponent();
            ViewModel = vm;
            cmbCurrentClaimQueue.DataSource = ViewModel.QueuesCurrentClaim;
            cmbRegistryClaimQueue.DataSource = ViewModel.QueuesRegistryClaim;
            InitBindings();
        }

        /// <summary>
        /// The only way to build the form; an unsupported procedure type throws from GetClaims
        /// before the form is constructed.
        /// </summary>
        public static RegisterWorkerClaimForm CreateByProcedure(ManagerProcedureType procedureType, bool isBuilding)
        {
            return new RegisterWorkerClaimForm(new RegisterWorkerClaimVM(procedureType, isBuilding));
        }

        private void InitBindings()
        {
            var currentClaimBinding = new Binding("Checked", ViewModel, "IsCurrentClaim",
                false, DataSourceUpdateMode.OnPropertyChanged);
            // Never lets the ViewModel push into the radio button, so data flows only from Checked
            // to IsCurrentClaim, on each change.
            currentClaimBinding.ControlUpdateMode = ControlUpdateMode.Never;
            rbCurrentClaim.DataBindings.Add(currentClaimBinding);
            var registryClaimBinding = new Binding("Checked", ViewModel, "IsRegistryClaim",
                false, DataSourceUpdateMode.OnPropertyChanged);
            registryClaimBinding.ControlUpdateMode = ControlUpdateMode.Never;
            rbRegistryClaim.DataBindings.Add(registryClaimBinding);
            // Copies the designer's initial Checked=true of rbRegistryClaim into the ViewModel,
            // making IsRegistryClaim and CanContinue true before the user acts.
            registryClaimBinding.WriteValue();

            btnContinue.DataBindings.Add("Enabled", ViewModel, "CanContinue", false,
                DataSourceUpdateMode.Never);

            cmbCurrentClaimQueue.DataBindings.Add("SelectedItem", ViewModel, "SelectedQueueCurrentClaim", false,
                DataSourceUpdateMode.OnPropertyChanged);
            // The Enabled bindings run one way from the ViewModel, so each combo box is usable
            // only while its radio button is chosen.
            cmbCurrentClaimQueue.DataBindings.Add("Enabled", ViewModel, "IsCurrentClaim", false,
                DataSourceUpdateMode.Never);

            cmbRegistryClaimQueue.DataBindings.Add("SelectedItem", ViewModel, "SelectedQueueRegistryClaim", false,
                DataSourceUpdateMode.OnPropertyChanged);
            cmbRegistryClaimQueue.DataBindings.Add("Enabled", ViewModel, "IsRegistryClaim", false,
                DataSourceUpdateMode.Never);
        }

        /// <summary>
        /// Closes the form without the OK result that btnContinue carries.
        /// </summary>
        private void btnCancel_Click(object sender, EventArgs e)
        {
            Close();
        }
    }
}
