namespace OBVEVO.WebForms
{
    /// <summary>
    /// Этот интерфейс используем для экспорта методов в документах
    /// (методы используются из js приложения web-документов)
    /// </summary>
    public interface IWebDocumentsExternal
    {
        /// <summary>
        /// Если истина, то форму запустили из приложения AMA, если ложь - из браузера
        /// </summary>
        bool IsAMA();

        /// <summary>
        /// Получить содержимое документа (тестовый html)
        /// </summary>
        string GetContent();

        /// <summary>
        /// Получить Id документа
        /// </summary>
        string GetDocumentID();

        /// <summary>
        /// Получить определенное содержимое (вставляется в { } после #содержимое#)
        /// </summary>
        string GetCustomContent(string contentSource, string args);

        /// <summary>
        /// Called from the page script. As with the rest of this interface, only strings, numbers
        /// and booleans cross to the page.
        /// </summary>
        string SelectWithLookup();


        /// <summary>
        /// Метод открывает Word из приложения AMA
        /// </summary>
        /// <param name="content">Текст документа</param>
        void OpenWithMSWord(string content);

        /// <summary>
        /// Метод открывает Word c предварительной печатью
        /// </summary>
        void PrintDocuments(string content);

        /// <summary>
        /// Takes the URL and request data as strings and returns the reply to the page as a string.
        /// </summary>
        string GetResponse(string url, string requestData);

        /// <summary>
        /// Closes the hosting dialog at the page's request.
        /// </summary>
        void CloseDialog();

        /// <summary>
        /// Возвращает Id процедуры, если она не имеет Id , то возвращает -1
        /// </summary>
        string GetProcedureID();

        /// <summary>
        /// Получает количество зданий
        /// </summary>
        int GetCountBuildingObject();
    }
}
