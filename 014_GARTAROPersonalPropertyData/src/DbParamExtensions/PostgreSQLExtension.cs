/*
 * Rewrites SQL for PostgreSQL and configures Npgsql parameters: FixCommandText moves a TOP n
 * clause to a trailing LIMIT n, then swaps & for ||.
 */
using NpgsqlTypes;
using System.Data;
using Npgsql;
using System;
using System.Data.Common;
using GARTARO.DBHelpers;
using GARTARO.PersonalProperty.Data.Interfaces;
using System.Text.RegularExpressions;

namespace GARTARO.PersonalProperty.Data.DbParamExtensions
{
    class PostgreSQLExtension : IDbParamExtension
    {
        string FixCommandTextTop(string commandText)
        {   
            // Only the first "top <digits>" match is handled; matching ignores case through the
            // lowercased copy, whose match indices are then applied to the original text.
            Match m = Regex.Match(commandText.ToLower(), "top \\d+");
            if (m.Success)
            {
                int topCount;
                topCount = int.Parse(m.Value.Split(' ')[1]);

                // The extra removed character is the space after the number, e.g. "SELECT TOP 5
                // Name FROM T" becomes "SELECT Name FROM T LIMIT 5".
                commandText = commandText.Remove(m.Index, m.Length + 1);
                commandText = string.Format("{0} LIMIT {1}", commandText, topCount);
            }
            return commandText;
        }
        string FixConcatinationSymbol(string commandText)
        {
            // Replaces every ampersand, including any inside string literals.
            return commandText.Replace("&", "||");
        }
        public string FixCommandText(string commandText)
        {
            var c1 = FixCommandTextTop(commandText);
            return FixConcatinationSymbol(c1);
        }

        public IDbDataAdapter GetAdapter()
        {
            return new NpgsqlDataAdapter();
        }

        public void SetIsNullable(IDbDataParameter prm, bool isNullable)
        {
            try
            {
                var p = prm as NpgsqlParameter;
                p.IsNullable = isNullable;
            }
            catch (Exception ex)
            {
                throw new Exception("", ex);
            }
        }

        public void SetParameterDbType(IDbDataParameter prm, DbType prmType)
        {
            // Currency becomes numeric(19,4): up to 15 integer digits and 4 decimals.
            if (prmType == DbType.Currency)
            {
                var p = prm as NpgsqlParameter;
                p.NpgsqlDbType = NpgsqlDbType.Numeric;
                p.Precision = 19;
                p.Scale = 4;
            }
            else
                prm.DbType = prmType;
        }
    }
}
