/*
 * Holds the Введение_процедуры and Источник_покрытия_расходов texts as two plain string
 * properties, each null until set and stored without checks.
 */
namespace GARTARO.ReportPreviewPersonal.Report.Models
{
	public class Ходатайствовать
	{
		private string _введениеПроцедуры;

		private string _источникПокрытияРасходов;

		public string Введение_процедуры
		{
			get
			{
				return _введениеПроцедуры;
			}
			set
			{
				_введениеПроцедуры = value;
			}
		}

		public string Источник_покрытия_расходов
		{
			get
			{
				return _источникПокрытияРасходов;
			}
			set
			{
				_источникПокрытияРасходов = value;
			}
		}
	}
}
