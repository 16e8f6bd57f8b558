/*
 * Groups Финанализ, a ПланРеструктуризации, ИмуществоГражданина and Работники with two text
 * fields; it reuses Финанализ from ПроцедураН and the Работники and text fields of ПроцедураКП.
 */
namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    public class ПроцедураРД
    {
        public Финанализ Финанализ { get; set; }

        public ПланРеструктуризации План_реструктуризации { get; set; }

        public ИмуществоГражданина Имущество_Гражданина { get; set; }

        public Работники Работники { get; set; }

        public string Инвентаризация_имущества { get; set; }

        public string Оценка_имущества { get; set; }
    }
}
