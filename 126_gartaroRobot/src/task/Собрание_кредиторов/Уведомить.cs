/*
 * Defines the task of notifying one creditor about a creditors' meeting. It carries the meeting
 * and the creditor through IДля_собрания and IДля_кредитора. The full wording names the creditor,
 * while the short wording and the description are fixed.
 */
using System;

namespace GARTARO.Robot.task.Собрание_кредиторов
{
    class Уведомить : AЗадача_для_процедуры, IДля_собрания, IДля_кредитора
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
                // Reads кредитор.Наименование, so кредитор must be set before this getter runs; a
                // null кредитор throws NullReferenceException.
                return String.Format("Уведомить {0} о проведении собрания кредиторов", кредитор.Наименование);
            }
        }

        public override string КраткаяФормулировка
        {
            get
            {
                return "уведомить об СК";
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
