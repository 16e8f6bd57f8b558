/*
 * PostgreSQL implementation of IDbParamExtension that rewrites Access-style SQL for Npgsql and
 * maps parameter types. FixCommandText first moves a TOP n clause to a trailing LIMIT n, then
 * turns every & into ||. Currency parameters become Numeric(19,4), and nullability failures are
 * wrapped the same way as in the OLE DB version.
 */
using Npgsql;
using NpgsqlTypes;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text.RegularExpressions;

namespace GARTARO.DBHelpers
{
    public class PostgreSQLExtension : IDbParamExtension
    {
        private string FixCommandTextTop(string commandText)
        {
            // Matching runs on a lowercased copy, so TOP in any letter case is found, and only the
            // first occurrence is handled. Example: "SELECT TOP 5 * FROM t" matches "top 5" at
            // index 7, and the removal also drops the following space, giving "SELECT * FROM t".
            // Then " LIMIT 5" is appended.
            Match m = Regex.Match(commandText.ToLower(), "top \\d+");
            if (m.Success)
            {
                int cnt = int.Parse(m.Value.Split(' ')[1]);
                commandText = commandText.Remove(m.Index, m.Length + 1);
                commandText = string.Format("{0} LIMIT {1}", commandText, cnt);
            }
            return commandText;
        }

        private string FixConcatinationSymbol(string commandText)
        {
            // Every & is replaced, including any inside string literals.
            return commandText.Replace("&", "||");
        }

        public string FixCommandText(string commandText)
        {
            string txt = FixCommandTextTop(commandText);
            txt = FixConcatinationSymbol(txt);
            return txt;
        }

        public void SetParameterDbType(IDbDataParameter prm, DbType prmType)
        {
            // Currency becomes Numeric with precision 19 and scale 4; every other type is assigned
            // as a plain DbType.
            if (prmType == DbType.Currency)
            {
                //Postgresql не поддерживает тип Money
                (prm as NpgsqlParameter).NpgsqlDbType = NpgsqlDbType.Numeric;
                (prm as NpgsqlParameter).Precision = 19; //19,4
                (prm as NpgsqlParameter).Scale = 4;    //19,4

                return;
            }

            prm.DbType = prmType;
        }

        public IDbDataAdapter GetAdapter()
        {
            return new NpgsqlDataAdapter();
        }

        public void SetIsNullable(IDbDataParameter prm, bool isNullable)
        {
            try
            {
                (prm as NpgsqlParameter).IsNullable = isNullable;
            }
            catch (Exception ex)
            {
                throw new Exception("", ex);
            }
        }
    }
}
