/*
 * Contract for per-RDBMS builders that append the from and where clauses to count and row queries,
 * with optional replacement where text.
 */
using System.Text;
using valvinia.db;

namespace valvinia.bend.jqgrid {
	public interface IQuery_builder {
		string rdbms();
		void append_from_where_to_select_total(IDialect d, StringBuilder sb, Spec spec, Args parameters, string whereTxt=null);
		void append_from_where_to_select_rows(IDialect d, StringBuilder sb, Spec spec, Args parameters, string whereTxt=null);
	}

}
