/*
 * Shared base for the item import tasks. It holds the caller's result list, the totals object, the
 * query date and an interrupt flag, and raises the begin, append and end events through virtual
 * helpers. Subclass constructors set date and m_KmItems before Import uses them.
 */
using System;
using System.Collections;
using GALRIRIX.Interop.Application1C;
using GALRIRIX.Interop.Application1C.Subkonto;
using GALRIRIX.Interop.Application1C.Interfaces;

namespace GALRIRIX.Interop.Application1C.Import.Km
{
	/// <summary>
	/// Summary description for KmImportFrom1C.
	/// </summary>
	public abstract class KmImportFrom1C
	{
		protected IList m_KmItems;

		protected IBookkeepingTotals _itogi;

		protected DateTime date;

		private bool m_Interrupt;

		public event ImportKm BeginImportKm;

		public event ImportKm EndImportKm;

		public event AppendItemKm AppendKmItem;
		

		protected  KmImportFrom1C()
		{
		}

		public bool Interrupt
		{
			get
			{
				return m_Interrupt;
			}
			set
			{
				m_Interrupt = value;
			}
		}

		/// <summary>
		/// m_KmItems must already be set, because the add goes straight to the caller's list.
		/// </summary>
		protected virtual void AddKmItem(IKmItem item)
		{
			m_KmItems.Add(item);
		}

		protected virtual void OnBeginImportKm()
		{
			if (BeginImportKm != null)
				BeginImportKm(this, new EventArgs());
		}

		protected virtual void OnEndImportKm()
		{
			if (EndImportKm != null)
				EndImportKm(this, new EventArgs());
		}

		protected virtual void OnAppendKmItem(IKmItem item)
		{
			if (AppendKmItem != null)
				AppendKmItem(this, new AppendItemKmArgs(item));
		}
	}
}
