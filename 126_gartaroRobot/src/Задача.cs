/*
 * Abstract base for every task: common scheduling, status and responsibility fields, with
 * subclasses supplying the texts.
 */
using GARTARO.Robot.task;
using System;
using System.Collections.Generic;

namespace GARTARO.Robot
{
    public abstract class Задача: IЗадача, IПостановка_задачи
    {
        public string ЗадачаID { get; set; }

        public string ПроцедураID { get; set; }

        public DateTime К_сроку { get; set; }

        public Статус Статус { get; set; }

        public DateTime ДатаРешения { get; set; }

        public ТипЗадачи Тип { get; set; }

        public string ТипЗадачи { get; set; }

        public abstract string Формулировка { get; }

        public abstract string КраткаяФормулировка { get; }

        public String Комментарий { get; set; }

        public Guid ПостановщикЗадачи { get; set; }

        public Guid ОтветственныйЗаВыполнение { get; set; }

        public abstract string ОписаниеЗадачи { get; }

        /// <summary>
        /// Every new task starts as Открыта.
        /// </summary>
        public Задача(){
            Статус = Статус.Открыта;
        }


        /// <summary>
        /// Identity is procedure, due date and wording, so two tasks of different classes with the
        /// same wording are equal. Since Формулировка is computed, subclasses that read процедура
        /// or шаблон_исходящего must have them set before comparing.
        /// </summary>
        public override bool Equals(object obj)
        {
            var задача = obj as Задача;
            return задача != null &&
                   ПроцедураID == задача.ПроцедураID &&
                   К_сроку == задача.К_сроку &&
                   Формулировка == задача.Формулировка;
        }

        /// <summary>
        /// Combines the same three values as Equals, so equal tasks hash alike; a null ПроцедураID
        /// or Формулировка adds 0, and overflow wraps.
        /// </summary>
        public override int GetHashCode()
        {
            var hashCode = 1254568802;
            hashCode = hashCode * -1521134295 + EqualityComparer<string>.Default.GetHashCode(ПроцедураID);
            hashCode = hashCode * -1521134295 + К_сроку.GetHashCode();
            hashCode = hashCode * -1521134295 + EqualityComparer<string>.Default.GetHashCode(Формулировка);
            return hashCode;
        }
    }
}
