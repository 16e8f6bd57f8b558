
/*
 * Defines the task of publishing in ЕФРСБ the appraiser's report on the debtor's property. All its
 * texts are fixed, and the description is empty.
 */
namespace GARTARO.Robot.task.Опубликовать_на_ЕФРСБ_объявление
{
    class Об_оценке : AЗадача_для_процедуры
    {
        public override string Формулировка
        {
            get
            {
                return "Опубликовать в ЕФРСБ отчёт оценщика об оценке имущества должника";
            }
        }

        public override string КраткаяФормулировка
        {
            get
            {
                return "в ЕФРСБ об оценке";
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
