using System;

namespace Accounting
{
    /// <summary>
    /// Группировка видов работ.
    /// </summary>
    internal class ReferenceNode
    {
        /// <summary>
        /// Уникальный ключ (идентификатор объекта).
        /// </summary>
        private System.Guid id;

        /// <summary>
        /// Ссылка на родителя (Id-родительского объекта).
        /// </summary>
        private System.Guid parentId;

        /// <summary>
        /// Локальное значение.
        /// </summary>
        private string code;

        /// <summary>
        /// Исходное значение.
        /// </summary>
        private string label;

        /// <summary>
        /// No comment is given on this field; it is set and read only through Owner.
        /// </summary>
        private ItemKind owner;

        /// <summary>
        /// Id-ресурса для группировки.
        /// </summary>
        public System.Guid Id
        {
            // Plain field-backed properties with no validation; any value, including Guid.Empty,
            // is accepted.
            get { return id; }
            set { id = value; }
        }

        /// <summary>
        /// Id-вида работы.
        /// </summary>
        public System.Guid ParentId
        {
            get { return parentId; }
            set { parentId = value; }
        }

        /// <summary>
        /// Локальное значение.
        /// </summary>
        public string Code
        {
            get { return code; }
            set { code = value; }
        }

        /// <summary>
        /// Исходное значение.
        /// </summary>
        public string Label
        {
            get { return label; }
            set { label = value; }
        }

        /// <summary>
        /// Exposes the owner kind unchanged; no default other than the enum's zero value.
        /// </summary>
        public ItemKind Owner
        {
            get { return owner; }
            set { owner = value; }
        }
    }
}
