/*
 * Holds one procedure block's report data for ПроцедураРИ, one of the three blocks held by
 * Сведения_о_процедуре. Every member is a plain settable property with no logic or defaults. Any
 * array or nested section stays null until set.
 */
using OBVEVO.Domain.Converters.JsonConverters;
using OBVEVO.Domain.FA;
using OBVEVO.Domain.PersonalProperty;

namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    public class ПроцедураРИ
    {
        public Финанализ Финанализ { get; set; }
        public ВыплатаДолжнику [] Выплаты_должнику { get; set; }
        public Иждивенец [] Иждивенцы { get; set; }

        public Поступление [] Поступления_на_основной_счет { get; set; }

        public Поступление [] Поступления_наличных_средств{ get; set; }
        public СведенияОСубсидиарке Сведения_о_субсидиарке { get; set; }
        /// <summary>
        /// Инвентаризация_имущества and Оценка_имущества are free text, not structured records like
        /// the sections around them.
        /// </summary>
        public string Инвентаризация_имущества { get; set; }
        public string Оценка_имущества { get; set; }
        public Работники Работники { get; set; }
        public СведенияОДебиторке Сведения_о_дебиторке { get; set; }
        public КонкурснаяМасса Конкурсная_Масса { get; set; }
        public СведенияОПродажеИмущества Сведения_о_продаже_имущества { get; set; }

        public ИмуществоГражданина Имущество_Гражданина { get; set; }
        public ОбъектыИсключенныеИзКМ Исключенные_объекты_из_км { get; set; }
    }
}
