/*
 * Base view model for mass repayment screens. It holds the build object list, the selected object
 * id, the requisites text and the register and payment dates. Each setter raises a change
 * notification so bound controls refresh. The constructor wires a command set bound to this view
 * model and the hosting form, and creates the repayment business object for the given connection
 * and procedure id. Subclasses supply RepaymentClaims, with that business object available to
 * them.
 */
using GARTARO.Data.CS.BuildingDeveloper.BO;
using GARTARO.Data.CS.BuildingDeveloper.MassRepayment.ViewModel;
using System;
using System.Collections.ObjectModel;
using System.Data;
using System.Windows.Forms;

namespace GARTARO.Data.CS.BuildingDeveloper.MassRepayment.Common
{
    public abstract class BaseMassRepaymentVM : BaseNotifyPropertyChanged, IMassRepaymentVM
    {
        protected readonly BuildingMassRepaymentBO _repaymentBO;

        protected ObservableCollection<BuildObjectVM> _buildObjects;
        protected Guid? _selectedBuildObjectId;
        /// <summary>
        /// Both dates start at the moment the view model is constructed, including the time of day,
        /// until a caller or binding replaces them.
        /// </summary>
        protected DateTime? _registerDate = DateTime.Now;
        protected DateTime? _paymentDate = DateTime.Now;
        protected string _requisites;

        public BaseMassRepaymentVM(Form repaymentForm, Guid manProcId, IDbConnection conn)
        {
            Commands = new MassPaymentCommands(this, repaymentForm);
            _repaymentBO = new BuildingMassRepaymentBO(conn, manProcId);
        }

        public MassPaymentCommands Commands { get; private set; }
        public ObservableCollection<BuildObjectVM> BuildObjects
        {
            // The getter creates and stores an empty collection on first read, so it never returns
            // null, even after being set to null. That lazy creation raises no notification.
            get { return _buildObjects = _buildObjects ?? new ObservableCollection<BuildObjectVM>(); }
            set { _buildObjects = value; OnPropertyChanged("BuildObjects"); }
        }
        public Guid? SelectedBuildObjectId
        {
            get { return _selectedBuildObjectId; }
            set { _selectedBuildObjectId = value; OnPropertyChanged("SelectedBuildObjectId"); }
        }
        public string Requisites
        {
            get { return _requisites; }
            set { _requisites = value; OnPropertyChanged("Requisites"); }
        }
        public DateTime? RegisterDate
        {
            get { return _registerDate; }
            set { _registerDate = value; OnPropertyChanged("RegisterDate"); }
        }
        public DateTime? PaymentDate
        {
            get { return _paymentDate; }
            set { _paymentDate = value; OnPropertyChanged("PaymentDate"); }
        }

        public abstract void RepaymentClaims();
    }
}
