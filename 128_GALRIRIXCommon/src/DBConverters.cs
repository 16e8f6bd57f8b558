/*
 * Copies each SqlParameter's name, type, size and value into ODBC or OLE DB parameters, and turns
 * named parameters in a where clause into "?" markers. Since "?" markers bind by position, the
 * converted list matches only if its order follows where the names appear in the text.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Data.Odbc;
using System.Data.OleDb;
using System.Collections;
using System.Text.RegularExpressions;

namespace GALRIRIX.Common
{
	public class DBConverters
	{
		public static OdbcParameter ConvertSQLParameterToOdbc(SqlParameter sqlprm)
		{
			OdbcParameter prOut= new OdbcParameter();
			prOut.ParameterName = sqlprm.ParameterName;
			prOut.DbType = sqlprm.DbType;
			prOut.Size = sqlprm.Size;
			prOut.Value = sqlprm.Value;
			
			return prOut;
		}
		public static ArrayList ConvertSQLParametersToOdbc(ArrayList sqlparams)
		{
			ArrayList lstOut = new ArrayList();
			// Each element is cast to SqlParameter, so any other type in the list throws
			// InvalidCastException.
			foreach(SqlParameter sqlprm in sqlparams)
			{
				lstOut.Add(ConvertSQLParameterToOdbc(sqlprm));
			}
			return lstOut;

		}
		public static string ConvertSQLWhereToOdbc(string where , ArrayList sqlparams)
		{
			string strOut = where;
			foreach(SqlParameter sqlprm in sqlparams)
			{
				// The lookahead keeps a name from matching the front of a longer one: for "@id",
				// "@id2 = @id" becomes "@id2 = ?".
				strOut = Regex.Replace(strOut, Regex.Escape(sqlprm.ParameterName.ToString()) + @"(?![\w@#$])", "?");
			}
			return strOut;
		}
		
		
		public static OleDbParameter ConvertSQLParameterToOleDb(SqlParameter sqlprm)
		{
			OleDbParameter prOut= new OleDbParameter();
			prOut.ParameterName = sqlprm.ParameterName;
			prOut.DbType = sqlprm.DbType;
			prOut.Size = sqlprm.Size;
			prOut.Value = sqlprm.Value;
			
			return prOut;
		}
		public static ArrayList ConvertSQLParametersToOleDb(ArrayList sqlparams)
		{
			ArrayList lstOut = new ArrayList();
			foreach(SqlParameter sqlprm in sqlparams)
			{
				lstOut.Add(ConvertSQLParameterToOleDb(sqlprm));
			}
			return lstOut;

		}
		
	}
}
