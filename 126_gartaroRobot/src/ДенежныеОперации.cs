/*
 * Holds a money operation and gives its signed amount from one group's point of view, along with a
 * label for its group type.
 */
using System;
using GARTARO.Robot.Денежные_срества;

namespace GARTARO.Robot
{
    public class ДенежныеОперации
    {
        public decimal сумма { get; set; }

        public decimal комиссияБанка { get; set; }

        public DateTime дата { get; set; }

        public КатегорияОперации категория { get; set; }

        public ТипУчетнойГруппы типУчетнойГруппы { get; set; }

        public Детали детали { get; set; }

        /// <summary>
        /// Income stays positive and expense is negated. A transfer of 100 counts as -100 for the
        /// group it leaves (сУчетнойГруппы equals группа) and as +100 for any other group.
        /// Transfers need детали set, and omitting группа compares against the zero value.
        /// </summary>
        public decimal ПолучитьЗнакСуммы(ТипУчетнойГруппы группа = default(ТипУчетнойГруппы))
        {
            switch (категория)
            {
                case КатегорияОперации.доход:
                    return сумма;
                case КатегорияОперации.расход:
                    return сумма * -1;
                case КатегорияОперации.перенос:
                    return детали.деталиПереноса.сУчетнойГруппы == группа ? сумма * -1 : сумма;
                default:
                    throw new Exception();

            }
        }
        /// <summary>
        /// An empty or zero тип falls back to типУчетнойГруппы; this uses основнойСчет and
        /// собственныеСредстваКУ, unlike Учётная_группа's labels.
        /// </summary>
        public string TypeToString(ТипУчетнойГруппы тип = default(ТипУчетнойГруппы))
        {
            ТипУчетнойГруппы type = тип == default(ТипУчетнойГруппы)
                ? типУчетнойГруппы
                : тип;

            switch (type)
            {
                case ТипУчетнойГруппы.основнойСчет:
                    return "Основной счет";
                case ТипУчетнойГруппы.собственныеСредстваКУ:
                    return "Собственные средства КУ";
                case ТипУчетнойГруппы.залог:
                    return "Залоговый";
                case ТипУчетнойГруппы.задаток:
                    return "Задатки";
                default:
                    throw new Exception();
            }
        }
    }
}
