/*
 * Builds four editor controls on first use, caches them, and looks one up by the type it reports
 * from GetExposureRecipients.
 */
using System;
using System.Linq;

using App.Import2;

namespace App.Forms3
{
    public class ColumnTypeRegistry : IComponentLookup
    {
        private InputControl[] columns;
        public InputControl[] Components()
        {
            if (this.columns == null)
            {
                this.columns = new InputControl[4];
                this.columns[0] = new RecordEditor();
                this.columns[1] = new CompactAddressEditor();
                this.columns[2] = new ItemEditorForm();
                this.columns[3] = new AddressEditor();
            }
            InputControl[] aa = this.columns;
            return (aa);
        }

        public InputControl Find(Type aa)
        {
            // Returns the first control whose reported type equals the argument exactly, or null
            // when none does; a subclass of the requested type does not count as a match.
            return (this.Components().FirstOrDefault(ab => ab.GetExposureRecipients() == aa));
        }
    }
}
