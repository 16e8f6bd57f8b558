namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    /// <summary>
    /// Сведения о продаже объектов из КМ.
    /// </summary>
    public class СведенияОПродажеОбъектаКМ
    {
        /// <summary>
        /// Наименование объекта.
        /// </summary>
        public string Наименование { get; set; }
        /// <summary>
        /// Сумма стоимости.
        /// </summary>
        public string Сумма { get; set; }
        /// <summary>
        /// Реквизиты договора.
        /// </summary>
        public string РеквизитыДоговора { get; set; }
        /// <summary>
        /// Дата Продажи.
        /// </summary>
        public string ДатаПродажи { get; set; }
        /// <summary>
        /// Категория объекта (по ОФР).
        /// </summary>
        public string НаименованиеГруппы { get; set; }
        /// <summary>
        /// Сведения об оставлении предмета залога за залоговым кредитором
        /// </summary>
        public СведенияОбОставлении СведенияОбОставлении { get; set; }
    }

    /// <summary>
    /// Сведения об оставлении предмета залога за залоговым кредитором
    /// </summary>
    public class СведенияОбОставлении
    {
        /// <summary>
        /// Объект оставлен за залоговым кредитором.
        /// </summary>
        public bool ОбъектОставленЗаЗалоговымКредитором { get; set; }
        /// <summary>
        /// Основание.
        /// </summary>
        public string Основание { get; set; }
        /// <summary>
        /// Наименоваине кредитора.
        /// </summary>
        public string НаименованиеКредитора { get; set; }
        /// <summary>
        /// Стоимость (с процентами).
        /// </summary>
        public string Цена { get; set; }

        /// <summary>
        /// Новый начальный конструктор класса.
        /// </summary>
        public СведенияОбОставлении()
        {
            // A new instance means the object was not left with the secured creditor. Its text
            // fields are blank rather than null, so string operations on it need no null check.
            ОбъектОставленЗаЗалоговымКредитором = false;
            // These defaults hold only until a deserializer or caller assigns a value. An explicit
            // null in the input replaces the empty string.
            Основание = string.Empty;
            НаименованиеКредитора = string.Empty;
            Цена = string.Empty;
        }
    }
}
