namespace OBVEVO.Domain.ItemInfo
{
    /// <summary>
    /// Объект, сгенерированный по шаблону "Инвентаризационная опись/Опись имущества.docx"
    /// </summary>
    public class ItemInfo
    {
        /// <summary>
        /// Property names match the placeholders of the inventory template, so renaming one breaks
        /// the mapping to the template.
        /// </summary>
        public int Номер { get; set; }
        public string Наименование { get; set; }
        public string Группа { get; set; }
        public decimal Сумма { get; set; }
        public string Описание { get; set; }
    }
}
