/*
 * Defines the XML shape of operational information on current claims. The root element, in the
 * "myNamespace" namespace, holds the debtor, case number, procedure type and an array of
 * creditors. Each creditor carries contact details, bank details and claims. The information date
 * is kept as a nullable DateTime and exchanged as text through XMLModelDateHelper.
 */
using System.Xml.Serialization;
using OBVEVO.CaseBook.Xml;

namespace OBVEVO.CaseBook.DatamartExport.Xml
{
    [System.Serializable]
    [XmlRoot("Оперативно_рабочая_информация_о_текущих_требованиях",
         Namespace = "myNamespace")]
    public class Оперативно_рабочая_информация_о_текущих_требованиях {
        private System.DateTime? _informationDate;

        public string Схема { get; set; }
        /// <summary>
        /// Reading gives an empty string when no date is set; setting an empty string clears the
        /// date, and any other text must match d.M.yyyy or parsing throws.
        /// </summary>
        public string Информация_на_дату {
            get {
                return XMLModelDateHelper.GetDateString(this._informationDate);
            }
            set {
                this._informationDate = XMLModelDateHelper.SetDate(value);
            }
        }
        public Должник Должник { get; set; }
        public string Номер_судебного_дела { get; set; }
        public string Тип_процедуры { get; set; }
        public Кредитор[] Кредиторы { get; set; }
    }

    public class Должник {
        public string Наименование { get; set; }
        public string ОГРН { get; set; }
        public string ИНН { get; set; }
    }
    public class Кредитор {
        public System.Guid ID_Кредитора { get; set; }
        public Организация Организация { get; set; }
        public Физическое_лицо Физическое_лицо { get; set; }
        public string Адрес { get; set; }
        public string Адрес_почтовых_уведомлений { get; set; }
        public string Контактные_телефоны { get; set; }
        public Банковские_реквизиты Банковские_реквизиты { get; set; }
        public Требование[] Требования { get; set; }
    }
}
