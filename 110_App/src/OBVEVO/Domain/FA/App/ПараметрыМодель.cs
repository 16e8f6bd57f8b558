/*
 * Keeps the parameters of an analysis: a name, an as-of date, a unit, a refinancing rate, a flag,
 * a step, a reporting period and a calculation grid. The grid is a list of periods. Every date and
 * boundary here is a plain string and is never parsed.
 */
using System.Collections.Generic;


namespace OBVEVO.Domain.FA.App
{
	public class ПараметрыМодель
    {
        public string Наименование { get; set; }
        public string Составлен_на_дату { get; set; }
        public string Единица_измерения { get; set; }
        /// <summary>
        /// This is an int, so only whole-number rates can be held.
        /// </summary>
        public int Ставка_рефинансирования { get; set; }
        public bool Учитывать_в_документах { get; set; }
        public string Шаг { get; set; }
        public ОтчетныйПериодМодель Отчетный_период { get; set; }
        public List<РасчетныйПериодМодель> Расчетная_сетка { get; set; }
    }
	public class ОтчетныйПериодМодель
    {
        public string Дата_начала { get; set; }
        public string Дата_конца { get; set; }

		public ОтчетныйПериодМодель(string дата_начала, string дата_конца)
		{
			Дата_начала = дата_начала;
			Дата_конца = дата_конца;
		}
	}
    public class РасчетныйПериодМодель
    {
        public string start { get; set; }
        public string end { get; set; }

		public РасчетныйПериодМодель(string start, string end)
		{
			this.start = start;
			this.end = end;
		}
	}
}
