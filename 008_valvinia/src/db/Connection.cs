/*
 * Chooses a database backend from a connection string: a string containing
 * "Provider=Microsoft.Jet.OLEDB" counts as "mdb", and every other string counts as "pg". Create
 * wraps the string in the program's own connection class for that backend. Create_DbConnection
 * returns a plain ADO.NET connection and reports the chosen key through its out parameter.
 * GetDialect maps that key to the backend's dialect singleton.
 */
using System;
using System.Data;
using System.Data.Common;
using System.Data.OleDb;

using System.Data.SqlClient;
using Npgsql;




namespace valvinia.db
{
    public static class Connection
    {
        public const string mdb = "mdb";
        public const string pg = "pg";

        public static IConnection Create(string connection_string)
        {
            string rdbms = rdbms_by_connection_string(connection_string);
            switch (rdbms)
            {
                case mdb:
                    return new db.mdb.Connection(connection_string);
                case pg:
                    return new db.pg.Connection(connection_string);
                default:
                    throw new Exception("unexpected rdbms \"" + rdbms + "\" for connection string \"" + connection_string + "\"");
            } // switch

        } // Create


        /// <summary>
        /// The match is case-sensitive and may appear anywhere in the string. A null string throws
        /// NullReferenceException, and any unrecognised provider falls through to "pg".
        /// </summary>
        public static string rdbms_by_connection_string(string connection_string)
        {
            return (-1 != connection_string.IndexOf("Provider=Microsoft.Jet.OLEDB")) ? mdb : pg;
        } // rdbms_by_connection_string


        public static IDbConnection Create_DbConnection(string connection_string, out string rdbms)
        {
            rdbms = rdbms_by_connection_string(connection_string);
            switch (rdbms)
            {
                case mdb:
                    return new OleDbConnection(connection_string);
                case pg:
                    return new NpgsqlConnection(connection_string);
                default:
                    throw new Exception("unexpected rdbms \"" + rdbms + "\" for connection string \"" + connection_string + "\"");
            } // switch

        } // Create_DbConnection


        /// <summary>
        /// Takes any string, not only the output of rdbms_by_connection_string, so its default
        /// branch is reached by any key other than "mdb" or "pg".
        /// </summary>
        public static IDialect GetDialect(string rdbms)
        {
            switch (rdbms)
            {
                case mdb:
                    return db.mdb.Dialect.Instance;
                case pg:
                    return db.pg.Dialect.Instance;
                default:
                    throw new Exception("unexpected rdbms \"" + rdbms + "\"");
            } // switch
        } // GetDialect
    } // Connection
}
