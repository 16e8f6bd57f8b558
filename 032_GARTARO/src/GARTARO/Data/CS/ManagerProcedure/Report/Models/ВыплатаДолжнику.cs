/*
 * Holds one payment to the debtor, with its date and amount kept as strings.
 */
namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
	public class ВыплатаДолжнику
	{
		string _дата;
		string _размер;

		public string Дата { get => _дата; set => _дата = value; }
		public string Размер { get => _размер; set => _размер = value; }
	}
}
