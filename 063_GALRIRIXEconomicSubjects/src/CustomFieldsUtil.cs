/*
 * Replaces the target's custom fields with the source's items, adding each source item itself
 * rather than building a new one.
 */
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects
{
    public class CustomFieldsUtil
    {
        public static void CopyFromTo(ICustomFields from, ICustomFields to)
        {
            to.CustomFields.Clear();
            foreach (ICustomField cf in from.CustomFields) to.CustomFields.Add(cf);
        }
    }
}
