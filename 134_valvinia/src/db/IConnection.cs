/*
 * Declares a disposable database connection that also carries its SQL dialect, with queries that
 * return typed lists or Rows, affected-row counts, nothing, or the id of an inserted row.
 */
using System;
using System.Collections.Generic;
using System.Data;

namespace valvinia.db {
	public interface IConnection : IDialect, IDisposable {
		IDbConnection dbconnection();
		/// <summary>
		/// The generic overloads need T to have a public parameterless constructor; limit defaults
		/// to -1 and skip to 0.
		/// </summary>
		List<T> execute_query_limit_skip<T>(string query, object parameters, int limit = -1, int skip = 0) where T : new();
		Rows execute_query_limit_skip(string query, object parameters, int limit = -1, int skip = 0);
		List<T> execute_query<T>(string query, object parameters = null) where T : new();
		Rows execute_query(string query, object parameters = null);
		int execute_query_get_affected_rows(string query, object parameters = null);
		void execute_query_no_results(string query, object parameters = null);
		int insert_row_get_last_insert_id(string table, object fields);
		int update_row_get_affected_rows(string table, object fields, object @where, string where_conditions = null);
	}
}
