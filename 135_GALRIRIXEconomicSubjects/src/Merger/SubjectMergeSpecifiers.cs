using System;
using GALRIRIX.Economic.Import;
using GALRIRIX.Merger;

namespace GALRIRIX.Economic.Subjects.Merger
{
    /// <summary>
    /// Sets of field specifiers used when merging subjects
    /// </summary>
    internal class SubjectMergeSpecifiers
    {
        private static IFieldSpecifier[] sLegalPersonSpecifiers;
        private static IFieldSpecifier[] sPersonSpecifiers;
        private static IFieldSpecifier[] sLegalPersonFullAddressSpecifiers;
        private static IFieldSpecifier[] sPersonFullAddressSpecifiers;

        /// <summary>
        /// Returns the field specifiers matching the kind of the subject
        /// </summary>
        public static IFieldSpecifier[] GetMergeSpecifiers(ISubject subject)
        {
            // Legal persons are recognized by the item's Type being assignable to ILegalPerson.
            // Every other subject gets the personal sets.
            bool isLegalPerson = typeof(ILegalPerson).IsAssignableFrom(((IEconomicItem)subject).Type);
            // A global flag selects the full-address sets, with separate legal and real addresses.
            // The same choice applies to every subject while the flag holds.
            if (SubjectUtil.isFullAddressed)
            {
                return isLegalPerson ? sLegalPersonFullAddressSpecifiers : sPersonFullAddressSpecifiers;
            }
            return isLegalPerson ? sLegalPersonSpecifiers : sPersonSpecifiers;
        }
    }
}
