/*
 * Keeps the connection that register data-access subclasses share and builds command parameters
 * for them.
 */
using OBVEVO.Data;
using System.Data;

namespace GARTARO.Data.CS.ProcedureRegister.DAO
{
    public abstract class RegisterDAO
    {
        protected IDbConnection _connection;

        public RegisterDAO(IDbConnection connection)
        {            
            this._connection = connection;
        }

        /// <summary>
        /// The parameter is only created and filled, not added to command.Parameters, so the caller
        /// must add it.
        /// </summary>
        public virtual IDbDataParameter CreateParameter(IDbCommand command, string name, DbType dbType, object value)
        {
            IDbDataParameter parameter = command.CreateParameter();
            parameter.ParameterName = name;
            parameter.DbType = dbType;
            parameter.Value = value;
            return parameter;
        }

        /// <summary>
        /// Without a DbType, the provider infers the type from value.
        /// </summary>
        public virtual IDbDataParameter CreateParameter(IDbCommand command, string name, object value)
        {
            IDbDataParameter parameter = command.CreateParameter();
            parameter.ParameterName = name;
            parameter.Value = value;
            return parameter;
        }

    }
}
