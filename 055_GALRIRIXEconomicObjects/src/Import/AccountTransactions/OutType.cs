/*
 * String constants naming the output types that the account-transaction parsers pass to their base
 * constructors.
 */
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects.Import.AccountTransactions
{
    public class OutType : OutTypeBase
    {
        public const string AccountTransaction = "AccountTransaction";
        public const string Income = "Income";
        public const string Outcome = "Outcome";
    }
}
