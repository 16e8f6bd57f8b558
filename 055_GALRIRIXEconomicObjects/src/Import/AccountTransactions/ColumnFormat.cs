/*
 * Serializable column description for account-transaction imports. The base class supplies the
 * name, parser list and mandatory flag, and this class resolves parser ids through the shared
 * Predefined singleton.
 */
using System;
using GALRIRIX.Economic.Import;
namespace GALRIRIX.Economic.Objects.Import.AccountTransactions
{
    [Serializable]
    public class ColumnFormat : ColumnFormatBase
    {
        #region Constructors
        public ColumnFormat()
            : base()
        {
        }
        public ColumnFormat(String name, System.Collections.ArrayList parsers, bool mandatory)
            : base(name, parsers, mandatory)
        {
        }
        #endregion

        #region PredefinedParsers
        public override ICellParser FindParserById(char id)
        {
            // The lookup goes through Predefined.Instance, so every column of this kind shares one
            // parser table.
            return (ICellParser)Objects.Import.AccountTransactions.Predefined.Instance.FindParserById(id);
        }

        #endregion
    }
}
