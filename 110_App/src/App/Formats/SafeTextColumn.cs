/*
 * Text parser built with 's' that sets the entity's owner item from the value; the target must be
 * an EntityHandle.
 */
using App.Adapters2;
using App.Import2;
using App.Processing;
using App.Resources;

namespace App.Formats
{
    public class SafeTextColumn : StringFieldParser
    {
        public SafeTextColumn() : base('s', StringTable.dcS(), StringTable.tM())
        {
        }

        protected override void ApplyText(string aa, ITypeProvider ab)
        {
            EntityHandle ac = (EntityHandle)ab;
            // Null or empty text clears the owner item with null instead of wrapping an empty
            // string in a SettingsStore.
            if (string.IsNullOrEmpty(aa))
            {
                ac.AssignOwnerItem((SettingsStore)null);
                return;
            }
            ac.AssignOwnerItem(new SettingsStore(aa));
        }
    }
}
