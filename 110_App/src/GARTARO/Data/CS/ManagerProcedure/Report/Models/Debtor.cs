namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    /// <summary>
    /// Должник.
    /// </summary>
    public class Должник
    {
        /// <summary>
        /// Наименование.
        /// </summary>
        public string Наименование { get; set; }

        /// <summary>
        /// Сокращенное наименование.
        /// </summary>
        public string Сокращенное_наименование { get; set; }
        
        /// <summary>
        /// ИНН.
        /// </summary>
        public string ИНН { get; set; }

        /// <summary>
        /// ОКВЭД.
        /// </summary>
        public string ОКВЭД { get; set; }

        /// <summary>
        /// Категория должника.
        /// </summary>
        public string Категория { get; set; }

        /// <summary>
        /// Юридический адрес.
        /// </summary>
        public string Юридический_адрес { get; set; }

        /// <summary>
        /// Почтовый адрес.
        /// </summary>
        public string Почтовый_адрес { get; set; }

        /// <summary>
        /// Наименование в родительном падеже.
        /// </summary>
        public string НаименованиеРод { get; set; }

        /// <summary>
        /// Наименование без предыдущего ФИО.
        /// </summary>
        public string Наименование_без_предыдущего_ФИО { get; set; }

        /// <summary>
        /// Дата рождения.
        /// </summary>
        public string Дата_рождения { get; set; }

        /// <summary>
        /// Место рождения.
        /// </summary>
        public string Место_рождения { get; set; }

        /// <summary>
        /// СНИЛС.
        /// </summary>
        public string СНИЛС { get; set; }
        
        /// <summary>
        /// ИП?
        /// </summary>
        public bool Индивидуальный_предприниматель { get; set; }

        /// <summary>
        /// Банковские карты должника.
        /// </summary>
        public Карта[] Банковские_карты_должника { get; set; }

        /// <summary>
        /// Счета должника.
        /// </summary>
        public Счет[] Счета_должника { get; set; }
    }
}
