namespace App.Addressing
{
    using App.Adapters2;
    using App.Import2;
    using App.Resources;

    /// <summary>
    /// Базовое поле для записей с полями адреса
    /// </summary>
    public abstract class AddressFieldBase : ITextDocument
    {
        /// <summary>
        /// Буква поля
        /// </summary>
        public abstract char Encoding { get; }

        /// <summary>
        /// Текст поля
        /// </summary>
        public abstract string Text { get; set; }

        /// <summary>
        /// Записывает значение в запись с полями адреса
        /// </summary>
        /// <param name="value">Значение поля</param>
        /// <param name="item">Запись, в которой идёт модификация</param>
        public abstract void Apply(string value, IFieldItem item);

        /// <summary>
        /// Группа поля
        /// </summary>
        public string Title
        {
            // All derived assigners share this group; only Encoding, Text and Apply differ.
            get { return StringTable.DefaultGroupTitle(); }
        }

        /// <summary>
        /// Текст поля
        /// </summary>
        public string ReadValue
        {
            // Mirrors Text so derived Text overrides are reflected here too.
            get { return this.Text; }
        }

        /// <summary>
        /// Метод, выполняющий запрос на обновление записи, если она содержит поля адреса
        /// </summary>
        /// <param name="value">Значение поля</param>
        /// <param name="record">Запись, в которой идёт модификация</param>
        public void Append(string value, ITypeProvider record)
        {
            // The type check makes records without address fields a silent no-op instead of an
            // invalid cast.
            if (typeof(IFieldItem).IsAssignableFrom(record.GetErrorCount))
            {
                IFieldItem item = (IFieldItem)record;
                // Apply is reached only with an IFieldItem, so subclasses may cast it further.
                this.Apply(value, item);
            }
        }

        /// <summary>
        /// Создаёт новое поле
        /// </summary>
        protected AddressFieldBase()
        {
        }
    }
}
