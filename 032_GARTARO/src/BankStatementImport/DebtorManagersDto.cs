/*
 * Carries a debtor's name and an array of manager records, read from or written to JSON under the
 * keys "managers" and "debtorFIO".
 */
using GARTARO.Domain;
using Newtonsoft.Json;

namespace BankStatementImport
{
	internal class DebtorManagersDto
	{
		private ManagerInfo[] managers;

		private string debtorFio;

		[JsonProperty("managers")]
		public ManagerInfo[] Managers
		{
			get
			{
				return managers;
			}
			set
			{
				managers = value;
			}
		}

		[JsonProperty("debtorFIO")]
		public string DebtorFIO
		{
			get
			{
				return debtorFio;
			}
			set
			{
				debtorFio = value;
			}
		}
	}
}
