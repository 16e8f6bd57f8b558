/*
 * Defines the task of dismissing the debtor's employees. It derives from
 * AЗадача_по_шаблону_исходящего. The description points to the print item for the order ending the
 * employment contract.
 */
using GARTARO.Robot.task.Собрание_кредиторов;

namespace GARTARO.Robot.task.Сотрудников
{
    class Уволить : AЗадача_по_шаблону_исходящего
    {
        public override string Формулировка
        {
            get
            {
                return "Уволить работников должника";
            }
        }

        public override string КраткаяФормулировка
        {
            get
            {
                return "уволить работников";
            }
        }

        public override string ОписаниеЗадачи
        {
            get
            {
                return @"Для выполнения задачи Вам необходимо сформировать приказ о расторжении трудового договора с работником, который можно найти в разделе Печать документов п.9 ""Уведомить работников должника об увольнении""";
            }
        }
    }
}
