namespace DataAccess
{
    using System.Data;

    /// <summary>
    /// Базовый класс объектов доступа к данным.
    /// </summary>
    internal abstract class DaoBase
    {
        /// <summary>
        /// Подключение к БД.
        /// </summary>
        protected IDbConnection connection;

        /// <summary>
        /// Начинает описывать <see cref="DaoBase"/>.
        /// Если подключение не задано, открывает подключение по настройкам приложения.
        /// </summary>
        /// <param name="conn">Подключение к БД.</param>
        public DaoBase(IDbConnection conn)
        {
            // A null connection makes the class open one from the application settings. If that
            // fails, the connection stays null.
            if (conn == null && OBVEVO.Data.DB.OpenDatabaseConnectionBySettingsConfig(false))
            {
                conn = OBVEVO.Data.DB.g_Connection;
            }

            connection = conn;
        }

        /// <summary>
        /// Создаёт параметр команды с указанным типом.
        /// </summary>
        /// <param name="cmd">Команда.</param>
        /// <param name="name">Имя параметра.</param>
        /// <param name="type">Тип параметра.</param>
        /// <param name="value">Значение параметра.</param>
        /// <returns>Созданный параметр.</returns>
        public virtual IDbDataParameter CreateTypedParameter(IDbCommand cmd, string name, DbType type, object value)
        {
            // Unlike CreateParameter, this sets DbType explicitly instead of letting the provider
            // infer it from the value.
            var parameter = cmd.CreateParameter();
            parameter.ParameterName = name;
            parameter.DbType = type;
            parameter.Value = value;
            return parameter;
        }

        /// <summary>
        /// Создаёт параметр команды.
        /// </summary>
        /// <param name="cmd">Команда.</param>
        /// <param name="name">Имя параметра.</param>
        /// <param name="value">Значение параметра.</param>
        /// <returns>Созданный параметр.</returns>
        public virtual IDbDataParameter CreateParameter(IDbCommand cmd, string name, object value)
        {
            var parameter = cmd.CreateParameter();
            parameter.ParameterName = name;
            parameter.Value = value;
            return parameter;
        }
    }
}
