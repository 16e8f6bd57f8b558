/*
 * Describes a line item: number, name, group, amount and description, as read-write properties
 * over private fields hidden from the debugger view. No validation or equality is defined, so
 * instances compare by reference.
 */
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;

namespace OBVEVO.Model.ItemInfo
{
	public class ItemInfo
	{
		// fields
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private int номер;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string наименование;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string группа;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private decimal сумма;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string описание;

		// properties
		public int Номер
		{
			get { return номер; }
			set { номер = value; }
		}
		public string Наименование
		{
			get { return наименование; }
			set { наименование = value; }
		}
		public string Группа
		{
			get { return группа; }
			set { группа = value; }
		}
		/// <summary>
		/// decimal keeps the amount exact in base ten, unlike the double amounts of DeductInfo.
		/// </summary>
		public decimal Сумма
		{
			get { return сумма; }
			set { сумма = value; }
		}
		public string Описание
		{
			get { return описание; }
			set { описание = value; }
		}
	} // end of class ItemInfo
} // end of namespace OBVEVO.Model.ItemInfo
