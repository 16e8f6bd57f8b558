using System;
using System.Collections;
using System.Data;
using OBVEVO.Common.CS.DataMap;
using System.Text;
using OBVEVO.Common.CS;
using System.IO.Compression;
using System.Runtime.Serialization;

namespace GARTARO.Filters.Core
{
	/// <summary>
	/// Дополняет спецификацию фильтра (SFI...) информацией по полю WHERE внешней таблицы, связанной с главным объектом фильтра. 
	/// </summary>
	[Serializable]
	public class SubFilterItemsSpecs
	{
		/// <summary>
		/// части FROM
		/// </summary>
		internal string[] fromPart;
		/// <summary>
		/// название фильтра
		/// </summary>
		internal string subfilterName;
		/// <summary>
		/// родительская спецификация подфильтра
		/// </summary>
		internal SubFilterItemsSpecs parentSpecs;
		/// <summary>
		/// Фильтры
		/// </summary>
		internal FilterItemsSpecs filters; 
		/// <summary>
		/// Возвращает части FROM.
		/// </summary>
		public string[] FromPart
		{
			get
			{
				return fromPart;
			}
		}
		/// <summary>
		/// Возвращает название фильтра
		/// </summary>
		public string SubfilterName
		{
			get
			{
				return subfilterName;
			}
		}
		/// <summary>
		/// Возвращает фильтр.
		/// </summary>
		public FilterItemsSpecs Filters
		{
			get
			{
				return filters;
			}
		}
		/// <summary>
		/// Конструктор.
		/// </summary>
		/// <param name="_SubfilterName">Заголовок, под которым фильтр будет виден в списках аттрибутов фильтра.</param>
		/// <param name="_FromPart">Части FROM, дополняющие условия запроса.</param>
		/// <param name="_filters">Аттрибуты фильтра</param>
		internal SubFilterItemsSpecs(string _SubfilterName, string[] _FromPart, FilterItemsSpecs _filters)
		{

			subfilterName = _SubfilterName;
			fromPart = _FromPart;
			filters = _filters;
		}
	}
	/// <summary>
	/// подфильтр.
	/// </summary>
	[Serializable]
	public class SubFilter:SubFilterItemsSpecs,IWrapper
	{
		/// <summary>
		/// родитель
		/// </summary>
		protected FilterItemsSpecs _Parent;

		protected int real_table_number=-1;

		/// <summary>
		/// Конструктор
		/// </summary>
		/// <param name="parent">основной фильтр</param>
		/// <param name="filters">аттрибуты</param>
		/// <param name="SubfilterName">имя подфильтра</param>
		/// <param name="FromPart">часть FROM</param>		 
		/// <remarks>
		/// Content permits to filter items by subfields of records in external tables.
		/// Format of FromPart is the same as SelectFromTable. 
		/// For more information see the documentation to namespace AMA.FilterCore.
		/// </remarks>
		public SubFilter(FilterItemsSpecs parent, FilterItemsSpecs filters, string SubfilterName, string FromPart)
			:base(SubfilterName, new string[]{FromPart}, filters)
		{
			_Parent = parent;
			parent.AddSubFilter(this);
			real_table_number=-1;
		}
		public SubFilter(FilterItemsSpecs parent, FilterItemsSpecs filters, string SubfilterName, string FromPart1, string FromPart2)
			:base(SubfilterName, new string[]{FromPart1,FromPart2}, filters)
		{
			_Parent=parent;
			parent.AddSubFilter(this);
			real_table_number=-1;
		}
		public SubFilter(FilterItemsSpecs parent, FilterItemsSpecs filters, string SubfilterName, string FromPart1, string FromPart2,string FromPart3)
			:base(SubfilterName, new string[]{FromPart1,FromPart2,FromPart3}, filters)
		{
			_Parent=parent;
			parent.AddSubFilter(this);
			real_table_number=-1;
		}
		public SubFilter(FilterItemsSpecs parent, FilterItemsSpecs filters, string SubfilterName, string FromPart1, string FromPart2,string FromPart3,int real_table_number)
			:base(SubfilterName, new string[]{FromPart1,FromPart2,FromPart3}, filters)
		{
			_Parent=parent;
			parent.AddSubFilter(this);
			this.real_table_number=real_table_number;
		}
		public SubFilter(FilterItemsSpecs parent, FilterItemsSpecs filters, string SubfilterName, string[] FromParts)
			:base(SubfilterName, FromParts, filters)
		{
			_Parent = parent;
			parent.AddSubFilter(this);
			real_table_number=-1;
		}

		/// <summary>
		/// обертка.
		/// </summary>
		/// <param name="o">обертываемый объект</param>
		/// <returns></returns>
		public object Wrap(object o)
		{
			return WrapSubFilter(o);
		}
		/// <summary>
		/// обертка подфильтра
		/// </summary>
		/// <param name="o"></param>
		/// <returns></returns>
		protected virtual object WrapSubFilter(object o)
		{
			return new SubFilterItem(_Parent.Table,(IFilterItem)o, FromPart, SubfilterName, real_table_number);
		}
	}
	/// <summary>
	/// описывает поле главной таблицы подфильра, связанное с внешней таблицей.
	/// </summary>
	[Serializable]
	public class SubFilterItem:CustomFilterItem,ISubFilterItem
	{
		/// <summary>
		/// оригинальная таблица
		/// </summary>
		protected ITableD _OriginalTable;
		/// <summary>
		/// оригинал
		/// </summary>
		protected IFilterItem _Original;
		/// <summary>
		/// заголовок подфильтра
		/// </summary>
		protected string _SubFilterTitle;
		/// <summary>
		/// часть from
		/// </summary>
		protected string[] _FromPart;
		/// <summary>
		/// реальный номер таблицы
		/// </summary>
		protected int real_table_number=-1;
		/// <summary>
		/// конструктор
		/// </summary>
		/// <param name="_OriginalTable">оригинальная таблица</param>
		/// <param name="_Original">оригинал</param>
		/// <param name="_FromPart">часть FROM</param>
		/// <param name="_SubFilterTitle">заголовок</param>
		public SubFilterItem(ITableD _OriginalTable, IFilterItem _Original, string[] _FromPart, string _SubFilterTitle,int real_table_number)
		{
			this._Original = _Original;
			this._FromPart = _FromPart;
			this._SubFilterTitle = _SubFilterTitle;
			this._OriginalTable = _OriginalTable;
			this.real_table_number=real_table_number;
		}
        public override string id
        {
            get
            {
                return _SubFilterTitle + "/" + _Original.id;
            }

        }
		/// <summary>
		/// описание составной части
		/// </summary>
		/// <param name="text">строка (см. описание в AMA.FilterCore)</param>
		public override void PrepareDescription(StringBuilder text)
		{
			_Original.PrepareDescription(text);
		}
		/// <summary>
		/// описание главного WHERE запроса
		/// </summary>
		/// <param name="number">номер параметра (упрощает генерацию sql)</param>
		/// <param name="text">строка (см. описание в AMA.FilterCore)</param>
		/// <param name="table">таблица - источник данных. см описание SelectFromTable в AMA.FilterCore</param>
		/// <param name="table_number">порядковый номер таблицы</param>
		public override void PrepareWhereCondition(int number, StringBuilder text, ITableD table, int table_number)
		{
			_Original.PrepareWhereCondition(number, text, null,real_table_number);
		}
		
		/// <summary>
		/// параметры для фильтра.
		/// </summary>
		/// <param name="number">как определено в AMA.FilterCore.IFilterItem.PrepareParameters</param>
		/// <param name="parameters">как определено в AMA.FilterCore.IFilterItem.PrepareParameters</param>
		public override void PrepareParameters(int number, ArrayList parameters)
		{
			_Original.PrepareParameters(number, parameters);
		}
		/// <summary>
		/// параметры для фильтра.
		/// </summary>
		/// <param name="number">как определено в AMA.FilterCore.IFilterItem.PrepareParameters</param>
		/// <param name="parameters">как определено в AMA.FilterCore.IFilterItem.PrepareParameters</param>
		public override void PrepareParameters(int number, Hashtable parameters)
		{
			_Original.PrepareParameters(number, parameters);
		}
		/// <summary>
		/// клон.
		/// </summary>
		/// <returns></returns>
		public override object Clone()
		{
			return new SubFilterItem(this._OriginalTable ,(IFilterItem)_Original.Clone(), _FromPart,_SubFilterTitle,real_table_number)
			{
				IsFilled = IsFilled
			};
		}
		/// <summary>
		/// Возвращает части from
		/// </summary>
		/// <param name="parts">инициализированные части from</param>
		/// <param name="i">нумерация начинается с 0</param>
		public void GetFromParts(ArrayList parts, int i)
		{
			foreach(string part in _FromPart)
				parts.Add(part);
			if(_Original is ISubFilterItem)
				((ISubFilterItem)_Original).GetFromParts(parts, i);
		}
		
		/// <summary>
		/// Возвращает оригинальный фильтр
		/// </summary>
		public IFilterItem Original
		{
			get
			{
				SubFilterItem parent = _Original as SubFilterItem;
				if(parent!=null)
				{
                    return parent.Original;
				}
				return _Original;
			}
		}

        public IFilterItem OriginalBase
        {
            get
            {
                return _Original;
            }
        }
		/// <summary>
		/// Возвращает спецификацию подфильтра.
		/// </summary>
		public override FilterItemSpec Specification
		{
			get
			{
				return this._Original.Specification;
			}
		}

		/// <summary>
		/// заголовок 
		/// </summary>
		public override string Title
		{
			get
			{
				if(_SubFilterTitle.Length!=0)
                    return _SubFilterTitle+"/"+_Original.Title;
                else
				    return _Original.Title;
			}
			set
			{
			}
		}

		/// <summary>
		/// специфика таблиц.
		/// </summary>
		/// <param name="TableNames"></param>
		public override void GetMandatoryTables(Hashtable TableNames)
		{
			string table = _OriginalTable.Name;
			if(!TableNames.ContainsKey(table))
				TableNames.Add(table, table);
		}
		#region serialization
		/// <summary>
		/// Дополнительное описание для сериализации.
		/// </summary>
		/// <param name="info"></param>
		/// <param name="context"></param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context) {
			base.GetObjectData(info,context);
			info.AddValue("_OriginalTable",_OriginalTable);
			info.AddValue("_Original",_Original);
			info.AddValue("_SubFilterTitle",_SubFilterTitle);
			info.AddValue("_FromPart",_FromPart);
			info.AddValue("real_table_number",real_table_number);
		}
		/// <summary>
		/// В этом конструкторе производится десериализация ранее сериализованного объекта.
		/// </summary>
		protected SubFilterItem(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			_OriginalTable = (ITableD)info.GetValue("_OriginalTable",typeof(ITableD));
			_Original = (IFilterItem)info.GetValue("_Original",typeof(IFilterItem));
			_SubFilterTitle = info.GetString("_SubFilterTitle");
			_FromPart = (string[])info.GetValue("_FromPart",typeof(string[]));
			real_table_number = (int)info.GetValue("real_table_number",typeof(int));
		}	
		#endregion
	}
	[Serializable]
	public class CloneableGuid: ICloneableSQLType, ICloneable
	{
		private Guid guid;
		public CloneableGuid(Guid guid)
		{
			this.guid=guid;
		}

		public override string ToString()
		{
			return guid.ToString();
		}

#region ICloneableSQLType Members

		public object Clone()
		{
			return new CloneableGuid(guid);
		}

		public object PrepareSQLData()
		{
			return guid;
		}

#endregion

	}


}
