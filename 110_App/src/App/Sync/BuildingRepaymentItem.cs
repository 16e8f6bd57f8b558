/*
 * Holds one building's display name, a cached sequence value and its identifier for a repayment
 * list, and raises an ObservableModel change notification whenever a setter writes. Built from a
 * BuildingRecord, it copies the name and identifier and starts the sequence at 0.
 */
using System;

namespace App.Sync
{
    public class BuildingRepaymentItem : Accounts.ObservableModel
    {
        public BuildingRepaymentItem()
        {
        }

        public BuildingRepaymentItem(Accounts.BuildingRecord building)
        {
            name = building.Name;
            // Zero marks the sequence as not yet fetched; MassRepaymentByBuildingVM fills it on
            // first selection.
            sequence = 0;
            buildingId = building.BuildingId;
        }

        private string name;
        private int sequence;
        private Guid buildingId;

        public string GetName()
        {
            return name;
        }

        /// <summary>
        /// Works as the name setter despite its name: it stores the argument as the name, then
        /// raises the base notification with StringTable.TY().
        /// </summary>
        public new void RaisePropertyChanged(string newName)
        {
            name = newName;
            base.RaisePropertyChanged(App.Resources.StringTable.TY());
        }

        public int GetSequence()
        {
            return sequence;
        }

        public void SetSequence(int newSequence)
        {
            sequence = newSequence;
            base.RaisePropertyChanged(App.Resources.StringTable.EJN());
        }

        public System.Guid GetBuildingId()
        {
            return buildingId;
        }

        public void SetBuildingId(Guid newBuildingId)
        {
            buildingId = newBuildingId;
            base.RaisePropertyChanged(App.Resources.StringTable.EJn());
        }
    }
}
