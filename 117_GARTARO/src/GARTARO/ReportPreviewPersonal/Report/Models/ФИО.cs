/*
 * Holds three name parts as separate strings, each null until set; nothing here joins them into
 * one full name.
 */
namespace GARTARO.ReportPreviewPersonal.Report.Models
{
	public class ФИО
	{
		private string _фамилия;

		private string _имя;

		private string _отчество;

		public string Фамилия
		{
			get
			{
				return _фамилия;
			}
			set
			{
				_фамилия = value;
			}
		}

		public string Имя
		{
			get
			{
				return _имя;
			}
			set
			{
				_имя = value;
			}
		}

		public string Отчество
		{
			get
			{
				return _отчество;
			}
			set
			{
				_отчество = value;
			}
		}
	}
}
