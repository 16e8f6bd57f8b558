/*
 * Keeps five contract values as strings, including the date and sum, so nothing is parsed or
 * validated. Each public property reads and writes the field whose name adds the _договора suffix.
 */
namespace OBVEVO.Domain.Deals
{
    public class Договор
    {
        private string Номер_договора;
        private string Название_договора;
        private string Дата_договора;
        private string Сумма_договора;
        private string Предмет_договора;

        public string Номер
        {
            get { return this.Номер_договора; }
            set { this.Номер_договора = value; }
        }

        public string Название
        {
            get { return this.Название_договора; }
            set { this.Название_договора = value; }
        }

        public string Дата
        {
            get { return this.Дата_договора; }
            set { this.Дата_договора = value; }
        }

        /// <summary>
        /// The sum is text, so a caller that needs a number must parse it with a chosen culture,
        /// because decimal separators differ between cultures.
        /// </summary>
        public string Сумма
        {
            get { return this.Сумма_договора; }
            set { this.Сумма_договора = value; }
        }

        public string Предмет
        {
            get { return this.Предмет_договора; }
            set { this.Предмет_договора = value; }
        }
    }
}
