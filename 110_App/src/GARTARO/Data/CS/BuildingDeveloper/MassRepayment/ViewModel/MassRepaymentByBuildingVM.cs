/*
 * Lists buildings for a mass repayment sorted by name; on selection, it fetches a per-building
 * number through CountClaims once, caches it in the item's sequence and uses it as the selected
 * index. Refresh builds a claim history record from the dialog's dates and title, passes it with
 * selectedId to the repository and then executes base.Controller's cancel command.
 */
using System;
using System.Collections.ObjectModel;
using System.Linq;

namespace GARTARO.Data.CS.BuildingDeveloper.MassRepayment.ViewModel
{
    public class MassRepaymentByBuildingVM : App.Sync.RepaymentViewModelBase
    {
        private readonly string[] pluralForms = new string[] { App.Resources.StringTable.EXw(), App.Resources.StringTable.EXX(), App.Resources.StringTable.EXx() };

        public MassRepaymentByBuildingVM(System.Windows.Forms.Form form, System.Guid id, System.Data.IDbConnection connection) : base(form, id, connection)
        {
            // Each BuildingRecord becomes an item with sequence 0; ordering by GetName() uses the
            // default culture-sensitive string comparison.
            Entries = new ObservableCollection<App.Sync.BuildingRepaymentItem> (repository.A().Select(building => { return new App.Sync.BuildingRepaymentItem(building); }).OrderBy(item => item.GetName()));
        }

        private App.Sync.BuildingRepaymentItem selectedBuilding;
        private int selectedIndex;

        public new App.Sync.BuildingRepaymentItem Controller()
        {
            return selectedBuilding;
        }

        public void SetSelectedBuilding(App.Sync.BuildingRepaymentItem building)
        {
            selectedBuilding = building;

            if (selectedBuilding == null) 
            {
                SetSelectedIndex(0);
            }
            else
            {
                // A sequence of 0 means not yet fetched: a first selection that fetches 4 stores 4
                // and later selections reuse it without a repository call, while a fetched 0 is
                // requested again on every selection.
                if (selectedBuilding.GetSequence() == 0)
                {
                    selectedBuilding.SetSequence(CountClaims(selectedBuilding.GetBuildingId()));
                }
                
                SetSelectedIndex(selectedBuilding.GetSequence());
            }

            RaisePropertyChanged(App.Resources.StringTable.EXY());
        }

        public int GetSelectedIndex()
        {
            return selectedIndex;
        }

        public void SetSelectedIndex(int index)
        {
            selectedIndex = index;

            // Raises two notifications so that bindings on both names re-read after one
            // assignment; GetSelectedLabel derives its plural form from this index.
            RaisePropertyChanged(App.Resources.StringTable.EXy());
            RaisePropertyChanged(App.Resources.StringTable.EXZ());
        }

        public string GetSelectedLabel()
        {
            return AmaCore.TextUtils.SelectPluralForm(GetSelectedIndex(), pluralForms);
        }

        public override void Refresh()
        {
            // Only DateIn, DatePaid and Comment are set, from fromDate, toDate and title; every
            // other field keeps its default.
            Accounts.ClaimHistoryRecord record = new Accounts.ClaimHistoryRecord()
            {
                DateIn = fromDate,
                DatePaid = toDate,
                Comment = title
            };

            // selectedId.Value requires selectedId to hold a value.
            repository.A(selectedId.Value, record);
            repository.a();

            base.Controller.GetCancelCommand().Execute(null);
        }

        private int CountClaims(Guid buildingId)
        {
            return repository.A(buildingId);
        }
    }
}
