
/*
 * Defines the task of publishing in ЕФРСБ where and how the draft restructuring plan can be
 * examined; all its texts are fixed.
 */
namespace GARTARO.Robot.task.Опубликовать_на_ЕФРСБ_объявление
{
    class О_плане_реструктуризации : AЗадача_для_процедуры
    {
        public override string Формулировка
        {
            get
            {
                return "Опубликовать на ЕФРСБ сведения о порядке и месте ознакомления с проектом плана реструктуризации";
            }
        }

        public override string КраткаяФормулировка
        {
            get
            {
                // Returns the full wording, so the short form shown for this task is the same long
                // sentence.
                return Формулировка;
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
