/*
 * Date column parser built with 'd' that stores the parsed date through SetDueDate; the target
 * must be an EntityHandle.
 */
using System;

using App.Adapters2;
using App.Import2;
using App.Processing;
using App.Resources;


namespace App.Formats
{
    public class DateColumn : DateFieldParser
    {
        public DateColumn() : base('d', StringTable.dcs(), StringTable.tM())
        {
        }

        protected override void ApplyDate(DateTime aa, ITypeProvider ab)
        {
            EntityHandle ac = (EntityHandle)ab;
            ac.SetDueDate(aa);
        }
    }
}
