/*
 * Describes one receivable: the debtor, the debtor's tax number and the amounts. It can also carry
 * the claim sent and the court hearing linked to recovering the debt. The amounts and the share of
 * total debt are strings, so nothing here computes or checks them.
 */
namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
	/// <summary>
	/// АЛ-1.1.4.6: Учет конкурсной массы. Права требования.Дебиторская задолженность
	/// </summary>
	public class ДебиторскаяЗадолженность
	{
		string _дебитор;
		string _сумма;
		string _доля_в_общей_задолженности;
		string _сумма_от_взыскания;
		string _примечание;
		string _инн;
		/// <summary>
		/// The nested records start as null, so readers must null-check them before reading their
		/// flags or dates.
		/// </summary>
		Заседание_суда _заседание_суда;
		Претензия _претензия;

		public string Дебитор { get => _дебитор; set => _дебитор = value; }
		public string Сумма { get => _сумма; set => _сумма = value; }
		public string Доля_в_общей_задолженности { get => _доля_в_общей_задолженности; set => _доля_в_общей_задолженности = value; }
		public string Сумма_от_взыскания { get => _сумма_от_взыскания; set => _сумма_от_взыскания = value; }
		public string Примечание { get => _примечание; set => _примечание = value; }
		public string ИНН { get => _инн; set => _инн = value; }
		public Заседание_суда Заседание_суда { get => _заседание_суда; set => _заседание_суда = value; }
		public Претензия Претензия { get => _претензия; set => _претензия = value; }
	}
}
