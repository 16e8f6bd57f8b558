/*
 * Declares the database-specific SQL pieces a connection supplies: system name, current time,
 * escaped names, concatenation, date formatting, row limits, IN lists, conditionals, lengths,
 * false tests and the last inserted id.
 */
using System;
using System.Collections.Generic;

namespace valvinia.db {
	public interface IDialect {
		string rdbms();
		DateTime now();
		object sql_now();
		object sql_date(DateTime dt);
		string e(string name);
		string concat(params string[] parts);
		string dt_format(string expression, string format);
		/// <summary>
		/// Returns its two fragments through out parameters rather than as a single result.
		/// </summary>
		void top_limit(int limit, out string stop, out string slimit);
		string in_list(string field_name, IEnumerable<string> values);
		string iif(string condition, string part_if_true, string part_if_false);
		string len(string expr);
		string is_false(string expr);
		string last_insert_id();
	}
}
