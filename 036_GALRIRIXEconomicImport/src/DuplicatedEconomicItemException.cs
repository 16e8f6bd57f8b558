using System;

namespace GALRIRIX.Economic.Import
{
	/// <summary>
	/// Сообщение об ошибке, если при добавлении одного документа другой
	/// уже есть в базе. В исключении будет объект того, который хотели
	/// загрузить, и объект, который уже есть в базе..
	/// </summary>
	public class DuplicatedEconomicItemException : Exception
	{
		/// <summary>
		/// Carries the item that was being loaded and the item already in the base; both are set by
		/// the code that throws, since the only constructor takes no arguments.
		/// </summary>
		private IEconomicItem newItem;
		public IEconomicItem m_NewItem
		{
			get{return newItem;}
			set{newItem = value;}
		}

		private IEconomicItem oldItem;
		public IEconomicItem m_OldItem
		{
			get{return oldItem;}
			set{oldItem = value;}
		}

		public DuplicatedEconomicItemException()
		{
		}
	}
}
