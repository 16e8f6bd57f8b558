#region Using directives

using System.Windows.Forms;

#endregion

namespace GARTARO.MonitoringProcedures.Main
{
    /// <summary>
    /// Представление: веб-форма.
    /// </summary>
    public interface IWebForm
    {
        /// <summary>
        /// Gets the view instance.
        /// </summary>
        Form View { get; }

        /// <summary>
        /// Обращение к JS функциям на странице.
        /// </summary>
        /// <param name="script">Название скрипта.</param>
        /// <param name="args">Аргументы.</param>
        void InvokeScript(string script, params object[] args);
    }
}
