/*
 * Text parser with id 'x' that writes the cell text to the Name of an IMassa item.
 */
using GALRIRIX.Economic.Import;
namespace GALRIRIX.Economic.Objects.Import.Massa
{
    public class NameFormat:TextParser
    {
        public NameFormat() : base('x', "Наименование", "Massa") { }

        protected override void ApplyValue(string txt, IEconomicItem em)
        {
            ((IMassa)em).Name = txt;
        }
    }
}
