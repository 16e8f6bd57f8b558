using System;
using System.Collections;
using OBVEVO.Common.CS.BLL;

namespace GALRIRIX.Economic.Import
{
	/// <summary>
	/// Summary description for HomeWriter.
	/// </summary>
	public abstract class HomeWriter : IHomeBase, IHome, ICustomFields, ICustomFieldsManipulation
	{
		#region public virtual ICustomField AddCustomField(IEconomicItem em, string name, string value)

		/// <summary>
		/// The original home must implement ICustomFieldsManipulation, or the cast throws.
		/// </summary>
		public virtual ICustomField AddCustomField(IEconomicItem em, string name, string value)
		{
			return
				((ICustomFieldsManipulation)(original_home)).AddCustomField(em, name, value);
		}

		#endregion

		#region public System.Collections.IList EconomicItems

		public System.Collections.IList AddedItems
		{
			get{return m_AddedItems;}
		}

		public System.Collections.IList EconomicItems
		{
			get{return buffer_home.EconomicItems;}
		}

		#endregion

		public IHomeBase buffer_home    = null;
		public IHomeBase original_home  = null;
		public IChecker checker         = null;
		/// <summary>
		/// Nothing shown here adds to this list; AddedItems exposes it as it is.
		/// </summary>
		private System.Collections.IList m_AddedItems = new ArrayList();

		#region public bool CheckForDuplicates = true;
		/// <summary>
		/// Если true, то при добавлении элемента с имеющимся в базе
		/// одинаковой переменной идентификации (ИНН плательщика, получателя,
		/// номер документа дата и сумма), то элемент не записывается в
		/// базу. Значение true -- по умолчанию.
		/// 
		/// Изменится в false, если ведется загрузка в пустую базу,
		/// т.е. при сохранении.
		/// 
		/// Записывается в true во всех остальных случаях
		/// (чтобы сохранить поведение по умолчанию).
		/// </summary>
		public bool CheckForDuplicates = true;
		#endregion

        public abstract ITransaction StartTransaction();

		private System.Collections.IList m_CustomFields = new System.Collections.ArrayList();
		public System.Collections.IList CustomFields
		{
			get{return m_CustomFields;}
		}
		public HomeWriter(
			IHomeBase original_home, 
			IHomeBase buffer_home)
			: this(original_home, buffer_home, null)
		{}

		public HomeWriter(
			IHomeBase original_home, 
			IHomeBase buffer_home,
			IChecker checker)
		{
			this.original_home = original_home;
			this.buffer_home   = buffer_home;
			this.checker       = checker;
		}

		#region public IEconomicItem FindDuplicate(IEconomicItem em)
		/// <summary>
		/// Ищет дубликат в исходной базе.
		/// </summary>
		public IEconomicItem FindDuplicate(IEconomicItem em)
		{
			return original_home.FindDuplicate(em);
		}
		#endregion

		#region public void ChangeFields(IEconomicItem item)

		public void ChangeFields(IEconomicItem item)
		{}
		#endregion

		#region public void PreviewRow(PreviewRowBase row)

		public void PreviewRow(PreviewRowBase row)
		{}
		#endregion


		/// <summary>
		/// Uses the original home's clock, so imported items get the same time source as the base.
		/// </summary>
		public OBVEVO.Common.CS.ITimeProvider TimeProvider
		{
			get{return original_home.TimeProvider;}
		}
	}
}
