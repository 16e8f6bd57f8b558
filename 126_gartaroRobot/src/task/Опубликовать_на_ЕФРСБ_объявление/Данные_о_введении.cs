/*
 * Defines the task of recording that notice of the procedure's introduction was placed in ЕФРСБ.
 * Like the other procedure tasks, it supplies three texts: a full wording, a short wording and a
 * description, which here is empty.
 */
using System;

namespace GARTARO.Robot.task.Опубликовать_на_ЕФРСБ_объявление
{
    class Данные_о_введении : AЗадача_для_процедуры
    {
        public override string Формулировка
        {
            get
            {
                return String.Format("Внести данные о размещении сведений о введении процедуры в ЕФРСБ", процедура.тип.Кратко);
            }
        }

        public override string КраткаяФормулировка
        {
            get
            {
                return "учесть публикацию в ЕФРСБ";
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
