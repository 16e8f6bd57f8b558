/*
 * Builds two input controls on first use, caches them, and returns the one whose
 * GetExposureRecipients type exactly equals the requested type, or null when none matches.
 */
using System;
using System.Linq;

using App.Adapters2;
using App.Import2;

namespace App.Forms3
{
    public class SummaryColumnRegistry : IComponentLookup
    {
        private InputControl[] columns;

        public InputControl[] Components()
        {
            if (this.columns == null)
            {
                // Runs only on the first call; later calls return this same array.
                this.columns = new InputControl[2];
                this.columns[0] = new EntryForm();
                this.columns[1] = new SettingsForm();
            }
            InputControl[] aa = this.columns;
            return (aa);
        }

        public InputControl Find(Type aa)
        {
            return (this.Components().FirstOrDefault(ab => ab.GetExposureRecipients() == aa));
        }
    }
}
