/*
 * Maps between .NET types, DbType, PostgreSQL type names and OleDbType values. Each method matches
 * exact inputs only and throws NotSupportedException, naming the input, for anything else. Results
 * of the two type-name methods can be passed to GetDbTypeByType only for the types it lists;
 * TimeSpan, sbyte and the unsigned types from GetTypeByOleDbType are rejected there.
 */
using System;
using System.Data;


namespace GARTARO.DBHelpers
{
    /// <summary>
    /// Конвертер данных из одного типа в другой
    /// </summary>
    internal static class TypeConverter
    {
        /// <summary>
        /// Из типа .Net в тип данных колонки DbType
        /// </summary>
        internal static DbType GetDbTypeByType(Type type)
        {
            // Types are compared exactly, so a Nullable such as int?, an enum or a derived type is
            // not matched. Null also falls through to the exception, with an empty name in its
            // message.
            if (type != null)
            {
                //это нужно, чтобы VS не ругался на switch с type == typeof(smth)
                Type tp = type;
                
                if (tp == typeof(bool))
                    return DbType.Boolean;

                // A char maps to String, which is how a PostgreSQL bpchar column ends up as a
                // string parameter.
                if (tp == typeof(char))
                    return DbType.String;

                if (tp == typeof(byte[]))
                    return DbType.Binary;

                if (tp == typeof(double))
                    return DbType.Double;

                if (tp == typeof(float))
                    return DbType.Single;

                if (tp == typeof(short))
                    return DbType.Int16;

                if (tp == typeof(int))
                    return DbType.Int32;

                if (tp == typeof(long))
                    return DbType.Int64;

                // decimal maps to Currency. The PostgreSQL parameter helpers shown here turn that
                // into Numeric(19,4), so a "numeric" column comes back as numeric with scale 4.
                if (tp == typeof(decimal))
                    return DbType.Currency;

                if (tp == typeof(string))
                    return DbType.String;

                if (tp == typeof(DateTime))
                    return DbType.DateTime;

                if (tp == typeof(Guid))
                    return DbType.Guid;

            }
            throw new NotSupportedException(String.Format("Данный тип не поддерживается (Тип: {0}).",type?.Name));
        }

        /// <summary>
        /// Из строкового типа PostgreSQL в тип .Net
        /// </summary>
        internal static Type GetTypeByPostgreSQLStringType(string typeStr)
        {
            // Names are matched exactly and case-sensitively. Unlisted names such as timestamptz
            // or "character varying" throw, and a null name also reaches default.
            switch (typeStr)
            {
                // Both bit and bool give bool.
                case "bit":
                    return typeof(bool);

                case "bool":
                    return typeof(bool);

                // Gives a single char, whatever length the column declares.
                case "bpchar":
                    return typeof(char);

                case "bytea":
                    return typeof(byte[]);

                case "float4":
                    // float4 gives float, which GetDbTypeByType sends back as Single.
                    return typeof(float);

                case "float8":
                    return typeof(double);

                case "int2":
                    return typeof(short);

                case "int4":
                    return typeof(int);

                case "int8":
                    return typeof(long);

                case "numeric":
                    return typeof(decimal);

                // Both the short and the long name of timestamp without time zone give DateTime.
                case "timestamp":
                    return typeof(DateTime);

                case "timestamp without time zone":
                    return typeof(DateTime);

                case "uuid":
                    return typeof(Guid);

                case "varchar":
                    return typeof(string);

                case "text":
                    return typeof(string);

                default:
                    throw new NotSupportedException(String.Format("Данный тип не поддерживается (Тип: {0}).",typeStr));
            }
        }

        /// <summary>
        /// Из типа OleDb в тип .Net
        /// </summary>
        internal static Type GetTypeByOleDbType(System.Data.OleDb.OleDbType dbType)
        {
            // Several OLE DB types share one .NET type: all character types give string, and
            // Currency, Decimal, Numeric and VarNumeric give decimal.
            switch (dbType)
            {
                case System.Data.OleDb.OleDbType.BigInt:
                    return typeof(long);

                case System.Data.OleDb.OleDbType.Binary:
                    return typeof(byte[]);

                case System.Data.OleDb.OleDbType.Boolean:
                    return typeof(bool);

                case System.Data.OleDb.OleDbType.BSTR:
                    return typeof(string);

                case System.Data.OleDb.OleDbType.Char:
                    return typeof(string);

                case System.Data.OleDb.OleDbType.Currency:
                    return typeof(decimal);

                case System.Data.OleDb.OleDbType.Date:
                    return typeof(DateTime);

                case System.Data.OleDb.OleDbType.DBDate:
                    return typeof(DateTime);

                case System.Data.OleDb.OleDbType.DBTime:
                    // DBTime is the only case that gives TimeSpan, which GetDbTypeByType has no
                    // entry for.
                    return typeof(TimeSpan);

                case System.Data.OleDb.OleDbType.DBTimeStamp:
                    return typeof(DateTime);

                case System.Data.OleDb.OleDbType.Decimal:
                    return typeof(decimal);

                case System.Data.OleDb.OleDbType.Double:
                    return typeof(double);

                case System.Data.OleDb.OleDbType.Filetime:
                    return typeof(DateTime);

                case System.Data.OleDb.OleDbType.Guid:
                    return typeof(Guid);

                case System.Data.OleDb.OleDbType.Integer:
                    return typeof(int);

                case System.Data.OleDb.OleDbType.LongVarBinary:
                    return typeof(byte[]);

                case System.Data.OleDb.OleDbType.LongVarChar:
                    return typeof(string);

                case System.Data.OleDb.OleDbType.Numeric:
                    return typeof(decimal);

                case System.Data.OleDb.OleDbType.Single:
                    return typeof(float);

                case System.Data.OleDb.OleDbType.SmallInt:
                    return typeof(short);

                case System.Data.OleDb.OleDbType.TinyInt:
                    // TinyInt is mapped as signed (sbyte), and UnsignedTinyInt as byte.
                    return typeof(sbyte);

                case System.Data.OleDb.OleDbType.UnsignedBigInt:
                    return typeof(ulong);

                case System.Data.OleDb.OleDbType.UnsignedInt:
                    return typeof(uint);

                case System.Data.OleDb.OleDbType.UnsignedSmallInt:
                    return typeof(ushort);

                case System.Data.OleDb.OleDbType.UnsignedTinyInt:
                    return typeof(byte);

                case System.Data.OleDb.OleDbType.VarBinary:
                    return typeof(byte[]);

                case System.Data.OleDb.OleDbType.VarChar:
                    return typeof(string);

                case System.Data.OleDb.OleDbType.VarNumeric:
                    return typeof(decimal);

                case System.Data.OleDb.OleDbType.VarWChar:
                    return typeof(string);

                case System.Data.OleDb.OleDbType.WChar:
                    return typeof(string);

                default:
                    // Enum.GetName returns null for an undefined value, which leaves the type name
                    // blank in the message.
                    throw new NotSupportedException(String.Format("Данный тип не поддерживается (Тип: {0}).",System.Enum.GetName(typeof(System.Data.OleDb.OleDbType),dbType)));
            }
        }
    }
}
