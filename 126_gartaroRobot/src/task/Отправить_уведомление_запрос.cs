/*
 * Two template-based tasks: send the outgoing document named by the template, and react when it
 * gets no answer.
 */
using static GARTARO.Robot.Исходящее;

namespace GARTARO.Robot.task
{
    internal class Отправить_уведомление_запрос : AЗадача_по_шаблону_исходящего
    {
        /// <summary>
        /// Both texts are built from шаблон_исходящего.Наименование, so шаблон_исходящего must be
        /// set before they are read.
        /// </summary>
        public override string Формулировка => string.Format("Отправить \"{0}\"", шаблон_исходящего.Наименование);

        public override string КраткаяФормулировка => Формулировка;

        /// <summary>
        /// Exposes the template's name directly for callers that need it.
        /// </summary>
        public string Наименование { get { return шаблон_исходящего.Наименование; } }

        public override string ОписаниеЗадачи { get { return ""; } }
    }

    internal class Отреагировать_на_отсутствие_ответа: AЗадача_по_шаблону_исходящего
    {
        /// <summary>
        /// Same template name, quoted inside the no-answer wording.
        /// </summary>
        public override string Формулировка => string.Format("Отреагировать на отсутствие ответа на \"{0}\"", шаблон_исходящего.Наименование);

        public override string КраткаяФормулировка => Формулировка;

        public string Наименование { get { return шаблон_исходящего.Наименование; } }

        public override string ОписаниеЗадачи { get { return ""; } }


    }
}
