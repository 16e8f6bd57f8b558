/*
 * A view model for repaying all claims of one building. It lists the buildings, shows how many
 * claims the chosen one has, and on RepaymentClaims writes the repayments through _repaymentBO
 * before closing the window. Claim counts are fetched lazily per building and cached on its
 * BuildObjectVM row.
 */
using GARTARO.Data.CS.BuildingDeveloper.MassRepayment.Common;
using System;
using System.Collections.ObjectModel;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using OBVEVO.Common;
using GARTARO.Data.CS.BuildingDeveloper.Model;


namespace GARTARO.Data.CS.BuildingDeveloper.MassRepayment.ViewModel
{
    /// <summary>
    /// Модель представления массового погашения по объекту
    /// </summary>
    public class MassRepaymentByBuildingVM : BaseMassRepaymentVM
    {
        private BuildObjectVM _buildObjectVM;
        private int _selectedCreditorCount;
        private readonly string[] declensionClaimArray = { "непогашенное требование", "непогашенных требования", "непогашенных требований" };

        /// <summary>
        /// MassRepaymentVM
        /// </summary>
        /// <param name="repaymentForm">Окно, куда нужно передавать события</param>
        public MassRepaymentByBuildingVM(Form repaymentForm, Guid manProcId, IDbConnection conn)
            : base(repaymentForm, manProcId, conn)
        {
            // Buildings are loaded from the business object once, at construction, and sorted by
            // name.
            BuildObjects = new ObservableCollection<BuildObjectVM>(
                _repaymentBO.GetBuildings()
                .Select(b => new BuildObjectVM(b))
                .OrderBy(b => b.Name));
        }

        public BuildObjectVM SelectedBuilding
        {
            get
            {
                return _buildObjectVM;
            }
            
            set
            {
                _buildObjectVM = value;

                // When no building is selected, the count shown is 0.
                if (_buildObjectVM == null)
                {
                    SelectedClaimCount = 0;
                }
                else
                {
                    // A cached count of 0 is read as not loaded, so a building with no claims is
                    // queried again each time it is selected.
                    if (_buildObjectVM.ClaimCount == 0)
                    {
                        _buildObjectVM.ClaimCount = CreditorsCountByObjectId(_buildObjectVM.BuildingId);
                    }
                    SelectedClaimCount = _buildObjectVM.ClaimCount;
                }

                OnPropertyChanged("SelectedBuilding");
            }
        }

        public int SelectedClaimCount
        {
            get { return _selectedCreditorCount;}
            set
            {
                _selectedCreditorCount = value;
                OnPropertyChanged("SelectedClaimCount");
                // ClaimString is derived from the count, so its change is raised here too.
                OnPropertyChanged("ClaimString");
            }
        }

        public string ClaimString
        {
            get
            {
                return StringUtils.GetNumEnding(SelectedClaimCount, declensionClaimArray);
            }
        }

        public override void RepaymentClaims()
		{
            // Only the register and payment dates, plus the requisites as Comment, are filled on
            // the history entry that is passed along.
            var history = new CreditorClaimHistory()
            {
                DateIn = _registerDate,
                DatePaid = _paymentDate,
                Comment = _requisites,
            };

            // Repayments are written first, then statistics are sent, and only then is the window
            // closed through the shared command.
            _repaymentBO.CreateBuildingRepaymentsByBuildingId(_selectedBuildObjectId.Value, history);
            _repaymentBO.SendDatamartStatisticsRepaymentByBuilding();
            
            base.Commands.CloseWindow.Execute(null);
        }

        private int CreditorsCountByObjectId(Guid buildingId)
        {
            return _repaymentBO.GetClaimsCountOfBuilding(buildingId);
        }
    }
}
