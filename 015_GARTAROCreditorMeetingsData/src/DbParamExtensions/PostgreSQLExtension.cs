/*
 * Adapts SQL and parameters for Npgsql: FixCommandText rewrites the first TOP n into a trailing
 * LIMIT n, then turns every ampersand into the || concatenation operator. Parameters are cast to
 * NpgsqlParameter for nullability and currency typing, and adapters are NpgsqlDataAdapter.
 */
using GARTARO.CreditorMeetings.Data;
using GARTARO.CreditorMeetings.Data.Interfaces;
using GARTARO.DBHelpers;
using Npgsql;
using NpgsqlTypes;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text.RegularExpressions;

namespace GARTARO.CreditorMeetings.Data.DbParamExtensions
{
    internal class PostgreSQLExtension : IDbParamExtension
    {
        private  string FixCommandTextTop(string commandText)
        {
            Regex regex = new Regex(@"top \d+");
            // Matching runs on a lower-cased copy, so TOP in any letter case is found; only the
            // first match is rewritten.
            Match match = regex.Match(commandText.ToLower());

            if (match.Success)
            {
                int top = int.Parse(match.Value.Split(' ')[1]);
                // The extra character removed is the space after the number: "SELECT TOP 5 name
                // FROM t" matches "top 5" at index 7, loses six characters and becomes "SELECT
                // name FROM t LIMIT 5".
                commandText = commandText.Remove(match.Index, match.Length + 1);
                commandText = string.Format("{0} LIMIT {1}", commandText, top);
            }

            return commandText;
        }

        private  string FixConcatinationSymbol(string commandText)
        {
            return commandText.Replace("&", "||");
        }

        public string FixCommandText(string commandText)
        {
            string newCommandText = FixCommandTextTop(commandText);
            newCommandText = FixConcatinationSymbol(newCommandText);
            return newCommandText;
        }

        public IDbDataAdapter GetAdapter()
        {
            return new NpgsqlDataAdapter();
        }

        public void SetIsNullable(IDbDataParameter prm, bool isNullable)
        {
            try
            {
                NpgsqlParameter npgSqlParameter = prm as NpgsqlParameter;
                npgSqlParameter.IsNullable = isNullable;
            }
            catch (Exception ex)
            {

                throw new Exception("", ex);
            }
        }

        public void SetParameterDbType(IDbDataParameter prm, DbType prmType)
        {
            // Currency becomes Numeric(19,4): four decimal places and up to 15 digits before the
            // point.
            if (prmType == DbType.Currency)
            {
                NpgsqlParameter npgSqlParameter = prm as NpgsqlParameter;
                npgSqlParameter.NpgsqlDbType = NpgsqlDbType.Numeric;
                npgSqlParameter.Precision = 19;
                npgSqlParameter.Scale = 4;
            }
            else
            {
                prm.DbType = prmType;
            }
        }
    }
}
