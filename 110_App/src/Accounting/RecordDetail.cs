using System;

namespace Accounting
{
    /// <summary>
    /// Plain data holder; only ParentKey is nullable, so a missing parent is null rather than
    /// Guid.Empty.
    /// </summary>
    internal class RecordDetail
    {
        /// <summary>
        /// Id-документа.
        /// </summary>
        private System.Guid key;

        /// <summary>
        /// Код.
        /// </summary>
        private string name;

        /// <summary>
        /// Файловая структура.
        /// </summary>
        private string alias;

        /// <summary>
        /// Id-документа родителя.
        /// </summary>
        private System.Nullable<System.Guid> parentKey;

        /// <summary>
        /// Тип.
        /// </summary>
        private string contact;

        /// <summary>
        /// Наименование.
        /// </summary>
        private string region;

        /// <summary>
        /// Документ.
        /// </summary>
        private string city;

        /// <summary>
        /// Локальный.
        /// </summary>
        private bool isArchived;

        /// <summary>
        /// Дата создания документа.
        /// </summary>
        private System.DateTime createdAt;

        /// <summary>
        /// Порядок сортировки.
        /// </summary>
        private decimal total;

        /// <summary>
        /// Дата синхронизации.
        /// </summary>
        private System.DateTime updatedAt;

        /// <summary>
        /// Id-документа.
        /// </summary>
        public System.Guid Key
        {
            // Property names differ from the summaries; the summaries describe the stored meaning,
            // the names are kept as they stand.
            get { return key; }
            set { key = value; }
        }

        /// <summary>
        /// Код.
        /// </summary>
        public string Name
        {
            get { return name; }
            set { name = value; }
        }

        /// <summary>
        /// Файловая структура.
        /// </summary>
        public string Alias
        {
            get { return alias; }
            set { alias = value; }
        }

        /// <summary>
        /// Id-документа родителя.
        /// </summary>
        public System.Nullable<System.Guid> ParentKey
        {
            // Null here means no parent; Guid.Empty would be a distinct value.
            get { return parentKey; }
            set { parentKey = value; }
        }

        /// <summary>
        /// Тип.
        /// </summary>
        public string Contact
        {
            get { return contact; }
            set { contact = value; }
        }

        /// <summary>
        /// Наименование.
        /// </summary>
        public string Region
        {
            get { return region; }
            set { region = value; }
        }

        /// <summary>
        /// Документ.
        /// </summary>
        public string City
        {
            get { return city; }
            set { city = value; }
        }

        /// <summary>
        /// Локальный.
        /// </summary>
        public bool IsArchived
        {
            // Defaults to false until set.
            get { return isArchived; }
            set { isArchived = value; }
        }

        /// <summary>
        /// Дата создания документа.
        /// </summary>
        public System.DateTime CreatedAt
        {
            get { return createdAt; }
            set { createdAt = value; }
        }

        /// <summary>
        /// Порядок сортировки.
        /// </summary>
        public decimal Total
        {
            // Total is a decimal, not an integer, so fractional values are kept as given.
            get { return total; }
            set { total = value; }
        }

        /// <summary>
        /// Дата синхронизации.
        /// </summary>
        public System.DateTime UpdatedAt
        {
            // UpdatedAt defaults to DateTime.MinValue when never set.
            get { return updatedAt; }
            set { updatedAt = value; }
        }
    }
}
