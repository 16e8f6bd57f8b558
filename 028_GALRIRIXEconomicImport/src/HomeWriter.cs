using System;
using System.Collections;

using OBVEVO.Common.CS;
using OBVEVO.Common.CS.BLL;

namespace GALRIRIX.Economic.Import
{
    /// <summary>
    /// Реализация IHome - своеобразный декоратор к 
    /// больше чем декоратор - играет ещё и роль анализатора(IChecker) добавления
    /// <para/>
    /// используется трансакцией для проверки наличия дубликата в существующих справочниках
    /// </summary>
    public abstract class HomeWriter : IHomeBase, IHome, ICustomFields, ICustomFieldsManipulation
    {
        /// <summary>
        /// Ссылка на заполняемые родительской трансакций списки буфферного рабочего хоума!!!
        /// </summary>
        public IHomeBase buffer_home;
        /// <summary>
        /// Ссылка на родительский оригинальный хоум
        /// </summary>
        public IHomeBase original_home;

        public IChecker checker;
        
        /// <summary>
        /// Набор добавленнных хомом items до коммита трансакции
        /// </summary>
        public IList AddedItems
        {
            get { return _added_items;  }
        }
        
        /// <summary>
        /// This list is kept separately from buffer_home.EconomicItems, which is where the
        /// transaction takes items to commit.
        /// </summary>
        IList _added_items = new ArrayList();


        public void PreviewRow(PreviewRowBase row)
        {
        }

        #region IHome Members
        public bool CheckForDuplicates = true;

        public OBVEVO.Common.CS.ITimeProvider TimeProvider
        {
            get{ return original_home.TimeProvider; }
        }

        /// <summary>
        /// Reads and writes of items go to the buffer home, while duplicate lookup and time come
        /// from the original home.
        /// </summary>
        public IList EconomicItems
        {
            get { return buffer_home.EconomicItems; }
        }

        public IEconomicItem FindDuplicate(IEconomicItem em)
        {
            return original_home.FindDuplicate(em);
        }

        #endregion

        public abstract ITransaction StartTransaction();

        #region ICustomFields Members

        public System.Collections.IList CustomFields
        {
            get
            {
                return _custom_fields;
            }
        }

        #region ICustomFieldsManipulation Members

        /// <summary>
        /// При создании этой структуры -оригинально сохраняемые CustomFields будут в буфере
        /// </summary>
        public virtual ICustomField AddCustomField(IEconomicItem em, string name, string value)
        {
            // Custom fields are created through the original home, so the cast requires that home
            // to implement ICustomFieldsManipulation.
            return ((ICustomFieldsManipulation)original_home).AddCustomField(em, name, value);
        }
        private System.Collections.IList _custom_fields = new ArrayList();
                
        #endregion

        public void ChangeFields(IEconomicItem item) { }

        #endregion

        public HomeWriter(IHomeBase original_home, IHomeBase buffer_home)
            : this(original_home, buffer_home, null) { }

        public HomeWriter(IHomeBase original_home, IHomeBase buffer_home, IChecker checker)
        {
            this.original_home = original_home;
            this.buffer_home = buffer_home;
            this.checker = checker;
        }
    }
}
