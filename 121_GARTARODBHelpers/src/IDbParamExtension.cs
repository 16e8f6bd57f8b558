/*
 * Contract for provider-specific parameter typing and nullability, data adapter creation, and
 * rewriting of command text.
 */
using System.Data;

namespace GARTARO.DBHelpers
{

    public interface IDbParamExtension
    {
        void SetParameterDbType(IDbDataParameter prm, DbType prmType);
        void SetIsNullable(IDbDataParameter prm, bool isNullable);

        IDbDataAdapter GetAdapter();

        string FixCommandText(string commandText);
    }


}
