/*
 * Reads the items of one named enumeration from a 1C server and appends them to a list the caller
 * supplies. Import fetches the enum's metadata by identifier and walks its items by index. It
 * copies each item's description, identifier and presentation into a new EnumItem, adds it through
 * AddItem and raises AppendEnumItem. The Interrupt flag is checked before and after the metadata
 * read and after every item, so an AppendEnumItem handler can stop the run at the next check;
 * items already added stay in the list.
 */
using System;
using System.Collections;
using GALRIRIX.Interop.Application1C.Interfaces;

namespace GALRIRIX.Interop.Application1C.Import.Enum
{
    /// <summary>
    /// Event data for AppendEnumItem, carrying the item that was just added; it is fixed at
    /// construction.
    /// </summary>
    public class AppendEnumItemArgs : EventArgs
    {
        #region Конструкторы
         private IEnumItem _EnumItem;
        public AppendEnumItemArgs(IEnumItem AppendEnumItem)
        {
            this._EnumItem = AppendEnumItem;
        }
        #endregion

        #region Свойства
       
        public IEnumItem AppendEnumItem
        {
            get { return _EnumItem; }
        } 
        #endregion
    }
    /// <summary>
    /// Summary description for EnumImportFrom1C.
    /// 
    /// </summary>
    public class EnumImportFrom1C : ITaskImport1C
    {
        #region ПОЛЯ
        /// <summary>
        /// This is the caller's own list object, so every item added here is visible to the caller.
        /// The constructor stores it without a null check, and AddItem fails on a null list.
        /// </summary>
        private IList _EnumItemsList;
        private string _EnumIdentifier;
        /// <summary>
        /// Nothing here clears the flag, so after an interrupt a second Import call logs its start
        /// and returns at once.
        /// </summary>
        private bool _Interrup;
        private log4net.ILog _log;
        #endregion

        #region СОБЫТИЯ
        public event AppendEnumItem  AppendEnumItem;
        public event EventHandler BeginEnumItem;
        public event EventHandler EndEnumItem;
		#endregion

        #region КОНСТРУКТОРЫ
        /// <summary>
        /// Sets up only the logger. A derived class using this constructor must also assign the
        /// list and the identifier, because AddItem and Import rely on both.
        /// </summary>
        protected EnumImportFrom1C()
        {
            this._log = log4net.LogManager.GetLogger(typeof(EnumImportFrom1C));
        }

        /// <summary>
        /// The list parameter is only read, never reassigned, so the caller's variable keeps
        /// pointing at the list that receives the items. The identifier skips the setter's null
        /// check.
        /// </summary>
        public EnumImportFrom1C(ref IList EnumItemsList, string EnumIdentifier)
            : this()
        {
            _EnumItemsList = EnumItemsList;
            _EnumIdentifier = EnumIdentifier;
        }
        #endregion

		#region СВОЙСТВА

		public string EnumIdentifier
		{
			get{ return _EnumIdentifier;}
			// Rejects null with a NullReferenceException. An empty string passes and goes to the
			// metadata lookup as is.
			set
			{
				if(value == null)
					throw (new NullReferenceException("EnumIdentifier is null"));
				
				_EnumIdentifier = value;
			}
		}

		#endregion
		
		#region ITaskImport1C Members
        
        /// <summary>
        /// Решает задачу импорта из 1Сорсе
        /// </summary>
        public void Import(IServer1C Server1C)
        {
            this._log.Info("Begin import enum from 1C, enum name " + this._EnumIdentifier);
            if (Interrupt)
                return;
            IMetadata metadata = Server1C.CreateMetadata();

            GALRIRIX.Interop.Application1C.Interfaces.MetadataInterfaces.IMetadataEnum
                metadataEnum = new GALRIRIX.Interop.Application1C.Objects.MetadataObject.MetadataEnum(Server1C);
            EnumItem enumItem;
            // Single wrapper objects are re-pointed with Update. itemEnum is overwritten on each
            // pass, so its values must be copied out before the next index.
            GALRIRIX.Interop.Application1C.Interfaces.MetadataInterfaces.IMetadataItemEnum
                itemEnum = new GALRIRIX.Interop.Application1C.Objects.MetadataObject.MetadataItemEnum(Server1C);

            metadataEnum.Update(metadata.GetMetadataEnum(_EnumIdentifier));
            if (Interrupt)
                return;
            // Item indexes are one-based: with a count of 5, items 1 to 5 are read.
            for (int i = 1; i <= Convert.ToDouble(metadataEnum.Count()); i++)
            {
                itemEnum.Update(metadataEnum.ItemList(i));
                // A fresh EnumItem is needed for each index because the list keeps the reference;
                // reusing one object would leave every entry equal to the last item.
                enumItem = new EnumItem();
                enumItem.Description = itemEnum.Description();
                enumItem.Identifier = itemEnum.Identifier();
                enumItem.Present = itemEnum.Present();
                this.AddItem(enumItem);
                // Raised after AddItem, so a handler already finds the item in the list.
                OnAppendEnumItem(enumItem);
                if (Interrupt)
                    return;
            }
            this._log.Info("End import enum from 1C, enum name " + this._EnumIdentifier);
            return;
        
        }


        /// <summary>
        /// Название задачи импорта
        /// </summary>

		public string NameTask
		{
			get{return "Import Enum from 1C application";}
		}
        /// <summary>
        /// Прервывает выполение задачи
        /// </summary>
		public bool Interrupt
		{
			set
			{
				_Interrup = value;
			}
			get
			{
				return this._Interrup;
			}	
		}
		#endregion

        #region ЗАЩИЩЕННЫЕ МЕТОДЫ

        /// <summary>
        /// Logs the list size after the add: with an empty list before the call, the first item
        /// logs Count 1.
        /// </summary>
        protected virtual void AddItem(IEnumItem item) {
            _EnumItemsList.Add(item);
            this._log.InfoFormat("Add {0} Count {1}", item.Present, this._EnumItemsList.Count);
        }

        protected virtual void OnAppendEnumItem(IEnumItem item){
            if (AppendEnumItem != null)
                AppendEnumItem(this, new AppendEnumItemArgs(item));
        }

        protected virtual void OnBeginEnumItem()
        {
            if (BeginEnumItem != null)
                BeginEnumItem(this, EventArgs.Empty);
        }

        protected virtual void OnEndEnumItem()
        {
            if (EndEnumItem != null)
                EndEnumItem(this, EventArgs.Empty);
        }
        #endregion
    }
}
