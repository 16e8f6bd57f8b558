/*
 * Groups a list of AddressForm entries with a count, title, subtitle and notes, each kept in a
 * private field behind Get/Set methods.
 */
namespace App.Forms2
{
    public class StatementDocument
    {

        private System.Collections.Generic.List<AddressForm> entries;

        /// <summary>
        /// Count is stored on its own and not derived from entries, so nothing keeps it equal to
        /// entries.Count; callers must update both.
        /// </summary>
        private int count;

        private string title;

        private string subtitle;

        private string notes;

        
        public System.Collections.Generic.List<AddressForm> GetEntries()
        {
            return this.entries;
        }

        /// <summary>
        /// Stores the caller's list reference, so later changes to that list show through
        /// GetEntries; until this is called, GetEntries returns null.
        /// </summary>
        public void SetEntries(System.Collections.Generic.List<AddressForm> value)
        {
            this.entries = value;
        }

        public int GetCount()
        {
            return this.count;
        }

        public void SetCount(int value)
        {
            this.count = value;
        }

        public string GetTitle()
        {
            return this.title;
        }

        public void SetTitle(string value)
        {
            this.title = value;
        }

        public string GetSubtitle()
        {
            return this.subtitle;
        }

        public void SetSubtitle(string value)
        {
            this.subtitle = value;
        }

        public string GetNotes()
        {
            return this.notes;
        }

        public void SetNotes(string value)
        {
            this.notes = value;
        }
    }
}
