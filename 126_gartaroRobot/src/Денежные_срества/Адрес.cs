/*
 * Models money records for an account: an address (account, group and counterparty), a movement of
 * an amount between two addresses, and a group with its opening and current balances. Адрес and
 * Учётная_группа each turn a group type into their own label set, so the same type can read
 * differently in each.
 */
using System;

namespace GARTARO.Robot.Денежные_срества
{
    public class Адрес
    {

        public Банковский_счёт банковский_счёт;

        public ТипУчетнойГруппы учётная_группа;

        public Контрагент контрагент;

        /// <summary>
        /// Passing nothing, or the enum's zero value, falls back to учётная_группа, so the
        /// zero-valued member can't be requested explicitly.
        /// </summary>
        public string TypeToString(ТипУчетнойГруппы тип = default(ТипУчетнойГруппы))
        {
            ТипУчетнойГруппы type = тип == default(ТипУчетнойГруппы)
                ? учётная_группа
                : тип;

            switch (type)
            {
                case ТипУчетнойГруппы.средстваДолжника:
                    return "Средства должника";

                case ТипУчетнойГруппы.средстваАУ:
                    return "Собственные средства АУ";
                case ТипУчетнойГруппы.залог:
                    return "Залоги";
                case ТипУчетнойГруппы.задаток:
                    return "Задатки";
                case ТипУчетнойГруппы.касса:
                    return "Касса";
                default:
                    // Any type not listed, including Деньги_третьих_лиц, throws here.
                    throw new Exception();
            }
        }

        /// <summary>
        /// Third-party money is shown by the counterparty's name, which needs контрагент set; any
        /// other group uses TypeToString, for example залог gives "Залоги".
        /// </summary>
        public string ToReadableString()
        {
            return ТипУчетнойГруппы.Деньги_третьих_лиц == учётная_группа
                ? контрагент.Наименование
                : TypeToString();
        }
    }

    public class Движение
    {
        /// <summary>
        /// Kept as a string, not a number.
        /// </summary>
        public string сумма;
        public DateTime дата;
        public Адрес Откуда;
        public Адрес Куда;
        public string обоснование;
        public string примечание;
    }

    /// <summary>
    /// Balances are plain fields; nothing here updates Текущее_сальдо.
    /// </summary>
    public class Учётная_группа
    {
        public Банковский_счёт банковский_счёт;

        public ТипУчетнойГруппы учётная_группа;

        public DateTime Дата_начального_сальдо;

        public decimal Начальное_сальдо;

        public decimal Текущее_сальдо;

        /// <summary>
        /// Labels differ from Адрес's, for example средстваДолжника gives "Основной счет", and
        /// касса throws here.
        /// </summary>
        public string TypeToString(ТипУчетнойГруппы тип = default(ТипУчетнойГруппы))
        {
            ТипУчетнойГруппы type = тип == default(ТипУчетнойГруппы)
                ? учётная_группа
                : тип;

            switch (type)
            {
                case ТипУчетнойГруппы.средстваДолжника:
                    return "Основной счет";
                case ТипУчетнойГруппы.средстваАУ:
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
