
/*
 * Defines the task of publishing in ЕФРСБ the results of a creditors' meeting. Unlike most tasks
 * beside it, it derives from AЗадача_для_собрания, and its texts are fixed strings.
 */
namespace GARTARO.Robot.task.Опубликовать_на_ЕФРСБ_объявление
{
    class О_результатах_собрания_кредиторов : AЗадача_для_собрания
    {
        public override string Формулировка
        {
            get
            {
                return "Опубликовать в ЕФРСБ сведения о результатах проведения собрания кредиторов";
            }
        }

        public override string КраткаяФормулировка
        {
            get
            {
                return "в ЕФРСБ о результатах СК";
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
