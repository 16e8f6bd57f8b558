using System.Collections.Generic;

namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
	/// <summary>
	/// АЛ-1.1.1: Учет конкурсной массы. Активы (раздел 1)
	/// </summary>
	public class Активы
	{
		string название;
		/// <summary>
		/// Null unless assigned; callers must check before enumerating.
		/// </summary>
		List<Группа_объектов_КМ> _группы_объектов;
		СведенияОСтоимости _стоимость_активов;
		СведенияОСтоимости _стоимость_активов_в_залоге;

		/// <summary>
		/// Раздел 1 Учет конкурсной массы. Активы. Наименование
		/// </summary>
		public string Наименование { get => название; set => название = value; }

		/// <summary>
		/// Группа объектов
		/// </summary>
		public List<Группа_объектов_КМ> Группы_объектов { get => _группы_объектов; set => _группы_объектов = value; }

		/// <summary>
		/// Total value and the part under pledge are held separately; the pledged figure is a
		/// portion of the total, not an addition to it.
		/// </summary>
		public СведенияОСтоимости Стоимость_активов { get => _стоимость_активов; set => _стоимость_активов = value; }
		public СведенияОСтоимости Стоимость_активов_в_залоге { get => _стоимость_активов_в_залоге; set => _стоимость_активов_в_залоге = value; }
	}
}
