/*
 * Binds a key, a left and a right report object under the column set that ColumnSets picks for the
 * key, and Item returns the right-hand object as IReportable2.
 */
using App.Forms3;
using App.Lists;
using System.Runtime.CompilerServices;

namespace App.Adapters2
{
    public class ItemBinding : RuleSet
    {
        public ItemBinding(IReportable2 key, IReportable2 left, IReportable2 right)
            : base(key, left, right, ColumnSets.SelectColumns(key))
        {
        }

        [global::System.Runtime.CompilerServices.SpecialName]
        public IReportable2 Item()
        {
            return (IReportable2)RightObject;
        }
    }
}
