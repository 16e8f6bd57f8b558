/*
 * Defines the task of handing one creditor the meeting notice by some other means. It carries the
 * meeting and the creditor like Уведомить, and its description text is the same.
 */
using System;

namespace GARTARO.Robot.task.Собрание_кредиторов
{
    class УведомитьИначе : AЗадача_для_процедуры, IДля_собрания, IДля_кредитора
    {
        public Собрание собрание
        {
            get;
            set;
        }

        public Кредитор кредитор
        {
            get;
            set;
        }

        public override string Формулировка
        {
            get
            {
                return String.Format("Вручить {0} уведомление о проведении собрания кредиторов иным способом", кредитор.Наименование);
            }
        }
        
        public override string КраткаяФормулировка
        {
            get
            {
                // Returns the full wording, so the short form also names the creditor and needs
                // кредитор set; with a null кредитор both getters throw NullReferenceException.
                return Формулировка;
            }
        }

        public override string ОписаниеЗадачи
        {
            get
            {
                return @"Для того чтобы уведомить участников о предстоящем собрании, зайдите в раздел Собрания, выберите пункт Собрания кредиторов и во вкладке Уведомления распечатайте уведомления. Направьте их участникам собрания";
            }
        }
    }
}
