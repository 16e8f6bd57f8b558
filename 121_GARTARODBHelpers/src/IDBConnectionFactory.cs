using System.Data;

namespace GARTARO.DBHelpers
{
    /// <summary>
    /// Supplies connections and their settings to the helpers.
    /// </summary>
    public interface IDBConnectionFactory
    {
        /// <summary>
        /// Возвращает строку подключения
        /// </summary>
        string GetConnectionString();

        /// <summary>
        /// Создает подключение к БД
        /// </summary>
        IDbConnection GetConnection();

        /// <summary>
        /// Тип БД
        /// </summary>
        string GetDbType();
    }
}
