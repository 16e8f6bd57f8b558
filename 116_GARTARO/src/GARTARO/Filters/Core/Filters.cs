/*
 * Builds the filter model for database queries. FilterItemsSpecs holds, for one table, a chain of
 * field specs, a chain of sub-filters and a name-ordered chain of sub-class specs, each linked
 * through fields of the nodes themselves. Fill walks that graph and writes an indented flat list
 * of nodes to an IFilterSpecificatorList, tagging each field node with its spec, the wrapper built
 * for its sub-filter path and a slash-separated id. Field specs (numeric, string, multi-column
 * string) create filter items that emit a WHERE fragment, matching SQL parameters and a
 * description for the chosen compare variant. NamedCustomDBFilter adds a name to a filter, and
 * FilterList keeps named filters by key and raises ListChanged on Add and Remove.
 */
using System;
using System.Collections;
using OBVEVO.Common.CS;
using OBVEVO.Common.CS.DataMap;
using System.Runtime.Serialization;
using System.Data;
using System.Data.SqlTypes;
using System.Data.SqlClient;
using System.Text;

namespace GARTARO.Filters.Core
{

	/// <summary>
	/// One node of the specification graph: its own field specs, its sub-filters, and child nodes
	/// for sub-classes that point back to it through Parent.
	/// </summary>
	[Serializable]
	public class FilterItemsSpecs : IEnumerable
	{
		private ITableD _Table;
		private FilterItemsSpecs _parent;
		/// <summary>
		/// Head and tail of the field-spec chain linked through FilterItemSpec._next; keeping the
		/// tail makes Add a constant-time append.
		/// </summary>
		private FilterItemSpec _first;
		private FilterItemSpec _last;

		/// <summary>
		/// Head and tail of the sub-filter chain; SubFilter nodes are linked through their
		/// parentSpecs field.
		/// </summary>
		private SubFilter _first_subfilter;
		private SubFilter _last_subfilter;

		private string _SubClassName;
		/// <summary>
		/// Head of this node's child chain; children link through their own _next_child, kept by
		/// _Add in descending SubClassName order.
		/// </summary>
		private FilterItemsSpecs _first_subclass_filter;
		internal FilterItemsSpecs _next_child;
		public ITableD Table
		{
			get { return _Table; }
		}
		/// <summary>
		/// Looks only at field specs, so a node that has only sub-filters or sub-class children
		/// still reports empty.
		/// </summary>
		public bool Empty()
		{
			return _first == null;
		}
		/// <summary>
		/// Pushes this node onto the front of the parent's child chain, then moves it back past
		/// every leading child whose name compares greater. Example: children "C","A" and new "B":
		/// after the push the chain is B,C,A; "C" &gt; "B" so it becomes C,B,A; "A" is not greater,
		/// so it stops. A chain that is already descending therefore stays descending.
		/// </summary>
		private void _Add(FilterItemsSpecs spec)
		{
			_parent = spec;
			_next_child = spec._first_subclass_filter;
			spec._first_subclass_filter = this;

			FilterItemsSpecs cur = _next_child;
			if (cur != null && cur.SubClassName.CompareTo(SubClassName) > 0)
			{
				_next_child = cur._next_child;
				spec._first_subclass_filter = cur;
				cur._next_child = this;
				FilterItemsSpecs _cur_prev = cur;
				cur = _next_child;
				while (cur != null && cur.SubClassName.CompareTo(SubClassName) > 0)
				{
					_next_child = cur._next_child;
					_cur_prev._next_child = cur;
					cur._next_child = this;
					_cur_prev = cur;
					cur = _next_child;
				}
			}
		}
		/// <summary>
		/// Root node: no parent, no sub-class name, not placed in any child chain.
		/// </summary>
		public FilterItemsSpecs(ITableD _Table)
		{
			this._Table = _Table;
		}
		/// <summary>
		/// The name is stored before _Add runs because _Add compares it with the siblings' names.
		/// </summary>
		public FilterItemsSpecs(ITableD _Table, FilterItemsSpecs _parent, string _SubClassName)
		{
			this._Table = _Table;
			this._SubClassName = _SubClassName;
			_Add(_parent);
		}
		public FilterItemsSpecs(ITableD _Table, FilterItemsSpecs _parent)
		{
			// With an empty name the node moves past every sibling with a non-empty name, and
			// stays ahead of earlier empty-named siblings, because equal names do not compare
			// greater.
			this._SubClassName = "";
			this._Table = _Table;
			_Add(_parent);
		}

		public string SubClassName
		{
			get { return _SubClassName; }
		}

		public void Add(FilterItemSpec spec)
		{
			if (_first == null)
			{
				_first = spec;
			}
			// Clearing _next makes the appended spec the end of the chain even if it still held a
			// link.
			spec._next = null;
			if (_last != null)
			{
				_last._next = spec;
			}
			_last = spec;
		}
		/// <summary>
		/// Same tail append as Add, for the sub-filter chain linked through parentSpecs.
		/// </summary>
		public void AddSubFilter(SubFilter spec)
		{
			if (_first_subfilter == null)
			{
				_first_subfilter = spec;
			}
			spec.parentSpecs = null;
			if (_last_subfilter != null)
			{
				_last_subfilter.parentSpecs = spec;
			}
			_last_subfilter = spec;
		}
		public FilterItemsSpecs Parent
		{
			get { return _parent; }
		}
		/// <summary>
		/// A new enumerable over the live chain on each call, so children added later are seen by
		/// later loops.
		/// </summary>
		public FilterItemsSpecsChildEnumerable SubClassSpecifiers
		{
			get
			{
				return new FilterItemsSpecsChildEnumerable(_first_subclass_filter);
			}
		}
		public SubFilterEnumerable SubFilters
		{
			get
			{
				return new SubFilterEnumerable(_first_subfilter);
			}
		}
		public IEnumerator GetEnumerator()
		{
			return new FilterItemSpecEnumerator(_first);
		}

		/// <summary>
		/// Lists this node with its sub-classes and sub-filters at indentation 0, then its
		/// ancestors.
		/// </summary>
		public void Fill(IFilterSpecificatorList list)
		{
			if (this == null) throw new Exception("спецификатор фильтра пустой!!!");
			_subFilter(list, 0, this, null, true, "");
			// Ancestors are listed with real=false, so their own sub-class children are not
			// repeated but their fields and sub-filters are.
			__fillParentNodes(this.Parent, list);
		}

		/// <summary>
		/// Walks Parent links up to the root, listing each ancestor at shift 0 with no wrapper and
		/// an empty id prefix.
		/// </summary>
		private void __fillParentNodes(FilterItemsSpecs cur, IFilterSpecificatorList list)
		{
			for (; cur != null; cur = cur.Parent)
			{
				_subFilter(list, 0, cur, null, false, "");
			}

		}


		/// <summary>
		/// Each child gets an unindented header node with its sub-class name and no tag, and its
		/// content is listed two shift steps deeper with real=true, so its own children are listed
		/// too.
		/// </summary>
		void __fillSubClassSpecificators(IFilterSpecificatorList list, int shift, FilterItemsSpecs spec, IWrapper parent, string lastsubname)
		{
			foreach (FilterItemsSpecs s in spec.SubClassSpecifiers)
			{

				list.AddSpecNode(s.SubClassName, null);
				_subFilter(list, shift + 2, s, parent, true, lastsubname);

			}
		}

		/// <summary>
		/// For each sub-filter, lists its spec under a wrapper composed from the sub-filter and the
		/// enclosing wrapper, extending the id prefix with the sub-filter name.
		/// </summary>
		void __fillSubFilterSpecificators(IFilterSpecificatorList list, int shift, FilterItemsSpecs spec, IWrapper parent, bool real, string lastsubname)
		{
			// One shift step is four spaces; shift 2 gives eight.
			string s = new string(' ', shift * 4);
			foreach (SubFilter sf in spec.SubFilters)
			{
				int newshift = shift;
				// A sub-filter with an empty name gets no header and keeps the current
				// indentation.
				if (sf.SubfilterName.Length != 0)
				{
					list.AddSpecNode(s + sf.SubfilterName, null);
					newshift += 2;
				}
				IWrapper wrap = WrapperComposition.SafeCreate(sf, parent);
				// Example: prefix "Orders/" and sub-filter "Lines" give "Orders/Lines/"; with an
				// empty prefix it is just "Lines/".
				string ln = lastsubname.Length == 0 ? sf.SubfilterName + "/" : lastsubname + sf.SubfilterName + "/";
				FilterItemsSpecs sfspec = sf.Filters;
				if (sfspec == null)
				{
					throw new Exception(string.Format("спецификатор подфильтра \"{0}\" пустой!!!", sf.SubfilterName));
				}

				_subFilter(list, newshift, sfspec, wrap, real, ln);

				//заполним родительские фильтры, начиная от родителя
				for (FilterItemsSpecs cur = sfspec.Parent; cur != null; cur = cur.Parent)
				{
					// Ancestors of the sub-filter's spec share the same wrapper and id prefix and
					// use real=false, so their sub-class children are skipped.
					_subFilter(list, newshift, cur, wrap, false, ln);
				}
			}
		}

		/// <summary>
		/// Adds one indented node for a field spec; its id is the sub-filter path plus the title,
		/// e.g. "Orders/Lines/" and "Amount" give "Orders/Lines/Amount".
		/// </summary>
		void __fillFieldSpecificator(IFilterSpecificatorList list, int shift, FilterItemSpec spec, IWrapper parent, bool real, string lastsubname)
		{
			string s = new string(' ', shift * 4);
			string id = lastsubname.Length == 0 ? spec.Title : lastsubname + spec.Title;
			list.AddSpecNode(s + spec.Title, new NodeTag(spec, parent, id));
		}

		/// <summary>
		/// Lists the node's field specs in the order they were appended.
		/// </summary>
		void __fillSpecificatorFlatList(FilterItemsSpecs spec, IFilterSpecificatorList list, int shift, IWrapper parent, bool real, string lastsubname)
		{
			if (spec == null) throw new Exception("спецификатор фильтра пустой!!!");
			foreach (FilterItemSpec item in spec)
			{
				__fillFieldSpecificator(list, shift, (FilterItemSpec)item, parent, real, lastsubname);
			}
		}
		/// <summary>
		/// Order of the output: field specs first, then sub-class children (only when real), then
		/// sub-filters.
		/// </summary>
		void _subFilter(IFilterSpecificatorList list, int shift, FilterItemsSpecs specs, IWrapper parent, bool real, string lastsubname)
		{
			if (specs == null) throw new Exception("спецификатор фильтра пустой!!!");
			__fillSpecificatorFlatList(specs, list, shift, parent, real, lastsubname);
			if (real)
				__fillSubClassSpecificators(list, shift, specs, parent, lastsubname);
			__fillSubFilterSpecificators(list, shift, specs, parent, real, lastsubname);
		}

		/// <summary>
		/// Each field is stored under its own name; the serialization constructor below reads the
		/// same keys, so the two must change together.
		/// </summary>
		public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			info.AddValue("_Table", _Table);
			info.AddValue("_parent", _parent);
			info.AddValue("_first", _first);
			info.AddValue("_last", _last);
			info.AddValue("_first_subfilter", _first_subfilter);
			info.AddValue("_last_subfilter", _last_subfilter);
			info.AddValue("_SubClassName", _SubClassName);
			info.AddValue("_first_subclass_filter", _first_subclass_filter);
			info.AddValue("_next_child", _next_child);
		}

		protected FilterItemsSpecs(SerializationInfo info, StreamingContext context)
		{
			_Table = (ITableD)info.GetValue("_Table", typeof(ITableD));
			_parent = (FilterItemsSpecs)info.GetValue("_parent", typeof(FilterItemsSpecs));

			_first = (FilterItemSpec)info.GetValue("_first", typeof(FilterItemSpec));
			_last = (FilterItemSpec)info.GetValue("_last", typeof(FilterItemSpec));
			_first_subfilter = (SubFilter)info.GetValue("_first_subfilter", typeof(SubFilter));
			_last_subfilter = (SubFilter)info.GetValue("_last_subfilter", typeof(SubFilter));
			_SubClassName = info.GetString("_SubClassName");
			_first_subclass_filter = (FilterItemsSpecs)info.GetValue("_first_subclass_filter", typeof(FilterItemsSpecs));
			_next_child = (FilterItemsSpecs)info.GetValue("_next_child", typeof(FilterItemsSpecs));
		}
	}

	/// <summary>
	/// Enumerable over a sub-class child chain starting at a given node.
	/// </summary>
	public class FilterItemsSpecsChildEnumerable : IEnumerable
	{
		FilterItemsSpecs first;
		public FilterItemsSpecsChildEnumerable(FilterItemsSpecs _first)
		{
			first = _first;
		}
		public IEnumerator GetEnumerator()
		{
			return new FilterItemsSpecsChildEnumerator(first);
		}
	}
	/// <summary>
	/// Walks the sibling chain through _next_child.
	/// </summary>
	public class FilterItemsSpecsChildEnumerator : IEnumerator
	{
		FilterItemsSpecs first;
		FilterItemsSpecs cur;
		public FilterItemsSpecsChildEnumerator(FilterItemsSpecs _first)
		{
			first = _first; cur = null;
		}
		public object Current
		{
			get { return cur; }
		}
		public void Reset()
		{
			cur = null;
		}
		public bool MoveNext()
		{
			// cur == null marks the position before the first child, which is also where Reset
			// returns.
			cur = cur == null ? first : (FilterItemsSpecs)(cur._next_child);
			return cur != null;
		}
	}

	/// <summary>
	/// A CustomDBFilter with a display name, which ToString returns.
	/// </summary>
	[Serializable]
	public class NamedCustomDBFilter : CustomDBFilter
	{
		//название фильтра
		public string Name = string.Empty;

		public NamedCustomDBFilter(FilterItemsSpecs _FieldSpecificators)
			: base(_FieldSpecificators)
		{

		}
		public NamedCustomDBFilter(FilterItemsSpecs _FieldSpecificators, string name)
			: base(_FieldSpecificators)
		{
			Name = name;
		}
		/// <summary>
		/// Takes only the field specificators of the given filter, not its field filters; Name
		/// stays empty.
		/// </summary>
		public NamedCustomDBFilter(CustomDBFilter customDBFilter) : base(customDBFilter.FieldSpecificators)
		{
		}
		public NamedCustomDBFilter(CustomDBFilter customDBFilter, string name) : base(customDBFilter.FieldSpecificators)
		{
			Name = name;
		}
		public NamedCustomDBFilter(CustomDBFilter customDBFilter, ArrayList fieldFilters, string name)
			: base(customDBFilter.FieldSpecificators)
		{
			FieldFilters = fieldFilters;
			Name = name;
		}
		public NamedCustomDBFilter(FilterItemsSpecs specs, ArrayList fieldFilters, string name)
			: base(specs)
		{
			FieldFilters = fieldFilters;
			Name = name;
		}
		/// <summary>
		/// Copy constructor: each field filter is cloned, so editing the copy's items leaves the
		/// source untouched.
		/// </summary>
		public NamedCustomDBFilter(NamedCustomDBFilter namedcustomDBFilter) : base(namedcustomDBFilter.FieldSpecificators)
		{
			ArrayList _FieldFilters = new ArrayList();
			foreach (CustomFilterItem item in namedcustomDBFilter.FieldFilters)
			{
				_FieldFilters.Add(item.Clone());
			}
			FieldFilters = _FieldFilters;
			Name = namedcustomDBFilter.Name;
		}
		/// <summary>
		/// The result uses filter1's specificators and holds filter1's field filters followed by
		/// filter2's; the items are added as they are, not cloned.
		/// </summary>
		public static NamedCustomDBFilter MergeFilters(CustomDBFilter filter1, CustomDBFilter filter2, string name)
		{
			NamedCustomDBFilter _temp_result = new NamedCustomDBFilter(filter1, name);
			_temp_result.FieldFilters.AddRange(filter1.FieldFilters);
			_temp_result.FieldFilters.AddRange(filter2.FieldFilters);
			return _temp_result;
		}
		public override string ToString()
		{
			return Name;
		}
		/// <summary>
		/// Names are compared only when filter1 is not null and the base comparison returned true;
		/// otherwise the base result is returned as is.
		/// </summary>
		public static bool CompareFilters(NamedCustomDBFilter filter1, NamedCustomDBFilter filter2)
		{

			bool result = CustomDBFilter.CompareFilters(filter1, filter2);
			if (filter1 != null && result)
			{
				result = (filter1.Name == filter2.Name);
			}
			return result;
		}
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("Name", Name);
		}
		protected NamedCustomDBFilter(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			Name = info.GetString("Name");
		}
	}

	/// <summary>
	/// Tag attached to a field node by Fill: the spec, the wrapper for its sub-filter path (null at
	/// top level) and its path id.
	/// </summary>
	public class NodeTag
	{
		public FilterItemSpec ItemSpec;
		public IWrapper wrapper;
		public string id = "";
		public NodeTag(FilterItemSpec ItemSpec, IWrapper wrapper, string id)
		{
			this.ItemSpec = ItemSpec;
			this.wrapper = wrapper;
			this.id = id;
		}
	}

	/// <summary>
	/// Spec for a numeric field; SubFormat says whether the value is edited as integer, decimal or
	/// currency.
	/// </summary>
	[Serializable]
	public class NFISpec : FFilterItemSpec
	{
		public enum NFISubFormat
		{
			Integer,
			Decimal,
			Currency
		}

		NFISubFormat _SubFormat;
		public NFISubFormat SubFormat
		{
			get { return _SubFormat; }
		}
		public NFISpec(FilterItemsSpecs specs, UFieldD map, string _Title, NFISubFormat subformat)
			: base(specs, map, _Title)
		{
			_SubFormat = subformat;
		}

		/// <summary>
		/// True for BigInt, Decimal, Float, Int, Money, SmallInt and TinyInt; any other SqlDbType,
		/// such as Real or SmallMoney, returns false.
		/// </summary>
		bool isNumber(SqlDbType sqldbmap)
		{
			switch (sqldbmap)
			{
				case SqlDbType.BigInt:
				case SqlDbType.Decimal:
				case SqlDbType.Float:
				case SqlDbType.Int:
				case SqlDbType.Money:
				case SqlDbType.SmallInt:
				case SqlDbType.TinyInt:
					return true;
			}
			return false;
		}
		/// <summary>
		/// Filled filter with default compare variant and zero compare values.
		/// </summary>
		public override IFilterItem CreateField() { return new NumberFieldFilter(this, true); }

		public NumberFieldFilter CreateField(CompareNumberVariants compare, decimal val, bool isfilled)
		{

			NumberFieldFilter _returnvalue = new NumberFieldFilter(this, isfilled);
			_returnvalue.CompareNumberVariant = compare;
			_returnvalue.ValueToCompareWith = val;
			return _returnvalue;

		}

		/// <summary>
		/// Sets Separator on this spec itself before building the filter, so the value stays on the
		/// spec after the call.
		/// </summary>
		public NumberFieldFilter CreateField(CompareNumberVariants compare, decimal val, bool isfilled, string separator)
		{
			Separator = separator;
			NumberFieldFilter _returnvalue = new NumberFieldFilter(this, isfilled);
			_returnvalue.CompareNumberVariant = compare;
			_returnvalue.ValueToCompareWith = val;
			return _returnvalue;
		}
		public override IFieldValueEditor CreateEditor(object home) { return new GARTARO.Filters.Core.Controls.EditNumberValue(); }
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			// SubFormat is stored by name and parsed back with Enum.Parse, so renaming an enum
			// member breaks reading earlier data.
			info.AddValue("_SubFormat", _SubFormat.ToString());
		}
		protected NFISpec(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			_SubFormat = (NFISubFormat)Enum.Parse(typeof(NFISubFormat), info.GetString("_SubFormat"));
		}




	}

	/// <summary>
	/// Filter item comparing a numeric column with one value, or two for Interval.
	/// </summary>
	[Serializable]
	public class NumberFieldFilter : FieldFilter
	{
		protected NFISpec FieldSpec;
		public CompareNumberVariants CompareNumberVariant;
		public decimal ValueToCompareWith;
		public decimal Value2ToCompareWith;

		public override FilterItemSpec Specification { get { return FieldSpec; } }
		public NumberFieldFilter(NFISpec FieldSpec, bool isfilled)
		{
			this.FieldSpec = FieldSpec;
			IsFilled = isfilled;
		}

		/// <summary>
		/// The variant's description template gets {0} = first value and {1} = second value,
		/// formatted by decimal.ToString.
		/// </summary>
		public override void PrepareDescription(StringBuilder text)
		{
			string val = ValueToCompareWith.ToString();
			string val2 = Value2ToCompareWith.ToString();
			text.AppendFormat(CompareVariant.GetDescription(CompareNumberVariant), val, val2);
		}

		/// <summary>
		/// The variant's WHERE template gets {0} = table.column, {1} = parameter name + number +
		/// "1" and {2} = the same with "2"; e.g. parameter name "p" and number 3 give p31 and p32.
		/// </summary>
		public override void PrepareWhereCondition(int number, StringBuilder text, ITableD table, int table_number)
		{
			text.AppendFormat(CompareVariant.GetWhereCondition(CompareNumberVariant), FieldSpec.GetTableName(table_number) + "." + FieldSpec.FieldName, FieldSpec.ParamName + number.ToString() + "1", FieldSpec.ParamName + number.ToString() + "2");
		}
		/// <summary>
		/// Names must match those in PrepareWhereCondition; the second parameter is added only for
		/// Interval, and both take the column's SqlDbType from the spec's map.
		/// </summary>
		public override void PrepareParameters(int number, ArrayList parameters)
		{
			parameters.Add(new SqlParameter { ParameterName = FieldSpec.ParamName + number.ToString() + "1", SqlValue = ValueToCompareWith, Value = ValueToCompareWith, SqlDbType = FieldSpec.map.DbType });
			if (CompareNumberVariant == CompareNumberVariants.Interval)
			{
				parameters.Add(new SqlParameter { ParameterName = FieldSpec.ParamName + number.ToString() + "2", SqlValue = Value2ToCompareWith, Value = Value2ToCompareWith, SqlDbType = FieldSpec.map.DbType });
			}
		}

		/// <summary>
		/// Same names as the SqlParameter overload; Hashtable.Add throws if a key is already
		/// present, so each filter needs its own number.
		/// </summary>
		public override void PrepareParameters(int number, Hashtable parameters)
		{
			parameters.Add(FieldSpec.ParamName + number.ToString() + "1", ValueToCompareWith);
			if (CompareNumberVariant == CompareNumberVariants.Interval)
			{
				parameters.Add(FieldSpec.ParamName + number.ToString() + "2", Value2ToCompareWith);
			}
		}
		/// <summary>
		/// The copy shares the spec and copies the variant and both values.
		/// </summary>
		public override object Clone()
		{
			NumberFieldFilter item = new NumberFieldFilter(FieldSpec, IsFilled);
			item.CompareNumberVariant = CompareNumberVariant;
			item.ValueToCompareWith = ValueToCompareWith;
			item.Value2ToCompareWith = Value2ToCompareWith;
			return item;
		}
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("FieldSpec", FieldSpec);
			info.AddValue("CompareNumberVariant", CompareNumberVariant);
			info.AddValue("ValueToCompareWith", ValueToCompareWith);
			info.AddValue("Value2ToCompareWith", Value2ToCompareWith);
		}
		protected NumberFieldFilter(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			FieldSpec = (NFISpec)info.GetValue("FieldSpec", typeof(NFISpec));
			// The variant is read back by name through GetString and Enum.Parse.
			CompareNumberVariant = (CompareNumberVariants)Enum.Parse(typeof(CompareNumberVariants), info.GetString("CompareNumberVariant"));
			ValueToCompareWith = info.GetDecimal("ValueToCompareWith");
			Value2ToCompareWith = info.GetDecimal("Value2ToCompareWith");
		}

	}




	/// <summary>
	/// Spec for a single string column, creating StringFieldFilter items.
	/// </summary>
	[Serializable]
	public class SFISpec : FFilterItemSpec
	{
		public SFISpec(FilterItemsSpecs specs, UFieldD map, string _Title) : base(specs, map, _Title) { }
		public SFISpec(FilterItemsSpecs specs, UFieldD map, string _Title, string separator)
			: base(specs, map, _Title)
		{
			Separator = separator;
		}

		public override IFilterItem CreateField() { return new StringFieldFilter(this, true); }

		public override IFieldValueEditor CreateEditor(object home) { return new GARTARO.Filters.Core.Controls.EditStringValue(); }

		public StringFieldFilter CreateField(CompareStringVariants compareMode, string valueToCompareWith, bool isfilled)
		{
			StringFieldFilter _returnvalue = new StringFieldFilter(this, isfilled);
			_returnvalue.CompareStringVariant = compareMode;
			_returnvalue.ValueToCompareWith = valueToCompareWith;
			return _returnvalue;
		}

		/// <summary>
		/// Like the three-argument overload, but first sets Separator on this spec.
		/// </summary>
		public StringFieldFilter CreateField(CompareStringVariants compareMode, string valueToCompareWith, bool isfilled, string separator)
		{
			Separator = separator;
			StringFieldFilter _returnvalue = new StringFieldFilter(this, isfilled);
			_returnvalue.CompareStringVariant = compareMode;
			_returnvalue.ValueToCompareWith = valueToCompareWith;
			return _returnvalue;
		}
		protected SFISpec(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{ }
	}
	/// <summary>
	/// Spec for a string match over several columns named in one FieldName, separated by '%'.
	/// </summary>
	[Serializable]
	public class SOrFISpec : FFilterItemSpec
	{
		/// <summary>
		/// Passed to the string editor; true unless set otherwise.
		/// </summary>
		private bool _VisibleCompareVariantEndWith = true;

		public SOrFISpec(FilterItemsSpecs specs, UFieldD map, string _Title) : base(specs, map, _Title) { }

		public SOrFISpec(FilterItemsSpecs specs, UFieldD map, string _Title, string separator)
			: base(specs, map, _Title)
		{
			Separator = separator;
		}

		public bool VisibleCompareVariantEndWith
		{
			get { return _VisibleCompareVariantEndWith; }
			set { _VisibleCompareVariantEndWith = value; }
		}

		public override IFilterItem CreateField() { return new StringOrFieldFilter(this, true); }

		public override IFieldValueEditor CreateEditor(object home)
		{
			return new GARTARO.Filters.Core.Controls.EditStringValue(_VisibleCompareVariantEndWith);
		}

		public StringOrFieldFilter CreateField(CompareStringVariants compareMode, string valueToCompareWith, bool isfilled)
		{
			StringOrFieldFilter _returnvalue = new StringOrFieldFilter(this, isfilled);
			_returnvalue.CompareStringVariant = compareMode;
			_returnvalue.ValueToCompareWith = valueToCompareWith;
			return _returnvalue;
		}

		public StringOrFieldFilter CreateField(CompareStringVariants compareMode, string valueToCompareWith, bool isfilled, string separator)
		{
			Separator = separator;
			StringOrFieldFilter _returnvalue = new StringOrFieldFilter(this, isfilled);
			_returnvalue.CompareStringVariant = compareMode;
			_returnvalue.ValueToCompareWith = valueToCompareWith;
			return _returnvalue;
		}

		protected SOrFISpec(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{ }
	}

	/// <summary>
	/// Filter item comparing one string column, starting with StartWith and an empty value.
	/// </summary>
	[Serializable]
	public class StringFieldFilter : FieldFilter, IStringFilter
	{
		protected CompareStringVariants _CompareStringVariant = CompareStringVariants.StartWith;
		protected string _ValueToCompareWith = string.Empty;

		protected SFISpec FieldSpec;
		public StringFieldFilter(SFISpec FieldSpec, bool isfilled)
		{
			this.FieldSpec = FieldSpec;
			IsFilled = isfilled;
		}

		public CompareStringVariants CompareStringVariant { get { return _CompareStringVariant; } set { _CompareStringVariant = value; } }
		public string ValueToCompareWith { get { return _ValueToCompareWith; } set { _ValueToCompareWith = value; } }
		public override FilterItemSpec Specification { get { return FieldSpec; } }

		public override void PrepareDescription(StringBuilder text)
		{
			text.AppendFormat(CompareVariant.GetDescription(CompareStringVariant), ValueToCompareWith);
		}

		/// <summary>
		/// The template gets {0} = table.column and {1} = parameter name + number; there is one
		/// parameter, with no "1"/"2" suffix.
		/// </summary>
		public override void PrepareWhereCondition(int number, StringBuilder text, ITableD table, int table_number)
		{


			text.AppendFormat(CompareVariant.GetWhereCondition(CompareStringVariant), FieldSpec.GetTableName(table_number) + "." + FieldSpec.FieldName, FieldSpec.ParamName + number.ToString());
		}
		/// <summary>
		/// The value is the variant's parameter template with {0} replaced by ValueToCompareWith,
		/// so the variant decides how the text is wrapped before it is sent.
		/// </summary>
		public override void PrepareParameters(int number, ArrayList parameters)
		{
			string _val = CompareVariant.GetFormatParameterValue(CompareStringVariant);
			_val = string.Format(_val, ValueToCompareWith);

			parameters.Add(new SqlParameter(FieldSpec.ParamName + number.ToString(), _val));
		}
		public override void PrepareParameters(int number, Hashtable parameters)
		{
			string _val = CompareVariant.GetFormatParameterValue(CompareStringVariant);
			_val = string.Format(_val, ValueToCompareWith);

			parameters.Add(FieldSpec.ParamName + number.ToString(), _val);
		}


		public override object Clone()
		{
			StringFieldFilter item = new StringFieldFilter(FieldSpec, IsFilled);
			item.CompareStringVariant = CompareStringVariant;
			item.ValueToCompareWith = ValueToCompareWith;
			return item;
		}


		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("FieldSpec", FieldSpec);
			info.AddValue("_CompareStringVariant", _CompareStringVariant);
			info.AddValue("_ValueToCompareWith", _ValueToCompareWith);
		}
		protected StringFieldFilter(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			FieldSpec = (SFISpec)info.GetValue("FieldSpec", typeof(SFISpec));
			_CompareStringVariant = (CompareStringVariants)Enum.Parse(typeof(CompareStringVariants), info.GetString("_CompareStringVariant"));
			_ValueToCompareWith = info.GetString("_ValueToCompareWith");
		}

	}

	/// <summary>
	/// String filter applied to every column listed in the spec's FieldName, joined with OR.
	/// </summary>
	[Serializable]
	public class StringOrFieldFilter : FieldFilter, IStringFilter
	{
		protected SOrFISpec FieldSpec;

		protected CompareStringVariants _CompareStringVariant;
		protected string _ValueToCompareWith = string.Empty;

		public CompareStringVariants CompareStringVariant { get { return _CompareStringVariant; } set { _CompareStringVariant = value; } }
		public string ValueToCompareWith { get { return _ValueToCompareWith; } set { _ValueToCompareWith = value; } }

		public override FilterItemSpec Specification { get { return FieldSpec; } }

		public StringOrFieldFilter(SOrFISpec FieldSpec, bool isfilled)
		{
			this.FieldSpec = FieldSpec;
			IsFilled = isfilled;
		}
		public override void PrepareDescription(StringBuilder text)
		{
			text.AppendFormat(CompareVariant.GetDescription(CompareStringVariant), ValueToCompareWith);
		}

		/// <summary>
		/// Example: FieldName "A%B" on table T gives "((cond on T.A) OR (cond on T.B))"; with no
		/// '%' there is one group.
		/// </summary>
		public override void PrepareWhereCondition(int number, StringBuilder text, ITableD table, int table_number)
		{

			text.Append("(");

			string[] strings = FieldSpec.FieldName.Split('%');
			foreach (string str in strings)
			{
				text.Append("(");
				text.AppendFormat(CompareVariant.GetWhereCondition(CompareStringVariant), FieldSpec.GetTableName(table_number) + "." + str, FieldSpec.ParamName + number.ToString());
				text.Append(") OR ");
			}
			// Drops the trailing " OR " (four characters) left by the last loop pass.
			text.Remove(text.Length - 4, 4);
			text.Append(")");
		}
		/// <summary>
		/// One parameter serves every column, since each condition uses the same name.
		/// </summary>
		public override void PrepareParameters(int number, ArrayList parameters)
		{
			string _val = CompareVariant.GetFormatParameterValue(CompareStringVariant);
			_val = string.Format(_val, ValueToCompareWith);
			parameters.Add(new SqlParameter(FieldSpec.ParamName + number.ToString(), _val));
		}
		public override void PrepareParameters(int number, Hashtable parameters)
		{
			string _val = CompareVariant.GetFormatParameterValue(CompareStringVariant);
			_val = string.Format(_val, ValueToCompareWith);
			parameters.Add(FieldSpec.ParamName + number.ToString(), _val);
		}
		public override object Clone()
		{
			StringOrFieldFilter item = new StringOrFieldFilter(FieldSpec, IsFilled);
			item.CompareStringVariant = CompareStringVariant;
			item.ValueToCompareWith = ValueToCompareWith;
			return item;
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("FieldSpec", FieldSpec);
			info.AddValue("_CompareStringVariant", _CompareStringVariant);
			info.AddValue("_ValueToCompareWith", _ValueToCompareWith);
		}
		protected StringOrFieldFilter(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			FieldSpec = (SOrFISpec)info.GetValue("FieldSpec", typeof(SOrFISpec));
			_CompareStringVariant = (CompareStringVariants)Enum.Parse(typeof(CompareStringVariants), info.GetString("_CompareStringVariant"));
			_ValueToCompareWith = info.GetString("_ValueToCompareWith");
		}
	}

	/// <summary>
	/// Enumerable over a sub-filter chain starting at a given sub-filter.
	/// </summary>
	public class SubFilterEnumerable : IEnumerable
	{
		private SubFilter first;
		public SubFilterEnumerable(SubFilter _first)
		{
			first = _first;
		}
		public IEnumerator GetEnumerator()
		{
			return new SubFilterEnumerator(first);
		}
	}
	public class SubFilterEnumerator : IEnumerator
	{
		private SubFilter first;
		private SubFilter cur;

		public SubFilterEnumerator(SubFilter _first)
		{
			first = _first; cur = null;
		}
		public object Current
		{
			get { return cur; }
		}
		public void Reset()
		{
			cur = null;
		}
		public bool MoveNext()
		{
			// Follows parentSpecs, the field AddSubFilter uses as the next link.
			cur = cur == null ? first : (SubFilter)cur.parentSpecs;
			return cur != null;
		}
	}

	/// <summary>
	/// Wraps an arbitrary value so it can be cloned and handed to SQL as is.
	/// </summary>
	[Serializable]
	public class CloneableObject : ICloneableSQLType, ICloneable
	{
		private object _clone;
		public CloneableObject(object objectToClone)
		{
			_clone = objectToClone;
		}
		public override string ToString()
		{
			// A null wrapped value makes this throw.
			return _clone.ToString();
		}
		#region ICloneable Members

		/// <summary>
		/// The new wrapper holds the same wrapped object, not a copy of it.
		/// </summary>
		public object Clone()
		{
			return new CloneableObject(_clone);
		}
		#endregion

		#region ICloneableSQLType Members
		public object PrepareSQLData()
		{
			return _clone;
		}
		#endregion
	}



	/// <summary>
	/// Base of every field spec; each instance is also a node of its owner's spec chain.
	/// </summary>
	[Serializable]
	public abstract class FilterItemSpec : ISerializable
	{
		internal FilterItemSpec _next;
		/// <summary>
		/// Construction registers the spec with its owner, so callers must not Add it again; a null
		/// owner throws here.
		/// </summary>
		public FilterItemSpec(FilterItemsSpecs specs)
		{
			specs.Add(this);
		}

		public abstract string Title { get; }

		public abstract IFilterItem CreateField();

		public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			info.AddValue("_next", _next);
		}
		protected FilterItemSpec(SerializationInfo info, StreamingContext context)
		{
			_next = (FilterItemSpec)info.GetValue("_next", typeof(FilterItemSpec));
		}

		public abstract IFieldValueEditor CreateEditor(object home);

		public abstract void GetMandatoryTables(Hashtable TableNames);


	}



	public sealed class FilterListTypeEvent
	{
		public const string Add = "Add";
		public const string Del = "Del";

	}

	public class FilterListEventArgs : EventArgs
	{
		private object _key;
		private string _listtypeEvent;
		public FilterListEventArgs(object key, string listTypeEvent)
		{
			_key = key;
			_listtypeEvent = listTypeEvent;
		}

		public object Key { get { return _key; } }
		public string FilterListTypeEvent { get { return _listtypeEvent; } }
	}

	/// <summary>
	/// Named filters by key, raising ListChanged after Add and Remove.
	/// </summary>
	public class FilterList : System.Collections.DictionaryBase
	{
		public event FilterListEventHandler ListChanged;

		/// <summary>
		/// Setting through the indexer raises no ListChanged event.
		/// </summary>
		public NamedCustomDBFilter this[object key]
		{
			get { return (NamedCustomDBFilter)Dictionary[key]; }
			set { Dictionary[key] = value; }
		}
		public ICollection Keys { get { return Dictionary.Keys; } }
		public ICollection Values { get { return Dictionary.Values; } }

		/// <summary>
		/// A duplicate key throws before the event is raised.
		/// </summary>
		public void Add(object key, NamedCustomDBFilter value)
		{
			Dictionary.Add(key, value);
			OnListChanged(key, FilterListTypeEvent.Add);
		}

		public bool Contains(object key)
		{
			return Dictionary.Contains(key);
		}

		/// <summary>
		/// Raises Del even when the key was not present.
		/// </summary>
		public void Remove(object key)
		{
			Dictionary.Remove(key);
			OnListChanged(key, FilterListTypeEvent.Del);
		}

		private void OnListChanged(object a, string t)
		{
			if (ListChanged != null)
			{
				ListChanged(this, new FilterListEventArgs(a, t));
			}
		}
	}

}
