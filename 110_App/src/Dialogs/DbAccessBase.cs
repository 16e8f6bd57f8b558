/*
 * Gives data-access classes a shared connection field and helpers that create command parameters.
 */
using App.Data4;
using System.Data;

namespace Dialogs
{
    internal abstract class DbAccessBase
    {
        protected IDbConnection connection;

        /// <summary>
        /// A null connection is replaced by DbConnectionManager.Connection only when
        /// OpenConnection(false) returns true; otherwise the field stays null.
        /// </summary>
        public DbAccessBase(IDbConnection connection)
        {
            if (connection == null && DbConnectionManager.OpenConnection(false))
            {
                connection = DbConnectionManager.Connection;
            }
            this.connection = connection;
        }

        /// <summary>
        /// Both helpers create and fill a parameter but do not add it to command.Parameters, so the
        /// caller must add the returned object.
        /// </summary>
        public virtual IDbDataParameter AddTypedParameter(IDbCommand command, string name, DbType type, object value)
        {
            IDbDataParameter dbDataParameter = command.CreateParameter();
            dbDataParameter.ParameterName = name;
            dbDataParameter.DbType = type;
            dbDataParameter.Value = value;
            return dbDataParameter;
        }

        public virtual IDbDataParameter AddParameter(IDbCommand command, string name, object value)
        {
            IDbDataParameter dbDataParameter = command.CreateParameter();
            dbDataParameter.ParameterName = name;
            dbDataParameter.Value = value;
            return dbDataParameter;
        }
    }
}
