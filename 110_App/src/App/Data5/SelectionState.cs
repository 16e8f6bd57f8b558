/*
 * Holds a primary and a secondary choice, each picked from its own LookupItem list for a document
 * kind, and tells bound views about changes through PropertyChanged. The constructor loads both
 * lists and preselects the second item of each. Turning IsPrimary or IsSecondary on also switches
 * IsActive on; nothing in this class switches IsActive off again.
 */
using App.DocumentScanning;
using App.Resources;
using System.ComponentModel;


namespace App.Data5
{
    public class SelectionState : INotifyPropertyChanged
    {
        private bool isPrimary;
        private bool isSecondary;
        private bool isActive;
        private LookupItem primary;
        private LookupItem secondary;

        private LookupItem[] primaryFields;
        private LookupItem[] secondaryFields;




        public SelectionState(DatabaseHelpers.DocumentKind kind, bool flag)
        {
            // Each list must be set before its default is read from it, and each needs at least
            // two items, or indexing [1] throws IndexOutOfRangeException.
            this.PrimaryFields(LookupItem.GetItems(kind, true, flag));
            this.Primary(this.PrimaryFields()[1]);
            this.SecondaryFields(LookupItem.GetItems(kind, false, flag));
            this.Secondary(this.SecondaryFields()[1]);
        }
        public bool IsPrimary()
        {
            return this.isPrimary;
        }
        public void IsPrimary(bool value)
        {
            this.isPrimary = value;
            if (value)
            {
                // IsActive raises its change event before this property raises its own, so
                // listeners see the active flag updated first.
                this.IsActive(value);
            }
            this.OnPropertyChanged(StringTable.cay());
        }
        public bool IsSecondary()
        {
            return this.isSecondary;
        }
        public void IsSecondary(bool value)
        {
            this.isSecondary = value;
            if (value)
            {
                this.IsActive(value);
            }
            this.OnPropertyChanged(StringTable.caZ());
        }
        public bool IsActive()
        {
            return this.isActive;
        }
        private void IsActive(bool value)
        {
            this.isActive = value;
            this.OnPropertyChanged(StringTable.cBA());
        }
        public LookupItem Primary()
        {
            return this.primary;
        }
        public void Primary(LookupItem value)
        {
            this.primary = value;
            this.OnPropertyChanged(StringTable.cBB());
        }
        public LookupItem Secondary()
        {
            return this.secondary;
        }
        public void Secondary(LookupItem value)
        {
            this.secondary = value;
            this.OnPropertyChanged(StringTable.cBb());
        }
        public LookupItem[] PrimaryFields()
        {
            return this.primaryFields;
        }
        public void PrimaryFields(LookupItem[] value)
        {
            // Replacing either list raises no PropertyChanged, so bound views are not told; the
            // current selection is kept as it is.
            this.primaryFields = value;
        }
        public LookupItem[] SecondaryFields()
        {
            return this.secondaryFields;
        }
        public void SecondaryFields(LookupItem[] value)
        {
            this.secondaryFields = value;
        }





        public event PropertyChangedEventHandler PropertyChanged;

        protected void OnPropertyChanged(string propertyName = "")
        {
            if (this.PropertyChanged != null)
            {
                this.PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
