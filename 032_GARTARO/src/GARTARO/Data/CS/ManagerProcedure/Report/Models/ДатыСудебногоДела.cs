/*
 * Collects the key dates of the court case and the history of procedure extensions. Every date is
 * a string, so nothing here parses, orders or checks them against each other.
 */
namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
	/// <summary>
	/// Данные по датам судебного дела
	/// </summary>
	public class ДатыСудебногоДела
	{
		string _принято_заявление;
		string _введена_процедура;
		string _резолютивная_часть;
		string _резолюция_СРО;
		string _назначен_АУ;
		string _конец;
		string _продлена_до;
		/// <summary>
		/// Stays null until it is assigned, so a case with no extensions may have no array at all
		/// rather than an empty one.
		/// </summary>
		Продление[] _продления;

		public string Принято_заявление { get => _принято_заявление; set => _принято_заявление = value; }
		public string Введена_процедура { get => _введена_процедура; set => _введена_процедура = value; }
		public string Резолютивная_часть { get => _резолютивная_часть; set => _резолютивная_часть = value; }
		public string Резолютивная_часть_ау { get => _резолюция_СРО; set => _резолюция_СРО = value; }
		public string Назначен_АУ { get => _назначен_АУ; set => _назначен_АУ = value; }
		public string Конец { get => _конец; set => _конец = value; }
		/// <summary>
		/// Kept separately from the extension history, so the two are not synced by this class.
		/// </summary>
		public string Продлена_до { get => _продлена_до; set => _продлена_до = value; }
		public Продление[] История_продлений_процедуры { get => _продления; set => _продления = value; }
	}
}
