/*
 * Groups twelve optional string values describing an item or payment document attached to an
 * operation. Each public property passes straight to a private field named with the _операции
 * suffix, and every value is null until set.
 */
namespace OBVEVO.Domain.Deals
{
    public class Дополнительные_поля
    {
        private string Платежный_документ_название_операции;
        private string Платежный_документ_номер_операции;
        private string Вид_имущества_операции;
        private string Наименование_операции;
        /// <summary>
        /// Area, year and quantity are kept as text like every other field here, so numbers are not
        /// parsed and any format the caller supplies is stored unchanged.
        /// </summary>
        private string Площадь_операции;
        private string Адрес_операции;
        private string Кадастровый_номер_операции;
        private string Год_выпуска_операции;
        /// <summary>
        /// VIN, cadastral number and issuer get no length or character check here, so each value is
        /// stored exactly as passed.
        /// </summary>
        private string VIN_операции;
        private string Эмитент_операции;
        private string Количество_операции;
        /// <summary>
        /// The short name is separate from Наименование, and nothing derives one from the other.
        /// </summary>
        private string Краткое_наименование_операции;

        /// <summary>
        /// There is no constructor logic, so code using Исполнение must create this object before
        /// it assigns these properties through Исполнение's Дополнительные_поля property.
        /// </summary>
        public string Платежный_документ_название
        {
            get { return this.Платежный_документ_название_операции; }
            set { this.Платежный_документ_название_операции = value; }
        }

        public string Платежный_документ_номер
        {
            get { return this.Платежный_документ_номер_операции; }
            set { this.Платежный_документ_номер_операции = value; }
        }

        public string Вид_имущества
        {
            get { return this.Вид_имущества_операции; }
            set { this.Вид_имущества_операции = value; }
        }

        public string Наименование
        {
            get { return this.Наименование_операции; }
            set { this.Наименование_операции = value; }
        }

        public string Площадь
        {
            get { return this.Площадь_операции; }
            set { this.Площадь_операции = value; }
        }

        public string Адрес
        {
            get { return this.Адрес_операции; }
            set { this.Адрес_операции = value; }
        }

        public string Кадастровый_номер
        {
            get { return this.Кадастровый_номер_операции; }
            set { this.Кадастровый_номер_операции = value; }
        }

        public string Год_выпуска
        {
            get { return this.Год_выпуска_операции; }
            set { this.Год_выпуска_операции = value; }
        }

        public string VIN
        {
            get { return this.VIN_операции; }
            set { this.VIN_операции = value; }
        }

        public string Эмитент
        {
            get { return this.Эмитент_операции; }
            set { this.Эмитент_операции = value; }
        }

        public string Количество
        {
            get { return this.Количество_операции; }
            set { this.Количество_операции = value; }
        }

        public string Краткое_наименование
        {
            get { return this.Краткое_наименование_операции; }
            set { this.Краткое_наименование_операции = value; }
        }
    }
}
