#region

using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Runtime.InteropServices;

#endregion

namespace App.Data4
{
    /// <summary>
    /// Класс для инициализации обновления списков в основном интерфейсе
    /// </summary>
    [ComVisible(true)]

    public class TotalsSource
    {

        #region "Declarations"

        /// <summary>
        /// Объявление событий
        /// </summary>
        public delegate void RefreshRowsHandler(object sender, RefreshRowsEventArgs e);
        /// <summary>
        /// Id-based refreshes use a separate event from row-based ones. A listener must subscribe
        /// to both to see every refresh.
        /// </summary>
        public delegate void RefreshIdsHandler(object sender, RefreshIdsEventArgs e);

        /// <summary>
        /// Общий экземпляр
        /// </summary>
        public static readonly TotalsSource Instance = new TotalsSource();

        #endregion



        #region "Events"
        /// <summary>
        /// Событие
        /// </summary>
        public event RefreshRowsHandler RefreshListHandlerArgs;

        /// <summary>
        /// Событие
        /// </summary>
        public event RefreshIdsHandler RefreshListHandler;


        #endregion

        #region "Methods"


        /// <summary>
        /// Вызов обновления
        /// </summary>
        /// <param name="Item">DataRow для обновления</param>
        /// <param name="sectionName">Имя секции</param>
        public void Refresh(List<System.Data.DataRow> Item, string sectionName)
        {
            // With no subscribers the call does nothing. A null list is passed through to
            // listeners unchanged.
            if (RefreshListHandlerArgs != null)
            {
                RefreshListHandlerArgs(this, new RefreshRowsEventArgs(Item, sectionName));
            }
        }

        /// <summary>
        /// Вызов обновления
        /// </summary>
        /// <param name="Item">DataRow для обновления</param>
        /// <param name="sectionName">Имя секции</param>
        public void Refresh(DataRow Item, string sectionName)
        {
            // A null row is ignored. Otherwise it is wrapped in a one-item list for the row event.
            if (Item != null)
            {
                List<System.Data.DataRow> list = new List<DataRow>();
                list.Add(Item);

                if (RefreshListHandlerArgs != null)
                {
                    RefreshListHandlerArgs(this, new RefreshRowsEventArgs(list, sectionName));
                }
            }
        }


        /// <summary>
        /// Вызов обновления
        /// </summary>
        /// <param name="Item">DataRow для обновления</param>
        /// <param name="sectionName">Имя секции</param>
        public void Refresh(DataRowCollection Item, string sectionName)
        {
            if (Item != null)
            {
                // The collection is copied into a new list, so listeners receive a snapshot rather
                // than the live collection.
                this.Refresh(Item.Cast<DataRow>().ToList(), sectionName);
            }
        }

        /// <summary>
        /// Вызов обновления
        /// </summary>
        /// <param name="Item">DataRow для обновления</param>
        /// <param name="sectionName">Имя секции</param>
        public void Refresh(DataTable Item, string sectionName)
        {
            if (Item != null)
            {
                this.Refresh(Item.Rows, sectionName);
            }
        }

        /// <summary>
        /// Вызов обновления
        /// </summary>
        /// <param name="Item">ID для обновления</param>
        /// <param name="sectionName">Имя секции</param>
        public void Refresh(Guid Item, string sectionName)
        {
            // Guid.Empty is not filtered out and reaches listeners as one id.
            if (RefreshListHandler != null)
            {
                RefreshListHandler(this, new RefreshIdsEventArgs(Item, sectionName));
            }
        }

        /// <summary>
        /// Вызов обновления
        /// </summary>
        /// <param name="Item">ID для обновления</param>
        /// <param name="sectionName">Имя секции</param>
        public void Refresh(Guid[] Item, string sectionName)
        {
            if (RefreshListHandler != null)
            {
                // The array is copied into a new list. A null array throws here, but only when
                // there is a listener.
                RefreshListHandler(this, new RefreshIdsEventArgs(new List<Guid>(Item), sectionName));
            }
        }

        #endregion
    }

    /// <summary>
    /// Параметры обновления
    /// </summary>
    [ComVisible(true)]
    public class RefreshRowsEventArgs : EventArgs
    {

        #region "Declarations"

        /// <summary>
        /// DataRows
        /// </summary>
        public List<System.Data.DataRow> Items;

        /// <summary>
        /// Секция
        /// </summary>
        public System.String sectionName;

        #endregion

        /// <summary>
        /// Конструктор
        /// </summary>
        public RefreshRowsEventArgs(List<System.Data.DataRow> Items, string sectionName)
        {
            this.Items = Items;
            this.sectionName = sectionName;
        }
    }

    /// <summary>
    /// Параметры обновления
    /// </summary>
    [ComVisible(true)]
    public class RefreshIdsEventArgs : EventArgs
    {

        #region "Declarations"

        /// <summary>
        /// IDs
        /// </summary>
        public List<Guid> Items;

        /// <summary>
        /// Секция
        /// </summary>
        public System.String sectionName;

        #endregion

        /// <summary>
        /// Конструктор
        /// </summary>
        public RefreshIdsEventArgs(Guid Item, string sectionName)
        {
            // A single id is wrapped in a one-item list, so listeners always read a list.
            Items = new List<Guid>();
            Items.Add(Item);
            this.sectionName = sectionName;
        }

        /// <summary>
        /// Конструктор
        /// </summary>
        public RefreshIdsEventArgs(List<Guid> Items, string sectionName)
        {
            this.Items = new List<Guid>();
            // The caller's list is stored by reference. The empty list created on the line above
            // is discarded.
            this.Items = Items;
            this.sectionName = sectionName;
        }
    }
}
