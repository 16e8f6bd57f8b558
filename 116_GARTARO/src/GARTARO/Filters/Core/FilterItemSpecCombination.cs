using System;
using System.Collections;
using System.Data;
using OBVEVO.Common.CS.DataMap;
using System.Text;
using System.Runtime.Serialization;

namespace GARTARO.Filters.Core
{
	/// <summary>
	/// Описывает специфику комбинированного аттрибута
	/// </summary>
	[Serializable]
	public class SFISpecCombination : FilterItemSpec
	{
		/// <summary>
		/// Перечень включенных аттрибутов
		/// </summary>
		public FFilterItemSpec[] spec_list;
		//название аттрибута
		private string _Title;
		//создание ориентированный интерфейс
		public override IFieldValueEditor CreateEditor(object home)
		{
			return new Core.Controls.EditStringValue();
		}
		//нет специфики таблиц
		public override void GetMandatoryTables(Hashtable TableNames)
		{
		}
		//название аттрибута
		public override string Title 
		{
			get
			{
				return _Title;
			}
		}
		//Конструктор для произвольного числа включаемых аттрибутов
		public SFISpecCombination(FilterItemsSpecs specs, string _Title, FFilterItemSpec[] spec)
			:base(specs)
		{
			this.spec_list=spec;
			this._Title = _Title;
		}
		//Конструктор для двух включаемых аттрибутов
		public SFISpecCombination(FilterItemsSpecs specs, string _Title, FFilterItemSpec s1, FFilterItemSpec s2)
			:base(specs)
		{
			this.spec_list = new FFilterItemSpec[]{s1, s2};
			this._Title = _Title;
		}
		//создание аттрибута
		public override IFilterItem CreateField()
		{
			return new FilterItemCombination(this);
		}
		#region serialization to memory
		/// <summary>
		/// Дополнительное описание для сериализации.
		/// </summary>
		/// <param name="info"></param>
		/// <param name="context"></param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context) {
			base.GetObjectData(info,context);
			info.AddValue("_Title",_Title);
			info.AddValue("_spec_list", spec_list);
		}
		/// <summary>
		/// В этом конструкторе производится десериализация ранее сериализованного объекта.
		/// </summary>
		protected SFISpecCombination(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			_Title = info.GetString("_Title");
			spec_list = (FFilterItemSpec[])info.GetValue("_spec_list",typeof(FFilterItemSpec[]));
		}	
		#endregion
	}

	/// <summary>
	/// Реализует комбинированный фильтр-аттрибут
	/// </summary>
	[Serializable]
	public class FilterItemCombination : CustomFilterItem, IStringFilter
	{
		//специфика
		private SFISpecCombination FieldSpec;
		//специфика
		public override FilterItemSpec Specification
		{
			get
			{
				return FieldSpec;
			}
		}

		//правило сравнения для текстового фильтра IStringFilter
		CompareStringVariants _CompareStringVariant = CompareStringVariants.StartWith;
		/// <summary>
		/// Возвращает или задает правило сравнения для текстового фильтра
		/// </summary>
		public CompareStringVariants CompareStringVariant
		{
			get
			{
				return _CompareStringVariant;
			}
			set
			{
				_CompareStringVariant = value;
			}
		}
		//значение для сравнения для текстового фильтра IStringFilter
		string _ValueToCompareWith = "";
		/// <summary>
		/// Возвращает или задает значение для сравнения
		/// </summary>
		public string ValueToCompareWith
		{
			get
			{
				return _ValueToCompareWith;
			}
			set
			{
				_ValueToCompareWith = value;
			}
		}
		/// <summary>
		/// Дополняет текст  текстом условий фильтра
		/// </summary>
		/// <param name="text">текст</param>
		public override void PrepareDescription(StringBuilder text)
		{
			text.AppendFormat(OBVEVO.Common.CS.DataMap.CompareVariant.GetDescription(this.CompareStringVariant),new Object[]{this.ValueToCompareWith});
		}

		private IFilterItem PrepareFilter(FFilterItemSpec spec)
		{
			IStringFilter rez = (IStringFilter)spec.CreateField();
			rez.CompareStringVariant=CompareStringVariant;
			rez.ValueToCompareWith=ValueToCompareWith;
			((CustomFilterItem)rez).IsFilled=IsFilled;
			return (IFilterItem)rez;
		}
		private IFilterItem Filter(OBVEVO.Common.CS.DataMap.ITableD table)
		{
			foreach(FFilterItemSpec spec in FieldSpec.spec_list)
			{
				if(spec.map.Table.LName==table.LName)
					return PrepareFilter(spec);
			}
			return Filter();
		}
		private IFilterItem Filter()
		{
			return PrepareFilter(FieldSpec.spec_list[0]);
		}
		/// <summary>
		/// Дополняет условия запроса, текстом фильтра
		/// </summary>
		/// <param name="parameter_number">номер параметра. (упрощает генерацию sql)</param>
		/// <param name="text">строка (см.описание в AMA.FilterCore) </param>
		/// <param name="table">таблица - главный источник данных, сотавленный в форме INNER JOIN</param>
		/// <param name="table_number">порядковый номер таблицы. Нумерация начинается с 0.</param>
		public override void PrepareWhereCondition(int parameter_number, StringBuilder text, OBVEVO.Common.CS.DataMap.ITableD table, int table_number)
		{
			Filter(table).PrepareWhereCondition(parameter_number, text, table, table_number);
		}
		/// <summary>
		/// Реализует метод, возвращающий массив параметров, реализующих текстовый фильтр.
		/// </summary>
		/// <param name="number">как определено в AMA.FilterCore.IFilterItem.PrepareParameters</param>
		/// <param name="parameters">как определено в AMA.FilterCore.IFilterItem.PrepareParameters</param>
		public override void PrepareParameters(int number, ArrayList parameters)
		{
			foreach(FFilterItemSpec spec in FieldSpec.spec_list)
			{
				PrepareFilter(spec).PrepareParameters(number, parameters);
			}
		}
		/// <summary>
		/// Реализует метод, возвращающий массив параметров, реализующих текстовый фильтр.
		/// </summary>
		/// <param name="number">как определено в AMA.FilterCore.IFilterItem.PrepareParameters</param>
		/// <param name="parameters">как определено в AMA.FilterCore.IFilterItem.PrepareParameters</param>
		public override void PrepareParameters(int number, Hashtable parameters)
		{
			foreach(FFilterItemSpec spec in FieldSpec.spec_list)
			{
				PrepareFilter(spec).PrepareParameters(number,parameters);
			}
		}
		public override string Title
		{
			get
			{
				return FieldSpec.Title;
			}
			set
			{
				//cannot change
			}
		}
		//нет специфики по таблицам
		public override void GetMandatoryTables(Hashtable TableNames)
		{
		}
		//id
		public override string id
		{
			get
			{
				return Specification.Title;
			}
		}
		//клон
		public override object Clone()
		{
			return new FilterItemCombination(FieldSpec)
			{
				IsFilled = IsFilled,
				CompareStringVariant = CompareStringVariant,
				ValueToCompareWith = ValueToCompareWith
			};
		}
		/// <summary>
		/// конструктор
		/// </summary>
		/// <param name="FieldSpec">спецификация аттрибута</param>
		public FilterItemCombination(SFISpecCombination FieldSpec)
		{
			this.FieldSpec = FieldSpec;
		}
		#region serialization
		/// <summary>
		/// Дополнительное описание для сериализации.
		/// </summary>
		/// <param name="info"></param>
		/// <param name="context"></param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context) {
			base.GetObjectData(info,context);
			info.AddValue("FieldSpec",FieldSpec);
			info.AddValue("_CompareStringVariant",_CompareStringVariant);
			info.AddValue("_ValueToCompareWith",_ValueToCompareWith);
		}
		/// <summary>
		/// В этом конструкторе производится десериализация ранее сериализованного объекта.
		/// </summary>
		protected FilterItemCombination(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			FieldSpec = (SFISpecCombination)info.GetValue("FieldSpec",typeof(SFISpecCombination));
			_CompareStringVariant =
				(CompareStringVariants)Enum.Parse(typeof(CompareStringVariants),info.GetString("_CompareStringVariant"));
			_ValueToCompareWith = info.GetString("_ValueToCompareWith");
		}
		#endregion
	}
}
