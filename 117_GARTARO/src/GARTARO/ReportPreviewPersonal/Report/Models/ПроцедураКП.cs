/*
 * Aggregates other models into one object: an array of Поступление, nested holders such as
 * Работники, КонкурснаяМасса and ОбъектыИсключенныеИзКМ, and two text fields. It has the same nine
 * properties and types as ПроцедураОД, yet the two types are not interchangeable.
 */
namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    public class ПроцедураКП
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
