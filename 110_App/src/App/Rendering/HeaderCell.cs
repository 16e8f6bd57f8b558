using System;
using System.Collections;
using System.Runtime.Serialization;
using System.Text;

using App.Builders;
using App.Controls2;
using App.Core2;
using App.CreditorDemands;
using App.Criteria;
using App.Resources;
using App.Schema;
using App.Storage;
using App.Views3;
using Reporting;

namespace App.Rendering
{
	/// <summary>
	/// Представление содержимого ячейки суммиоования
	/// </summary>
    [Serializable]
	public class HeaderCell : ExpressionNode
	{
		public HeaderCell(ColumnBase aa) : base((QueryNode) aa, true) {}
		public HeaderCell(ColumnBase aa, bool ab) : base((QueryNode) aa, ab) {}
		public override void RenderSection(int aa, StringBuilder ab, TableInfo ac, int ad)
		{
			ReferenceField ae = (ReferenceField) ((ColumnBase) Node).Source;
			TableInfo af = ae.ReferencedTable();
			SqlField ag = SqlField.FindInstance(af.Fields());
			if (!Flag)
				ab.Append(StringTable.NegationPrefix());
			ab.Append(StringTable.HeaderCellOpen()).Append(ae.Name()).Append(StringTable.HeaderCellFrom()).Append(ae.Table().Name()).Append(StringTable.HeaderCellWhere()).Append(ae.Table().Name()).Append(StringTable.NameSeparator()).Append(ae.Name()).Append(StringTable.HeaderCellCompare()).Append(af.Name()).Append(StringTable.NameSeparator()).Append(ag.Name()).Append(StringTable.HeaderCellClose());
		}
		public override object Clone()
		{
			return new HeaderCell((ColumnBase) Node, IsEnabled()){Flag = Flag};
		}
	}

	/// <summary>
	/// Представление содержимого переключателей
	/// </summary>
    [Serializable]
	public class ValueCell : ExpressionNode
	{
		public ValueCell(NamedCriterion aa) : base((QueryNode) aa, true) {}
		public ValueCell(NamedCriterion aa, bool ab) : base((QueryNode) aa, ab) {}
		public override void RenderSection(int aa, StringBuilder ab, TableInfo ac, int ad)
		{
			NamedCriterion ae = (NamedCriterion) Node;
			ab.Append(Flag?ae.Label:StringTable.ValueCellDefault());
		}
		public override object Clone()
		{
			return new ValueCell((NamedCriterion) Node, IsEnabled()){Flag = Flag};
		}
	}
}

namespace Reporting
{
	/// <summary>
	/// Представление древоподобной структуры
	/// </summary>
    [Serializable]
    public class ElementList
    {
        private SchemaTree root;

        [System.Runtime.CompilerServices.SpecialName]
        public SchemaTree Root()
        {
            return root;
        }

        /// <summary>
        /// Статическое поэлементное копирование списка
        /// </summary>
        public ElementList(ElementList aa)
            : this(aa.Root())
        {
            Items = (ArrayList)aa.Items.Clone();
        }

        /// <summary>
        /// Список элементов с формулами
        /// </summary>
        public ArrayList Items = new ArrayList();

        /// <summary>
        /// Конструктор инициализатор 
        /// </summary>
        /// <param name="aa">Базовая таблица списка</param>
        public ElementList(SchemaTree aa)
        {
            root = aa;
        }

        /// <summary>
        /// Вывод вычисляемой структуры в форму с SQL-кодом
        /// </summary>
        /// <param name="aa">Вывод в форму с SQL-кодом</param>
        public void AppendItems(StringBuilder aa)
        {
            DelimitedWriter ab = new DelimitedWriter(aa, StringTable.SqlItemSeparator());
            foreach (IReportBundle ad in Items)
            {
                ab.WriteNext();
                aa.Append(ad.Owner()).Append(StringTable.OwnerSeparator());
                ad.Render(aa);
            }
        }

        /// <summary>
        /// Вывод вычисляемой структуры в форму с Excel-отчетом
        /// </summary>
        /// <param name="aa">Конфигурация вывода</param>
        /// <param name="ab">Вывод в форму с Excel-отчетом</param>
        public void RenderItems(TableInfo aa, StringBuilder ab)
        {
            this.RenderItems(aa, ab, 0);
        }

        /// <summary>
        /// Вывод вычисляемой структуры в форму с Excel-отчетом
        /// </summary>
        /// <param name="aa">Конфигурация вывода</param>
        /// <param name="ab">Вывод в форму с Excel-отчетом</param>
        /// <param name="ac">Стартовый индекс вывода</param>
        public void RenderItems(TableInfo aa, StringBuilder ab, int ac)
        {
            DelimitedWriter ad = new DelimitedWriter(ab, StringTable.ReportItemSeparator());
            int ae = ac;
            foreach (IReportBundle ah in Items)
            {
                ad.WriteNext();
                ah.RenderSection(ae++, ab, aa, -1);
            }
        }

        public void CollectItems(TableInfo aa, ArrayList ab)
        {
            int ac = 0;
            foreach (IReportBundle ae in Items)
                if (!(typeof(IReportWriter).IsAssignableFrom(ae.GetType())))
                    ae.LoadRows(ac++, ab);
            foreach (IReportBundle ag in Items)
                if ((typeof(IReportWriter).IsAssignableFrom(ag.GetType())))
                    ag.LoadRows(ac++, ab);
        }

        public void CollectItems(TableInfo aa, Hashtable ab)
        {
            int ac = 0;
            foreach (IReportBundle ae in Items)
                if (!(typeof(IReportWriter).IsAssignableFrom(ae.GetType())))
                    ae.LoadMap(ac++, ab);
            foreach (IReportBundle ag in Items)
                if ((typeof(IReportWriter).IsAssignableFrom(ag.GetType())))
                    ag.LoadMap(ac++, ab);
        }

        public bool MatchesAll(TableInfo aa)
        {
            foreach (string ac in this.BuildTable().Keys)
                if (!aa.Contains(ac))
                    return false;
            return true;
        }

        /// <summary>
        /// Статусы переменных
        /// </summary>
        public Hashtable BuildTable()
        {
            Hashtable aa = new Hashtable();
            foreach (object ad in Items)
                ((IReportBundle)ad).Load(aa);
            return aa;
        }

        /// <summary>
        /// Статическая проверка списков переменных на равенство
        /// </summary>
        /// <param name="aa">Первый список</param>
        /// <param name="ab">Второй список</param>
        public static bool AreEquivalent(ElementList aa, ElementList ab)
        {
            if (aa == null || ab == null)
                return false;
            if (aa.Root() != ab.Root() || aa.Items.Count != ab.Items.Count)
                return false;
            for (int ac = 0; ac < aa.Items.Count; ac++)
                if (!object.Equals(aa.Items[ac], ab.Items[ac]))
                    return false;
            return true;
        }

        public bool HasPending()
        {
            foreach (object ad in Items)
                if (!((BaseNode)ad).IsEnabled())
                    return true;
            return false;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public int PendingCount()
        {
            int aa = 0;
            foreach (object ad in Items)
                if (!((BaseNode)ad).IsEnabled())
                    aa++;
            return aa;
        }

        #region ISerializable Members

        public virtual void SaveState(SerializationInfo aa, StreamingContext ab)
        {
            aa.AddValue(StringTable.ItemsKey(), Items);
            aa.AddValue(StringTable.RootKey(), root);
        }

        protected ElementList(SerializationInfo aa, StreamingContext ab)
        {
            Items = (ArrayList)aa.GetValue(StringTable.ItemsKey(), typeof(ArrayList));
            root = (SchemaTree)aa.GetValue(StringTable.RootKey(), typeof(SchemaTree));
        }

        #endregion
    }
}

namespace App.Controls2
{
    /// <summary>
    /// Корневой класс для всех вычисляемый элементов формул
    /// </summary>
    [Serializable]
    public abstract class BaseNode : IReportBundle, ICloneable, ISerializable
    {
        [System.Runtime.CompilerServices.SpecialName]
        public abstract QueryNode GetSection();

        /// <summary>
        /// Вывод в форму с SQL-кодом
        /// </summary>
        /// <param name="aa">Вывод в форму с SQL-кодом</param>
        public abstract void Render(StringBuilder aa);

        /// <summary>
        /// Вывод в форму с Excel-отчетом
        /// </summary>
        /// <param name="aa">Вывод в форму с Excel-отчетом</param>
        /// <param name="ab">Стартовый индекс</param>
        /// <param name="ac">Конфигурация вывода</param>
        /// <param name="ad">Уровень вложенности элемента</param>
        public abstract void RenderSection(int aa, StringBuilder ab, TableInfo ac, int ad);

        /// <summary>
        /// Добавить параметры в список
        /// </summary>
        /// <param name="ab">Список параметров</param>
        /// <param name="aa">Стартовый индекс</param>
        public abstract void LoadRows(int aa, ArrayList ab);

        public abstract void LoadMap(int aa, Hashtable ab);

        [System.Runtime.CompilerServices.SpecialName]
        public abstract string Owner();

        [System.Runtime.CompilerServices.SpecialName]
        public abstract void SetTitle(string aa);

        public abstract void Load(Hashtable aa);

        [System.Runtime.CompilerServices.SpecialName]
        public abstract string ResolvedType();

        public abstract object Clone();

        /// <remarks>Пометка игнорируемых элементов</remarks>
        private bool enabled = true;

        /// <summary>
        /// Статус элемента
        /// </summary>
        [System.Runtime.CompilerServices.SpecialName]
        public bool IsEnabled()
        {
            return enabled;
        }

        /// <summary>
        /// Статус элемента
        /// </summary>
        [System.Runtime.CompilerServices.SpecialName]
        public void SetEnabled(bool aa)
        {
            enabled = aa;
        }


        [System.Runtime.CompilerServices.SpecialName]
        public string StateText()
        {
            return enabled ? StringTable.EnabledText() : StringTable.DisabledText();
        }

        public BaseNode()
        {
        }

        public virtual void GetObjectData(SerializationInfo aa, StreamingContext ab)
        {
            aa.AddValue(StringTable.EnabledKey(), enabled);
        }

        protected BaseNode(SerializationInfo aa, StreamingContext ab)
        {
            enabled = aa.GetBoolean(StringTable.EnabledKey());
        }
    }
}

namespace App.Builders
{
    [Serializable]
    public class DateColumn : ColumnBase
    {
        public DateColumn(SchemaTree aa, TableField ab, string ac) : base(aa, ab, ac) {}

        public DateColumn(SchemaTree aa, TableField ab, string ac, string ad) : base(aa, ab, ac)
        {
            this.SetAlias(ad);
        }

        public override IReportBundle CreateClause()
        {
            return new DateFilter(this, true);
        }

        public DateFilter CreateFilter(DateMatchMode aa, System.DateTime ab, System.DateTime ac, bool ad)
        {
            DateFilter ae = new DateFilter(this, ad);
            ae.SetMode(aa);
            ae.SetFrom(ab);
            ae.SetTo(ac);
            return ae;
        }

        public DateFilter CreateFilter(DateMatchMode aa, System.DateTime ab, System.DateTime ac, bool ad, string ae)
        {
            this.SetAlias(ae);
            DateFilter af = new DateFilter(this, ad);
            af.SetMode(aa);
            af.SetFrom(ab);
            af.SetTo(ac);
            return af;
        }

        public DateFilter CreateFilter(DateMatchMode aa, System.DateTime ab, bool ac)
        {
            DateFilter ad = new DateFilter(this, ac);
            ad.SetMode(aa);
            ad.SetFrom(ab);
            return ad;
        }


        public DateFilter CreateFilter(DateMatchMode aa, System.DateTime ab, bool ac, string ad)
        {
            this.SetAlias(ad);
            DateFilter ae = new DateFilter(this, ac);
            ae.SetMode(aa);
            ae.SetFrom(ab);
            return ae;
        }

        public override IStatement CreateBuilder(object aa)
        {
            return new RangeFilterControl();
        }

        public static IClock Provider = new SystemTimeSource();

        #region ISerializable Members

        protected DateColumn(SerializationInfo aa, StreamingContext ab) : base(aa, ab) {}

        #endregion
    }
}

namespace App.Criteria
{
	/// <summary>
	/// Представление содержимого  элемента-даты
	/// </summary>
    [Serializable]
	public class DateFilter : ExpressionBase, IFilterCriteria
	{
		private DateMatchMode mode = DateMatchMode.OnOrBefore;
		public void SetMode(DateMatchMode aa)
		{
			mode = aa;
		}

		[System.Runtime.CompilerServices.SpecialName]
        public DateMatchMode Finish()
        {
            return mode;
        }
        private DateTime from = DateColumn.Provider.Now().Date;
		[System.Runtime.CompilerServices.SpecialName]
        public DateTime From()
        {
            return from;
        }

		[System.Runtime.CompilerServices.SpecialName]
        public void SetFrom(DateTime aa)
        {
            from = aa;
        }
        private DateTime to = DateColumn.Provider.Now().Date;
		[System.Runtime.CompilerServices.SpecialName]
        public DateTime To()
        {
            return to;
        }

		[System.Runtime.CompilerServices.SpecialName]
        public void SetTo(DateTime aa)
        {
            to = aa;
        }
		private bool fromIsToday;
		[System.Runtime.CompilerServices.SpecialName]
        public bool FromIsToday()
        {
            return fromIsToday;
        }

		[System.Runtime.CompilerServices.SpecialName]
        public void SetFromIsToday(bool aa)
        {
            fromIsToday = aa;
        }
		private bool toIsToday;
		[System.Runtime.CompilerServices.SpecialName]
        public bool ToIsToday()
        {
            return toIsToday;
        }

		[System.Runtime.CompilerServices.SpecialName]
        public void SetToIsToday(bool aa)
        {
            toIsToday = aa;
        }
		public DateFilter(DateColumn aa, bool ab)
		{
            column = aa;
            this.SetEnabled(ab);
		}

        protected DateColumn column;
		[System.Runtime.CompilerServices.SpecialName]
        public override QueryNode GetSection()
        {
            return column;
        }
		public override void Render(StringBuilder aa)
		{
			string ac = FromIsToday() ? StringTable.TodayText() : From().ToShortDateString();
			string ad = ToIsToday() ? StringTable.TodayText() : To().ToShortDateString();
			aa.AppendFormat(FilterTemplates.SqlFormat(Finish()), ac, ad);
		}

		public override void RenderSection(int aa, StringBuilder ab, TableInfo ac, int ad)
		{
			ab.AppendFormat(FilterTemplates.ReportFormat(Finish()), column.IndexedName(ad) + StringTable.NameSeparator() + column.ShortName(), column.FullName() + aa.ToString() + StringTable.FromParameterSuffix(), column.FullName() + aa.ToString() + StringTable.ToParameterSuffix());
		}

		public override void LoadRows(int aa, ArrayList ab)
		{
			DateTime ac = FromIsToday() ? DateColumn.Provider.Now() : From();
			DateTime ad = ac.Date;
			ac = ToIsToday() ? DateColumn.Provider.Now() : To();
			DateTime ae = ac.Date;
			ab.Add(new System.Data.SqlClient.SqlParameter(column.FullName() + aa.ToString() + StringTable.FromParameterSuffix(), ad));
			if (Finish() == DateMatchMode.Between)
				ab.Add(new System.Data.SqlClient.SqlParameter(column.FullName() + aa.ToString() + StringTable.ToParameterSuffix(), ae));
		}

		public override void LoadMap(int aa, Hashtable ab)
		{
			DateTime ac = FromIsToday() ? DateColumn.Provider.Now() : From();
			DateTime ad = ac.Date;
			ac = ToIsToday() ? DateColumn.Provider.Now() : To();
			DateTime ae = ac.Date;
			ab.Add(column.FullName() + aa.ToString() + StringTable.FromParameterSuffix(), ad);
			if (Finish() == DateMatchMode.Between)
				ab.Add(column.FullName() + aa.ToString() + StringTable.ToParameterSuffix(), ae);
		}

		public override object Clone()
		{
			DateFilter aa = new DateFilter(column, IsEnabled());
			aa.SetMode(Finish());
			aa.SetFrom(From());
			aa.SetTo(To());
			aa.SetFromIsToday(FromIsToday());
			aa.SetToIsToday(ToIsToday());
			return aa;
		}

		DateMatchMode IFilterCriteria.GetMatchMode()
		{
			return Finish();
		}

		void IFilterCriteria.SetMatchMode(DateMatchMode aa)
		{
			SetMode(aa);
		}

		DateTime IFilterCriteria.GetStartDate()
		{
			return From();
		}

		void IFilterCriteria.SetStartDate(DateTime aa)
		{
			SetFrom(aa);
		}

		DateTime IFilterCriteria.GetEndDate()
		{
			return To();
		}

		void IFilterCriteria.SetEndDate(DateTime aa)
		{
			SetTo(aa);
		}

		bool IFilterCriteria.GetIsNegated()
		{
			return FromIsToday();
		}

		void IFilterCriteria.SetIsNegated(bool aa)
		{
			SetFromIsToday(aa);
		}

		bool IFilterCriteria.GetIsEnabled()
		{
			return ToIsToday();
		}

		void IFilterCriteria.SetIsEnabled(bool aa)
		{
			SetToIsToday(aa);
		}

		#region ISerializable Members

		public override void GetObjectData(SerializationInfo aa, StreamingContext ab)
		{
			base.GetObjectData(aa, ab);
            aa.AddValue(StringTable.ColumnKey(), column);
            aa.AddValue(StringTable.ModeKey(), Finish());
            aa.AddValue(StringTable.FromKey(), From());
            aa.AddValue(StringTable.ToKey(), To());
            aa.AddValue(StringTable.FromIsTodayKey(), FromIsToday());
            aa.AddValue(StringTable.ToIsTodayKey(), ToIsToday());
		}

		protected DateFilter(SerializationInfo aa, StreamingContext ab) : base(aa, ab)
		{
            column = (DateColumn)aa.GetValue(StringTable.ColumnKey(), typeof(DateColumn));
			SetMode((DateMatchMode) Enum.Parse(typeof(DateMatchMode), aa.GetString(StringTable.ModeKey())));
            SetFrom(aa.GetDateTime(StringTable.FromKey()));
            SetTo(aa.GetDateTime(StringTable.ToKey()));
            SetFromIsToday(aa.GetBoolean(StringTable.FromIsTodayKey()));
            SetToIsToday(aa.GetBoolean(StringTable.ToIsTodayKey()));
		}
		#endregion
	}
}

namespace App.Controls2
{
    /// <summary>
    /// Корневой класс для списков элеметнов формул
    /// </summary>
    [Serializable]
	public abstract class ColumnBase : QueryNode
	{
        public TableField Source;

        private string name;

		public abstract override IReportBundle CreateClause();

		public ColumnBase(SchemaTree aa, TableField ab, string ac) : base(aa)
		{
			Source = ab;
            name = ac;
			alias = StringTable.DefaultColumnAlias();
		}

		public ColumnBase(SchemaTree aa, TableField ab, string ac, string ad) : base(aa)
		{
			Source = ab;
            name = ac;
		    alias = ad;
		}

		/// <summary>
		/// Название формулы
		/// </summary>
        [System.Runtime.CompilerServices.SpecialName]
        public override string GetName()
        {
            return name;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public virtual string OwnerName()
        {
            return Source.Table().Name();
        }

		public string IndexedName(int aa)
		{
			if (aa != -1)
				return this.OwnerName() + aa.ToString();
			return this.OwnerName();
		}
        /// <summary>
        /// Алиас формулы
        /// </summary>
        private string alias;
        [System.Runtime.CompilerServices.SpecialName]
        public string Alias()
        {
            return alias;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void SetAlias(string aa)
        {
            alias = aa;
        }
        
		/// <summary>
		/// Наименование для использования в форме с SQL-кодом
		/// </summary>
        [System.Runtime.CompilerServices.SpecialName]
        public string FullName()
        {
            return this.Alias() + StringTable.AliasSeparator() + this.ShortName();
        }

		
        [System.Runtime.CompilerServices.SpecialName]
		public virtual string ShortName()
        {
            return Source.Name();
        }

		public override void AddToTable(Hashtable aa)
		{
			Source.Table().Register(aa);
		}
		#region ISerializable Members

		public override void GetObjectData(SerializationInfo aa, StreamingContext ab)
		{
			base.GetObjectData(aa, ab);
            aa.AddValue(StringTable.ColumnSourceKey(), Source);
            aa.AddValue(StringTable.ColumnNameKey(), name);
            aa.AddValue(StringTable.ColumnAliasKey(), alias);
		}

		protected ColumnBase(SerializationInfo aa, StreamingContext ab) : base(aa, ab)
		{
			Source = (TableField)aa.GetValue(StringTable.ColumnSourceKey(), typeof(TableField));
            name = aa.GetString(StringTable.ColumnNameKey());
            alias = aa.GetString(StringTable.ColumnAliasKey());
		}

		#endregion
	}
}

namespace App.Builders
{
    [Serializable]
	public abstract class ExpressionBase : BaseNode
	{
	    [System.Runtime.CompilerServices.SpecialName]
		public override string Owner()
		{
			return this.GetSection().GetName();
		}

        [System.Runtime.CompilerServices.SpecialName]
        public override void SetTitle(string aa) {}
		public override void Load(Hashtable aa)
		{
			this.GetSection().AddToTable(aa);
		}

        [System.Runtime.CompilerServices.SpecialName]
        public override string ResolvedType()
        {
            return this.GetSection().GetName();
        }

		#region ISerializable Members
		protected ExpressionBase(SerializationInfo aa, StreamingContext ab) : base(aa, ab) {}

        protected ExpressionBase() {}
        #endregion
	}
}

namespace Reporting
{

	public class ChainEnumerator : IEnumerator
	{

		public ChainEnumerator(QueryNode aa)
		{
			first = aa;
			current = null;
		}
		
		public object Current
		{
			get
			{
				return current;
			}
		}

		public void Reset()
		{
			current = null;
		}

		public bool MoveNext()
		{
            current = current == null ? first : current.Parent;
			return (current != null);
		}

		private QueryNode first;

		private QueryNode current;
	}

    [Serializable]
    public class SchemaTree : IEnumerable
    {
        private TableInfo table;
        private SchemaTree parent;
        private QueryNode firstColumn;
        private QueryNode lastColumn;
        private RouteBinding firstAttribute;
        private RouteBinding lastAttribute;
        private string alias;
        private SchemaTree firstChild;
        internal SchemaTree SortedNext;

        [System.Runtime.CompilerServices.SpecialName]
        public TableInfo Item()
        {
            return table;
        }
        /// <summary>
        /// Добавление терминальной компоненты
        /// </summary>
        /// <param name="aa">Терминальная компонента</param>
        public void AddChild(QueryNode aa)
        {
            if (firstColumn == null)
                firstColumn = aa;
            aa.Parent = null;
            if (lastColumn != null)
                lastColumn.Parent = aa;
            lastColumn = aa;
        }
        /// <summary>
        /// Добавление нетерминальной компоненты
        /// </summary>
        /// <param name="aa">Нетерминальная компонента</param>
        public void AddAttribute(RouteBinding aa)
        {
            if (firstAttribute == null)
                firstAttribute = aa;
            aa.Next = null;
            if (lastAttribute != null)
                lastAttribute.Next = aa;
            lastAttribute = aa;
        }
        public bool IsLeaf()
        {
            return firstColumn == null;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public SchemaTree Parent()
        {
            return parent;
        }

        private void AttachTo(SchemaTree aa)
        {
            parent = aa;
            SortedNext = aa.firstChild;
            aa.firstChild = this;
            SchemaTree ab = SortedNext;
            if (ab != null && ab.Label().CompareTo(this.Label()) > 0)
            {
                SortedNext = ab.SortedNext;
                aa.firstChild = ab;
                ab.SortedNext = this;
                SchemaTree ac = ab;
                ab = SortedNext;
                while (ab != null && ab.Label().CompareTo(this.Label()) > 0)
                {
                    SortedNext = ab.SortedNext;
                    ac.SortedNext = ab;
                    ab.SortedNext = this;
                    ac = ab;
                    ab = SortedNext;
                }
            }
        }

        /// <summary>
        /// Коструктор инициализатор для корневого узла
        /// Что бы не конфликтовать с другими конструкторами
        /// </summary>
        /// <param name="aa">Представление таблицы в базе данных</param>
        public SchemaTree(TableInfo aa)
        {
            table = aa;
        }
        /// <summary>
        /// Конструктор инициализатор
        /// </summary>
        /// <param name="aa">Представление таблицы в базе данных</param>
        /// <param name="ab">Родительская таблица базы данных</param>
        /// <param name="ac">Алиас для использования запросе</param>
        public SchemaTree(TableInfo aa, SchemaTree ab, string ac)
        {
            table = aa;
            alias = ac;
            AttachTo(ab);
        }
        /// <summary>
        /// Конструктор инициализатор
        /// </summary>
        /// <param name="aa">Представление таблицы в базе данных</param>
        /// <param name="ab">Родительская таблица базы данных</param>
        public SchemaTree(TableInfo aa, SchemaTree ab)
        {
            alias = StringTable.RootAlias();
            table = aa;
            AttachTo(ab);
        }
        /// <summary>
        /// Алиас для использования в запросе
        /// </summary>
        [System.Runtime.CompilerServices.SpecialName]
        public string Label()
        {
            return alias;
        }
        [System.Runtime.CompilerServices.SpecialName]
        public ChildView Children()
        {
            return new ChildView(firstChild);
        }

        [System.Runtime.CompilerServices.SpecialName]
        public NodeEnumerable Attributes()
        {
            return new NodeEnumerable(firstAttribute);
        }

        public System.Collections.IEnumerator GetEnumerator()
        {
            return new ChainEnumerator(firstColumn);
        }

        public void Dump(IFormRenderer aa)
        {
            DumpTree(aa, 0, this, (IValueConverter2) null, true, StringTable.RootAlias());
            DumpAncestors(this.Parent(), aa);
        }

        private void DumpAncestors(SchemaTree aa, IFormRenderer ab)
        {
            for (SchemaTree ac = aa; ac != null; ac = ac.Parent())
                DumpTree(ab, 0, ac, (IValueConverter2) null, false, StringTable.RootAlias());
        }

        private void DumpChildren(IFormRenderer aa, int ab, SchemaTree ac, IValueConverter2 ad, string ae)
        {
            foreach (SchemaTree ag in ac.Children())
            {
                aa.Submit(ag.Label(), null);
                DumpTree(aa, ab + 2, ag, ad, true, ae);
            }
        }

        private void DumpAttributes(IFormRenderer aa, int ab, SchemaTree ac, IValueConverter2 ad, bool ae, string af)
        {
            string ag = new string(' ', ab * 4);
            foreach (RouteBinding ai in ac.Attributes())
            {
                int aj = ab;
                if (ai.GetName().Length != 0)
                {
                    aa.Submit(ag + ai.GetName(), null);
                    aj += 2;
                }
                IValueConverter2 ak = TransformChain.Compose((IValueConverter2) ai, ad);
                string al = af.Length == 0 ? ai.GetName() + StringTable.PathSeparator() : af + ai.GetName() + StringTable.PathSeparator();
                SchemaTree am = ai.GetOwner();
                if (am == null)
                    throw new Exception(string.Format(StringTable.MissingTreeMessage(), ai.GetName()));
                DumpTree(aa, aj, am, ak, ae, al);
                for (SchemaTree ao = am.Parent(); ao != null; ao = ao.Parent())
                    DumpTree(aa, aj, ao, ak, false, al);
            }
        }

        private void DumpColumn(IFormRenderer aa, int ab, QueryNode ac, IValueConverter2 ad, bool ae, string af)
        {
            string ag = new string(' ', ab * 4);
            string ah = af.Length == 0 ? ac.GetName() : af + ac.GetName();
            aa.Submit(ag + ac.GetName(), new NodeBinding(ac, ad, ah));
        }

        private void DumpColumns(IFormRenderer aa, int ab, SchemaTree ac, IValueConverter2 ad, bool ae, string af)
        {
            if (ac == null)
                throw new Exception(StringTable.NullTreeMessage());
            foreach (QueryNode aj in ac)
                DumpColumn(aa, ab, aj, ad, ae, af);
        }

        private void DumpTree(IFormRenderer aa, int ab, SchemaTree ac, IValueConverter2 ad, bool ae, string af)
        {
            if (ac == null)
                throw new Exception(StringTable.NullTreeMessage());
            DumpColumns(aa, ab, ac, ad, ae, af);
            if (ae)
                DumpChildren(aa, ab, ac, ad, af);
            DumpAttributes(aa, ab, ac, ad, ae, af);
        }

        #region ISerializable Members
        public virtual void SaveState(SerializationInfo aa, StreamingContext ab)
        {
            aa.AddValue(StringTable.TableKey(), table);
            aa.AddValue(StringTable.ParentKey(), parent);
            aa.AddValue(StringTable.FirstColumnKey(), firstColumn);
            aa.AddValue(StringTable.LastColumnKey(), lastColumn);
            aa.AddValue(StringTable.FirstAttributeKey(), firstAttribute);
            aa.AddValue(StringTable.LastAttributeKey(), lastAttribute);
            aa.AddValue(StringTable.TreeAliasKey(), alias);
            aa.AddValue(StringTable.FirstChildKey(), firstChild);
            aa.AddValue(StringTable.NextSiblingKey(), SortedNext);
        }

        protected SchemaTree(SerializationInfo aa, StreamingContext ab)
        {
            table = (TableInfo)aa.GetValue(StringTable.TableKey(), typeof(TableInfo));
            parent = (SchemaTree)aa.GetValue(StringTable.ParentKey(), typeof(SchemaTree));
            firstColumn = (QueryNode)aa.GetValue(StringTable.FirstColumnKey(), typeof(QueryNode));
            lastColumn = (QueryNode)aa.GetValue(StringTable.LastColumnKey(), typeof(QueryNode));
            firstAttribute = (RouteBinding)aa.GetValue(StringTable.FirstAttributeKey(), typeof(RouteBinding));
            lastAttribute = (RouteBinding)aa.GetValue(StringTable.LastAttributeKey(), typeof(RouteBinding));
            alias = aa.GetString(StringTable.TreeAliasKey());
            firstChild = (SchemaTree)aa.GetValue(StringTable.FirstChildKey(), typeof(SchemaTree));
            SortedNext = (SchemaTree)aa.GetValue(StringTable.NextSiblingKey(), typeof(SchemaTree));
        }
        #endregion
    }

    public class ChildView : IEnumerable
    {

        public ChildView(SchemaTree aa)
        {
            first = aa;
        }

        public System.Collections.IEnumerator GetEnumerator()
        {
            return new ChildEnumerator(first);
        }

        private SchemaTree first;
    }

    public class ChildEnumerator : IEnumerator
    {

        public ChildEnumerator(SchemaTree aa)
        {
            first = aa;
            current = null;
        }

        public object Current
        {
            get
            {
                return current;
            }
        }

        public void Reset()
        {
            current = null;
        }

        public bool MoveNext()
        {
            current = current == null ? first : current.SortedNext;
            return (current != null);
        }

        private SchemaTree first;

        private SchemaTree current;
    }
}

namespace App.Controls2
{
    /// <summary>
    /// Класс-контейнер для выражений формулы
    /// </summary>
    [Serializable]
	public class NamedGroup : ElementList
	{
		public NamedGroup(SchemaTree aa) : base(aa) {}
		public NamedGroup(SchemaTree aa, string ab) : base(aa) {Label = ab;}
		public NamedGroup(ElementList aa) : base(aa.Root()) {}
		public NamedGroup(ElementList aa, string ab) : base(aa.Root()) {Label = ab;}
        public NamedGroup(ElementList aa, ArrayList ab, string ac) : base(aa.Root()) {Items = ab; Label = ac;}
		public NamedGroup(SchemaTree aa, ArrayList ab, string ac) : base(aa) {Items = ab; Label = ac;}
		public NamedGroup(NamedGroup aa) : base(aa.Root())
		{
			ArrayList ab = new ArrayList();
			foreach (BaseNode ad in (aa.Items))
				ab.Add(ad.Clone());
            Items = (ab);
			Label = aa.Label;
		}
		public string Label = string.Empty;

		public static NamedGroup Combine(ElementList aa, ElementList ab, string ac)
		{
			NamedGroup ad = new NamedGroup(aa, ac);
            ad.Items.AddRange((aa.Items));
            ad.Items.AddRange((ab.Items));
			return ad;
		}

		public override string ToString()
		{
			return Label;
		}

		public static bool AreEqual(NamedGroup aa, NamedGroup ab)
		{
			bool ac = ElementList.AreEquivalent((ElementList) aa, (ElementList) ab);
			if (aa != null && ac)
				return aa.Label == ab.Label;
			return ac;
		}

		#region ISerializable Members

		public override void SaveState(SerializationInfo aa, StreamingContext ab)
		{
			base.SaveState(aa, ab);
			aa.AddValue(StringTable.GroupLabelKey(), Label);
		}

		protected NamedGroup(SerializationInfo aa, StreamingContext ab) : base(aa, ab)
		{
			Label = aa.GetString(StringTable.GroupLabelKey());
		}

		#endregion
	}
}

namespace Reporting
{
	public class NodeBinding
	{
		public QueryNode Node;
		public IValueConverter2 Scope;
		public string Alias = StringTable.RootAlias();
		public NodeBinding(QueryNode aa, IValueConverter2 ab, string ac)
		{
			Node = aa;
			Scope = ab;
			Alias = ac;
		}
	}
}

namespace App.Builders
{
    [Serializable]
	public class NumericColumn : ColumnBase
	{
		public enum RangeKind : int
		{
			Lower = 0,
			Upper = 1,
			Both = 2
		}

		private RangeKind kind;
		[System.Runtime.CompilerServices.SpecialName]
		public RangeKind OwnerName()
		{
			return kind;
		}

		public NumericColumn(SchemaTree aa, TableField ab, string ac, RangeKind ad) : base(aa, ab, ac)
		{
            kind = ad;
		}

		public override IReportBundle CreateClause()
		{
			return new RangeCriterion(this, true);
		}

		public RangeCriterion CreateRange(CompareOperator aa, decimal ab, bool ac)
		{
			RangeCriterion ae = new RangeCriterion(this, ac);
			ae.Kind = aa;
			ae.MinValue = ab;
			return ae;
		}

		
		public RangeCriterion CreateRange(CompareOperator aa, decimal ab, bool ac, string ad)
		{
            this.SetAlias(ad);
			RangeCriterion ae = new RangeCriterion(this, ac);
			ae.Kind = aa;
			ae.MinValue = ab;
			return ae;
		}

		public override IStatement CreateBuilder(object aa)
		{
			return new PairInputControl();
		}

		#region ISerializable Members

		public override void GetObjectData(SerializationInfo aa, StreamingContext ab)
		{
			base.GetObjectData(aa, ab);
			aa.AddValue(StringTable.RangeKindKey(), kind.ToString());
		}

		protected NumericColumn(SerializationInfo aa, StreamingContext ab) : base(aa, ab)
		{
            kind = (RangeKind)Enum.Parse(typeof(RangeKind), aa.GetString(StringTable.RangeKindKey()));
		}

		#endregion

	}
}
