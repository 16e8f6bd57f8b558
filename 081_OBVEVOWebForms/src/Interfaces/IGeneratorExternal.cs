namespace OBVEVO.WebForms.Interfaces
{
    /// <summary>
    ///  Интерфейс для контроллера генерации
    /// </summary>
    public interface IGeneratorExternal
    {
        /// <summary>
        /// Метод вызывается из браузера, возвращает тело будущего документа
        /// </summary>
        string GetItemsData();

        /// <summary>
        /// Метод получает информацию в JS скриптах
        /// </summary>
        string GetStaticData();

        /// <summary>
        /// Returns the template to the page as a string. Like the other getters here, it is called
        /// from the page script.
        /// </summary>
        string GetTemplate();

        /// <summary>
        /// Вставка части JS контента в основной код при вызове метода с C#
        /// </summary>
        void WriteContentPart(string content);

        /// <summary>
        /// Запуск генерации
        /// </summary>
        void StartGeneration();

        /// <summary>
        /// Сохранение документа
        /// </summary>
        void SaveDocument();
    }
}
