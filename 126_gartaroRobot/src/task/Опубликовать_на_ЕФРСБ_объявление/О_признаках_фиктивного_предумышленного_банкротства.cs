
/*
 * Defines the task of publishing in ЕФРСБ whether signs of deliberate or fictitious bankruptcy
 * were found. All three texts are fixed, so it needs no procedure data to show them.
 */
namespace GARTARO.Robot.task.Опубликовать_на_ЕФРСБ_объявление
{
    class О_признаках_фиктивного_предумышленного_банкротства : AЗадача_для_процедуры
    {
        public override string Формулировка
        {
            get
            {
                return "Опубликовать в ЕФРСБ сообщение о наличии или об отсутствии признаков преднамеренного или фиктивного банкротства";
            }
        }

        public override string КраткаяФормулировка
        {
            get
            {
                return "в ЕФРСБ о преднамер.фиктивном";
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
