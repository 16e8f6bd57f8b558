/*
 * Integer parser with id 'z' that stores the parsed cell value in the Number of an IMassa item.
 */
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Objects;

namespace GALRIRIX.Economic.Objects.Import.Massa
{
    public class NumberFormat : IntParser
    {
        public NumberFormat() : base('z', "Номер", OutType.Massa) { }
        protected override void ApplyValue(int value, IEconomicItem em) { ((IMassa)em).Number = value; }
    }     
}
