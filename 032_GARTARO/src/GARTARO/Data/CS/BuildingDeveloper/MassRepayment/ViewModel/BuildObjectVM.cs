/*
 * A bindable row for one building in the selection list, holding its name, id and claim count.
 * Each setter raises PropertyChanged, even when the value is unchanged.
 */
using GARTARO.Data.CS.BuildingDeveloper.MassRepayment.Common;
using System;
using GARTARO.Data.CS.BuildingDeveloper.Model;


namespace GARTARO.Data.CS.BuildingDeveloper.MassRepayment.ViewModel
{
    public class BuildObjectVM : BaseNotifyPropertyChanged
    {
        private string _name;
        private int _claimCount;
        private Guid _buildingId;

        /// <summary>
        /// This constructor leaves Name null and BuildingId as Guid.Empty.
        /// </summary>
        public BuildObjectVM()
        {
        }

        public BuildObjectVM(Building building)
        {
            _name = building.Name;
            // Zero here means the count is not loaded yet; MassRepaymentByBuildingVM fetches it on
            // first selection.
            _claimCount = 0;
            _buildingId = building.Id;
        }

        public string Name
        {
            get { return _name; }
            set
            {
                _name = value;
                OnPropertyChanged("Name");
            }
        }

        public int ClaimCount
        {
            get { return _claimCount; }
            set
            {
                _claimCount = value; 
                OnPropertyChanged("ClaimCount");
            }
        }

        public Guid BuildingId
        {
            get { return _buildingId;}
            set
            {
                _buildingId = value;
                OnPropertyChanged("BuildingId");
            }
        }
    }
}
