/*
 * Holds a numbered queue of current claims plus three total strings. The totals are not computed
 * from Список_требований, so they stay whatever the caller last set.
 */
using System.Collections.Generic;

namespace GARTARO.ReportPreviewPersonal.Report.Models
{
	public class ТекущиеТребованияОчередь
	{
		private List<ТекущееТребование> _списокТребований;

		private int _номерОчереди;

		private string _суммаТребований;

		private string _суммаПогашений;

		private string _суммаОстатка;

		/// <summary>
		/// The list is never created here, so it is null until assigned and callers must check it
		/// before iterating.
		/// </summary>
		public List<ТекущееТребование> Список_требований
		{
			get
			{
				return _списокТребований;
			}
			set
			{
				_списокТребований = value;
			}
		}

		public int Номер_очереди
		{
			get
			{
				return _номерОчереди;
			}
			set
			{
				_номерОчереди = value;
			}
		}

		public string Сумма_требований
		{
			get
			{
				return _суммаТребований;
			}
			set
			{
				_суммаТребований = value;
			}
		}

		public string Сумма_погашений
		{
			get
			{
				return _суммаПогашений;
			}
			set
			{
				_суммаПогашений = value;
			}
		}

		public string Сумма_остатка
		{
			get
			{
				return _суммаОстатка;
			}
			set
			{
				_суммаОстатка = value;
			}
		}
	}
}
