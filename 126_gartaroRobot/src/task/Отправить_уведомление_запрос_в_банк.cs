/*
 * Two bank tasks, one to request account details and one to react to a missing reply, each naming
 * the bank in its wording.
 */
namespace GARTARO.Robot.task
{
    /// <summary>
    /// IДля_банка supplies the bank name and account; both are plain settable properties.
    /// </summary>
    internal class Отправить_уведомление_запрос_в_банк : AЗадача_для_процедуры,IДля_банка
    {
        public string Наименование_банка { get; set; }

        public string Счет { get; set; }

        /// <summary>
        /// A null Наименование_банка is formatted as an empty string, leaving empty quotes in the
        /// text.
        /// </summary>
        public override string Формулировка => string.Format("Отправить запрос сведений по счетам должника в \"{0}\"", Наименование_банка);

        public override string КраткаяФормулировка => "отправить запрос в банк";

        /// <summary>
        /// Returns the bank name, so the task is identified by the bank rather than by a template.
        /// </summary>
        public string Наименование { get { return Наименование_банка; } }

        public override string ОписаниеЗадачи { get { return ""; } }
    }

    internal class Отреагировать_на_отсутствие_ответа_банка : AЗадача_для_процедуры,IДля_банка
    {
        public string Наименование_банка { get; set; }

        public string Счет { get; set; }

        public override string Формулировка => string.Format("Отреагировать на отсутствие ответа от \"{0}\"", Наименование_банка);

        public override string КраткаяФормулировка => "нет ответа банка";

        public override string ОписаниеЗадачи   {get{ return ""; }}

        public string Наименование { get { return Наименование_банка; } }
    }

}
