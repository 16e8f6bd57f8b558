namespace App.Adapters {
	using System;
	using System.Xml.Serialization;
	using System.Collections;
	using System.Windows.Forms;
	using System.Data;
	using System.Data.SqlClient;
	using System.Runtime.Serialization;
	using App.Calendar.Services;
	using App.Controls2;
	using App.Resources;
	using App.Storage;


	/// <summary>
	/// Условие сязи двух таблиц.
	/// </summary>
	[Serializable()]
	public class WrappedCondition : BaseNode, IReportWriter
	{
		protected ColumnRef Column;
		protected IReportBundle Inner;
		/// <summary>Псевдоним таблицы, с которой связывается таблица</summary>
		protected string Prefix;
		protected string[] Names;
		/// <summary>
		/// Stays -1 unless the creating RouteBinding was given a position.
		/// </summary>
		protected int Index = -1;


		#region Конструктор

		/// <summary>
		/// Конструктор. 
		/// </summary>
		/// <param name="configuration">Конфигурация</param>
		/// <param name="inner">Выражение</param>
		/// <param name="names">Ссылки на таблицы - владельцы исключений </param>
		/// <param name="prefix">Псевдоним присоединяемой таблицы</param>
		/// <param name="index">Номер псевдонима таблицы</param>
		public WrappedCondition (ColumnRef configuration, IReportBundle inner, string[] names, string prefix, int index)
		{
			// names is kept by reference. RouteBinding passes its own aliases array here.
			Inner = inner;
			Names = names;
			Prefix = prefix;
			Column = configuration;
			Index = index;
		}
		#endregion

		/// <summary>Тип выражения с учетом псевдонима.</summary>
		public override string ResolvedType () { return this.Prefix + StringTable.AliasSeparator () + this.Inner.ResolvedType(); }

		#region Методы формирования отрывков sql-запросов

		/// <summary>Формирует выражение для секции WHERE</summary>
        public override void Render (System.Text.StringBuilder builder)
		{
			this.Inner.Render (builder);
		}


		/// <summary>
		/// Формирует отрывок sql-запроса, соответствующего выражению.
		/// </summary>
		/// <param name="index">Номер отдельного присутствия выражения в sql-запросе</param>
		/// <param name="sql">Текстовый буфер sql-запроса. Следует 
		/// использовать метод Append.</param>
		/// <param name="configuration">Конфигурация представления объекта</param>
		/// <param name="aliasIndex">Не используется</param>
		public override void RenderSection (int index, System.Text.StringBuilder sql, ColumnRef configuration, int aliasIndex)
		{
			// The caller's configuration and aliasIndex are not used. The inner expression gets
			// null as configuration and this condition's own Index, so the inner expression must
			// not need configuration.
			this.Inner.RenderSection (index, sql, null, this.Index);
		}

		/// <summary>Добавляет параметры sql-запроса в список.</summary>
		public override void LoadRows (int index, System.Collections.ArrayList parameters)
		{
			// Parameters pass through with the same index, so their names match what the inner
			// RenderSection used.
			this.Inner.LoadRows (index, parameters);
		}


		/// <summary>Добавляет значения параметров sql-запроса в таблицу.</summary>
		public override void LoadMap (int index, System.Collections.Hashtable parameters)
		{
			this.Inner.LoadMap (index, parameters);
		}

		#endregion

		#region ICloneable Members

		/// <summary>Создает копию условия.</summary>
		public override object Clone ()
		{
			// The inner expression is cloned, while Column and Names are shared with the original.
			WrappedCondition result = new WrappedCondition (this.Column, (IReportBundle) this.Inner.Clone (), this.Names, this.Prefix, Index);
			result.SetEnabled (base.IsEnabled ());
			return (object) result;
		}

		#endregion

		#region Встроенный псевдоним

		/// <summary>
		/// Добавляет псевдонимы этого списка
		/// </summary>
		/// <param name="aliases">Список псевдонимов</param>
		/// <param name="level">Номер псевдонима</param>
		public void Fill (System.Collections.ArrayList aliases, int level)
		{
            // This condition's own names come first, then those of a nested writer. An outer {a}
            // around an inner {b, c} yields a, b, c.
            foreach (string name in Names)
		        aliases.Add (name);

            if (Inner is IReportWriter)
		        ((IReportWriter) Inner).Fill (aliases, level);
		}

		#endregion

		#region Свойства formula
		/// <summary>
		/// Последнее в списке содержит ключевое поле
		/// </summary>
		public new IReportBundle IsEnabled ()
		{
			// Hides the base IsEnabled and returns the innermost expression that is not a
			// WrappedCondition. For W1(W2(x)) it returns x. Calls through the base type still
			// reach the base method.
			var result = this.Inner as WrappedCondition;
			if (result != null) 
				return result.IsEnabled ();
			return this.Inner;
		}

		/// <summary>
		/// Returns only the immediate inner expression, which may itself be a WrappedCondition.
		/// </summary>
		public new IReportBundle StateText () { return this.Inner; }

		#endregion

		#region Член QueryNode

		/// <summary>Поле запроса, являющегося аргументом выражения</summary>
		public override QueryNode GetSection () {return this.Inner.GetSection ();}

		/// <summary>Имя с учетом псевдонима.</summary>
		public override string Owner () 
		{
			// An empty prefix adds no separator, and Prefix must not be null. For example, prefix
			// p gives p + separator + the inner owner.
			if (this.Prefix.Length != 0)
				return this.Prefix + StringTable.AliasSeparator () + this.Inner.Owner ();
			
			return this.Inner.Owner ();
		}

		/// <summary>Не используется.</summary>
		public override void SetTitle (string alias) { }

		/// <summary>
		/// Добавляет имя связываемой таблицы.
		/// </summary>
		public override void Load (System.Collections.Hashtable parentTypes)
		{
            // The key check stops Hashtable.Add from throwing when several conditions link the
            // same table.
            string name = this.Column.GetName ();
			if (!parentTypes.ContainsKey (name))
				parentTypes.Add (name, name);
        }

		#endregion

		#region Конструктор и десериализация

		#region ISerializable Members

		/// <summary>
		/// Реализует интерфейс ISerializable и вызывается при сериализации объекта.
		/// </summary>
		/// <param name="info">Данные, необходимые для сериализации объекта.</param>
		/// <param name="context">Место назначения для данной сериализации.</param>
		public override void GetObjectData (System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
		{
			base.GetObjectData (info, context);
			info.AddValue (StringTable.ColumnKey (), this.Column);
			info.AddValue (StringTable.InnerKey (), this.Inner);
			info.AddValue (StringTable.PrefixKey (), this.Prefix);
			info.AddValue (StringTable.NamesKey (), this.Names);
			info.AddValue (StringTable.IndexKey (), this.Index);
		}


		/// <summary>
		/// Создает экземпляр класса, инициализируя значения членов по данным
		/// сериализации.
		/// </summary>
		/// <param name="info">Данные, необходимые для сериализации объекта.</param>
		/// <param name="context">Место назначения для данной сериализации.</param>
		protected WrappedCondition (SerializationInfo info, StreamingContext context) : base (info, context)
		{
			this.Column = (ColumnRef) info.GetValue (StringTable.ColumnKey (), typeof(ColumnRef));
			this.Inner = (IReportBundle) info.GetValue (StringTable.InnerKey (), typeof(IReportBundle));
			this.Prefix = info.GetString (StringTable.PrefixKey ());
			this.Names = (string[]) info.GetValue (StringTable.NamesKey (), typeof(string[]));
			// Index is written as an int, so the type read back must stay int.
			this.Index = (int) info.GetValue (StringTable.IndexKey (), typeof(int));
		}
		#endregion
		#endregion
	}

}
