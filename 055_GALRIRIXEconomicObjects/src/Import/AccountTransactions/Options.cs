/*
 * Serializable import options for account transactions that add nothing to OptionsBase. The copy
 * constructor first builds a default instance, then copies values from another instance through
 * Load, which defers to the base class.
 */
using System;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects.Import.AccountTransactions
{
    [Serializable]
    public class Options: OptionsBase
    {
        #region Constructors

        public Options()
            : base()
        {
        }
        public Options(Options o)
            : this()
        {
            Load(o);
        }
        #endregion

        #region LoadOptiona
        public void Load(Options o)
        {
            base.Load(o);
        }
        #endregion
    }
}
