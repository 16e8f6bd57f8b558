using System.Collections.Generic;

namespace Accounting
{
    /// <summary>
    /// Исходные данные для группировки видов работ.
    /// </summary>
    internal class ItemGroup
    {
        /// <summary>
        /// Файловая структура.
        /// </summary>
        private string name;

        /// <summary>
        /// Список видов работ.
        /// </summary>
        private System.Collections.Generic.List<Transaction2> items;

        /// <summary>
        /// Файловая структура.
        /// </summary>
        public string Name
        {
            get { return name; }
            set { name = value; }
        }

        /// <summary>
        /// Список видов работ.
        /// </summary>
        public System.Collections.Generic.List<Transaction2> Items
        {
            get { return items; }
            set { items = value; }
        }
    }
}
