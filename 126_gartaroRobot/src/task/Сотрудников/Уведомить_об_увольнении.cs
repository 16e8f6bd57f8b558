/*
 * Defines the task of warning the debtor's employees about their coming dismissal. It derives from
 * AЗадача_по_шаблону_исходящего, and its texts are fixed.
 */
using GARTARO.Robot.task.Собрание_кредиторов;

namespace GARTARO.Robot.task.Сотрудников
{
    class Уведомить_об_увольнении : AЗадача_по_шаблону_исходящего
    {
        public override string Формулировка
        {
            get
            {
                return "Уведомить работников должника о предстоящем увольнении";
            }
        }

        public override string КраткаяФормулировка
        {
            get
            {
                return "уведомить об увольнении";
            }
        }

        public override string ОписаниеЗадачи
        {
            get
            {
                // The verbatim literal spans three source lines, so its line breaks and the
                // leading indentation spaces are part of the description text.
                return @"Для формирования уведомлений об увольнении работников предприятия зайдите в Свойства процедуры,
            далее в Свойства предприятия, затем нажмите на ссылку Работники предприятия. Если у вас внесены данные о работниках
            предприятия, то нажав кнопку «Уведомления об увольнении» Вы получите готовый документ.";
            }
        }
    }
}
