/*
 * Wraps ADO.NET calls so callers can build adapters and parameters without checking whether the
 * active connection is OleDb or Npgsql. DbAdapterHelper decides on each call from
 * DbConnectionManager's connection kind and casts adapters and parameters to that provider's
 * types, so the objects passed in must come from the same provider. Each Add...Parameter method
 * creates a parameter on the command, sets its type through provider-specific rules and adds it.
 * It then swaps the next placeholder in the command text for the parameter's name, so parameters
 * must be added in placeholder order. SqlParameterConverter goes the other way, turning names in
 * SQL back into placeholders and copying SqlParameter lists into Odbc, OleDb or Npgsql parameters.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.Odbc;
using System.Data.OleDb;
using System.Data.SqlClient;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Npgsql;
using App.Core2;
using App.Resources;

namespace App.Data4
{

    [StandardModule]
    [ComVisible(true)]
    public sealed class DbAdapterHelper
    {
        /// <summary>
        /// Compares the exact runtime type of the connection, so a subclass of either connection
        /// type is not matched and falls into the NotSupportedException branch. The returned
        /// adapter has no commands set yet.
        /// </summary>
        public static IDbDataAdapter CreateAdapter(IDbConnection connection)
        {
            Type ConnectionType = connection.GetType();
            IDbDataAdapter dataAdapter;

            if (ConnectionType.Equals(typeof(OleDbConnection)))
            {
                dataAdapter = new OleDbDataAdapter();
            }
            else if (ConnectionType.Equals(typeof(NpgsqlConnection)))
            {
                dataAdapter = new NpgsqlDataAdapter();
            }
            else
            {
                throw new NotSupportedException(StringTable.atz());
            }

            return dataAdapter;
        }

        /// <summary>
        /// The command text carries one placeholder per parameter, and each call replaces the next
        /// one. For example, a command with two placeholders needs two calls, made in the order the
        /// names should appear.
        /// </summary>
        public static void AddParameter(IDbCommand command, string parameterName, object parameterValue, DbType dbType)
        {
            IDbDataParameter parameter = command.CreateParameter();

            parameter.ParameterName = parameterName;
            _setParameterDbType(parameter, dbType);
            parameter.Value = parameterValue;

            command.Parameters.Add(parameter);

            _replaceParameterName(command, parameter);
        }

        /// <summary>
        /// Sets no value; SourceColumn lets an adapter fill the value from each row's column during
        /// Update.
        /// </summary>
        public static void AddSizedParameter(IDbCommand command, string parameterName, DbType dbType, int size, string columnName)
        {
            IDbDataParameter parameter = command.CreateParameter();

            parameter.ParameterName = parameterName;
            parameter.Size = size;
            _setParameterDbType(parameter, dbType);
            parameter.SourceColumn = columnName;

            command.Parameters.Add(parameter);

            _replaceParameterName(command, parameter);
        }

        public static void AddTypedParameter(IDbCommand command, DbType dbType, string parameterName, int size, string columnName)
        {
            IDbDataParameter parameter = command.CreateParameter();

            parameter.ParameterName = parameterName;
            _setParameterDbType(parameter, dbType);
            parameter.SourceColumn = columnName;

            command.Parameters.Add(parameter);

            _replaceParameterName(command, parameter);
        }

        /// <summary>
        /// Leaves DbType unset, so the provider infers the type from the value; the OleDb date and
        /// Npgsql currency adjustments are skipped on this path.
        /// </summary>
        public static void AddValueParameter(IDbCommand command, string parameterName, object parameterValue)
        {
            IDbDataParameter parameter = command.CreateParameter();

            parameter.Value = parameterValue;
            parameter.ParameterName = parameterName;
            command.Parameters.Add(parameter);

            _replaceParameterName(command, parameter);
        }

        /// <summary>
        /// Precision and Scale are assigned after _setParameterDbType, so for an Npgsql currency
        /// parameter they replace the 19 and 4 set there. Nullability goes through a helper that
        /// throws for any provider other than OleDb and Npgsql.
        /// </summary>
        public static void AddFullParameter(IDbCommand command, string parameterName, DbType dbType, int size, ParameterDirection direction, bool isNullable, byte precision, byte scale, string sourceColumn, DataRowVersion sourceVersion, object parameterValue)
        {
            IDbDataParameter parameter = command.CreateParameter();

            _setParameterDbType(parameter, dbType);
            parameter.ParameterName = parameterName;
            parameter.Size = size;
            parameter.Direction = direction;
            _setParameterIsNullable(parameter, isNullable);
            parameter.Precision = precision;
            parameter.Scale = scale;
            parameter.SourceColumn = sourceColumn;
            parameter.SourceVersion = sourceVersion;
            parameter.Value = parameterValue;

            command.Parameters.Add(parameter);

            _replaceParameterName(command, parameter);
        }


        /// <summary>
        /// Same as AddFullParameter but without Value, for parameters that an adapter fills from
        /// SourceColumn and SourceVersion.
        /// </summary>
        public static void AddFullParameterNoValue(IDbCommand command, string parameterName, DbType dbType, int size, ParameterDirection direction, bool isNullable, byte precision, byte scale, string sourceColumn, DataRowVersion sourceVersion)
        {
            IDbDataParameter parameter = command.CreateParameter();

            _setParameterDbType(parameter, dbType);
            parameter.ParameterName = parameterName;
            parameter.Size = size;
            parameter.Direction = direction;
            _setParameterIsNullable(parameter, isNullable);
            parameter.Precision = precision;
            parameter.Scale = scale;
            parameter.SourceColumn = sourceColumn;
            parameter.SourceVersion = sourceVersion;

            command.Parameters.Add(parameter);

            _replaceParameterName(command, parameter);
        }

        /// <summary>
        /// Casts according to the connection kind DbConnectionManager reports, not the adapter's
        /// own type, so an adapter from the other provider throws InvalidCastException.
        /// </summary>
        public static int UpdateTable(IDataAdapter dataAdapter, DataTable dataTable)
        {
            DbConnectionManager.ConnectionKind connectionKind = DbConnectionManager.GetConnectionKind(DbConnectionManager.Connection);
            int results;

            switch (connectionKind)
            {
                case DbConnectionManager.ConnectionKind.OleDb:
                    results = ((OleDbDataAdapter)dataAdapter).Update(dataTable);
                    break;

                case DbConnectionManager.ConnectionKind.Npgsql:
                    results = ((NpgsqlDataAdapter)dataAdapter).Update(dataTable);
                    break;

                default:
                    throw new NotSupportedException(StringTable.atz());
            }
            return results;
        }

        /// <summary>
        /// Gets the kind from GetCurrentConnectionKind rather than GetConnectionKind(Connection);
        /// only the rows in the array are sent to the database.
        /// </summary>
        public static int UpdateRows(IDataAdapter dataAdapter, DataRow[] dataRow)
        {
            DbConnectionManager.ConnectionKind connectionKind = DbConnectionManager.GetCurrentConnectionKind();
            int results;

            switch (connectionKind)
            {
                case DbConnectionManager.ConnectionKind.OleDb:
                    results = ((OleDbDataAdapter)dataAdapter).Update(dataRow);
                    break;

                case DbConnectionManager.ConnectionKind.Npgsql:
                    results = ((NpgsqlDataAdapter)dataAdapter).Update(dataRow);
                    break;

                default:
                    throw new NotSupportedException(StringTable.atz());
            }
            return results;
        }

        /// <summary>
        /// Only the named table within the DataSet is updated.
        /// </summary>
        public static int UpdateDataSet(IDataAdapter dataAdapter, DataSet dataSet, string tableName)
        {
            DbConnectionManager.ConnectionKind connectionKind = DbConnectionManager.GetConnectionKind(DbConnectionManager.Connection);
            int results;

            switch (connectionKind)
            {
                case DbConnectionManager.ConnectionKind.OleDb:
                    results = ((OleDbDataAdapter)dataAdapter).Update(dataSet, tableName);
                    break;

                case DbConnectionManager.ConnectionKind.Npgsql:
                    results = ((NpgsqlDataAdapter)dataAdapter).Update(dataSet, tableName);
                    break;

                default:
                    throw new NotSupportedException(StringTable.atz());
            }
            return results;
        }

        /// <summary>
        /// startRecord is zero-based and maxRecords caps the number of rows added; a maxRecords of
        /// 0 takes all rows from startRecord onward.
        /// </summary>
        public static void FillDataSet(IDbDataAdapter dataAdapter, DataSet dataSet, int startRecord, int maxRecords, string tableName)
        {
            switch (DbConnectionManager.GetConnectionKind(DbConnectionManager.Connection))
            {
                case DbConnectionManager.ConnectionKind.OleDb:
                    ((OleDbDataAdapter)dataAdapter).Fill(dataSet, startRecord, maxRecords, tableName);
                    break;

                case DbConnectionManager.ConnectionKind.Npgsql:
                    ((NpgsqlDataAdapter)dataAdapter).Fill(dataSet, startRecord, maxRecords, tableName);
                    break;

                default:
                    throw new NotSupportedException(StringTable.atz());
            }
        }

        /// <summary>
        /// Each cast assumes the parameter came from the provider of the current connection kind.
        /// An OleDb DateTime becomes OleDbType.Date, an Npgsql Currency becomes Numeric with
        /// precision 19 and scale 4, and every other combination uses the plain DbType.
        /// </summary>
        private static void _setParameterDbType(IDataParameter parameter, DbType dbType)
        {
            if (DbConnectionManager.GetConnectionKind(DbConnectionManager.Connection) == DbConnectionManager.ConnectionKind.OleDb & dbType == DbType.DateTime)
            {
                ((OleDbParameter)parameter).OleDbType = OleDbType.Date;
            }
            else if (DbConnectionManager.GetConnectionKind(DbConnectionManager.Connection) == DbConnectionManager.ConnectionKind.Npgsql & dbType == DbType.Currency)
            {
                // Currency is stored as Numeric on PostgreSQL. Precision 19 and scale 4 are the
                // same values used in ToNpgsqlParameter.
                NpgsqlParameter _NpgSQLParameter = (NpgsqlParameter)parameter;
                _NpgSQLParameter.NpgsqlDbType = NpgsqlTypes.NpgsqlDbType.Numeric;
                _NpgSQLParameter.Precision = 19;
                _NpgSQLParameter.Scale = 4;
            }
            else
            {
                parameter.DbType = dbType;
            }
        }

        /// <summary>
        /// Unlike _setParameterDbType, this throws NotSupportedException for any kind other than
        /// OleDb or Npgsql. An as-cast on a parameter of the wrong type gives null, and the
        /// assignment then throws NullReferenceException.
        /// </summary>
        private static void _setParameterIsNullable(IDbDataParameter parameter, bool isNullable)
        {
            switch (DbConnectionManager.GetCurrentConnectionKind())
            {
                case DbConnectionManager.ConnectionKind.OleDb:
                    (parameter as OleDbParameter).IsNullable = isNullable;
                    break;
                case DbConnectionManager.ConnectionKind.Npgsql:
                    (parameter as NpgsqlParameter).IsNullable = isNullable;
                    break;

                default:
                    throw new NotSupportedException(StringTable.aRL());
            }
        }

        /// <summary>
        /// Rejects a null or empty name. Otherwise, if the text does not start with the converted
        /// name and contains the StringTable.mv() placeholder, it replaces only the first
        /// placeholder (start 1, count 1). For example, with two placeholders and parameters p1
        /// then p2, p1 fills the first slot and p2 the second.
        /// </summary>
        private static void _replaceParameterName(IDbCommand command, IDataParameter parameter)
        {
            if (string.IsNullOrEmpty(parameter.ParameterName))
            {
                throw new Exception(StringTable.aUA());
            }

            if ((command.CommandText.IndexOf(_convertParameterName(parameter.ParameterName)) != 0) && (command.CommandText.IndexOf(StringTable.mv()) != -1))
            {
                command.CommandText = Strings.Replace(command.CommandText, StringTable.mv(), _convertParameterName(parameter.ParameterName), 1, 1);
            }
        }

        /// <summary>
        /// Adds the StringTable.MX() prefix unless the first character already equals it, so a name
        /// given with or without the prefix ends up with it exactly once.
        /// </summary>
        private static string _convertParameterName(string parameterName)
        {
            string results;

            if ((parameterName.Length > 0) & (Convert.ToString(parameterName[0]) == StringTable.MX()))
            {
                results = parameterName;
            }
            else
            {
                results = StringTable.MX() + parameterName;
            }
            return results;
        }
    }


    [ComVisible(true)]
    public class DatabaseProvider
    {
        /// <summary>
        /// One NodeRegistry shared by the whole process. It is created on the first read of
        /// Connection, and the report TableDefinitions are built with it.
        /// </summary>
        private static NodeRegistry context;

        public DatabaseProvider()
        {
        }

        public static NodeRegistry Connection
        {
            get
            {
                if (context == null)
                {
                    context = new NodeRegistry();
                }
                return context;
            }
        }
    }

}

namespace App.Data4
{
    /// <summary>
    /// A plain holder for two strings; the report classes that derive from it hide both properties
    /// with new ones backed by their own fields.
    /// </summary>
    [ComVisible(true)]
    public abstract class TextSettingsBase
    {
        private string primaryText;

        private string secondaryText;

        protected TextSettingsBase()
        {
        }

        public string PrimaryText
        {
            get { return primaryText; }
            set { primaryText = value; }
        }

        public string SecondaryText
        {
            get { return secondaryText; }
            set { secondaryText = value; }
        }
    }
}

namespace App.Data4
{
    [ComVisible(true)]
    public class SqlParameterConverter
    {
        public SqlParameterConverter()
        {
        }

        public static object ReplaceParameterNames(string pSQLString, IList pParamaterList)
        {
            var tQueryResultsStr = pSQLString;

            foreach (SqlParameter chProcSQLParamater in pParamaterList)
                tQueryResultsStr = Regex.Replace(tQueryResultsStr, Regex.Escape(chProcSQLParamater.ParameterName.ToString()) + @"(?!\w)", m => StringTable.mv());

            return tQueryResultsStr;
        }

        /// <summary>
        /// Each list converter returns a new ArrayList with one converted parameter per input, in
        /// input order.
        /// </summary>
        public static IList ToOdbcParameters(IList pOraSQLParameterList)
        {
            ArrayList tOraSQLParameterList = new ArrayList();

            foreach (SqlParameter chOraSQLParameter in pOraSQLParameterList)
                tOraSQLParameterList.Add(ToOdbcParameter(chOraSQLParameter));

            return tOraSQLParameterList;
        }

        public static IList ToOleDbParameters(IList pOraSQLParameterList)
        {
            ArrayList tOraSQLParameterList = new ArrayList();
            foreach (SqlParameter chOraSQLParameter in pOraSQLParameterList)
                tOraSQLParameterList.Add(ToOleDbParameter(chOraSQLParameter));

            return tOraSQLParameterList;
        }

        public static IList ToNpgsqlParameters(IList pOraSQLParameterList)
        {
            ArrayList tOraSQLParameterList = new ArrayList();
            foreach (SqlParameter chOraSQLParameter in pOraSQLParameterList)
                tOraSQLParameterList.Add(ToNpgsqlParameter(chOraSQLParameter));

            return tOraSQLParameterList;
        }

        public static OdbcParameter ToOdbcParameter(SqlParameter pSqlParameter)
        {
            OdbcParameter tParameter = new OdbcParameter();

            _SetParameterValue(tParameter, pSqlParameter);

            return tParameter;
        }

        public static OleDbParameter ToOleDbParameter(SqlParameter pOraSQLParameter)
        {
            OleDbParameter tAccessParameter = new OleDbParameter();

            _SetParameterValue(tAccessParameter, pOraSQLParameter);

            return tAccessParameter;
        }

        /// <summary>
        /// After the common copy, if the resulting NpgsqlDbType is Money it is switched to Numeric
        /// with precision 19 and scale 4. This matches what _setParameterDbType does for Npgsql
        /// currency.
        /// </summary>
        public static NpgsqlParameter ToNpgsqlParameter(SqlParameter pOraSQLParameter)
        {
            NpgsqlParameter tAccessParameter = new NpgsqlParameter();
            _SetParameterValue(tAccessParameter, pOraSQLParameter);

            if (tAccessParameter.NpgsqlDbType == NpgsqlTypes.NpgsqlDbType.Money)
            {
                tAccessParameter.NpgsqlDbType = NpgsqlTypes.NpgsqlDbType.Numeric;
                tAccessParameter.Precision = 19;
                tAccessParameter.Scale = 4;
            }

            return tAccessParameter;
        }

        /// <summary>
        /// Copies the name, DbType and Size, then the value. A double going into a Decimal
        /// parameter is converted to decimal, and a decimal going into a Double parameter to
        /// double, so 1.5 as a double becomes 1.5m. Null and all other value types are copied
        /// unchanged.
        /// </summary>
        private static void _SetParameterValue(IDbDataParameter pAccessParameter, SqlParameter pOraSQLParameter)
        {
            pAccessParameter.ParameterName = pOraSQLParameter.ParameterName;
            pAccessParameter.DbType = pOraSQLParameter.DbType;
            pAccessParameter.Size = pOraSQLParameter.Size;

            if ((pAccessParameter.DbType == DbType.Decimal) && pOraSQLParameter.Value != null && pOraSQLParameter.Value.GetType().Equals(typeof(System.Double)))
            {
                pAccessParameter.Value = Convert.ToDecimal(pOraSQLParameter.Value);
                return;
            }
            if ((pAccessParameter.DbType == DbType.Double) && pOraSQLParameter.Value != null && pOraSQLParameter.Value.GetType().Equals(typeof(Decimal)))
            {
                pAccessParameter.Value = Convert.ToDouble(pOraSQLParameter.Value);
                return;
            }
            else pAccessParameter.Value = pOraSQLParameter.Value;
        }
    }
}
