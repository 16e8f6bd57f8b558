/*
 * Carries the same report sections as ПроцедураРИ plus the Снят_с_регистрации flag, as one of the
 * three procedure blocks that Сведения_о_процедуре holds. There is no logic here: arrays and
 * nested sections stay null unless set.
 */
using OBVEVO.Domain.Converters.JsonConverters;
using OBVEVO.Domain.FA;
using OBVEVO.Domain.PersonalProperty;

namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    public class ПроцедураУД
    {
        public Финанализ Финанализ { get; set; }

        public ВыплатаДолжнику[] Выплаты_должнику { get; set; }
        public Иждивенец[] Иждивенцы { get; set; }

        public Поступление[] Поступления_на_основной_счет { get; set; }

        public Поступление[] Поступления_наличных_средств { get; set; }
        public СведенияОСубсидиарке Сведения_о_субсидиарке { get; set; }
        public string Инвентаризация_имущества { get; set; }
        public string Оценка_имущества { get; set; }
        public Работники Работники { get; set; }
        public СведенияОДебиторке Сведения_о_дебиторке { get; set; }


        public КонкурснаяМасса Конкурсная_Масса { get; set; }
        public СведенияОПродажеИмущества Сведения_о_продаже_имущества { get; set; }

        public ИмуществоГражданина Имущество_Гражданина { get; set; }
        /// <summary>
        /// This is the only member ПроцедураРИ lacks. Being a bool, an unset value reads as false
        /// rather than unknown.
        /// </summary>
        public bool Снят_с_регистрации { get; set; }
        public ОбъектыИсключенныеИзКМ Исключенные_объекты_из_км { get; set; }
    }
}
