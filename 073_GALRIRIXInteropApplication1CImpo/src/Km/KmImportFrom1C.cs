using System;
using System.Collections;

using GALRIRIX.Interop.Application1C.Interfaces;

namespace GALRIRIX.Interop.Application1C.Import.Km
{
	/// <summary>
	/// Class KmImportFrom1C - прородитель для классов импорта КМ (дочерние классы)
	/// содержит ссылку на список и источник событий
	/// </summary>
	public class KmImportFrom1C : IDisposable
	{
		/// <summary>
		/// бухгалтерские итоги
		/// </summary>
		protected IBookkeepingTotals _itogi;
		/// <summary>
		/// дата импорта
		/// </summary>
		protected DateTime date;
		/// <summary>
		/// список КМ
		/// </summary>
		protected IList m_KmItems;
		/// <summary>
		/// Derived constructors must set m_KmItems, because Dispose and AddKmItem dereference it.
		/// </summary>
		protected KmImportFrom1C(){}
		/// <summary>
		/// освобождает ресуры объекта
		/// </summary>
		public void Dispose() 
		{ 
			// m_KmItems is the caller's list passed by ref, so Dispose empties that shared list.
			if( m_KmItems.Count > 0 )
			{
				//если есть элементы очищаем
				m_KmItems.Clear();
			}
		}
		/// <summary>
		/// обработчик добавления КМ с помощью метода AddKmItem
		/// </summary>
		public event AppendItemKm AppendItemKm;
		/// <summary>
		/// обработчик начала импортирования КМ
		/// </summary>
		public event ImportKm BeginImportKm;
		/// <summary>
		/// обработчик конца импортирования КМ
		/// </summary>
		public event ImportKm EndImportKm;
		/// <summary>
		/// Добавляет КМ в список
		/// </summary>
		/// <param name="KmItem">объект КМ</param>
		protected virtual void AddKmItem( IKmItem KmItem ) { lock( m_KmItems ) { m_KmItems.Add( KmItem ); } }
		/// <summary>
		/// ссылка на список эемнтов
		/// </summary>
		public System.Collections.IList KmItems	{ get { return m_KmItems; } }
		/// <summary>
		/// свойство прерывания импортирования КМ
		/// по истине - прерывает транзакцию
		/// </summary>
		public bool Interrupt
		{
			// Set from the controller thread by ImportFrom1c.Close. Tasks poll it between items
			// and return early.
			get { return _Interrupt; }
			set { _Interrupt = value; }
		}
		private bool _Interrupt = false;
		/// <summary>
		/// вызывает событие AppendItemKm
		/// </summary>
		/// <param name="item"></param>
		protected virtual void OnAppendKmItem( IKmItem item) 
		{ 
			// Handlers get a shallow clone, so reassigning fields on it leaves the stored entry
			// unchanged. They run on the import thread.
			if (AppendItemKm != null) 
				AppendItemKm(this, new AppendItemKmArgs((IKmItem)item.Clone())); 
		}
		/// <summary>
		/// вызывает событие EndImportKm
		/// </summary>
		protected virtual void OnEndImportKm() 
		{ 
			if( EndImportKm != null )
				EndImportKm(this, new System.EventArgs()); 

		}
		/// <summary>
		/// вызывает событие BeginImportKm
		/// </summary>
		protected virtual void OnBeginImportKm() 
		{
			if( BeginImportKm != null )
				BeginImportKm(this, new System.EventArgs()); 
		}
	}
}
