/*
 * Pairs a СведенияОФинансовомАнализе object with a РезультатыФинанализа object, each held by
 * reference and null until assigned.
 */
namespace GARTARO.ReportPreviewPersonal.Report.Models
{
	public class Финанализ
	{
		private СведенияОФинансовомАнализе _сведенияФа;

		private РезультатыФинанализа _результат;

		public СведенияОФинансовомАнализе СведенияФА
		{
			get
			{
				return _сведенияФа;
			}
			set
			{
				_сведенияФа = value;
			}
		}

		public РезультатыФинанализа Результаты
		{
			get
			{
				return _результат;
			}
			set
			{
				_результат = value;
			}
		}
	}
}
