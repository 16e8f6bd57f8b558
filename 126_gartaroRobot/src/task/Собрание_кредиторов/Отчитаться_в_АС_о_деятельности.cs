
/*
 * Defines the task of sending the arbitration court the manager's activity report. It is a meeting
 * task whose texts are fixed strings, and the description names the print section item to use.
 */
namespace GARTARO.Robot.task.Собрание_кредиторов
{
    class Отчитаться_в_АС_о_деятельности : AЗадача_для_собрания
    {
        public override string Формулировка
        {
            get
            {
                return "Отправить в арбитражный суд отчет временного управляющего о своей деятельности";
            }
        }

        public override string КраткаяФормулировка
        {
            get
            {
                return "отчёт в АС";
            }
        }

        public override string ОписаниеЗадачи
        {
            get
            {
                return @"Сформировать отчет Конкурсного управляющего можно в разделе Печать документов пункт 36 ""Контроль за деятельностью конкурсного управляющего""";
            }
        }
    }
}
