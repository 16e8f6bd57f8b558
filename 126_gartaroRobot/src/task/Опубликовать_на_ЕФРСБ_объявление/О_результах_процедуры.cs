/*
 * Defines the task of publishing in ЕФРСБ the results of the procedure together with the report.
 * Only the full wording depends on data.
 */
using System;

namespace GARTARO.Robot.task.Опубликовать_на_ЕФРСБ_объявление
{
    class О_результах_процедуры : AЗадача_для_процедуры
    {
        public override string Формулировка
        {
            get
            {
                // The {0} is filled from процедура.Чего_процедуры(), so процедура must be set
                // before this is read.
                return String.Format("Опубликовать в ЕФРСБ сообщение о результатах проведения процедуры {0} (отчет)", процедура.Чего_процедуры());
            }
        }

        public override string КраткаяФормулировка
        {
            get
            {
                return "в ЕФРСБ о результатах процедуры";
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
