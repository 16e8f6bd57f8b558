/*
 * Models one numbered group of estate objects: its name, its list of categories, and two cost
 * summaries, one for the whole group and one for the pledged part. Nothing here sums the
 * categories, so whoever builds the group must fill both cost properties.
 */
using System.Collections.Generic;

namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
	/// <summary>
	/// АЛ-1.1.1: Учет конкурсной массы. Активы. Группа объектов КМ
	/// </summary>
	public class Группа_объектов_КМ
	{
		string _наименование;
		List<Категория_объектов_КМ> _категории_объектов;

		СведенияОСтоимости _стоимость_всего;
		СведенияОСтоимости _стоимость_в_залоге;

		/// <summary>
		/// An int that defaults to 0 until a caller sets the group's position in the report.
		/// </summary>
		int _номер_в_отчете;
		public string Наименование { get => _наименование; set => _наименование = value; }
		public List<Категория_объектов_КМ> Категории_объектов { get => _категории_объектов; set => _категории_объектов = value; }
		/// <summary>
		/// The property is named for the group, but its backing field is _стоимость_всего.
		/// </summary>
		public СведенияОСтоимости Стоимость_в_группе_КМ { get => _стоимость_всего; set => _стоимость_всего = value; }
		public СведенияОСтоимости Стоимость_в_группе_КМ_в_залоге { get => _стоимость_в_залоге; set => _стоимость_в_залоге = value; }
		public int Номер_в_отчете { get => _номер_в_отчете; set => _номер_в_отчете = value; }
	}
}
