/*
 * Base class for the Massa parser tables. FindParserById returns a new CustomFieldFormat for 'G'
 * and otherwise looks the id up in the base HashParsers table. GetPredefined picks which singleton
 * table serves a given Massa type.
 */
using System;
using System.Linq;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects.Import.Massa
{
    public abstract class PredefinedMassa : PredefinedBase
    {
        #region GetById
        public override ICellParser FindParserById(char id)
        {
            if (id == 'G')
            {
                return new CustomFieldFormat();
            }
            return (ICellParser)base.TableParsers.HashParsers[id];
        }
        #endregion

        public static PredefinedMassa GetPredefined(Type type_massa)
        {
            Type[] a = type_massa.GetInterfaces();
            // Interfaces are checked in a fixed order, so if a type implements several of them,
            // the first match wins. A type with none of them falls back to PredefinedObject.
            if (a.Contains(typeof(IMassaObject)))
            {
                return PredefinedObject.Instance;
            }
            else if (a.Contains(typeof(IMassaCash)))
            {
                return PredefinedCash.Instance;
            }
            else if (a.Contains(typeof(IMassaNDS)))
            {
                return PredefinedNDS.Instance;
            }
            else if (a.Contains(typeof(IMassaDeptorsDebt)))
            {
                return PredefinedDeptorsDebt.Instance;
            }
            else
                return PredefinedObject.Instance;
        }
    }
}
