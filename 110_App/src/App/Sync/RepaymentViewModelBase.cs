/*
 * Abstract bindable state shared by repayment view models: an entries list, a selected id, a label
 * and a date range, each setter raising PropertyChanged with a name taken from StringTable. The
 * constructor creates the command set and an ItemsService over the given connection, and
 * subclasses supply Refresh.
 */
using System;
using System.Collections.ObjectModel;
using System.Data;
using System.Windows.Forms;
using Accounts;
using App.Audit;
using App.Resources;

namespace App.Sync
{
    public abstract class RepaymentViewModelBase : ObservableModel, IDebtorProfile
    {
        public abstract void Refresh();

        /// <summary>
        /// Created once in the constructor and shared with subclasses.
        /// </summary>
        protected readonly ItemsService repository;

        protected ObservableCollection<BuildingRepaymentItem> claimRows;
        public ObservableCollection<BuildingRepaymentItem> Entries
        {
            // Created on first read, so the getter never returns null; a collection made this way
            // raises no change notification.
            get { return claimRows ?? (claimRows = new ObservableCollection<BuildingRepaymentItem>()); }
            set
            {
                claimRows = value;
                RaisePropertyChanged(StringTable.EJO());
            }
        }

        protected Guid? selectedId;
        public Guid? SelectedId
        {
            get { return selectedId; }
            set
            {
                selectedId = value;
                RaisePropertyChanged(StringTable.EJo());
            }
        }

        protected string title;
        public string Label
        {
            get { return title; }
            set
            {
                title = value;
                RaisePropertyChanged(StringTable.EJP());
            }
        }
        
        /// <summary>
        /// Both dates default to the moment the view model is built.
        /// </summary>
        protected DateTime? fromDate = DateTime.Now;
        public DateTime? CreatedOn
        {
            get { return fromDate; }
            set
            {
                fromDate = value;
                RaisePropertyChanged(StringTable.EJp());
            }
        }

        protected DateTime? toDate = DateTime.Now;
        public DateTime? ModifiedOn
        {
            get { return toDate; }
            set
            {
                toDate = value;
                RaisePropertyChanged(StringTable.cAA());
            }
        }

        private RepaymentCommandSet controller;
        public RepaymentCommandSet Controller
        {
            get { return controller; }
            private set { controller = value; }
        }

        public RepaymentViewModelBase(Form form, Guid trucheId, IDbConnection dbConnection)
        {
            // The command set receives this before repository is assigned.
            Controller = new RepaymentCommandSet(this, form);
            repository = new ItemsService(dbConnection, trucheId);
        }
    }
}
