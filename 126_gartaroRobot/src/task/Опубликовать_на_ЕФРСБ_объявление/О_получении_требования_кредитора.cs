/*
 * Defines the task of publishing in ЕФРСБ notice that a creditor's claim was received. It carries
 * the claim and the creditor through IДля_требования and IДля_кредитора. The full wording quotes
 * the creditor's name, while the short wording and the description are fixed and point the user to
 * the claim's properties.
 */
using System;

namespace GARTARO.Robot.task.Опубликовать_на_ЕФРСБ_объявление
{
    class О_получении_требования_кредитора : AЗадача_для_процедуры, IДля_требования, IДля_кредитора
    {
        public Требование требование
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
                // кредитор must be set before this getter runs or it throws
                // NullReferenceException; a null Наименование gives empty quotes, since
                // String.Format writes null arguments as empty text.
                return String.Format("Опубликовать в ЕФРСБ уведомление о получении требования кредитора \"{0}\"",
                    кредитор.Наименование);
            }
        }

        public override string КраткаяФормулировка
        {
            get
            {
                return "в ЕФРСБ о ТК";
            }
        }

        public override string ОписаниеЗадачи
        {
            get
            {
                return @"Задачу можно выполнить из свойств требования кредитора, нажав на ссылку «сохранить и подать объявление о требовании кредитора»";
            }
        }
    }
}
