namespace OBVEVO.WebForms.Interfaces.BrowsersExternal.Debtors
{
    /// <summary>
    /// Contract for an embedded browser page: GetContent supplies current dependent details,
    /// SaveContent receives the edited ones as JSON.
    /// </summary>
    public interface IExternalDependentProps
    {
        /// <summary>
        /// Возвращает строку с данными
        /// </summary>
        string GetContent();
        
        /// <summary>
        /// Сохраняет строку с данными
        /// </summary>
        /// <param name="dependentJson">Json-строка с данными</param>
        void SaveContent(string dependentJson);
    }
}
