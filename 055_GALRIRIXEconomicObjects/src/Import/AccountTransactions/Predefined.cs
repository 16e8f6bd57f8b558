/*
 * Holds the single, lazily created parser table for account-transaction imports. TypesUsualParsers
 * gives the base class the list of parser types. FindParserById maps a one-letter id to its parser
 * from the base TableParsers.HashParsers table, with 'G' as the exception. ColumnFormat resolves
 * its ids through Instance, so all columns share this one table.
 */
using GALRIRIX.Economic.Import;
using System;

namespace GALRIRIX.Economic.Objects.Import.AccountTransactions
{
    /// <summary>
    /// Тип предопределённых форматов ячеек
    /// </summary>
    public class Predefined : PredefinedBase
    {

        #region Instance
        static Predefined _Instance;
        public static Predefined Instance
        {
            get
            {
                // Created on first read and reused for every later read.
                _Instance = _Instance == null ? new Predefined() : _Instance;
                return _Instance;
            }
        }
        #endregion

        #region TableIParser

        public override ICellParser FindParserById(char id)
        {
            if (id == 'G')
            {
                // 'G' is answered outside the table: each lookup gets a new CustomFieldFormat with
                // no name set.
                return new CustomFieldFormat();
            }
            else
                return (ICellParser)base.TableParsers.HashParsers[id];
        }
        #endregion

        #region ParsersAccess
        protected override Type[] TypesUsualParsers
        {
            get
            {
                // A new array is built on each read. The thirteen ids in it ('f', 'a', 't', 'c',
                // 'd', 's', 'i', 'o', 'j', 'b', 'm', 'v', 'n') all differ from one another and
                // from 'G'.
                return new Type[] { 
                typeof(DateDocumentFormat),
                typeof(NumberFormat),
                typeof(TypeDocumentFormat), 
                typeof(ContactFormat),
                typeof(DateTransactionFormat),
                typeof(AccountFormat),
                typeof(IncomeFormat),
                typeof(OutcomeFormat),
                typeof(IncomeOutcomeFormat),
                typeof(CategoryFormat),
                typeof(SubCategoryFormat),
                typeof(BasePaymentFormat),
                typeof(NoteFormat)
            };
            }
        }

        #endregion
    }
}
