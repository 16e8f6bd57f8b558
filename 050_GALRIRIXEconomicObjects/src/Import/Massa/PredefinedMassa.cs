/*
 * Base for the Massa parser sets. Ids resolve as in the account transaction set, with 'G' giving a
 * new CustomFieldFormat. GetPredefined returns the singleton matching the given type's interfaces.
 */
using System;
using System.Linq;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects.Import.Massa
{
    public abstract class PredefinedMassa : PredefinedBase
    {
        public override ICellParser FindParserById(char id)
        {
            return id != 'G' ? TableParsers.HashParsers[id] : (new CustomFieldFormat());
        }

        protected PredefinedMassa() { }


        public static PredefinedMassa GetPredefined(Type type_massa)
        {
            Type[] ts = type_massa.GetInterfaces();
            // The checks run in this order, so a type implementing several of these interfaces
            // gets the first match.
            if (ts.Contains(typeof(IMassaObject))) return PredefinedObject.Instance;
            if (ts.Contains(typeof(IMassaCash))) return PredefinedCash.Instance;
            if (ts.Contains(typeof(IMassaNDS))) return PredefinedNDS.Instance;
            if (ts.Contains(typeof(IMassaDeptorsDebt))) return PredefinedDeptorsDebt.Instance;

            //По умолчанию - Основные средства
            return PredefinedObject.Instance;           
        }

    }
}
