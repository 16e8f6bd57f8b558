/*
 * Turns a NamedGroup condition into a SQL WHERE fragment and a provider-specific parameter list
 * for the current connection. The condition renders its text and collects its parameters, which
 * are then converted to OleDb or Npgsql parameters; any other connection kind throws
 * NotSupportedException. String parameter values are cleaned of invalid characters before being
 * stored in Parameters.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Text;
using Microsoft.VisualBasic.CompilerServices;
using App.Controls2;
using App.Resources;

namespace App.Data4
{
    [ComVisible(true)]
    public class QueryBuilder
    {
        public string WhereClause;
        public ArrayList Parameters;
        public bool HasWhere;
        public QueryBuilder(NamedGroup Condition, string strPrefix = " WHERE ")
        {
            // Defaults for a null Condition: empty clause and an empty parameter list.
            WhereClause = string.Empty;
            Parameters = new ArrayList();
            HasWhere = true;
            if ((Condition != null))
            {
                System.Text.StringBuilder stringBuilder = new System.Text.StringBuilder();
                Condition.RenderItems(null, stringBuilder);
                ArrayList arrlst = new ArrayList();
                Condition.CollectItems(null, arrlst);
                // Prefix is prepended even when the condition renders nothing; that case is undone
                // further down.
                string str = (strPrefix + stringBuilder.ToString());
                ArrayList arrlstMix = null;
                switch (DbConnectionManager.GetConnectionKind(DbConnectionManager.Connection))
                {
                    case DbConnectionManager.ConnectionKind.OleDb:
                        arrlstMix = (ArrayList)SqlParameterConverter.ToOleDbParameters((IList)arrlst);
                        break;
                    case DbConnectionManager.ConnectionKind.Npgsql:
                        arrlstMix = (ArrayList)SqlParameterConverter.ToNpgsqlParameters((IList)arrlst);
                        break;
                    default:
                        throw new NotSupportedException(StringTable.aUa());
                }
                string str2 = string.Empty;
                foreach (System.Data.IDbDataParameter param in arrlstMix)
                {
                    if ((param.DbType == System.Data.DbType.String))
                    {
                        // Only DbType.String values are cleaned; other types keep their value.
                        param.Value = RecordHelper.RemoveInvalidChars(param.Value.ToString());
                    }
                    str2 = str2 + param.ParameterName + StringTable.aUB() + param.Value.ToString() + global::System.Environment.NewLine;
                }
                System.Text.StringBuilder stringBuilder2 = new System.Text.StringBuilder();
                Condition.AppendItems(stringBuilder2);
                // Binary, case-sensitive comparison: if rendering added nothing, e.g. " WHERE "
                // alone, the clause becomes empty so no bare keyword reaches the SQL.
                if ((Operators.CompareString(str, strPrefix, false) == 0))
                {
                    str = string.Empty;
                }
                WhereClause = str;
                Parameters = arrlstMix;
            }
        }
    }
}
