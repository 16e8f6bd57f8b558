/*
 * Carries a ФормированиеРеестра record and the Суммы_указаны_в text as public fields, both null
 * until set.
 */
namespace GARTARO.ReportPreviewPersonal.Report.Models
{
	public class ОбновлениеДанныхОФормированииРеестра
	{
		public ФормированиеРеестра Формирование_реестра;

		public string Суммы_указаны_в;
	}
}
