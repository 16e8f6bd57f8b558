/*
 * Declares the static definition of a lookup table on the shared connection, with no filter groups
 * or constructor logic.
 */
using System.Runtime.InteropServices;
using App.Data4;
using App.Resources;
using App.Schema;

namespace App.CreditorClaims
{
    [ComVisible(true)]
    public class LookupModel : ReportBase
    {
        #region class properties

        public static TableDefinition LookupTable = new TableDefinition(DatabaseProvider.Connection(), null, StringTable.arw(), StringTable.arw(), StringTable.dEA());

        #endregion

        public LookupModel()
        {
        }
    }
}
