using System;
using System.Linq;

namespace GARTARO.Robot
{
    /// <summary>
    /// A bankruptcy procedure the robot plans tasks for, as the case repository reads it.
    /// </summary>
    public class Процедура
    {
        public enum ТипПроцедуры { Н, КП, РД, РИ }

        /// <summary>Short and full name of the procedure type ("Н", "Наблюдение").</summary>
        public class Тип
        {
            public string Кратко { get; set; }
            public string Полностью { get; set; }
        }

        /// <summary>The debtor of the procedure.</summary>
        public class Лицо
        {
            public string Id { get; set; }
            public string Наименование { get; set; }
            public string ИНН { get; set; }
        }

        public string ID { get; set; }
        public ТипПроцедуры типПроцедуры { get; set; }
        public Тип тип { get; set; } = new Тип();
        public Лицо Должник { get; set; } = new Лицо();
        public string НомерДела { get; set; }
        public DateTime Дата_начала { get; set; }
        public DateTime Дата_окончания { get; set; }
        public DateTime Дата_результативной_части { get; set; }
        /// <summary>default(DateTime) when no court session is set.</summary>
        public DateTime Дата_судебного_заседания { get; set; }

        /// <summary>
        /// The procedure type in the genitive, as task wordings name it ("наблюдения").
        /// </summary>
        public string Чего_процедуры()
        {
            switch (типПроцедуры)
            {
                case ТипПроцедуры.Н: return "наблюдения";
                case ТипПроцедуры.КП: return "конкурсного производства";
                case ТипПроцедуры.РД: return "реструктуризации долгов";
                default: return "реализации имущества";
            }
        }
    }

    /// <summary>A creditors' meeting of a procedure.</summary>
    public class Собрание
    {
        public string ID { get; set; }
        public string ПроцедураID { get; set; }
        public DateTime Дата { get; set; }
        public DateTime ДатаНазначения { get; set; }
        public bool Проведено { get; set; }
    }

    /// <summary>A creditor in the claims registry.</summary>
    public class Кредитор
    {
        public string ID { get; set; }
        public string процедураId { get; set; }
        public string Наименование { get; set; }
        public string ИНН { get; set; }
    }

    /// <summary>A creditor's claim.</summary>
    public class Требование
    {
        public string ID { get; set; }
        public string ПроцедураID { get; set; }
        public string КредиторID { get; set; }
        public bool Включено { get; set; }
        public DateTime ДатаПолучения { get; set; }
        public DateTime ДатаВключения { get; set; }
        public decimal Сумма { get; set; }
    }

    /// <summary>A debtor's bank account.</summary>
    public class Счет
    {
        public string ID { get; set; }
        public string ПроцедураID { get; set; }
        public string Банк { get; set; }
        public string Счёт { get; set; }
    }

    /// <summary>Sale of the estate (bidding).</summary>
    public class Торги
    {
        public string ID { get; set; }
        public string ПроцедураID { get; set; }
        public DateTime ДатаОткрытия { get; set; }
        public DateTime ДатаЗавершения { get; set; }
        public bool Завершен { get; set; }
    }

    /// <summary>A financial analysis of the debtor.</summary>
    public class Анализ
    {
        public string ID { get; set; }
        public string ПроцедураID { get; set; }
        public DateTime Дата { get; set; }
    }

    /// <summary>Inventory of the estate and its valuation.</summary>
    public class Инвентаризация
    {
        public string ID { get; set; }
        public string ПроцедураID { get; set; }
        public DateTime Дата { get; set; }
        public DateTime ДатаОценки { get; set; }
    }

    /// <summary>The newspaper publication about the procedure.</summary>
    public class Публикация
    {
        public string ID { get; set; }
        public string ПроцедураID { get; set; }
        public DateTime Дата { get; set; }
        public string СМИ { get; set; }
    }

    /// <summary>An incoming letter, possibly the answer to a request.</summary>
    public class Ответ
    {
        public string ID { get; set; }
        public string ПроцедураID { get; set; }
        public string ЗапросID { get; set; }
        public string Отправитель { get; set; }
        public DateTime ДатаПолучения { get; set; }
        /// <summary>Type of the outgoing template it answers.</summary>
        public string Тип { get; set; }
    }

    /// <summary>An outgoing letter, made from one of the letter templates.</summary>
    public class Исходящее
    {
        public string ID { get; set; }
        public string ПроцедураID { get; set; }
        public string Получатель { get; set; }
        public DateTime ДатаОтправки { get; set; }
        /// <summary>Type of its template (Шаблон.Тип).</summary>
        public string Тип { get; set; }

        public bool По(Шаблон шаблон) => шаблон.Тип == Тип;

        public Шаблон По_шаблону() => Шаблон.Типа(Тип);

        /// <summary>
        /// An outgoing letter template: its type code, its name, and whether an answer is awaited.
        /// </summary>
        public class Шаблон
        {
            public string Тип { get; }
            public string Наименование { get; }
            public bool Является_запросом { get; }

            Шаблон(string тип, string наименование, bool является_запросом)
            {
                Тип = тип;
                Наименование = наименование;
                Является_запросом = является_запросом;
            }

            public override string ToString() => Тип;

            public static readonly Шаблон В_Коммерсант = new Шаблон(nameof(В_Коммерсант), "Заявка-договор в Коммерсант", false);
            public static readonly Шаблон В_ИФНС = new Шаблон(nameof(В_ИФНС), "Запрос в ИФНС", true);
            public static readonly Шаблон В_ГИБДД = new Шаблон(nameof(В_ГИБДД), "Запрос в ГИБДД", true);
            public static readonly Шаблон В_банк = new Шаблон(nameof(В_банк), "Запрос в банк", true);
            public static readonly Шаблон В_СФР = new Шаблон(nameof(В_СФР), "Запрос в СФР", true);
            public static readonly Шаблон В_ССП = new Шаблон(nameof(В_ССП), "Запрос в ССП", true);
            public static readonly Шаблон В_ГИМС = new Шаблон(nameof(В_ГИМС), "Запрос в ГИМС", true);
            public static readonly Шаблон В_Гостехнадзор = new Шаблон(nameof(В_Гостехнадзор), "Запрос в Гостехнадзор", true);
            public static readonly Шаблон В_Росимущество = new Шаблон(nameof(В_Росимущество), "Запрос в Росимущество", true);
            public static readonly Шаблон Руководителю = new Шаблон(nameof(Руководителю), "Запрос руководителю должника", true);
            public static readonly Шаблон В_Росреестр = new Шаблон(nameof(В_Росреестр), "Запрос в Росреестр", true);
            public static readonly Шаблон Должнику = new Шаблон(nameof(Должнику), "Запрос должнику", true);
            public static readonly Шаблон В_ЕГРН = new Шаблон(nameof(В_ЕГРН), "Запрос в ЕГРН", true);
            public static readonly Шаблон В_ЗАГС = new Шаблон(nameof(В_ЗАГС), "Запрос в ЗАГС", true);
            public static readonly Шаблон В_БТИ = new Шаблон(nameof(В_БТИ), "Запрос в БТИ", true);
            public static readonly Шаблон В_Роспатент = new Шаблон(nameof(В_Роспатент), "Запрос в Роспатент", true);
            public static readonly Шаблон В_Ломбард = new Шаблон(nameof(В_Ломбард), "Запрос в ломбард", true);
            public static readonly Шаблон В_СлужбуЗанятости = new Шаблон(nameof(В_СлужбуЗанятости), "Запрос в службу занятости", true);
            public static readonly Шаблон В_Администрацию = new Шаблон(nameof(В_Администрацию), "Запрос в администрацию", true);
            public static readonly Шаблон Работодателю = new Шаблон(nameof(Работодателю), "Запрос работодателю", true);
            public static readonly Шаблон В_Ростехнадзор = new Шаблон(nameof(В_Ростехнадзор), "Запрос в Ростехнадзор", true);
            public static readonly Шаблон В_Росавиацию = new Шаблон(nameof(В_Росавиацию), "Запрос в Росавиацию", true);
            public static readonly Шаблон В_бюро_кред_ист = new Шаблон(nameof(В_бюро_кред_ист), "Запрос в бюро кредитных историй", true);
            public static readonly Шаблон В_НСИС = new Шаблон(nameof(В_НСИС), "Запрос в НСИС", true);
            public static readonly Шаблон В_Росгвардию = new Шаблон(nameof(В_Росгвардию), "Запрос в Росгвардию", true);
            public static readonly Шаблон В_УВМ = new Шаблон(nameof(В_УВМ), "Запрос в УВМ", true);
            public static readonly Шаблон Возражение_на_ТК = new Шаблон(nameof(Возражение_на_ТК), "Возражение на требование кредитора", false);
            public static readonly Шаблон В_ц_кат_кред_ист = new Шаблон(nameof(В_ц_кат_кред_ист), "Запрос в центральный каталог кредитных историй", true);
            public static readonly Шаблон О_введении = new Шаблон(nameof(О_введении), "Уведомление о введении процедуры", false);
            public static readonly Шаблон План_РД = new Шаблон(nameof(План_РД), "План реструктуризации долгов", false);
            public static readonly Шаблон План_РИ = new Шаблон(nameof(План_РИ), "План реализации имущества", false);
            public static readonly Шаблон Отчёт_об_оценке = new Шаблон(nameof(Отчёт_об_оценке), "Отчёт об оценке имущества", false);
            public static readonly Шаблон Уведомление_о_СК = new Шаблон(nameof(Уведомление_о_СК), "Уведомление о собрании кредиторов", false);
            public static readonly Шаблон Отчёт_в_АС = new Шаблон(nameof(Отчёт_в_АС), "Отчёт в арбитражный суд", false);
            public static readonly Шаблон Отчёт_в_СРО = new Шаблон(nameof(Отчёт_в_СРО), "Отчёт в СРО", false);
            public static readonly Шаблон О_ликвидации = new Шаблон(nameof(О_ликвидации), "Запись о ликвидации в ЕГРЮЛ", false);

            static readonly Шаблон[] Все =
            {
                В_Коммерсант, В_ИФНС, В_ГИБДД, В_банк, В_СФР, В_ССП, В_ГИМС, В_Гостехнадзор, В_Росимущество, Руководителю,
                В_Росреестр, Должнику, В_ЕГРН, В_ЗАГС, В_БТИ, В_Роспатент, В_Ломбард, В_СлужбуЗанятости, В_Администрацию,
                Работодателю, В_Ростехнадзор, В_Росавиацию, В_бюро_кред_ист, В_НСИС, В_Росгвардию, В_УВМ, Возражение_на_ТК,
                В_ц_кат_кред_ист, О_введении, План_РД, План_РИ, Отчёт_об_оценке, Уведомление_о_СК, Отчёт_в_АС, Отчёт_в_СРО,
                О_ликвидации
            };

            /// <summary>The template of a type code, or null for an unknown code.</summary>
            public static Шаблон Типа(string тип) => Все.FirstOrDefault(ш => ш.Тип == тип);
        }
    }

    /// <summary>The state of a task in the manager's task front.</summary>
    public enum Статус
    {
        Открыта,
        Завершена,
        Отмечена_выполненной,
        Отмечена_пропущенной,
        Проигнорирована
    }

    /// <summary>
    /// A task read back from the Appointments table: only its wording, procedure, status and the
    /// date it was resolved.
    /// </summary>
    public class TasksDB : IЗадача
    {
        public string ЗадачаID { get; set; }
        public string ПроцедураID { get; set; }
        public DateTime К_сроку { get; set; }
        public Статус Статус { get; set; }
        public DateTime ДатаРешения { get; set; }
        public ТипЗадачи Тип { get; set; }
        public string ТипЗадачи { get; set; }
        public string Формулировка { get; set; }
        public string КраткаяФормулировка => Формулировка;
        public string ОписаниеЗадачи => string.Empty;
        public string Комментарий { get; set; }
        public Guid ПостановщикЗадачи { get; set; }
        public Guid ОтветственныйЗаВыполнение { get; set; }
    }

    /// <summary>A published EFRSB message of the debtor (table ElrolorMessages).</summary>
    public class Efrsb_message_record
    {
        public string DebtorId { get; set; }
        public int Revision { get; set; }
        public string Body { get; set; }
        public DateTime PublishDate { get; set; }
        public string MessageType { get; set; }
        public string MessageNumber { get; set; }
    }
}
