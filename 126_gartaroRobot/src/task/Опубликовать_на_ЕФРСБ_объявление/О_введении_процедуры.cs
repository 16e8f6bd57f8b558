/*
 * Defines the task of publishing in ЕФРСБ the message that the procedure was introduced. Both
 * wordings are built from the inherited процедура, so it must be set before either getter is read;
 * the description stays empty.
 */
using System;

namespace GARTARO.Robot.task.Опубликовать_на_ЕФРСБ_объявление
{
    class О_введении_процедуры : AЗадача_для_процедуры
    {
        public override string Формулировка
        {
            get
            {
                return String.Format("Опубликовать в ЕФРСБ сообщение о введении процедуры {0}", процедура.Чего_процедуры());
            }
        }

        public override string КраткаяФормулировка
        {
            get
            {
                return String.Format("в ЕФРСБ о введении {0}", процедура.тип.Кратко);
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
