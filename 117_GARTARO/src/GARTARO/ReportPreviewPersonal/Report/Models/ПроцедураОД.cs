/*
 * Holds the same nine properties, with the same types, as ПроцедураКП; because they are distinct
 * classes, a change to one is not seen by code typed to the other. Поступившие_денежные_средства
 * is an array and starts null.
 */
namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    public class ПроцедураОД
    {
        public Поступление[] Поступившие_денежные_средства { get; set; }

        public СведенияОСубсидиарке Сведения_о_субсидиарке { get; set; }

        public string Инвентаризация_имущества { get; set; }

        public string Оценка_имущества { get; set; }

        public Работники Работники { get; set; }

        public СведенияОДебиторке Сведения_о_дебиторке { get; set; }

        public КонкурснаяМасса Конкурсная_Масса { get; set; }

        public СведенияОПродажеИмущества Сведения_о_продаже_имущества { get; set; }

        public ОбъектыИсключенныеИзКМ Исключенные_объекты_из_км { get; set; }
    }
}
