/*
 * Defines the task of recording the newspaper publication about the procedure's introduction. The
 * description tells the user which procedure tab holds the newspaper name, date and issue and
 * notice numbers.
 */
using System;

namespace GARTARO.Robot.task.Публикация_в_коммерсанте.О_введении_процедуры
{
    class Зарегистрировать : AЗадача_для_процедуры
    {
        public override string Формулировка
        {
            get
            {
                // The procedure text comes from процедура.Чего_процедуры(), so процедура must be
                // set before this getter runs.
                return String.Format("Внести данные о публикации сведений о введении процедуры {0} в газете Коммерсант", процедура.Чего_процедуры());
            }
        }

        public override string КраткаяФормулировка
        {
            get
            {
                return "учесть публикацию в газете";
            }
        }

        public override string ОписаниеЗадачи
        {
            get
            {
                return @"Для того чтобы зарегистрировать данные о публикации сведений в печатном издании необходимо в Свойствах процедуры открыть вкладку Дополнительно. Укажите наименование газеты, дату публикации, номер газеты, номер объявления.";
            }
        }
    }
}
