/*
 * Abstract base that holds one IDbConnection for data-access subclasses and offers two helpers
 * that create a named parameter on a command, one with an explicit DbType and one without.
 */
using System.Data;

namespace App.Dialogs2
{
    public abstract class DbAccessBase
    {
        protected IDbConnection connection;

        public DbAccessBase(IDbConnection connection)
        {
            this.connection = connection;
        }

        public virtual IDbDataParameter AddParameter(IDbCommand cmd, string paramName, DbType type, object value)
        {
            // The parameter is only created and returned, not attached to cmd, so the caller must
            // add it to cmd.Parameters itself.
            IDbDataParameter param = cmd.CreateParameter();
            param.ParameterName = paramName;
            param.DbType = type;
            param.Value = value;
            return param;
        }

        /// <summary>
        /// Создание параметра без указания DBType
        /// </summary>
        public virtual IDbDataParameter AddParameter(IDbCommand cmd, string paramName, object value)
        {
            IDbDataParameter param = cmd.CreateParameter();
            param.ParameterName = paramName;
            param.Value = value;
            return param;
        }
    }
}
