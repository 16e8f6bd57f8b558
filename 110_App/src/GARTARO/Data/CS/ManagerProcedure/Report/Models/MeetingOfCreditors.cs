namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    /// <summary>
    /// Собрание кредиторов.
    /// </summary>
    public class Собрание
    {
        /// <summary>
        /// ЕФРСБ Публикация.
        /// </summary>
        public string ЕФРСБ_Публикация { get; set; }
        /// <summary>
        /// ЕФРСБ Решение.
        /// </summary>
        public string ЕФРСБ_Решение { get; set; }
        /// <summary>
        /// Имя должника.
        /// </summary>
        public string ИмяДолжника { get; set; }
        /// <summary>
        /// Номер сообщения ЕФРСБ.
        /// </summary>
        public string ЕФРСБ_НомерСообщения { get; set; }
        /// <summary>
        /// Номер сообщения ЕФРСБ О результатах.
        /// </summary>
        public string ЕФРСБ_НомерСообщенияРезультат { get; set; }
        /// <summary>
        /// Заочная.
        /// </summary>
        public bool Заочная { get; set; }
        /// <summary>
        /// Дата.
        /// </summary>
        public string Дата { get; set; }
        /// <summary>
        /// Дата и номер протокола.
        /// </summary>
        public string Дата_номер_протокола { get; set; }
        /// <summary>
        /// Количество участников.
        /// </summary>
        public string Количество_участников { get; set; }
        /// <summary>
        /// Количествео участников с правом голоса.
        /// </summary>
        public string Количество_участников_голос { get; set; }
        /// <summary>
        /// Сумма требований.
        /// </summary>
        public string Сумма_требований { get; set; }
        /// <summary>
        /// Собрание не состоялось.
        /// </summary>
        public bool Не_состоялось { get; set; }
        /// <summary>
        /// Первое собрание.
        /// </summary>
        public bool Первое_собрание { get; set; }
        /// <summary>
        /// Номер газеты.
        /// </summary>
        public string Номер_газеты { get; set; }
        /// <summary>
        /// Номер объявления.
        /// </summary>
        public string Номер_объявления { get; set; }
        /// <summary>
        /// Дата публикации объявления.
        /// </summary>
        public string Дата_публикации_объявления { get; set; }
        /// <summary>
        /// Основные вопросы.
        /// </summary>
        public Вопрос_собрания[] Основные_вопросы { get; set; }
        /// <summary>
        /// Дополнительные вопросы.
        /// </summary>
        public Вопрос_собрания[] Дополнительные_вопросы { get; set; }
        /// <summary>
        /// Созвано по инициативе.
        /// </summary>
        public string Cозвано_по_инициативе { get; set; }
        /// <summary>
        /// Повторное собрание.
        /// </summary>
        public bool Повторное_собрание { get; set; }
    }
    /// <summary>
    /// Собрания.
    /// </summary>
    public class Собрания
    {
        /// <summary>
        /// Собрания кредиторов.
        /// </summary>
        public Собрание[] Собрания_кредиторов { get; set; }
        /// <summary>
        /// Собрания работников.
        /// </summary>
        public Собрание[] Собрания_работников { get; set; }
        /// <summary>
        /// Собрания комитета кредиторов.
        /// </summary>
        public Собрание[] Собрания_комитета { get; set; }
        /// <summary>
        /// Собрания участников строительства.
        /// </summary>
        public Собрание[] Собрания_участников_строительства { get; set; }
    }
}
