/*
 * Holds one creditor claim row for export and turns numeric queue and part codes into queue
 * labels. GetExcelRow yields five cells in a fixed order, the last being the whole HistoryList of
 * payments as one object. INN and OGRN are not among them.
 */
using System.Collections.Generic;

namespace GARTARO.Data.CS.Documents.ExportExcel.Model.CreditorClaimHistory
{
	/// <summary>
	/// Строка-запись истории требования кредитора для экспорта в Excel
	/// </summary>
	public class CreditorClaimHistoryExcelRow : IExportExcelRow
	{
		/// <summary>
		/// Очередь кредиторов (строка)
		/// </summary>
		public string ClaimQueue { get; set; }

		/// <summary>
		/// Наименование кредитора
		/// </summary>
		public string CreditorName { get; set; }

		/// <summary>
		/// ИНН кредитора
		/// </summary>
		public string INN { get; set; }

		/// <summary>
		/// ОГРН кредитора
		/// </summary>
		public string OGRN { get; set; }

		/// <summary>
		/// Реквизиты банковского счёта кредитора
		/// </summary>
		public string BankAccountDetails { get; set; }

		/// <summary>
		/// Сумма заявленных требований
		/// </summary>
		public decimal ClaimSum { get; set; }

		/// <summary>
		/// Записи истории выплат
		/// </summary>
		public List<HistoryExcelRow> HistoryList { get; set; } = new List<HistoryExcelRow>();

		public List<CreditorClaimHistoryExcelRow> ClaimGropList { get; set; } = new List<CreditorClaimHistoryExcelRow>();

		/// <summary>
		/// Вернуть массив ячеек
		/// </summary>
		public object[] GetExcelRow() => new object[]
		{
			ClaimQueue,
			CreditorName,
			BankAccountDetails,
			ClaimSum,
			HistoryList
		};

		/// <summary>
		/// Builder claims are checked first. Queue 10 becomes the third queue and 3 the fourth,
		/// both with the part suffix, and any other builder queue falls through to the common
		/// mapping. E.g. (3, 1) gives "3-я очередь, обеспеченные залогом", and the same call with
		/// isBuilder gives "4-я очередь, обеспеченные залогом".
		/// </summary>
		public static string GetQueueValue(int queue, int part = 0, bool isBuilder = false)
		{
			if (isBuilder)
			{
				if (queue == 10)
					return $"3-я очередь{queuePart(part)}";

				if (queue == 3)
					return $"4-я очередь{queuePart(part)}";
			}

			// Only codes 3, 43 and 44 take the part suffix. Codes 11–15, 1, 2, 41 and 42 ignore
			// part, code 50 puts parts 1–4 in brackets, and unknown codes give an empty string.
			switch (queue)
			{
				case 11:
					return "1-я очередь";
				case 12:
					return "2-я очередь";
				case 13:
					return $"3-я очередь";
				case 14:
					return $"4-я очередь";
				case 15:
					return $"5-я очередь";
				case 1:
					return "1-я очередь";
				case 2:
					return "2-я очередь";
				case 3:
					return $"3-я очередь{queuePart(part)}";
				case 41:
					return "За реестром, 1-я очередь";
				case 42:
					return "За реестром, 2-я очередь";
				case 43:
					return $"За реестром, 3-я очередь{queuePart(part)}";
				case 44:
					return $"За реестром, 4-я очередь{queuePart(part)}";
				case 50:
					var zeroStep = string.Empty;
					switch (part)
					{
						case 1:
							zeroStep = " (1-я часть)";
							break;
						case 2:
							zeroStep = " (2-я часть)";
							break;
						case 3:
							zeroStep = " (3-я часть)";
							break;
						case 4:
							zeroStep = " (4-я часть)";
							break;
					}
					return $"Перед распределением ликвидационной квоты{zeroStep}";
				default:
					return string.Empty;
			}
		}

		/// <summary>
		/// Parts 1–4 map to a suffix that begins with a comma; any other value, including the
		/// default 0, adds nothing.
		/// </summary>
		private static string queuePart(int part)
		{
			switch (part)
			{
				case 1:
					return ", обеспеченные залогом";
				case 2:
					return ", не обеспеченные залогом";
				case 3:
					return ", мораторные проценты";
				case 4:
					return ", штрафные санкции";
				default:
					return string.Empty;
			}
		}
	}
}
