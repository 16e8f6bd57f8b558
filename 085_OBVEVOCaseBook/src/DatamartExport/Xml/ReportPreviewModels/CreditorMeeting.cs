
namespace OBVEVO.CaseBook.DatamartExport.Xml.ReportPreviewModels
{
    /// <summary>
    /// Время проведения, дата объявления, известность
    /// </summary>
    public class CreditorMeeting
    {
        /// <summary>
        /// Публикация сообщения о проведении собрания в ЕФРСБ
        /// </summary>
        public string ЕФРСБ_Публикация { get; set; }
        /// <summary>
        /// Публикация сообщения о принятом решении в ЕФРСБ
        /// </summary>
        public string ЕФРСБ_Решение { get; set; }
        /// <summary>
        /// Фамилия и инициалы должника
        /// </summary>
        public string ИмяДолжника { get; set; }
        /// <summary>
        /// Номер ЕФРСБ_НомерСообщения
        /// </summary>
        public string ЕФРСБ_НомерСообщения { get; set; }
        /// <summary>
        /// ЕФРСБ_НомерСообщенияРезультат
        /// </summary>
        public string ЕФРСБ_НомерСообщенияРезультат { get; set; }
        /// <summary>
        /// Заочно
        /// </summary>
        public bool Заочная { get; set; }
        /// <summary>
        /// Дата
        /// </summary>
        public string Дата { get; set; }
        /// <summary>
        /// Дата и номер протокола
        /// </summary>
        public string Дата_Номер_Протокола { get; set; }
        /// <summary>
        /// Количество участников
        /// </summary>
        public string КоличествоУчастников { get; set; }
        /// <summary>
        /// Количество участников с правом голоса
        /// </summary>
        public string КоличествоУчастниковГолос { get; set; }
        /// <summary>
        /// СуммаТребований
        /// </summary>
        public string СуммаТребований { get; set; }
        /// <summary>
        /// Собрание не состоялось
        /// </summary>
        public bool НеСостоялось { get; set; }
        /// <summary>
        /// Номер выпуска журнала (газеты)
        /// </summary>
        public string НомерГазеты { get; set; }
        /// <summary>
        /// Номер объявления
        /// </summary>
        public string НомерОбъявления { get; set; }
        /// <summary>
        /// Дата публикации объявления
        /// </summary>
        public string ДатаПубликацииОбъявления { get; set; }
        /// <summary>
        /// Основные вопросы на повестке дня собрания
        /// </summary>
        public Вопрос[] ОсновныеВопросы { get; set; }
        /// <summary>
        /// Дополнительные вопросы на повестке дня собрания
        /// </summary>
        public Вопрос[] ДополнительныеВопросы { get; set; }
    }

    /// <summary>
    /// Вопросы на повестке дня собрания
    /// </summary>
    public class Вопрос
    {
        /// <summary>
        /// Формулировка вопросов
        /// </summary>
        public string Формулировка { get; set; }

        /// <summary>
        /// Решения по вопросам
        /// </summary>
        public string Решения { get; set; }
    }
}
