/*
 * Builds and runs the paged, filtered queries behind a jqGrid response. Args carries the page,
 * page size and filter conditions read from URL arguments, Spec describes the selected fields and
 * joined tables, and a per-RDBMS IQuery_builder writes the from and where clauses. Helper keeps
 * one builder per name and finds it by the connection's rdbms() value. prepare_response_for_jqgrid
 * runs a count query first and runs the paged row query only when records exist. Filter values
 * travel as named parameters par0, par1 and so on, in the same condition order the pg builder uses
 * for its placeholders.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Web.Script.Serialization;
using System.Collections;
using System.Dynamic;
using valvinia.db;

namespace valvinia.bend.jqgrid {
	public static class Helper{
		/// <summary>
		/// Maps an rdbms name to its builder; the dictionary is created on the first registration.
		/// </summary>
		static Dictionary<string,IQuery_builder> query_builders_for_rdbms;
		public static void Registrate_query_builder_for_rdbms(string rdbms, IQuery_builder query_builder){
			if (query_builders_for_rdbms==null) query_builders_for_rdbms=new Dictionary<string, IQuery_builder>();
			// The first builder registered for a name is kept, and later registrations under the
			// same name are ignored.
			if (!query_builders_for_rdbms.ContainsKey(rdbms)) query_builders_for_rdbms.Add(rdbms,query_builder);
		}
		/// <summary>
		/// Typed variant that counts first and then fetches rows mapped to TRow.
		/// </summary>
		public static TypedResponse<TRow>
		prepare_response_for_jqgrid<TRow>(this IConnection con, Spec spec, Args parameters) where TRow : new(){
			var query_builder=for_connection(con);
			var total_rows=select_total_rows(con, spec, parameters, query_builder);
			var tr=new TypedResponse<TRow>();
			tr.records=total_rows;
			// With no matching records the row query is skipped, and both page and total are 0.
			if (total_rows==0){
				tr.page=0;
				tr.total=0;
				tr.rows=new List<TRow>();
				return tr;
			}
			var rows=select_rows<TRow>(con, spec, parameters, query_builder);
			tr.page=parameters.page;
			// Total pages is the ceiling of records over page size: 25 records with rows=10 gives
			// 25/10=2, remainder 5, so 3. parameters.rows must be nonzero here.
			tr.total=total_rows/parameters.rows;
			if ((total_rows%parameters.rows)!=0){
				tr.total++;
			}
			tr.rows=rows;
			return tr;
		}

		/// <summary>
		/// Same flow as the typed overload, but rows come back as untyped Rows.
		/// </summary>
		public static Response
		prepare_response_for_jqgrid(this IConnection con, Spec spec, Args parameters){
			var query_builder=for_connection(con);
			var total_rows=select_total_rows(con, spec, parameters, query_builder);
			var r=new Response();
			r.records=total_rows;
			if (total_rows==0){
				r.page=0;
				r.total=0;
				r.rows=new Rows();
				return r;
			}
			var rows=select_rows(con, spec, parameters, query_builder);
			r.page=parameters.page;
			r.total=total_rows/parameters.rows;
			if ((total_rows%parameters.rows)!=0){
				r.total++;
			}
			r.rows=rows;
			return r;
		}

		public static string
		build_select_total_query(valvinia.db.IDialect d, Spec spec, Args parameters, IQuery_builder query_builder){
			var sb=new StringBuilder();
			// The count column alias is escaped by the dialect and is read back as count in
			// select_total_rows.
			sb.AppendLine("select count(*) as "+d.e("count")+" from");
			query_builder.append_from_where_to_select_total(d, sb, spec, parameters);
			sb.Append(";");
			return sb.ToString();
		}
		public static string
		build_select_rows_query(valvinia.db.IDialect d, Spec spec, Args parameters, IQuery_builder query_builder){
			var sb=new StringBuilder();
			sb.AppendLine("select");
			var s="  ";
			// Each field goes on its own line with a leading separator, two spaces for the first
			// and " ," after that, e.g. "  t.a as a" then " ,t.b as b".
			foreach (var f in spec.fields){
				sb.AppendLine(s+f.expression.for_select(d)+" as "+d.e(f.alias));
				s=" ,";
			}
			sb.AppendLine("from");
			query_builder.append_from_where_to_select_rows(d, sb, spec, parameters);
			if (!string.IsNullOrEmpty(spec.default_order)){
				sb.Append(" order by").AppendLine(spec.default_order);
			}
			return sb.ToString();
		}

		public static long
		select_total_rows(this IConnection con, Spec spec, Args parameters, IQuery_builder query_builder=null){
			// The builder is resolved from the connection when the caller does not pass one.
			if (query_builder==null) query_builder=for_connection(con);
			// The connection itself is passed where a dialect is expected.
			var q=build_select_total_query(con, spec, parameters, query_builder);
			Rows rows = con.execute_query_limit_skip(q, prep_query_parameters(parameters));
			if (rows==null) throw new Exception("got null on query "+q);
			// A count query must return exactly one row; a null result or any other row count
			// throws with the query text.
			if (1!=rows.Count) throw new Exception(string.Format("got {0} rows on query {1}",rows.Count,q));
			return rows[0].count;
		}

		static dynamic
		prep_query_parameters(Args parameters){
			var qparameters=new ExpandoObject();
			fill_query_parameters(qparameters, parameters);
			return qparameters;
		}

		static void
		fill_query_parameters(ExpandoObject qparameters, Args args){
			// Without conditions the parameter object stays empty.
			if (args.conditions!=null){
				IDictionary<string, object> dict=qparameters;
				var i=0;
				foreach (var fc in args.conditions){
					var p=fc.parameter;
					switch (fc.type_of_condition){
						// start_with turns the value into a LIKE prefix pattern, so "ab" becomes
						// "ab%".
						case Args.FieldCondition.condition.start_with: p+="%"; break;
					}
					// Names follow condition order (par0, par1 and so on), the same numbering the
					// pg builder writes as @par{i} placeholders.
					dict.Add($"par{i}",p);
					i++;
				}
			}
		}

		public static string
		prepare_select_rows(this IConnection con, Spec spec, Args args, IQuery_builder query_builder, out int limit, out int skip, out dynamic parameters){
			if (query_builder==null) query_builder=for_connection(con);
			var q=build_select_rows_query(con, spec, args, query_builder);
			limit=-1;
			skip=0;
			// For "mdb" paging is handed to the executor through limit and skip: page 3 with
			// rows=10 gives skip 20, and page 0 or below gives skip 0.
			if ("mdb"==query_builder.rdbms()){
				limit=args.rows;
				skip=args.page<=0? 0: (args.page-1)*args.rows;
			}else{
				var _skip=args.page<=0? 0: (args.page-1)*args.rows;
				// Other builders get paging appended as SQL text, e.g. page 2 with rows 10 yields
				// " limit 10 offset 10 ".
				q+=$" limit {args.rows} offset {_skip} ";//for pg
			}
			parameters=prep_query_parameters(args);
			return q;
		}

		public static List<TRow>
		select_rows<TRow>(this IConnection con, Spec spec, Args args, IQuery_builder query_builder=null) where TRow : new(){
			dynamic parameters;int limit,skip;
			var q=prepare_select_rows(con, spec, args, query_builder, out limit, out skip, out parameters);
			List<TRow> rows = con.execute_query_limit_skip<TRow>(q, parameters, limit, skip);
			// A null result throws with the query text.
			if (rows==null) throw new Exception("got null on query "+q);
			return rows;
		}

		public static Rows
		select_rows(this IConnection con, Spec spec, Args args, IQuery_builder query_builder=null){
			dynamic parameters;int limit,skip;
			var q=prepare_select_rows(con, spec, args, query_builder, out limit, out skip, out parameters);
			Rows rows = con.execute_query_limit_skip(q, parameters, limit, skip);
			if (rows==null) throw new Exception("got null on query "+q);
			return rows;
		}

		static IQuery_builder
		for_connection(IConnection con){
			var rdbms=con.rdbms();
			IQuery_builder query_builder;
			// Throws with the rdbms name when no builder was registered under that name.
			if (!query_builders_for_rdbms.TryGetValue(rdbms,out query_builder)){
				throw new Exception("can not find jqgrid query builder for rdbms \""+rdbms+"\"");
			}
			return query_builder;
		}
	}

	public class
	Args {
		/// <summary>
		/// Page size and 1-based page number, kept at these defaults when the URL lacks them.
		/// </summary>
		public	int rows=10;
		public	int page=1;

		/// <summary>
		/// Null means no filtering; the builders join the conditions with " and ".
		/// </summary>
		public List<FieldCondition> conditions;

		public class FieldOrder {
			public	string by_field_alias;
			public	order type_of_order;
			public enum order {
				desc,
				asc
			}
		}
		public class FieldCondition {
			public	string field_alias;
			public	condition type_of_condition;
			public	string parameter;

			/// <summary>
			/// Every operator string maps to start_with, the only condition defined.
			/// </summary>
			public static condition parse(string op){
				switch (op){
					default: return condition.start_with;
				}
			}
			public enum condition {
				start_with,
			}
		}
		/// <summary>
		/// Shape of the JSON in the "filters" URL argument.
		/// </summary>
		public class Filters {
			public	string groupOp;
			public	rule[] rules;

			public class rule {
				public	string field;
				public	string op;
				public	string data;
			}
		}

		public static Args
		from(Dictionary<string,string> url_args){
			var o=new Args();
			o.fill_from(url_args);
			return o;
		}

		/// <summary>
		/// Lets a URL argument dictionary be passed wherever Args is expected.
		/// </summary>
		public static implicit operator Args(Dictionary<string,string> url_args){
			return from(url_args);
		}

		static void
		safe_get_int_param(Dictionary<string,string> url_args, string aname, ref int v){
			string ss;
			if (url_args.TryGetValue(aname,out ss)){
				if (!int.TryParse(ss,out v)) throw new Exception("can not parse int url argument "+aname+"=\""+ss+"\"");
			}
		}

		public void
		fill_from(Dictionary<string, string> url_args){
			safe_get_int_param(url_args,"rows",ref rows);
			safe_get_int_param(url_args,"page",ref page);
			string filters;
			// Without a "filters" argument the conditions keep their previous value; a filter with
			// no rules sets them to null.
			if (url_args.TryGetValue("filters", out filters)){
				var filters_=_static_json_serializer.Deserialize<Filters>(filters);
				if (filters_.rules==null || filters_.rules.Length==0){
					conditions=null;
				}else{
					conditions=new List<FieldCondition>(filters_.rules.Length);
					//rule {field=field op=value data=data} ->FieldCondition {field_alias=field type_of_condition=value parameter=data}
					foreach (var rule in filters_.rules){
						var f=new FieldCondition(){field_alias=rule.field, type_of_condition=FieldCondition.parse(rule.op), parameter=rule.data};
						conditions.Add(f);
					}
				}
			}
		}

		static JavaScriptSerializer _static_json_serializer = new JavaScriptSerializer();
	}


	public class
	Spec {
		/// <summary>
		/// Both constructors set for_select, while for_condition is an optional override for where
		/// clauses.
		/// </summary>
		public class
		Expression {
			public Func<IDialect, string> for_select;
			public Func<IDialect, string> for_condition;
			public Func<IDialect, string> for_order;

			public Expression(string expression){
				for_select=d=>expression;
			}
			public Expression(Func<IDialect, string> fexpression){
				for_select=fexpression;
			}

			/// <summary>
			/// Conditions use for_condition when set and otherwise reuse the select expression.
			/// </summary>
			public Func<IDialect, string> safe_for_condition { get { return for_condition != null ? for_condition : for_select; } }
		}
		public class
		Refers_to_table_aliases {
			public string[] for_condition;
			public string[] for_order;

			/// <summary>
			/// Only the condition list is filled; necessary_to_count_total checks it to decide
			/// whether a table must be joined into the count query.
			/// </summary>
			public Refers_to_table_aliases(string table_alias) {
				this.for_condition=new[]{ table_alias };
			}
		}
		public class
		Field {
			public string alias;
			public Expression expression;
			public Refers_to_table_aliases refers_to_table_aliases;
		}
		public class
		From_table {
			public string alias;
			public string table_name;
			/// <summary>
			/// Tables with this flag are always joined into the count query, and the others only
			/// when a filter refers to them.
			/// </summary>
			public bool necessary_for_counting;
			public string joined_field_name;
			public join type_of_join;
			public string join_with_table_alias;
			public string join_with_table_field_name;
			public enum	join { inner, left }
		}


		public bool
		necessary_to_count_total(string table_alias, Args parameters){
			if (parameters.conditions!=null) foreach (var cond in parameters.conditions){
				var fld=field_by_alias(cond.field_alias);
				if (fld==null) throw new Exception("can not find field spec by alias "+cond.field_alias);
				if (fld.refers_to_table_aliases!=null && fld.refers_to_table_aliases.for_condition!=null){
					if (fld.refers_to_table_aliases.for_condition.Contains(table_alias)){
						return true;
					}
				}
			}
			return false;
		}

		public Field
		field_by_alias(string field_alias){
			// Returns the first field with this alias, or null.
			return fields.FirstOrDefault(f=>f.alias==field_alias);
		}

		public List<Field> fields=new List<Field>();
		public List<From_table> from_tables=new List<From_table>();

		public string default_order;


		//----- field
		public static Field
		field_table(string alias, string table_alias){
			return alias_table_field(alias,table_alias,alias);
		}
		public static Field
		alias_table_field(string alias, string table_alias, string field_name){
			var e=string.Format("{0}.{1}",table_alias,field_name);
			return alias_table_expr(alias,table_alias,e);
		}

		public static Field
		alias_table_expr(string alias, string table_alias, Func<IDialect, string> fexpression, string for_condition=null){
			var o=new Field();
			o.alias=alias;
			o.expression=new Expression(fexpression);
			// A given for_condition replaces the select expression in where clauses with fixed
			// text.
			if (for_condition!=null) o.expression.for_condition=d=>for_condition;
			o.refers_to_table_aliases=new Refers_to_table_aliases(table_alias);
			return o;
		}

		public static Field
		alias_table_expr(string alias, string table_alias, string expression){
			return alias_table_expr(alias, table_alias, d=>expression);
		}

		//----- table
		public static From_table
		from(string alias, string table_name){
			// Base table: the join type stays at its default, inner, and no join columns are set,
			// because the first table is written without an on clause.
			return new From_table{alias=alias, table_name=table_name, necessary_for_counting=true};
		}
		public static From_table
		left_join(string alias, string table_name, string on_field_name, string join_with_alias, string join_with_field_name=null){
			// The column on the other table defaults to the same name.
			if (join_with_field_name==null) join_with_field_name=on_field_name;
			// necessary_for_counting is false, so this left-joined table stays out of the count
			// query unless a filter refers to it.
			return new From_table{alias=alias, table_name=table_name, necessary_for_counting=false, type_of_join=From_table.join.left, joined_field_name=on_field_name, join_with_table_alias=join_with_alias, join_with_table_field_name=join_with_field_name};
		}
	}

	public class
	LazySpec {
		Func<Spec> create;
		Action<Spec> init;
		Spec _spec=null;

		public LazySpec(Func<Spec> create) {
			this.create=create;
		}
		public LazySpec(Action<Spec> init) {
			this.init=init;
		}
		public Spec spec(){
			if (_spec==null){
				if (create!=null){
					_spec=create();
				}else{
					var o=new Spec();
					init(o);
					_spec=o;
				}
			}
			return _spec;
		}
	}

}

namespace valvinia.bend.jqgrid.mdb {
	public class Query_builder : IQuery_builder {
		public string rdbms(){ return "mdb";}

		public void
		append_from_where_to_select_total(IDialect d, StringBuilder sb, Spec spec, Args parameters, string whereTxt=null){
			// The count query joins only the required tables, while the row query joins all of
			// them.
			var ftables=spec.from_tables.Where(ft=>ft.necessary_for_counting || spec.necessary_to_count_total(ft.alias,parameters)).ToList();
			append_from_where(d, sb, spec, parameters, ftables, whereTxt);
		}
		public void
		append_from_where_to_select_rows(IDialect d, StringBuilder sb, Spec spec, Args parameters, string whereTxt=null){
			append_from_where(d, sb, spec, parameters, spec.from_tables, whereTxt);
		}

		public void 
		append_from_where(IDialect d, StringBuilder sb, Spec spec, Args parameters, List<Spec.From_table> from, string whereTxt=null){
			append_from(sb, from);
			// "where 1=1" lets every condition begin with " and "; a custom whereTxt replaces it
			// and must accept the appended " and " terms.
			if (whereTxt==null){
				sb.AppendLine("where 1=1 ");
			}else{
				sb.AppendLine(whereTxt);
			}
			append_conditions(d, sb, spec, parameters);
		}

		public void
		append_from(StringBuilder sb, List<Spec.From_table> from){
			// Nests joins in parentheses: n tables get n-2 opening parens, and each joined table
			// but the last closes one. With 3 tables this gives "(A as a", then "inner join B as b
			// on b.x=a.y)", then "left join C as c on …".
			if (2 < from.Count) sb.Append(new string('(',from.Count-2));
			var first=0;
			foreach (var ft in from){
				if (first!=0){
					switch (ft.type_of_join){
						case Spec.From_table.join.inner: sb.Append("inner "); break;
						case Spec.From_table.join.left: sb.Append("left "); break;
					}
					sb.Append("join ");
				}
				sb.Append(ft.table_name+" as "+ft.alias);
				// The first table gets no join keyword and no on clause.
				if (first!=0) sb.Append(" on "+ft.alias+"."+ft.joined_field_name+"="+ft.join_with_table_alias+"."+ft.join_with_table_field_name);
				first++;
				sb.AppendLine((1==first || from.Count==first)?"":")");
			}
		}

		public void 
		append_conditions(IDialect d, StringBuilder sb, Spec spec, Args parameters){
			if (parameters != null && parameters.conditions!=null){
				foreach (var cond in parameters.conditions){
					var fld=spec.field_by_alias(cond.field_alias);
					sb.Append(" and ");
					var fexpr=fld.expression.safe_for_condition(d);
					switch (cond.type_of_condition){
						case Args.FieldCondition.condition.start_with:
							// start_with becomes a LIKE against a parameter named after the field
							// alias, and any other type uses equality.
							sb.AppendLine("(("+fexpr+") like @"+cond.field_alias+")");
						break;
						default:
							sb.AppendLine("(("+fexpr+")=@"+cond.field_alias+")");
						break;
					}
				}
			}
		}
	}
}
namespace valvinia.bend.jqgrid.pg {
	/// <summary>
	/// Same from and where logic as the mdb builder; only the placeholder names differ.
	/// </summary>
	public class Query_builder : IQuery_builder {
		public string rdbms(){ return "pg";}

		public void
		append_from_where_to_select_total(IDialect d, StringBuilder sb, Spec spec, Args parameters, string whereTxt=null){
			var ftables=spec.from_tables.Where(ft=>ft.necessary_for_counting || spec.necessary_to_count_total(ft.alias,parameters)).ToList();
			append_from_where(d, sb, spec, parameters, ftables, whereTxt);
		}
		public void
		append_from_where_to_select_rows(IDialect d, StringBuilder sb, Spec spec, Args parameters, string whereTxt=null){
			append_from_where(d, sb, spec, parameters, spec.from_tables, whereTxt);
		}

		public void 
		append_from_where(IDialect d, StringBuilder sb, Spec spec, Args parameters, List<Spec.From_table> from, string whereTxt=null){
			append_from(sb, from);
			if (whereTxt==null){
				sb.AppendLine("where 1=1 ");
			}else{
				sb.AppendLine(whereTxt);
			}
			append_conditions(d, sb, spec, parameters);
		}

		public void
		append_from(StringBuilder sb, List<Spec.From_table> from){
			if (2 < from.Count) sb.Append(new string('(',from.Count-2));
			var first=0;
			foreach (var ft in from){
				if (first!=0){
					switch (ft.type_of_join){
						case Spec.From_table.join.inner: sb.Append("inner "); break;
						case Spec.From_table.join.left: sb.Append("left "); break;
					}
					sb.Append("join ");
				}
				sb.Append(ft.table_name+" as "+ft.alias);
				if (first!=0) sb.Append(" on "+ft.alias+"."+ft.joined_field_name+"="+ft.join_with_table_alias+"."+ft.join_with_table_field_name);
				first++;
				sb.AppendLine((1==first || from.Count==first)?"":")");
			}
		}

		public void 
		append_conditions(IDialect d, StringBuilder sb, Spec spec, Args parameters){
			if (parameters != null && parameters.conditions!=null){
				var i=0;
				foreach (var cond in parameters.conditions){
					var fld=spec.field_by_alias(cond.field_alias);
					sb.Append(" and ");
					var fexpr=fld.expression.safe_for_condition(d);
					switch (cond.type_of_condition){
						case Args.FieldCondition.condition.start_with:
							// @par{i} follows condition order and matches the names built by
							// fill_query_parameters.
							sb.AppendLine($"(({fexpr}) like @par{i})");
						break;
						default:
							sb.AppendLine($"(({fexpr})=@par{i})");
						break;
					}
					i++;
				}
			}
		}
	}
}
