using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects
{
    /// <summary>
    /// Служебный класс для работы с дополнительными атрибутами.
    /// </summary>
    public class CustomFieldsUtil
    {
        /// <summary>
        /// Clears the target first, so any extra field that the source lacks is dropped. The same
        /// field objects end up in both records, so a change made through one shows in the other.
        /// </summary>
        public static void CopyFromTo(ICustomFields from, ICustomFields to)
        {
            to.CustomFields.Clear();
            foreach (ICustomField cf in from.CustomFields)
            {
                to.CustomFields.Add(cf);
            }
        }
    }
}
