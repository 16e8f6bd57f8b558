/*
 * Tells whether a file extension belongs to the account-transaction import. It compares the
 * extension, trimmed and lower-cased, against every FileTypeSpecification in
 * Settings.PossibilitiesStatic.
 */
using System;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects.Import.AccountTransactions
{
    public abstract class TypeSpecificationStatic
    {
        #region IsExtensionOfImport
        public static bool IsExtensionOfImport(string extension)
        {
            string exp = extension.Trim().ToLower();
            foreach (object obj in Settings.PossibilitiesStatic)
            {
                if (obj is FileTypeSpecification)
                {
                    string s1 = (obj as FileTypeSpecification).Extension.Trim().ToLower();
                    // The leading dot is optional: for a specification stored as "xls", both "
                    // XLS" and ".xls" match.
                    if (exp == s1 || exp == "." + s1)
                    {
                        return true;
                    }
                }
            }
            return false;
        }
        #endregion
    }
}
