
/*
 * Defines the task of publishing in ЕФРСБ the results of the debtor's property inventory. It holds
 * the inventory through IДля_инвентаризации, yet its wordings are fixed and never read it. The
 * description directs the user to the ЕФРСБ button.
 */
namespace GARTARO.Robot.task.Опубликовать_на_ЕФРСБ_объявление
{
    class Об_инвентаризации : AЗадача_для_процедуры, IДля_инвентаризации
    {
        public Инвентаризация инвентаризация
        {
            get;
            set;
        }

        public override string Формулировка
        {
            get
            {
                return "Опубликовать в ЕФРСБ сведения о результатах инвентаризации имущества должника";
            }
        }

        public override string КраткаяФормулировка
        {
            get
            {
                return "в ЕФРСБ об инвентаризации";
            }
        }

        public override string ОписаниеЗадачи
        {
            get
            {
                return "Задачу можно выполнить разместив в ЕФРСБ сведения о результатах инвентаризации имущества должника через кнопку ЕФРСБ";
            }
        }

    }
}
