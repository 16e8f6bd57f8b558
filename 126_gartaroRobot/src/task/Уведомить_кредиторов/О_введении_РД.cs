/*
 * Defines the task of notifying known creditors that the procedure was introduced. All texts are
 * fixed, and the description is empty.
 */
using GARTARO.Robot.task.Собрание_кредиторов;

namespace GARTARO.Robot.task.Уведомить_кредиторов
{
    class О_введении_РД : AЗадача_для_процедуры
    {
        public override string Формулировка
        {
            get
            {
                return "Уведомить известных кредиторов о введении процедуры";
            }
        }

        public override string КраткаяФормулировка
        {
            get
            {
                return "уведомить кредиторов";
            }
        }

        public override string ОписаниеЗадачи
        {
            get
            {
                return "";
            }
        }
    }
}
