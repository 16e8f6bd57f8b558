
/*
 * Defines the task of publishing in ЕФРСБ that a creditors' meeting will be held. It derives from
 * AЗадача_для_собрания, and its three texts are fixed.
 */
namespace GARTARO.Robot.task.Опубликовать_на_ЕФРСБ_объявление
{
    class О_собрании_кредиторов : AЗадача_для_собрания
    {
        public override string Формулировка
        {
            get
            {
                return "Опубликовать в ЕФРСБ сведения о проведении собрания кредиторов";
            }
        }

        public override string КраткаяФормулировка
        {
            get
            {
                return "в ЕФРСБ об СК";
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
