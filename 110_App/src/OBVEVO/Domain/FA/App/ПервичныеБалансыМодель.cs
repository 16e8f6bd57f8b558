/*
 * Holds one primary balance: its date and source, an inclusion flag, and a map from string keys to
 * double values. The map starts empty. BrataRenель only holds a start string and an end string.
 */
using System.Collections.Generic;

namespace OBVEVO.Domain.FA.App
{
    public class ПервичныеБалансыМодель
	{
		public string Дата { get; set; }
		public string Источник { get; set; }
		public bool Включать_в_расчетные { get; set; }
		public Dictionary<string, double> Строки = new Dictionary<string, double> ();
    }
    public class BrataRenель
    {
        public string Начало { get; set; }
        public string Конец { get; set; }

        public BrataRenель(string начало, string конец)
		{
			Начало = начало;
			Конец = конец;
		}
	}
}
