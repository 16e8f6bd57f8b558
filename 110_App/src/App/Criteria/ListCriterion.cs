namespace App.Criteria {
	using System;
	using System.Xml.Serialization;
	using System.Collections;
	using System.Text;
	using System.Runtime.Serialization;
	using System.Data;
	using System.Data.SqlClient;
	using App.Adapters;
	using App.Builders;
	using App.Calendar.Services;
	using App.Controls2;
	using App.Resources;
	using App.Storage;
	using Reporting;


	/// <summary>
	/// Класс выражения-операции, сравнивающей поле со значением.
	/// </summary>
	[Serializable()]
	public class ListCriterion : ExpressionBase, IReportPage
	{

		#region Свойства

		/// <summary>Поле типа bit, являющееся аргументом операции</summary>
		protected FlaggedColumnFilter Owner3;

		/// <summary>Операция выражения</summary>
		protected TextMatchMode Operator;

		/// <summary>
		/// Операция выражения
		/// </summary>
		public TextMatchMode GetOperator () {return Operator;}

		/// <summary>
		/// Операция выражения
		/// </summary>
		public void SetOperator (TextMatchMode value) {Operator = value;}

		/// <summary>Значение величины</summary>
		protected string Text = StringTable.DefaultText ();

		/// <summary>
		/// Значение
		/// </summary>
		public string GetText () { return this.Text; }
		
		/// <summary>
		/// Значение
		/// </summary>
		public void SetText (string value) { this.Text = value;}


		/// <summary>
		/// Поле запроса, являющегося аргументом операции
		/// </summary>
		public override QueryNode GetSection () {return Owner3;}

		#endregion

		#region Конструкторы

		/// <summary>
		/// Конструктор.
		/// </summary>
		/// <param name="column">Поле типа bit таблицы</param>
		/// <param name="checkNull">Проверять ли значение на null. true 
		/// способствует созданию соответствующей проверки для колонок, не 
		/// содержащих значений</param>
		public ListCriterion (FlaggedColumnFilter column, bool checkNull)
		{
			// Operator has no initializer, so it starts at the default value of TextMatchMode.
			// ValueCriterion and GroupFilter start at StartsWith instead.
			Owner3 = column;
			SetEnabled (checkNull);
		}
		#endregion


		/// <summary>
		/// Формирует выражение
		/// </summary>
		public override void Render (System.Text.StringBuilder builder)
		{
			builder.AppendFormat (
				SqlFormatter.DisplayFormat (this.GetOperator ()),
				GetText ()
			);
		}

		/// <summary>
		/// Формирует отрывок sql-запроса, соответствующего выражению.
		/// </summary>
		/// <param name="index">Номер отдельного присутствия выражения в sql-запросе</param>
		/// <param name="sql">Текстовый буфер sql-запроса. Следует 
		/// использовать метод Append.</param>
		/// <param name="configuration">Конфигурация представления объекта</param>
		/// <param name="aliasIndex">Номер псевдонима таблицы</param>
		public override void RenderSection (int index, System.Text.StringBuilder sql, ColumnRef configuration, int aliasIndex)
		{
			// The whole set of per-column conditions is wrapped in one outer group.
			sql.Append(StringTable.GroupStart ());

			// ShortName may hold several column names separated by '%', and one condition is
			// produced per name. For example, A%B gives one condition on A and one on B. Split
			// always returns at least one part, so a name without '%' gives a single condition.
			foreach (string suffix in this.Owner3.ShortName ().Split (new char[] {'%'}))
			{
				sql.Append(StringTable.GroupStart ());

				// Every part uses the same parameter name, so LoadRows adds only one parameter for
				// all of them.
				sql.AppendFormat (
					SqlFormatter.SqlFormat (this.GetOperator ()),
					((ColumnBase) this.Owner3).IndexedName (aliasIndex) + StringTable.QualifierSeparator () + suffix,
					this.Owner3.FullName () + index.ToString ()
				);

				sql.Append(StringTable.ItemSeparator ());
			}
			// Drops the separator after the last condition. This relies on ItemSeparator being
			// exactly four characters long.
			sql.Remove (sql.Length-4, 4);

			sql.Append(StringTable.GroupEnd ());
		}

		/// <summary>Добавляет параметры sql-запроса в список.</summary>
		public override void LoadRows (int index, System.Collections.ArrayList parameters)
		{
			string str = String.Format(SqlFormatter.ValueFormat(this.GetOperator()), this.GetText());
			// One parameter, named FullName + index, serves every column in the split list.
			parameters.Add(new System.Data.SqlClient.SqlParameter (this.Owner3.FullName () + index.ToString (), str));
		}

		/// <summary>Добавляет значения параметров sql-запроса в таблицу.</summary>
		public override void LoadMap (int index, System.Collections.Hashtable parameters)
		{
			string str = String.Format(SqlFormatter.ValueFormat(this.GetOperator()), this.GetText());
			// Hashtable.Add throws on a duplicate name, so each occurrence needs its own index.
			parameters.Add(this.Owner3.FullName() + index.ToString(), str);
		}

		#region ICloneable Members

		/// <summary>Создает копию выражения.</summary>
		public override object Clone ()
		{
			// The copy shares the same column object.
			ListCriterion result = new ListCriterion (Owner3, IsEnabled ());
			result.SetOperator (GetOperator ());
			result.SetText (GetText ());
			return result;
		}
		#endregion

		#region IReportPage Members

		void IReportPage.SetData (TextMatchMode value) { SetOperator (value); }

		TextMatchMode IReportPage.GetData () { return GetOperator (); }

		void IReportPage.SetName (string value) { SetText (value); }

		string IReportPage.GetName () { return GetText (); }

		#endregion

		#region ISerializable Members

		/// <summary>
		/// Реализует интерфейс ISerializable и вызывается при сериализации объекта.
		/// </summary>
		/// <param name="info">Данные, необходимые для сериализации объекта.</param>
		/// <param name="context">Место назначения для данной сериализации.</param>
		public override void GetObjectData (System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
		{
			base.GetObjectData (info, context);
			info.AddValue (StringTable.FieldKey (), this.Owner3);
			info.AddValue (StringTable.OperatorKey (), Operator);
			info.AddValue (StringTable.TextKey (), Text);
		}


		/// <summary>
		/// Создает экземпляр класса, инициализируя значения членов по данным
		/// сериализации.
		/// </summary>
		/// <param name="info">Данные, необходимые для сериализации объекта.</param>
		/// <param name="context">Место назначения для данной сериализации.</param>
		protected ListCriterion (SerializationInfo info, StreamingContext context)
			: base (info, context)
		{
			// Operator is parsed by member name, so renaming a TextMatchMode member breaks saved
			// data.
			this.Owner3 = (FlaggedColumnFilter) info.GetValue (StringTable.FieldKey (), typeof (FlaggedColumnFilter));
			this.Operator = (TextMatchMode) Enum.Parse (typeof (TextMatchMode), info.GetString (StringTable.OperatorKey ()));
			this.Text = info.GetString (StringTable.TextKey ());
		}

		#endregion

	}

}
