namespace valvinia.mod
{
    /// <summary>
    /// Страница, в которую можно перейти из браузера с вызовом процедуры
    /// </summary>
    public interface IСтраница_в_браузере_для_процедуры : IМетоды_ajax_страницы
    {
        /// <summary>
        /// Gives the address of the browser window for the given procedure.
        /// </summary>
        string browser_window_URL(IПроцедура процедура);
    }
}
