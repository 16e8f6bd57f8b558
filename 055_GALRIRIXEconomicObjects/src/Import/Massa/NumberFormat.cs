/*
 * Integer parser with id 'z'. IntParser supplies the parsed value, which is stored in Number of an
 * IMassa item.
 */
using GALRIRIX.Economic.Import;
namespace GALRIRIX.Economic.Objects.Import.Massa
{
    public class NumberFormat:IntParser
    {
        public NumberFormat() : base('z', "Номер", "Massa") { }

        protected override void ApplyValue(int value, IEconomicItem em)
        {
            ((IMassa)em).Number = value;
        }
    }
}
