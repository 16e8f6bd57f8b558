/*
 * Holds one question put to a meeting and the decision recorded for it, both as plain strings.
 */
namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
	public class Вопрос_собрания
	{
		string _формулировка;
		string _решение;

		public string Формулировка { get => _формулировка; set => _формулировка = value; }
		public string Решение { get => _решение; set => _решение = value; }
	}
}
