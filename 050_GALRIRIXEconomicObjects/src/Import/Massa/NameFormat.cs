/*
 * Parser with id 'x' that copies the cell text into the Name of an IMassa item.
 */
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Objects;

namespace GALRIRIX.Economic.Objects.Import.Massa
{
    public class NameFormat : TextParser
    {
        public NameFormat() : base('x', "Наименование", OutType.Massa) { }
        protected override void ApplyValue(string txt, IEconomicItem em) { ((IMassa)em).Name = txt; }
    }
}
