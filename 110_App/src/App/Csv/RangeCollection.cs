/*
 * Wraps a cell range and returns sub-ranges from it: the cells of one CellKind as a UsedExtent, or
 * a rectangle between two cell addresses as RangeValues. Both results share this wrapper's
 * culture.
 */
using System;
using System.Globalization;
using App.Import2;
using App.Resources;

namespace App.Csv
{
    public class RangeCollection : ComObjectWrapper
    {
        public RangeCollection(CultureInfo culture, object comObject)
            : base(culture, comObject)
        { }

        public UsedExtent FindExtent(CellKind kind)
        {
            // Type.Missing leaves the second optional argument at its default.
            return new UsedExtent(Culture, GetPropertyWithArgs(StringTable.SpecialCellsMethod(), new object[] { kind, Type.Missing }));
        }

        public RangeValues GetRange(string from, string to)
        {
            return new RangeValues(Culture, GetPropertyWithArgs(StringTable.RangeProperty(), new object[] { from, to }));
        }
    }
}
