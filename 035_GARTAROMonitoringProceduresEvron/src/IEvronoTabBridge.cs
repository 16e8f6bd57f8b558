using OBVEVO.Domain.Interfaces;
using System;
using System.Windows.Forms;

namespace GARTARO.MonitoringProcedures.Evrono
{
    /// <summary>
    /// Контракт моста вкладки "АБЭДО" - работа со страницей подписания и сессией АБЭДО.
    /// Всю фактическую работу выполняет модуль "Мониторинг процедур".
    /// </summary>
    public interface IEvronoTabBridge : IDataMartStatistic
    {
        /// <summary>
        /// Полный путь к папке модуля.
        /// </summary>
        string GetWebRoot();

        /// <summary>
        /// Подготавливает сессию АБЭДО вкладки.
        /// </summary>
        string OpenSession(Form owner);

        /// <summary>
        /// Перечитывает данные сессии с учётом фильтра по управляющему.
        /// </summary>
        string RefreshSession(Guid? filterManagerId);

        /// <summary>
        /// Выполняет запрос страницы.
        /// Возвращает JSON ответ модуля для страницы.
        /// </summary>
        string WebRequest(string httpMethod, string url, string postData);

        /// <summary>
        /// Закрывает сессию АБЭДО.
        /// </summary>
        void CloseSession();
    }
}
