/*
 * Serializable options for the account transaction import. The copy constructor and Load both pass
 * the source instance on to OptionsBase.Load.
 */
using System;
using System.Xml.Serialization;

using GALRIRIX.Economic.Import;
using OBVEVO.Common.CS;
using GALRIRIX.Economic.Objects.Import;

namespace GALRIRIX.Economic.Objects.Import.AccountTransactions
{
    [Serializable]
    public class Options : OptionsBase
    {
        public Options() { }

        public Options(Options o)
        {
            Load(o);
        }

        public void Load(Options o)
        {
            base.Load(o);
        }
    }
}
