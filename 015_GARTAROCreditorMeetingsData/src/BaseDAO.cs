/*
 * Base class for data-access objects: it holds a connection, a parameter helper that
 * DBExtensionFactory builds from that connection, and a data adapter that the helper supplies.
 * Subclasses assign the insert, select, update and delete command properties, and each setter also
 * copies the command onto the adapter, so later adapter operations use it.
 */
using GARTARO.DBHelpers;
using System;
using System.Data;

namespace GARTARO.CreditorMeetings.Data
{
    public abstract class BaseDAO
    {
        protected readonly IDbConnection _conn;

        protected readonly IDbTransaction _tr;

        /// <summary>
        /// This field is not readonly, so a subclass can replace the adapter; commands assigned
        /// before the replacement are not copied onto the new one, because copying happens only
        /// inside the setters.
        /// </summary>
        protected IDbDataAdapter da;

        protected readonly IDbParamExtension _dbParamExtension;

        private IDbCommand _insertCommand;

        /// <summary>
        /// The field and the adapter are set together; if the adapter is null, the command is only
        /// stored and is not attached to an adapter.
        /// </summary>
        protected IDbCommand InsertCommand
        {
            get => _insertCommand;
            set
            {
                _insertCommand = value;

                if (da != null)
                    da.InsertCommand = _insertCommand;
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
                    da.SelectCommand = _selectCommand;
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
                    da.UpdateCommand = _updateCommand;
            }
        }

        private IDbCommand _deleteCommand;

        /// <summary>
        /// Unlike the other three command properties, this one is public, so code outside the class
        /// hierarchy can read or replace it.
        /// </summary>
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

        public BaseDAO(IDbConnection conn)
        {
            // A null connection is rejected before the factory and the adapter see it.
            if (conn == null)
            {
                throw new ArgumentNullException("Не указано подключение");
            }

            this._conn = conn;

            // The helper must be created first, because the adapter is obtained from it.
            _dbParamExtension = DBExtensionFactory.Create(_conn);
            da = _dbParamExtension.GetAdapter();
        }
    }
}
