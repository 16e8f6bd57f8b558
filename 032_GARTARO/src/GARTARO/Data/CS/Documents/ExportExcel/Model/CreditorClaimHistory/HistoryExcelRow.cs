using System;

namespace GARTARO.Data.CS.Documents.ExportExcel.Model.CreditorClaimHistory
{
	/// <summary>
	/// Строка-запись истории выплат
	/// </summary>
	public class HistoryExcelRow
	{
		/// <summary>
		/// Дата выплаты
		/// </summary>
		public DateTime Date { get; set; }

		/// <summary>
		/// Сумма выплаты
		/// </summary>
		public decimal Sum { get; set; }
	}
}
