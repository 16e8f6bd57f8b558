#region Using directives

using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using GARTARO.DBHelpers;
using GARTARO.WebView2Adapter;

#endregion

namespace GARTARO.MonitoringProcedures.Main
{
    /// <summary>
    /// Members called from the hosted web page. Values returned here are handed to page scripts, so
    /// the return types must stay ones the bridge can pass across to the page.
    /// </summary>
    public interface IMonitoringProceduresBridge
    {
        /// <summary>
        /// Открытие документа "Перечень процедур по арбитражному управляющему".
        /// </summary>
        void OpenManagerProcedureListDoc();

        /// <summary>
        /// Открытие документа "Перечень должников".
        /// </summary>
        void OpenDebtorListDoc();

        /// <summary>
        /// Получить версию АМА. Определяет в каком 
        /// режиме запущена АМА, Демо, Тестовая или Рабочая.
        /// </summary>
        /// <returns></returns>
        string GetGartaroEdition();

        /// <summary>
        /// Получение значения манагера текущего пользователя.
        /// </summary>
        /// <returns></returns>
        Guid GetUserManager();

        /// <summary>
        /// Получение значения флага "Показывать закрытые процедуры".
        /// </summary>
        /// <returns></returns>
        bool GetShowClosedProceduresValue();

        /// <summary>
        /// Получение позиции вкладок.
        /// </summary>
        string GetTabsPosition();

        /// <summary>
        /// Сохранение позиции вкладок.
        /// </summary>
        /// <param name="position"></param>
        void SaveTabsPosition(string position);
    }
}
