/*
 * Date column parser built with 'f' that stores the parsed date through SetDate; the target must
 * be an EntityHandle.
 */
using System;

using App.Adapters2;
using App.Import2;
using App.Processing;
using App.Resources;

namespace App.Formats
{
    public class DateTimeColumn : DateFieldParser
    {
        public DateTimeColumn() : base('f', StringTable.EHO(), StringTable.tM())
        {
        }

        protected override void ApplyDate(DateTime aa, ITypeProvider ab)
        {
            EntityHandle ac = (EntityHandle)ab;
            ac.SetDate(aa);
        }
    }
}
