/*
 * Holds the dialog's state: which claim kind is chosen, whether continuing is allowed, and the
 * selected queue in each of two lists loaded from QueueClaimInfo. Every setter raises
 * PropertyChanged, which the form's bindings use to update and enable controls.
 */
using System.ComponentModel;
using System.Runtime.CompilerServices;

using ManagerProcedureType = OBVEVO.Data.DBCommon.ManagerProcedureType;

namespace GARTARO.Data.CS.DebtorWorkers.RegisterWorkerClaim
{
    public class RegisterWorkerClaimVM : INotifyPropertyChanged
    {
        private bool _isCurrentClaim;
        private bool _isRegistryClaim;
        private bool _canContinue;
        private QueueClaimInfo _selectedQueueCurrentClaim;
        private QueueClaimInfo _selectedQueueRegistryClaim;

        /// <summary>
        /// Both lists come from GetClaims, so an unknown procedure type throws here, and the
        /// current list ignores isBuilding. The second entry of each list is preselected, for
        /// example Queue 12, Part 0 and Queue 2, Part 1; this needs at least two entries, which
        /// every list has.
        /// </summary>
        public RegisterWorkerClaimVM(ManagerProcedureType procedureType, bool isBuilding)
        {
            QueuesCurrentClaim = QueueClaimInfo.GetClaims(procedureType, isCurrentRegistry: true, isBuilding);
            SelectedQueueCurrentClaim = QueuesCurrentClaim[1];
            QueuesRegistryClaim = QueueClaimInfo.GetClaims(procedureType, isBuilding: isBuilding);
            SelectedQueueRegistryClaim = QueuesRegistryClaim[1];
        }

        public bool IsCurrentClaim
        {
            get => _isCurrentClaim;
            set
            {
                _isCurrentClaim = value;
                // Only a true value touches CanContinue, so once either claim kind has been
                // chosen, CanContinue stays true. Its notification fires before this property's
                // own.
                if (value)
                    CanContinue = value;
                OnPropertyChanged();
            }
        }

        public bool IsRegistryClaim
        {
            get => _isRegistryClaim;
            set
            {
                _isRegistryClaim = value;
                if (value)
                    CanContinue = value;
                OnPropertyChanged();
            }
        }

        /// <summary>
        /// The setter is private, so CanContinue changes only through IsCurrentClaim and
        /// IsRegistryClaim.
        /// </summary>
        public bool CanContinue
        {
            get => _canContinue;
            private set
            {
                _canContinue = value;
                OnPropertyChanged();
            }
        }

        public QueueClaimInfo SelectedQueueCurrentClaim
        {
            get => _selectedQueueCurrentClaim;
            set
            {
                _selectedQueueCurrentClaim = value;
                OnPropertyChanged();
            }
        }

        public QueueClaimInfo SelectedQueueRegistryClaim
        {
            get => _selectedQueueRegistryClaim;
            set
            {
                _selectedQueueRegistryClaim = value;
                OnPropertyChanged();
            }
        }

        /// <summary>
        /// These are the item sources for the two combo boxes; replacing one after the form has
        /// bound it does not update the form.
        /// </summary>
        public QueueClaimInfo[] QueuesCurrentClaim { get; set; }

        public QueueClaimInfo[] QueuesRegistryClaim { get; set; }
        
        public event PropertyChangedEventHandler PropertyChanged;

        protected void OnPropertyChanged([CallerMemberName] string propertyName = "") =>
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
    }
}
