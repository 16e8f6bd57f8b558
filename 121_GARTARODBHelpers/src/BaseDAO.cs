/*
 * Abstract base for DAOs bound to one connection and a provider-specific data adapter. The
 * constructor creates a parameter extension from the connection and takes the adapter from it. It
 * also records whether the connection is PostgreSQL. The command properties keep the adapter's
 * four commands in step with their backing fields, so derived classes should assign commands
 * through these properties.
 */
using System;
using System.Data;

namespace GARTARO.DBHelpers
{
    /// <summary>
    /// Предоставляет базовые методы для DAO, выполняющие вставку, изменение, удаление и выборку.
    /// </summary>
    [Obsolete("Устаревшее. Не поддерживает работу с ConnectionPool. Используйте AMA.DBHelpers.BaseDAOCommandExecuter")]
    public abstract class BaseDAO
    {
        protected readonly IDbConnection _conn;
        protected readonly IDbTransaction _tr;

        #region Нужно ли пермещать в базовый класс

        /// <summary> Для транзакций в методах чтения данных. </summary>
        protected IDbDataAdapter da;

        /// <summary>
        /// Расширение для адоптера (поддерживающие класс).
        /// </summary>
        protected readonly IDbParamExtension _dbParamExtension;

        private IDbCommand _insertCommand;
        protected IDbCommand InsertCommand
        {
            get
            {
                return _insertCommand;
            }
            set
            {
                // The value is copied to the adapter only at assignment; if da is replaced later,
                // commands set earlier are not carried over to the new adapter.
                _insertCommand = value;
                if (da != null)
                    da.InsertCommand = _insertCommand;
            }
        }

        private IDbCommand _selectCommand;
        protected IDbCommand SelectCommand
        {
            get
            {
                return _selectCommand;
            }
            set
            {
                _selectCommand = value;
                if (da != null)
                    da.SelectCommand = _selectCommand;
            }
        }

        private IDbCommand _updateCommand;
        protected IDbCommand UpdateCommand
        {
            get
            {
                return _updateCommand;
            }
            set
            {
                _updateCommand = value;
                if (da != null)
                    da.UpdateCommand = _updateCommand;
            }
        }

        private IDbCommand _deleteCommand;
        public IDbCommand DeleteCommand
        {
            get
            {
                return _deleteCommand;
            }
            set
            {
                _deleteCommand = value;
                if (da != null)
                    da.DeleteCommand = _deleteCommand;
            }
        }
        #endregion

        /// <summary> Проверяет, установлен ли подключение к БД для PostgreSQL. </summary>
        protected readonly bool isPG;

        /// <summary> Создает новый экземпляр класса BaseDAO. </summary>
        /// <param name="conn"> Объект подключения. </param>
        public BaseDAO(IDbConnection conn)
        {
            // A null connection is rejected before any extension or adapter is created.
            if (conn == null)
                throw new ArgumentNullException("Не указано подключение");

            _conn = conn;
            // Order matters: the extension is chosen from the connection, and the adapter comes
            // from that extension.
            _dbParamExtension = DBExtensionFactory.Create(_conn);
            da = _dbParamExtension.GetAdapter();
            // The type check is exact, so a type derived from NpgsqlConnection leaves isPG false.
            isPG = DBCommandsHelper.IsPostgresql(conn);
        }
    }
}
