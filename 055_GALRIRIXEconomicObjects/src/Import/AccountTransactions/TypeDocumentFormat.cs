/*
 * Cell parser with id 't' that copies a cell's text into the DocumentType field of an
 * IAccountTransaction item.
 */
using GALRIRIX.Economic.Import;
namespace GALRIRIX.Economic.Objects.Import.AccountTransactions
{
    public class TypeDocumentFormat : TextParser
    {
        public TypeDocumentFormat() : base('t', "Тип документа", "AccountTransaction") { }

        protected override void ApplyValue(string txt, IEconomicItem em)
        {
            ((IAccountTransaction)em).DocumentType = txt;
        }
    }
}
