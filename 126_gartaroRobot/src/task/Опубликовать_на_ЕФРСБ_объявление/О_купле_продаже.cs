
/*
 * Defines the task of placing in ЕФРСБ the details of a concluded purchase-sale contract. It
 * carries one торги object through IДля_торгов, but its three texts are fixed strings, so reading
 * them needs neither торги nor the procedure to be set.
 */
namespace GARTARO.Robot.task.Опубликовать_на_ЕФРСБ_объявление
{
    class О_купле_продаже : AЗадача_для_процедуры, IДля_торгов
    {
        public Торги торги
        {
            get;
            set;
        }

        public override string Формулировка
        {
            get
            {
                return "Разместить на ЕФРСБ сведения о заключении договора купли-продажи";
            }
        }

        public override string КраткаяФормулировка
        {
            get
            {
                return "В ЕФРСБ о заключении договора купли-продажи";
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
