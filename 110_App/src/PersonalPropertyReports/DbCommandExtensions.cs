/*
 * Adds named parameters to an IDbCommand, setting the provider type through the given
 * IDbParamExtension. AddParameterWithSize binds a SourceColumn and no value, so a data adapter
 * reads each row's value during Update. AddParameter binds a fixed value instead.
 */
using System.Data;
using System.Data.Common;
using GARTARO.DBHelpers;

namespace PersonalPropertyReports
{
    internal static class DbCommandExtensions
    {
        public static void AddParameterWithSize(this IDbCommand _this, string parameterName, DbType dbType, int size, string sourceColumn, IDbParamExtension _paramExtension)
        {
            var param = _this.CreateParameter();
            param.ParameterName = parameterName;
            _paramExtension.SetParameterDbType(param, dbType);
            param.Size = size;
            param.SourceColumn = sourceColumn;
            _this.Parameters.Add(param);
        }

        public static void AddParameter(this IDbCommand _this, string parameterName, DbType dbType, object value, IDbParamExtension _paramExtension)
        {
            var param = _this.CreateParameter();
            param.ParameterName = parameterName;
            param.Value = value;

            _paramExtension.SetParameterDbType(param, dbType);

            _this.Parameters.Add(param);
        }
    }
}
