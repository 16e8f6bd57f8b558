/*
 * Filters on a named group of columns. One operator and one text value are kept here and, when
 * needed, copied into a fresh clause that each child column of the NamedGroup2 creates. SQL text
 * comes from the single child whose column id matches the requested configuration, while
 * parameters are collected from every child. The operator, text and enabled flag travel together
 * through Clone, the IReportPage accessors and serialization.
 */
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
using Reporting;

namespace App.Adapters
{

	#region Список наследования

	/// <summary>
    /// Перечень исключений допустимых по домену для колонки ключа.
	/// </summary>
	[Serializable()]
    public class GroupFilter : BaseNode, IReportPage
    {
		/// <summary>Таблицы-родители в иерархии наследования</summary>
		private NamedGroup2 group;

		public override QueryNode GetSection () {return group;}


		/// <summary>
		/// Операция выражения
		/// </summary>
		public TextMatchMode GetOperator () {return operation;}

		/// <summary>
		/// Операция выражения
		/// </summary>
		public void SetOperator (TextMatchMode value) {operation = value;}

		/// <summary>
		/// Значение
		/// </summary>
		public string GetText () { return this.text; }
		
		/// <summary>
		/// Значение
		/// </summary>
		public void SetText (string value) { this.text = value;}


		#region Формирование отрывков sql-запроса

		/// <summary>Формирует выражение</summary>
        public override void Render (System.Text.StringBuilder builder)
		{
			builder.AppendFormat(
				SqlFormatter.DisplayFormat(this.GetOperator()),
				//	Значение
				this.GetText()
			);
		}


		/// <summary>
		/// Builds a clause for one child by asking the column for a new clause and copying in this
		/// filter's operator, text and enabled flag. The column's clause must implement IReportPage
		/// and derive from BaseNode, or these casts fail.
		/// </summary>
		private IReportBundle CreateFor (ColumnBase column)
        {
            IReportPage result = (IReportPage) column.CreateClause ();
			result.SetData (this.GetOperator ());
			result.SetName (this.GetText ());
			((BaseNode) result).SetEnabled (base.IsEnabled ());
            return (IReportBundle) result;
		}


		/// <summary>
		/// Returns the clause of the first child whose source column id equals the configuration
		/// id. For example, children with ids 5 and 7 and a configuration id of 7 give the second
		/// child's clause; if nothing matches, the result is null.
		/// </summary>
		private IReportBundle FindFor (ColumnRef configuration)
		{
			foreach (ColumnBase column in group.Children) 
                if (column.Source.GetColumn ().GetId () == configuration.GetId ())
                    return CreateFor (column);
			return null;
		}


		private IReportBundle CreateFirst ()
		{
			// Needs at least one child: an empty Children array throws IndexOutOfRangeException.
			return CreateFor (group.Children[0]);
		}

		/// <summary>Формирует отрывок sql-запроса, соответствующего выражению.</summary>
		public override void RenderSection (int index, System.Text.StringBuilder sql, ColumnRef configuration, int aliasIndex)
		{
			// Only the child that matches the configuration adds SQL text here, so the
			// configuration must identify one of the group's columns.
			FindFor (configuration).RenderSection (index, sql, configuration, aliasIndex);
		}

		/// <summary>Добавляет параметры sql-запроса в список.</summary>
		public override void LoadRows (int index, System.Collections.ArrayList parameters)
		{
			// Unlike RenderSection, this takes parameters from every child, each built from a
			// fresh clause with the same index.
			foreach (ColumnBase column in group.Children)
                CreateFor (column).LoadRows (index, parameters);
		}


		/// <summary>Добавляет значения параметров sql-запроса в таблицу.</summary>
		public override void LoadMap (int index, System.Collections.Hashtable parameters)
		{
			foreach (ColumnBase column in group.Children)
                CreateFor (column).LoadMap (index, parameters);
		}


		#endregion

		public override string Owner ()
		{
			return group.GetName();
		}

		public override void SetTitle (string alias)
		{
		}

		/// <summary>
		/// Не используется.
		/// </summary>
		public override void Load (System.Collections.Hashtable parentTypes)
		{
		}

		/// <summary>
		/// Gives the same group name as Owner, because GetSection returns the group.
		/// </summary>
		public override string ResolvedType () {return this.GetSection().GetName ();}


		public override object Clone()
		{
			// The clone shares the same group instance; only the filter's own settings are copied.
			var result = new GroupFilter (this.group);
			result.SetEnabled (base.IsEnabled ());
			result.SetOperator (this.GetOperator ());
			result.SetText (this.GetText ());
			return (object) result;
		}
		private TextMatchMode operation = TextMatchMode.StartsWith;

		private string text = StringTable.DefaultText ();


		#region IReportPage Members

		void IReportPage.SetData (TextMatchMode value) { SetOperator (value); }

		TextMatchMode IReportPage.GetData () { return GetOperator (); }

		void IReportPage.SetName (string value) { SetText (value); }

		string IReportPage.GetName () { return GetText (); }

		#endregion


		#region Конструктор и десериализация

		/// <summary>Конструктор.</summary>
		public GroupFilter(NamedGroup2 list) {this.group = list;}

		#region ISerializable Members

		/// <summary>
		/// Реализует интерфейс ISerializable и вызывается при сериализации объекта.
		/// </summary>
		/// <param name="info">Данные, необходимые для сериализации объекта.</param>
		/// <param name="context">Место назначения для данной сериализации.</param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData (info, context);
			info.AddValue (StringTable.FieldKey (), this.group);
			info.AddValue (StringTable.OperatorKey (), operation);
			info.AddValue (StringTable.TextKey (), text);
		}


		/// <summary>
		/// Создает экземпляр класса, инициализируя значения членов по данным
		/// сериализации.
		/// </summary>
		/// <param name="info">Данные, необходимые для сериализации объекта.</param>
		/// <param name="context">Место назначения для данной сериализации.</param>
		protected GroupFilter (SerializationInfo info, StreamingContext context) : base (info, context)
		{
			this.group = (NamedGroup2) info.GetValue (StringTable.FieldKey (), typeof (NamedGroup2));
			// The operator is read back as a string and parsed, so the stored value must name a
			// TextMatchMode member.
			this.operation = (TextMatchMode) Enum.Parse (typeof (TextMatchMode), info.GetString (StringTable.OperatorKey ()));
			this.text = info.GetString (StringTable.TextKey ());
		}

		#endregion


		#endregion

	}
	#endregion

}
