/*
 * Holds the connection plus a parameter helper and a data adapter that derived data access classes
 * share. The constructor gets the helper from DBExtensionFactory for this connection and takes the
 * adapter from that helper. The four command properties keep the adapter in step: assigning a
 * command also installs it on the adapter. A derived class therefore sets a command first and then
 * calls the adapter's Fill or Update, which run whichever command was assigned last.
 */
using System;
using System.Data;
using GARTARO.DBHelpers;

namespace GARTARO.PersonalProperty.Data
{
    public abstract class BaseDAO
    {
        protected readonly IDbConnection _conn;
        protected readonly IDbTransaction _tr;
        protected IDbDataAdapter da;
        protected readonly IDbParamExtension _dbParamExtension;

        #region команды

        private IDbCommand _insertCommand;
        /// <summary>
        /// Each setter copies the command onto the adapter only when one exists; da is not
        /// readonly, so it is checked rather than assumed.
        /// </summary>
        protected IDbCommand InsertCommand
        {
            get => _insertCommand;
            set
            {
                _insertCommand = value;
                if (da != null)
                {
                    da.InsertCommand = _insertCommand;
                }
            }
        }

        private IDbCommand _selectCommand;
        protected IDbCommand SelectCommand
        {
            get => _selectCommand;
            set
            {
                _selectCommand = value;
                if (da != null)
                {
                    da.SelectCommand = _selectCommand;
                }
            }
        }

        private IDbCommand _updateCommand;
        protected IDbCommand UpdateCommand
        {
            get => _updateCommand;
            set
            {
                _updateCommand = value;
                if (da != null)
                {
                    da.UpdateCommand = _updateCommand;
                }
            }
        }

        private IDbCommand _deleteCommand;
        public IDbCommand DeleteCommand
        {
            get => _deleteCommand;
            set
            {
                _deleteCommand = value;
                if (da != null)
                {
                    da.DeleteCommand = _deleteCommand;
                }
            }
        }
        #endregion

        public BaseDAO(IDbConnection conn)
        {
            if (conn == null)
            {
                throw new ArgumentNullException("Не указано подключение");
            }

            _conn = conn;

            // Both the parameter helper and the adapter come from the connection object, so they
            // are picked per connection rather than fixed here.
            _dbParamExtension = DBExtensionFactory.Create(_conn);

            da = _dbParamExtension.GetAdapter();
        }
    }
}
