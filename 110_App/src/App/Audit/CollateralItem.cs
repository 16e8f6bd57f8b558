#region System
using Newtonsoft.Json;
using System;
#endregion

namespace App.Audit
{
    /// <summary>
    /// Класс элемента имущества
    /// </summary>
    public class CollateralItem
    {
        #region Private fields

        /// <summary>
        /// Хранилище элемента выбрана ли запись
        /// </summary>
        bool isSelected;
        /// <summary>
        /// Хранилище элемента находится ли запись в базе
        /// </summary>
        bool inDatabase = false;

        /// <summary>
        /// Хранилище элемента - идентификатор записи
        /// </summary>
        Guid itemId;

        /// <summary>
        /// Хранилище элемента - имя записи
        /// </summary>
        string itemName;

        /// <summary>
        /// Хранилище элемента - информация о записи
        /// </summary>
        string itemInfo;
        #endregion

        #region Properties

        /// <summary>
        /// Элемент выбрана ли запись
        /// </summary>
        [JsonProperty("isSelected")]
        public bool IsSelected
        {
            get
            {
                return this.isSelected;
            }
            set
            {
                this.isSelected = value;
            }
        }

        /// <summary>
        /// Элемент запись находится в базе
        /// </summary>
        [JsonProperty("inDB")]
        public bool InDatabase
        {
            // Marks whether a pledge link for the item already exists; SavePledges compares it
            // with IsSelected to decide whether to insert or delete.
            get
            {
                return this.inDatabase;
            }
            set
            {
                this.inDatabase = value;
            }
        }

        /// <summary>
        /// Элемент идентификатор записи
        /// </summary>
        [JsonProperty("itemId")]
        public Guid ItemId
        {
            // The match key used by sync, save and change checks; "itemId" must match the page's
            // JSON property.
            get
            {
                return this.itemId;
            }
            set
            {
                this.itemId = value;
            }
        }

        /// <summary>
        /// Элемент название записи
        /// </summary>
        [JsonProperty("itemName")]
        public string ItemName
        {
            get
            {
                return this.itemName;
            }
            set
            {
                this.itemName = value;
            }
        }
        /// <summary>
        /// Элемент информация о записи 
        /// </summary>
        [JsonProperty("itemInfo")]
        public string ItemInfo
        {
            get
            {
                return this.itemInfo;
            }
            set
            {
                this.itemInfo = value;
            }
        }
        #endregion
    }
}
