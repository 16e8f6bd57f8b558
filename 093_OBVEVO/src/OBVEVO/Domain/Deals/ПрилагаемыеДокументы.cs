/*
 * Pairs a document description with a path string. The path is stored only as text, so nothing
 * checks that the file exists or can be reached.
 */
namespace OBVEVO.Domain.Deals
{
    public class ПрилагаемыеДокументы
    {
        private string описаниеДокумента;
        private string путьДоДокумента;

        public string ОписаниеДокумента
        {
            get { return this.описаниеДокумента; }
            set { this.описаниеДокумента = value; }
        }

        public string ПутьДоДокумента
        {
            get { return this.путьДоДокумента; }
            set { this.путьДоДокумента = value; }
        }
    }
}
